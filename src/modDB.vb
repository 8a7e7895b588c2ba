Option Strict Off
Option Explicit On 
Imports System.Xml
''' <summary>
''' Shared helpers for reading connection settings from DB.Config and for building the SysTask
''' insert statement.
''' </summary>
Module modDB
    Public Const conDBConnFile As String = "DB.Config"
    Public Const conXMLRoot As String = "SystemConfig"
    Public Const conXMLConn As String = "ConnString"

    ''' <summary>
    ''' GetConnString turns this on when the plug-in's DEBUG_ entry is 1. Nothing here sets it back
    ''' to False.
    ''' </summary>
    Public G_bDebug As Boolean = False

    '取得连接字符串
    Public Function GetConnString(ByVal strPlugInKey As String) As String
        ' A node named after the plug-in key wins over the shared ConnString node. An empty string
        ' means neither node exists or the SystemConfig root is missing.
        Dim objNode As XmlNode
        Dim objRoot As XmlNode
        Dim objXMLDoc As System.Xml.XmlDocument
        Dim strXMLFile As String

        objXMLDoc = New System.Xml.XmlDocument

        '初始化XML
        strXMLFile = System.AppDomain.CurrentDomain.BaseDirectory & conDBConnFile
        ' The file is read from the application base directory. XmlDocument.Load throws if the
        ' file is absent or not well-formed, and nothing here catches it.
        Call objXMLDoc.Load(strXMLFile)

        objRoot = objXMLDoc.SelectSingleNode(conXMLRoot)

        If Not objRoot Is Nothing Then
            '------------------------------------------------------------------
            objNode = objRoot.SelectSingleNode("DEBUG_" & strPlugInKey)
            ' Example: for key PlugInRuleWMSInNormal the flag node is DEBUG_PlugInRuleWMSInNormal,
            ' and only the exact text 1 enables debugging.
            If Not objNode Is Nothing Then
                If objNode.InnerText = "1" Then
                    G_bDebug = True
                End If
            End If
            '------------------------------------------------------------------
            objNode = objRoot.SelectSingleNode(strPlugInKey)
            If Not objNode Is Nothing Then
                Return objNode.InnerText
            End If

            objNode = objRoot.SelectSingleNode(conXMLConn)
            If Not objNode Is Nothing Then
                Return objNode.InnerText
            End If
        End If

        Return ""
    End Function

    '创建初始化任务的数据库执行语句
    Public Function SQLCreateInitTask(ByVal strTaskKey As String, ByVal strTaskName As String, ByVal strCronKey As String, ByVal strCronNote As String) As String
        ' Builds the insert for a new SysTask row but does not run it. The four text arguments are
        ' quote-doubled and MakingDate is the current time in yyyy-MM-dd HH:mm:ss form. Every
        ' other column gets a fixed literal.
        Dim strSQL As String


        '----------------------------------------
        strSQL = "Insert Into SysTask ("
        strSQL = strSQL & "TaskName,"
        strSQL = strSQL & "MakingDate,"
        strSQL = strSQL & "ValidToDate,"
        strSQL = strSQL & "TaskNote,"
        strSQL = strSQL & "TaskType,"
        strSQL = strSQL & "TaskKey,"
        strSQL = strSQL & "CronKey,"
        strSQL = strSQL & "CronNote,"
        strSQL = strSQL & "ValidFlag,"
        strSQL = strSQL & "ResultType,"
        strSQL = strSQL & "LastRunDate,"
        strSQL = strSQL & "PlugInName"
        strSQL = strSQL & ") Values("
        strSQL = strSQL & "'" & Replace(strTaskName, "'", "''") & "',"
        strSQL = strSQL & "'" & Format(Now(), "yyyy-MM-dd HH:mm:ss") & "',"
        strSQL = strSQL & "'1900-01-01',"
        strSQL = strSQL & "'',"
        strSQL = strSQL & "0,"
        strSQL = strSQL & "'" & Replace(strTaskKey, "'", "''") & "',"
        strSQL = strSQL & "'" & Replace(strCronKey, "'", "''") & "',"
        strSQL = strSQL & "'" & Replace(strCronNote, "'", "''") & "',"
        strSQL = strSQL & "1,"
        strSQL = strSQL & "'1',"
        strSQL = strSQL & "'1900-01-01',"
        strSQL = strSQL & "'')"

        Return strSQL
    End Function

End Module
