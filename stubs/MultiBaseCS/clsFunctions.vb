' Stand-in for the table functions of the maker's library AK.MultiBaseCS.BaseClasses, which is not
' available: creating tables, columns and indexes from the descriptors of AK.MultiBaseCS.Tables.
Imports System.Data.OleDb
Imports AK.MultiBaseCS.Tables

Namespace Global.AK.MultiBaseCS.BaseClasses

    Public Class clsFunctions

        Public Shared Sub TabellenzugriffSicherstellen()
        End Sub

        Public Shared Function CreateTable(ByVal Table As clsTable, ByVal Cnn As OleDbConnection, ByVal Transaction As OleDbTransaction, ByVal CommandTimeOut As Integer, ByRef ErrorMsg As String) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Shared Function CreateField(ByVal Table As clsTable, ByVal Field As clsField, ByVal Cnn As OleDbConnection, ByVal Transaction As OleDbTransaction, ByVal CommandTimeOut As Integer, ByRef ErrorMsg As String) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Shared Function CreateIndex(ByVal Table As clsTable, ByVal Field As clsField, ByVal Cnn As OleDbConnection, ByVal Transaction As OleDbTransaction, ByVal CommandTimeOut As Integer, ByRef ErrorMsg As String) As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
