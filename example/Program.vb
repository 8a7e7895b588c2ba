' Example host: does the warehouse host's part for one inbound order on a host database file.
' dotnet run --project example -- <database file> <order id> [location filter]
Imports AWSysBase
Imports Microsoft.Data.Sqlite
Imports PlugInRuleWMSIn

''' <summary>
''' Plays the host for one inbound order. It opens a SysServer on the given database and stores the
''' user name as parameter 101. It checks the plug-in flag, hands the rule the service, and runs
''' Execute with the order id and the optional location filter. It then lists that order's pallet
''' details over a separate SQLite connection, and returns exit code 1 when the flag is false or
''' SetService refuses.
''' </summary>
Module Program
    Function Main(ByVal args() As String) As Integer
        ' Mode=ReadWrite never creates a missing file, so a wrong path leaves the service
        ' unconnected and SetService refuses it.
        Dim strConn As String = "Data Source=" & args(0) & ";Mode=ReadWrite"
        Dim objSvc As New SysServer(strConn)
        objSvc.LG_SetParaStr(101, Environment.UserName)

        Dim objRule As New RuleWMSInNormal
        If Not objRule.IsFennozaPlugIn Then
            Return 1
        End If
        Console.WriteLine("Plug-in: " & objRule.PlugInKey)
        If Not objRule.SetService(objSvc) Then
            Console.WriteLine("SetService refused: the database " & args(0) & " is not connected")
            Return 1
        End If
        ' Execute can return True with ErrorMsg set, so both are printed.
        Dim bResult As Boolean = objRule.Execute(CInt(args(1)), If(args.Length > 2, args(2), ""))
        Console.WriteLine("Execute: " & bResult & "  ErrorMsg: " & objRule.ErrorMsg)

        Using objConn As New SqliteConnection(strConn)
            objConn.Open()
            Dim objCmd As SqliteCommand = objConn.CreateCommand()
            objCmd.CommandText = "Select WMSPallet.PalletID,LocationNO,InItemID,PalletInCount from WMSPallet,WMSPalletDtl where WMSPalletDtl.PalletID=WMSPallet.PalletID and WMSPallet.InMainID=@id order by WMSPallet.PalletID,PalletDtlID"
            objCmd.Parameters.AddWithValue("@id", CInt(args(1)))
            Using objReader As SqliteDataReader = objCmd.ExecuteReader()
                Do While objReader.Read()
                    Console.WriteLine("Pallet " & objReader(0) & "  location '" & objReader(1) & "'  item " & objReader(2) & " x " & objReader(3))
                Loop
            End Using
        End Using
        Return 0
    End Function
End Module
