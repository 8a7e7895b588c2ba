-- A small sample for the stand-in host database: materials, locations of class 10 and of
-- other classes, and inbound order 1.
INSERT INTO MTMaterial VALUES ('M1', 10), ('M2', 6), ('M3', 5);
INSERT INTO MTLocation VALUES ('A-01', 1), ('A-02', 1), ('A-03', 1), ('A-04', 1), ('B-01', 2), ('B-02', 2), ('C-01', 10), ('C-02', 10), ('C-03', 10);
-- item 1: 2 full pallets and 5 left, merged with item 2's 3; item 3 takes the material's 6 a
-- pallet: 1 full and 1 left; item 4 is of status 5: 2 full pallets and 2 left, all to class 10.
INSERT INTO WMSInItem (InItemID, InMainID, InItemCargoNo, InItemCargoName, InItemCodeNo, InItemStyleNo, InItemQty, InItemPCSPerPallet, InQtyPerPackage, InItemStatus) VALUES
  (1, 1, 'M1', 'Bolt', 'C1', 'S1', 25, 10, 5, 0),
  (2, 1, 'M1', 'Bolt', 'C1', 'S1', 3, 10, 5, 0),
  (3, 1, 'M2', 'Nut', 'C2', 'S1', 7, 0, 2, 0),
  (4, 1, 'M3', 'Washer', 'C3', 'S1', 12, 5, 5, 5);
