' Stand-in for ADO's Recordset: holds all rows of a query, read at once as a static
' recordset, so that the caller may write to the tables while it walks them.
Imports System.Data

Namespace ADODB

    Public Class Recordset
        Private ReadOnly colNames As New List(Of String)
        Private ReadOnly colRows As New List(Of Object())
        Private iRow As Integer

        Friend Sub New(ByVal objReader As IDataReader)
            For i As Integer = 0 To objReader.FieldCount - 1
                colNames.Add(objReader.GetName(i))
            Next
            Do While objReader.Read()
                Dim objValues(objReader.FieldCount - 1) As Object
                objReader.GetValues(objValues)
                colRows.Add(objValues)
            Loop
        End Sub

        Public ReadOnly Property EOF() As Boolean
            Get
                Return iRow >= colRows.Count
            End Get
        End Property

        Public Sub MoveNext()
            iRow += 1
        End Sub

        '字段按序号或名称（不区分大小写）取得
        Public ReadOnly Property Fields(ByVal objIndex As Object) As Field
            Get
                If TypeOf objIndex Is String Then
                    objIndex = colNames.FindIndex(Function(strName) String.Equals(strName, objIndex, StringComparison.OrdinalIgnoreCase))
                End If
                Return New Field(colRows(iRow)(objIndex))
            End Get
        End Property
    End Class

    Public Class Field
        Public ReadOnly Property Value() As Object

        Friend Sub New(ByVal objValue As Object)
            Value = objValue
        End Sub
    End Class

End Namespace
