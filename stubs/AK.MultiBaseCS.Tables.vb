' Stand-in for the table descriptors of the maker's library AK.MultiBaseCS.Tables
' (NORNERIO.MultiBaseCS.Tables), which is not available.
Namespace Global.AK.MultiBaseCS.Tables

    Public Class clsTables

        Public Enum eTables
            tblData = 1
            tblOrte = 2
        End Enum

    End Class

    Public Class clsTable

        Public Sub New(ByVal Table As clsTables.eTables)
            Me.Table = Table
        End Sub

        Public ReadOnly Property Table As clsTables.eTables
        Public Property TableName As String

    End Class

    Public Class clsField

        Public Sub New(ByVal TableName As String, ByVal FieldName As String, ByVal Caption As String, ByVal FieldType As System.Type)
            Me.TableName = TableName
            Me.FieldName = FieldName
            Me.Caption = Caption
            Me.FieldType = FieldType
        End Sub

        Public Property TableName As String
        Public Property FieldName As String
        Public Property Caption As String
        Public Property FieldType As System.Type
        ''' <summary>
        ''' -1 when not set; 0 means unbounded text.
        ''' </summary>
        Public Property FieldLength As Integer = -1
        Public Property AllowNull As Boolean
        Public Property ExcludeIndex As Boolean
        Public Property ExcludeIndexOnAccess As Boolean
        Public Property DefaultVisible As Boolean = True
        Public Property DefaultValue As String

    End Class

End Namespace
