Imports System.IO
Imports AWSysBase
Imports PlugInRuleWMSIn
Imports Xunit

''' <summary>
''' Each test builds a fresh in-memory host database, runs the rule the way the host does, and
''' compares the resulting pallets as one text row per pallet.
''' </summary>
Public Class RuleWMSInNormalTests
    '物料M1每托10件，M2每托6件，M3未设；普通库位A01..A04，10类库位C01,C02
    Private Const conBase As String = "insert into MTMaterial values ('M1',10),('M2',6),('M3',0);" &
        "insert into MTLocation values ('A01',0),('A02',0),('A03',0),('A04',0),('C01',10),('C02',10);" &
        "insert into WMSInItem (InItemID,InMainID,InItemCargoNo,InItemCargoName,InItemCodeNo,InItemStyleNo,InItemQty,InItemPCSPerPallet,InQtyPerPackage,InItemStatus) values "

    '宿主数据库：表结构、基础资料及入库单1的货物
    Private Shared Function NewService(ByVal strItems As String) As SysServer
        ' An in-memory database lives only as long as this connection, so all setup and all checks
        ' must go through this same service.
        Dim objSvc As New SysServer("Data Source=:memory:")
        ' One command text runs the whole script: the schema from host-db.sql in the working
        ' directory, then the base data, then strItems, which supplies the VALUES list that
        ' conBase leaves open.
        objSvc.DB_ExecSelectSQL(File.ReadAllText("host-db.sql") & conBase & strItems, False)
        ' The rule stamps this parameter into MakingPersonNo, as the count of 'op1' pallets in the
        ' 25-piece test shows.
        objSvc.LG_SetParaStr(101, "op1")
        Return objSvc
    End Function

    '宿主的步骤：识别插件、读取键、SetService
    Private Shared Function HostRule(ByVal objSvc As SysServer) As RuleWMSInNormal
        Dim objRule As New RuleWMSInNormal
        Assert.True(objRule.IsFennozaPlugIn)
        Assert.Equal("PlugInRuleWMSInNormal", objRule.PlugInKey)
        Assert.True(objRule.SetService(objSvc))
        Return objRule
    End Function

    '宿主对入库单1执行规则，得到其托盘
    Private Shared Function RunOrder(ByVal strItems As String, ByVal strFilter As String) As List(Of String)
        Dim objSvc As SysServer = NewService(strItems)
        Assert.True(HostRule(objSvc).Execute(1, strFilter))
        Return Pallets(objSvc)
    End Function

    '每托一行：托盘ID 库位 件数/箱数 货物项:件数/箱数...
    Private Shared Function Pallets(ByVal objSvc As SysServer) As List(Of String)
        Dim colPallets As New List(Of String)
        ' Example row "1 A01 0/0 1:4/1" reads as pallet 1 at A01 with pallet totals 0/0, holding
        ' item 1 with 4 pieces in 1 package; rows come in PalletID order.
        Dim objRS As ADODB.Recordset = objSvc.DB_ExecSelectSQL("Select WMSPallet.PalletID||' '||LocationNO||' '||PalletPcsQty||'/'||PalletPkgQty||' '||group_concat(InItemID||':'||PalletInCount||'/'||PackageQty, ',' order by InItemID) from WMSPallet left join WMSPalletDtl on WMSPalletDtl.PalletID=WMSPallet.PalletID group by WMSPallet.PalletID order by WMSPallet.PalletID", False)
        Do Until objRS.EOF
            colPallets.Add(objRS.Fields(0).Value)
            objRS.MoveNext()
        Loop
        Return colPallets
    End Function

    <Fact>
    Public Sub HostRunsThePlugInOnAnItemOfOnePallet()
        ' Four pieces is less than the 10 per pallet, so they go on one pallet, and the remainder
        ' pallet keeps its totals at 0/0.
        Assert.Equal({"1 A01 0/0 1:4/1"}, RunOrder("(1,1,'M1','Bolt','C1','S1',4,10,4,0)", ""))
    End Sub

    <Fact>
    Public Sub SetServiceRefusesAServiceNotConnected()
        ' A fresh random temp path names no existing file, so with Mode=ReadWrite the open fails.
        Dim objSvc As New SysServer("Data Source=" & Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".db") & ";Mode=ReadWrite")
        Assert.False(New RuleWMSInNormal().SetService(objSvc))
    End Sub

    <Fact>
    Public Sub ExecuteMakesFullPalletsMergesTheRestAndLocatesThem()
        Dim objSvc As SysServer = NewService("(1,1,'M1','Bolt','C1','S1',25,10,4,0)")
        Assert.True(HostRule(objSvc).Execute(1, ""))
        ' 25 pieces at 10 per pallet and 4 per package give two full pallets of 10 pieces, each
        ' with 3 packages (10/4 rounded up), and a remainder of 5 pieces in 2 packages; these take
        ' A01 to A03, and the class-10 C locations stay unused.
        Assert.Equal({"1 A01 10/3 1:10/3", "2 A02 10/3 1:10/3", "3 A03 0/0 1:5/2"}, Pallets(objSvc))
        Dim objRS As ADODB.Recordset = objSvc.DB_ExecSelectSQL("Select count(*) from WMSPallet where InMainID=1 and MakingPersonNo='op1' and PalletCargoNos='M1'", False)
        ' SQLite's count returns a 64-bit integer, hence 3L.
        Assert.Equal(3L, objRS.Fields(0).Value)
    End Sub

    <Fact>
    Public Sub ExecuteErrorPaths()
        Dim objSvc As SysServer = NewService("(1,1,'M1','Bolt','C1','S1',25,10,4,0)")
        Dim objRule As RuleWMSInNormal = HostRule(objSvc)
        Assert.False(objRule.Execute(0, ""))
        Assert.True(objRule.Execute(1, ""))
        Assert.Equal("", objRule.ErrorMsg)
        ' A second run on the same order still returns True, but it sets ErrorMsg and adds no
        ' pallets, so the count stays 3.
        Assert.True(objRule.Execute(1, ""))
        Assert.Equal("已生成库位!", objRule.ErrorMsg)
        Assert.Equal(3, Pallets(objSvc).Count)
        Assert.False(objRule.Execute(2, ""))
        Assert.Equal("未找到对应的货物!", objRule.ErrorMsg)
    End Sub

    <Fact>
    Public Sub ItemWithoutPcsPerPalletTakesTheMaterials()
        ' With InItemPCSPerPallet 0, the material's 6 per pallet is used: 13 pieces give 6, 6 and
        ' 1. M3 also has 0 in MTMaterial, so the rule returns True with a message and makes no
        ' pallets.
        Assert.Equal({"1 A01 6/1 1:6/1", "2 A02 6/1 1:6/1", "3 A03 0/0 1:1/1"}, RunOrder("(1,1,'M2','Nut','C2','S1',13,0,6,0)", ""))
        Dim objSvc As SysServer = NewService("(1,1,'M3','Pin','C3','S1',8,0,2,0)")
        Dim objRule As RuleWMSInNormal = HostRule(objSvc)
        Assert.True(objRule.Execute(1, ""))
        Assert.Equal("未设置每托件数!", objRule.ErrorMsg)
        Assert.Empty(Pallets(objSvc))
    End Sub

    <Fact>
    Public Sub RemaindersOfLikeItemsShareOnePallet()
        ' Items 1 and 2 share cargo, style and pieces per package, so item 1's remainder of 5 and
        ' item 2's 3 share pallet 3. Item 3 differs only in style, and item 4 only in pieces per
        ' package, so each gets its own pallet. Pallet IDs and location order need not match.
        Assert.Equal({"1 A01 10/2 1:10/2", "2 A04 0/0 4:4/2", "3 A02 0/0 1:5/1,2:3/1", "4 A03 0/0 3:2/1"}, RunOrder("(1,1,'M1','Bolt','C1','S1',15,10,5,0),(2,1,'M1','Bolt','C1','S1',3,10,5,0),(3,1,'M1','Bolt','C1','S2',2,10,5,0),(4,1,'M1','Bolt','C1','S1',4,10,2,0)", ""))
    End Sub

    <Fact>
    Public Sub Status5GoesToAClass10Location()
        ' Status 5 takes the first class-10 location, C01, while the status-0 item still gets A01.
        Assert.Equal({"1 C01 0/0 1:4/1", "2 A01 0/0 2:4/1"}, RunOrder("(1,1,'M1','Bolt','C1','S1',4,10,4,5),(2,1,'M2','Nut','C2','S1',4,6,4,0)", ""))
    End Sub

    <Fact>
    Public Sub HostFilterWithQuotesIsApplied()
        ' The filter's quotes must survive inside the quoted procedure argument. With A01
        ' excluded, the first free location is A02.
        Assert.Equal({"1 A02 0/0 1:4/1"}, RunOrder("(1,1,'M1','Bolt','C1','S1',4,10,4,0)", " and MTLocation.LocationNo<>'A01'"))
    End Sub
End Class
