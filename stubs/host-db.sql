-- Stand-in for the host database: its tables in their plainest form, with just the columns
-- that the plug-in's SQL and the stand-ins use.
-- A new pallet has no location yet: LocationNO ' ', as the plug-in looks it up.
CREATE TABLE MTMaterial (CargoNo TEXT PRIMARY KEY, PCSPerPallet INTEGER NOT NULL DEFAULT 0);
CREATE TABLE MTLocation (LocationNo TEXT PRIMARY KEY, LocationClass INTEGER NOT NULL DEFAULT 0);
CREATE TABLE WMSInItem (
  InItemID INTEGER PRIMARY KEY,
  InMainID INTEGER NOT NULL,
  InItemCargoNo TEXT NOT NULL,
  InItemCargoName TEXT NOT NULL DEFAULT '',
  InItemCodeNo TEXT NOT NULL DEFAULT '',
  InItemStyleNo TEXT NOT NULL DEFAULT '',
  InItemQty INTEGER NOT NULL DEFAULT 0,
  InItemPCSPerPallet INTEGER NOT NULL DEFAULT 0,
  InQtyPerPackage INTEGER NOT NULL DEFAULT 1,
  InItemStatus INTEGER NOT NULL DEFAULT 0
);
CREATE TABLE WMSPallet (
  PalletID INTEGER PRIMARY KEY,
  InMainID INTEGER NOT NULL,
  LocationNO TEXT NOT NULL DEFAULT ' ',
  UseCount INTEGER NOT NULL DEFAULT 0,
  AddType INTEGER NOT NULL DEFAULT 0,
  PalletCargoNos TEXT NOT NULL DEFAULT '',
  PalletCargoNames TEXT NOT NULL DEFAULT '',
  PalletPcsQty INTEGER NOT NULL DEFAULT 0,
  PalletPkgQty INTEGER NOT NULL DEFAULT 0,
  MakingDate TEXT,
  MakingPersonNo TEXT NOT NULL DEFAULT ''
);
CREATE TABLE WMSPalletDtl (
  PalletDtlID INTEGER PRIMARY KEY,
  PalletID INTEGER NOT NULL,
  InItemID INTEGER NOT NULL,
  PalletInCount INTEGER NOT NULL DEFAULT 0,
  PackageQty INTEGER NOT NULL DEFAULT 0
);
