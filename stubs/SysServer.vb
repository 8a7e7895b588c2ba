' Stand-in for the host's service object: its database connection (SQLite in place of the
' host's server), its log-in parameters, its debug log, and the host database's location
' procedure, which SQLite lacks and so this service carries out itself.
Imports System.Data
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Namespace AWSysBase

    Public Class SysServer
        Private ReadOnly objConn As SqliteConnection
        Private ReadOnly colParas As New Dictionary(Of Integer, String)

        'exec AW_WMSLocationNoLCStatus 托盘ID,'参数110','库位过滤条件'
        Private Shared ReadOnly rxLocationProc As New Regex("^\s*exec\s+AW_WMSLocationNoLCStatus\s+(-?\d+)\s*,\s*'(?:[^']|'')*'\s*,\s*'((?:[^']|'')*)'\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)

        Public Sub New(ByVal strConnString As String)
            objConn = New SqliteConnection(strConnString)
            Try
                objConn.Open()
            Catch ex As SqliteException
                '未连接：DB_IsConnect为False
            End Try
        End Sub

        Public ReadOnly Property DB_IsConnect() As Boolean
            Get
                Return objConn.State = ConnectionState.Open
            End Get
        End Property

        Public Sub LG_SetParaStr(ByVal iPara As Integer, ByVal strValue As String)
            colParas(iPara) = strValue
        End Sub

        Public Function LG_GetParaStr(ByVal iPara As Integer) As String
            Dim strValue As String = ""
            colParas.TryGetValue(iPara, strValue)
            Return strValue
        End Function

        '字段值转为数值，Null或空为0
        Public Function SB_MyVal(ByVal objValue As Object) As Double
            If IsNumeric(objValue) Then
                Return CDbl(objValue)
            End If
            Return 0
        End Function

        Public Sub Sys_WriteDebug(ByVal strKey As String, ByVal strText As String)
            Trace.WriteLine(strKey & ": " & strText)
        End Sub

        Public Function DB_ExecSelectSQL(ByVal strSQL As String, ByVal bFlag As Boolean) As ADODB.Recordset
            Dim objMatch As Match = rxLocationProc.Match(strSQL)
            If Not objMatch.Success Then
                Return DB_Exec(strSQL)
            End If
            '库位过程：按库位号取第一个无托盘且满足过滤条件的库位给该托盘
            Dim objFree As ADODB.Recordset = DB_Exec("Select LocationNo from MTLocation where LocationNo not in (Select LocationNO from WMSPallet) " & Replace(objMatch.Groups(2).Value, "''", "'") & " order by LocationNo limit 1")
            If Not objFree.EOF Then
                DB_Exec("Update WMSPallet set LocationNO=@p0 where PalletID=@p1", objFree.Fields(0).Value, CInt(objMatch.Groups(1).Value))
            End If
            Return objFree
        End Function

        '以参数@p0,@p1...执行SQL
        Friend Function DB_Exec(ByVal strSQL As String, ParamArray objValues() As Object) As ADODB.Recordset
            Using objCmd As SqliteCommand = objConn.CreateCommand()
                objCmd.CommandText = strSQL
                For i As Integer = 0 To objValues.Length - 1
                    objCmd.Parameters.AddWithValue("@p" & i, objValues(i))
                Next
                Using objReader As SqliteDataReader = objCmd.ExecuteReader()
                    Return New ADODB.Recordset(objReader)
                End Using
            End Using
        End Function
    End Class

End Namespace
