Imports AWSysBase
Imports Fennoza.AWWMSMain

Public Class RuleWMSInNormal
    ''' <summary>
    ''' Constant text that PlugInKey returns unchanged.
    ''' </summary>
    Private Const conTaskKey As String = "PlugInRuleWMSInNormal"

    ''' <summary>
    ''' Server connection shared by Execute and every business object it creates. Only SetService
    ''' assigns it, so SetService must return True before Execute runs. Otherwise every database
    ''' call in Execute fails on an unset reference.
    ''' </summary>
    Private G_objService As AWSysBase.SysServer
    ''' <summary>
    ''' Holds the last message set by Execute. The constructor empties it, but Execute never clears
    ''' it, so a message from an earlier item or call can still be there after a later successful
    ''' run.
    ''' </summary>
    Private strErrorMsg As String

    Public Sub New()
        '--------------------------

        strErrorMsg = ""
    End Sub

    '返回
    Public ReadOnly Property IsFennozaPlugIn() As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property PlugInKey() As String
        Get
            Return conTaskKey
        End Get
    End Property

    Public ReadOnly Property ErrorMsg() As String
        Get
            Return strErrorMsg
        End Get
    End Property

    '字段值转为SQL字符串常量内容
    Private Function SQLText(ByVal objValue As Object) As String
        ' Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. AB'C
        ' becomes AB''C. Convert.ToString turns Nothing or DBNull into empty text.
        Return Replace(Convert.ToString(objValue), "'", "''")
    End Function

    '设置接口访问服务器
    Public Function SetService(ByRef objSvc As AWSysBase.SysServer) As Boolean
        ' The reference is kept only when the server reports a live connection. On False, any
        ' server stored earlier stays in use.
        If objSvc.DB_IsConnect = True Then
            G_objService = objSvc
            Return True
        Else
            Return False
        End If
    End Function

    '执行入库规则
    Public Function Execute(ByVal lInMainID As Integer, ByVal strGetQrySQL As String) As Boolean
        Dim iPcsToPallet As Integer = 0
        Dim iPalletInCount As Integer = 0
        Dim iModCount As Integer = 0
        Dim iFullPalletQty As Integer = 0
        Dim iPalletQty As Integer = 0
        Dim objSQL As ADODB.Recordset
        Dim objSQL1 As ADODB.Recordset
        Dim objLocation As MTLocation
        Dim objCargo As MTMaterial
        Dim objInMain As WMSInMain
        Dim objInItem As WMSInItem
        Dim objPallet As WMSPallet
        Dim objPalletDtl As WMSPalletDtl
        Dim strSQL As String
        objInMain = New WMSInMain
        objInItem = New WMSInItem
        objCargo = New MTMaterial
        objPallet = New WMSPallet
        objPalletDtl = New WMSPalletDtl
        objInMain.SetService(G_objService)
        objInItem.SetService(G_objService)
        objCargo.SetService(G_objService)
        objPallet.SetService(G_objService)
        objPalletDtl.SetService(G_objService)
        objLocation = New MTLocation
        objLocation.SetService(G_objService)
        ' The whole body runs only for a positive ID. For zero or a negative ID the function ends
        ' without a Return, so it yields the Boolean default False and leaves ErrorMsg unchanged.
        If lInMainID > 0 Then
            If strGetQrySQL.Length > 0 Then
                ' Quotes are doubled once here because the filter is later placed inside a quoted
                ' argument of the stored procedure call in the last pass. The text appended to it
                ' later contains no quotes.
                strGetQrySQL = Replace(strGetQrySQL, "'", "''")
            End If
            strSQL = "select * from WMSInItem "
            strSQL = strSQL & " Where InMainID='" & lInMainID & "'"

            ' First pass: each item line of the inbound order is split into pallets. An order with
            ' no items fails at once.
            objSQL = G_objService.DB_ExecSelectSQL(strSQL, False)
            If objSQL.EOF = True Then
                strErrorMsg = "未找到对应的货物!"
                Return False
            End If
            Do Until objSQL.EOF
                ' Sums the pieces already assigned to pallet details for this item, so running
                ' Execute again only palletizes what is left.
                objSQL1 = G_objService.DB_ExecSelectSQL("Select sum(PalletInCount) from WMSPalletDtl where InItemID='" & G_objService.SB_MyVal(objSQL.Fields("InItemID").Value) & "'", False)
                If objSQL1.EOF = False Then
                    iPalletInCount = G_objService.SB_MyVal(objSQL1.Fields(0).Value)
                    ' Example: InItemQty 250 with 200 already on pallet details leaves 50 pieces
                    ' to place.
                    iPcsToPallet = G_objService.SB_MyVal(objSQL.Fields("InItemQty").Value) - iPalletInCount
                    ' The message is recorded but the loop carries on. With zero or fewer pieces
                    ' the pallet count below is at most zero, so no rows are written for this
                    ' item.
                    If iPcsToPallet <= 0 Then
                        strErrorMsg = "已生成库位!"
                    End If
                    ' An item whose cargo number does not load from the material master is skipped
                    ' without setting a message.
                    If objCargo.LoadFromDB(objSQL.Fields("InItemCargoNo").Value) Then
                        Dim iPcsPerPalletInItem As Integer = 0
                        ' A per-item pieces-per-pallet value above zero overrides the material's
                        ' default PCSPerPallet.
                        If G_objService.SB_MyVal(objSQL.Fields("InItemPCSPerPallet").Value) > 0 Then
                            iPcsPerPalletInItem = G_objService.SB_MyVal(objSQL.Fields("InItemPCSPerPallet").Value)
                        Else
                            iPcsPerPalletInItem = objCargo.PCSPerPallet
                        End If
                        iPalletQty = 0
                        If iPcsPerPalletInItem > 0 Then
                            ' Example: 250 pieces at 100 per pallet gives Ceiling(2.5) = 3 and
                            ' takes the multi-pallet branch. Both 80 pieces and exactly 100 pieces
                            ' give 1 and take the single-detail branch.
                            iPalletQty = Math.Ceiling(iPcsToPallet / iPcsPerPalletInItem)
                        Else
                            ' Without a per-pallet figure iPalletQty stays 0, so neither branch
                            ' below writes anything for this item.
                            strErrorMsg = "未设置每托件数!"
                        End If
                        If iPalletQty > 1 Then
                            ' Int floors the ratio, so 250/100 gives 2 full pallets. Each one is
                            ' saved as its own pallet with a matching detail row.
                            iFullPalletQty = Int(iPcsToPallet / iPcsPerPalletInItem)
                            For i As Integer = 1 To iFullPalletQty
                                objPallet.SetService(G_objService)
                                objPallet.ClearData(False)
                                objPallet.InMainID = lInMainID
                                objPallet.UseCount = 1
                                objPallet.AddType = 0
                                objPallet.PalletCargoNos = objSQL.Fields("InItemCargoNo").Value
                                objPallet.PalletCargoNames = objSQL.Fields("InItemCargoName").Value
                                objPallet.PalletPcsQty = iPcsPerPalletInItem
                                ' Packages per pallet round up, e.g. 100 pieces at 12 per package
                                ' gives 9.
                                objPallet.PalletPkgQty = Math.Ceiling(iPcsPerPalletInItem / G_objService.SB_MyVal(objSQL.Fields("InQtyPerPackage").Value))
                                objPallet.MakingDate = Now()
                                objPallet.MakingPersonNo = G_objService.LG_GetParaStr(101)
                                ' The detail row is written only if the pallet saved. It points at
                                ' the PalletID the pallet object holds after that save.
                                If objPallet.SaveToDB(-1) Then
                                    objPalletDtl.SetService(G_objService)
                                    objPalletDtl.ClearData(False)
                                    objPalletDtl.InItemID = G_objService.SB_MyVal(objSQL.Fields("InItemID").Value)
                                    objPalletDtl.PalletID = objPallet.PalletID
                                    objPalletDtl.PalletInCount = iPcsPerPalletInItem
                                    objPalletDtl.PackageQty = Math.Ceiling(objPalletDtl.PalletInCount / G_objService.SB_MyVal(objSQL.Fields("InQtyPerPackage").Value))
                                    Call objPalletDtl.SaveToDB(1)
                                End If
                            Next
                            ' Pieces left after the full pallets, e.g. 250 - 100*2 = 50. Because
                            ' the full count is floored, this is always less than one pallet's
                            ' worth.
                            iModCount = iPcsToPallet - iPcsPerPalletInItem * iFullPalletQty
                            If iModCount > 0 And iModCount < iPcsPerPalletInItem Then
                                objPalletDtl.SetService(G_objService)
                                objPalletDtl.ClearData(False)
                                objPalletDtl.InItemID = G_objService.SB_MyVal(objSQL.Fields("InItemID").Value)
                                ' PalletID -1 marks the detail as not yet on a pallet. The merge
                                ' pass below collects rows with a negative PalletID and moves them
                                ' onto shared pallets.
                                objPalletDtl.PalletID = -1
                                objPalletDtl.PalletInCount = iModCount
                                objPalletDtl.PackageQty = Math.Ceiling(objPalletDtl.PalletInCount / G_objService.SB_MyVal(objSQL.Fields("InQtyPerPackage").Value))
                                Call objPalletDtl.SaveToDB(1)
                            End If
                        ElseIf iPalletQty > 0 And iPalletQty <= 1 Then
                            objPalletDtl.SetService(G_objService)
                            objPalletDtl.ClearData(False)
                            objPalletDtl.InItemID = G_objService.SB_MyVal(objSQL.Fields("InItemID").Value)
                            objPalletDtl.PalletID = -1
                            objPalletDtl.PalletInCount = iPcsToPallet
                            objPalletDtl.PackageQty = Math.Ceiling(objPalletDtl.PalletInCount / G_objService.SB_MyVal(objSQL.Fields("InQtyPerPackage").Value))
                            Call objPalletDtl.SaveToDB(1)
                        End If
                    End If
                End If
                objSQL.MoveNext()
            Loop
            '合并
            strSQL = "Select InItemCargoNo,InItemCodeNo,InItemStyleNo,InItemPCSPerPallet,InQtyPerPackage,InItemStatus from WMSPalletDtl,WMSInItem  "
            strSQL = strSQL & " where WMSPalletDtl.InItemID=WMSInItem.InItemID  and WMSPalletDtl.PalletID<0 and WMSInItem.InMainID='" & lInMainID & "' "
            strSQL = strSQL & " group by InItemCargoNo,InItemCodeNo,InItemStyleNo,InItemPCSPerPallet,InQtyPerPackage,InItemStatus"
            objSQL = G_objService.DB_ExecSelectSQL(strSQL, False)
            ' Passes the grouping query text to Sys_WriteDebug.
            G_objService.Sys_WriteDebug("1", strSQL)
            Do Until objSQL.EOF
                objPallet.SetService(G_objService)
                ' The merged pallet gets only the order, use count, add type, cargo number and
                ' making fields. No piece or package totals are filled in here.
                objPallet.ClearData(False)
                objPallet.InMainID = lInMainID
                objPallet.UseCount = 1
                objPallet.AddType = 0
                objPallet.PalletCargoNos = objSQL.Fields("InItemCargoNo").Value
                objPallet.MakingDate = Now()
                objPallet.MakingPersonNo = G_objService.LG_GetParaStr(101)
                objPallet.SaveToDB(-1)

                ' Finds the unassigned details whose item matches the current group exactly. Each
                ' value is escaped with SQLText and compared as quoted text, the numeric columns
                ' included.
                strSQL = "Select WMSPalletDtl.*  from WMSPalletDtl,WMSInItem "
                strSQL = strSQL & " where WMSPalletDtl.InItemID=WMSInItem.InItemID  and WMSPalletDtl.PalletID<0 "
                strSQL = strSQL & " and WMSInItem.InMainID='" & lInMainID & "' "
                strSQL = strSQL & " and "
                strSQL = strSQL & " InItemCargoNo='" & SQLText(objSQL.Fields("InItemCargoNo").Value) & "' "
                strSQL = strSQL & " and "
                strSQL = strSQL & " InItemCodeNo='" & SQLText(objSQL.Fields("InItemCodeNo").Value) & "' and "
                strSQL = strSQL & " InItemStyleNo='" & SQLText(objSQL.Fields("InItemStyleNo").Value) & "' "
                strSQL = strSQL & "   and "
                strSQL = strSQL & " InItemPCSPerPallet='" & SQLText(objSQL.Fields("InItemPCSPerPallet").Value) & "' and  "
                strSQL = strSQL & " InQtyPerPackage='" & SQLText(objSQL.Fields("InQtyPerPackage").Value) & "' and  "
                strSQL = strSQL & " InItemStatus='" & SQLText(objSQL.Fields("InItemStatus").Value) & "' "
                objSQL1 = G_objService.DB_ExecSelectSQL(strSQL, False)
                Do Until objSQL1.EOF
                    objPalletDtl.SetService(G_objService)
                    ' Each matching detail is reloaded by its PalletDtlID and saved again pointing
                    ' at the pallet just created. This takes it out of the PalletID<0 set.
                    If objPalletDtl.LoadFromDB(G_objService.SB_MyVal(objSQL1.Fields("PalletDtlID").Value)) Then
                        objPalletDtl.PalletID = objPallet.PalletID
                        objPalletDtl.SaveToDB(-1)
                    End If
                    objSQL1.MoveNext()
                Loop
                objSQL.MoveNext()
            Loop
            '
            objSQL = G_objService.DB_ExecSelectSQL("Select InItemID from WMSInItem where InMainID='" & lInMainID & "'", False)
            If objSQL.EOF = True Then
                strErrorMsg = "未找到对应的货物!"
                Return False
            End If
            Do Until objSQL.EOF
                Dim strFilterSQL As String
                ' The filter restarts from the caller's escaped text for each item, so the
                ' location-class condition added below never piles up across items.
                strFilterSQL = strGetQrySQL
                ' Grouping by PalletID and item status returns each pallet once. The rows are
                ' limited to one InItemID, so they all carry that item's single status.
                objSQL1 = G_objService.DB_ExecSelectSQL("Select WMSPallet.PalletID,WMSInItem.InItemStatus from WMSPallet,WMSPalletDtl,WMSInItem where WMSPallet.LocationNO=' ' and WMSPallet.PalletID=WMSPalletDtl.PalletID and WMSPalletDtl.InItemID=WMSInItem.InItemID and WMSPalletDtl.InItemID='" & objSQL.Fields("InItemID").Value & "'  group by  WMSPallet.PalletID,WMSInItem.InItemStatus", False)
                If objSQL1.EOF = False Then
                    ' Status 5 limits the filter to LocationClass 10. Any other status excludes
                    ' class 10.
                    If objSQL1.Fields("InItemStatus").Value = 5 Then
                        strFilterSQL = strFilterSQL & " and MTLocation.LocationClass=10 "
                        Do Until objSQL1.EOF
                            If strFilterSQL.Length > 0 Then
                                ' The arguments are the pallet ID, string parameter 110 and the
                                ' filter wrapped in quotes. The returned recordset is not read.
                                G_objService.DB_ExecSelectSQL("exec  AW_WMSLocationNoLCStatus " & objSQL1.Fields("PalletID").Value & ",'" & G_objService.LG_GetParaStr(110) & "','" & strFilterSQL & "'", False)
                            Else
                                G_objService.DB_ExecSelectSQL("exec  AW_WMSLocationNoLCStatus " & objSQL1.Fields("PalletID").Value & ",'" & G_objService.LG_GetParaStr(110) & "','" & "" & "'", False)
                            End If
                            objSQL1.MoveNext()
                        Loop
                    Else
                        strFilterSQL = strFilterSQL & " and MTLocation.LocationClass<>10 "
                        Do Until objSQL1.EOF
                            If strFilterSQL.Length > 0 Then
                                G_objService.DB_ExecSelectSQL("exec  AW_WMSLocationNoLCStatus " & objSQL1.Fields("PalletID").Value & ",'" & G_objService.LG_GetParaStr(110) & "','" & strFilterSQL & "'", False)
                            Else
                                G_objService.DB_ExecSelectSQL("exec  AW_WMSLocationNoLCStatus " & objSQL1.Fields("PalletID").Value & ",'" & G_objService.LG_GetParaStr(110) & "','" & "" & "'", False)
                            End If
                            objSQL1.MoveNext()
                        Loop
                    End If
                End If
                objSQL.MoveNext()
            Loop
            ' True is returned once all three passes finish, even if ErrorMsg was set for some
            ' item along the way.
            Return True
        End If
    End Function

End Class
