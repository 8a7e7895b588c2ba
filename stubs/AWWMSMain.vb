' Stand-ins for the host's business objects: each loads and saves its own row of the host
' database through the service it is given.
Imports AWSysBase

Namespace Fennoza.AWWMSMain

    Public MustInherit Class BizObject
        Protected objService As SysServer

        Public Sub SetService(ByVal objSvc As SysServer)
            objService = objSvc
        End Sub

        '新记录（ID未设）以Null插入，由数据库给ID
        Protected Shared Function RowID(ByVal lID As Integer) As Object
            Return If(lID > 0, CObj(lID), DBNull.Value)
        End Function
    End Class

    Public Class WMSInMain
        Inherits BizObject
    End Class

    Public Class WMSInItem
        Inherits BizObject
    End Class

    Public Class MTLocation
        Inherits BizObject
    End Class

    Public Class MTMaterial
        Inherits BizObject
        Public Property PCSPerPallet() As Integer

        Public Function LoadFromDB(ByVal strCargoNo As String) As Boolean
            Dim objRS As ADODB.Recordset = objService.DB_Exec("Select PCSPerPallet from MTMaterial where CargoNo=@p0", strCargoNo)
            If objRS.EOF Then
                Return False
            End If
            PCSPerPallet = objService.SB_MyVal(objRS.Fields(0).Value)
            Return True
        End Function
    End Class

    Public Class WMSPallet
        Inherits BizObject
        Public Property PalletID() As Integer
        Public Property InMainID() As Integer
        Public Property UseCount() As Integer
        Public Property AddType() As Integer
        Public Property PalletCargoNos() As String
        Public Property PalletCargoNames() As String
        Public Property PalletPcsQty() As Integer
        Public Property PalletPkgQty() As Integer
        Public Property MakingDate() As Date
        Public Property MakingPersonNo() As String

        Public Sub ClearData(ByVal bFlag As Boolean)
            PalletID = 0
            InMainID = 0
            UseCount = 0
            AddType = 0
            PalletCargoNos = ""
            PalletCargoNames = ""
            PalletPcsQty = 0
            PalletPkgQty = 0
            MakingDate = Nothing
            MakingPersonNo = ""
        End Sub

        Public Function SaveToDB(ByVal iFlag As Integer) As Boolean
            PalletID = objService.SB_MyVal(objService.DB_Exec("Insert or Replace into WMSPallet (PalletID,InMainID,UseCount,AddType,PalletCargoNos,PalletCargoNames,PalletPcsQty,PalletPkgQty,MakingDate,MakingPersonNo) values (@p0,@p1,@p2,@p3,@p4,@p5,@p6,@p7,@p8,@p9) returning PalletID",
                RowID(PalletID), InMainID, UseCount, AddType, PalletCargoNos, PalletCargoNames, PalletPcsQty, PalletPkgQty, MakingDate, MakingPersonNo).Fields(0).Value)
            Return True
        End Function
    End Class

    Public Class WMSPalletDtl
        Inherits BizObject
        Public Property PalletDtlID() As Integer
        Public Property PalletID() As Integer
        Public Property InItemID() As Integer
        Public Property PalletInCount() As Integer
        Public Property PackageQty() As Integer

        Public Sub ClearData(ByVal bFlag As Boolean)
            PalletDtlID = 0
            PalletID = 0
            InItemID = 0
            PalletInCount = 0
            PackageQty = 0
        End Sub

        Public Function LoadFromDB(ByVal lID As Integer) As Boolean
            Dim objRS As ADODB.Recordset = objService.DB_Exec("Select PalletDtlID,PalletID,InItemID,PalletInCount,PackageQty from WMSPalletDtl where PalletDtlID=@p0", lID)
            If objRS.EOF Then
                Return False
            End If
            PalletDtlID = objRS.Fields(0).Value
            PalletID = objRS.Fields(1).Value
            InItemID = objRS.Fields(2).Value
            PalletInCount = objRS.Fields(3).Value
            PackageQty = objRS.Fields(4).Value
            Return True
        End Function

        Public Function SaveToDB(ByVal iFlag As Integer) As Boolean
            PalletDtlID = objService.SB_MyVal(objService.DB_Exec("Insert or Replace into WMSPalletDtl (PalletDtlID,PalletID,InItemID,PalletInCount,PackageQty) values (@p0,@p1,@p2,@p3,@p4) returning PalletDtlID",
                RowID(PalletDtlID), PalletID, InItemID, PalletInCount, PackageQty).Fields(0).Value)
            Return True
        End Function
    End Class

End Namespace
