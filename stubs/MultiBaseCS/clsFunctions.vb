' Stand-in for the table functions of the maker's library AK.MultiBaseCS.BaseClasses, which is not
' available: creating tables, columns and indexes from the descriptors of AK.MultiBaseCS.Tables.
Imports System.Data.OleDb
Imports AK.MultiBaseCS.Tables
Imports AK.Standard.Components

Namespace Global.AK.MultiBaseCS.BaseClasses

    Public Class clsFunctions

        ''' <summary>
        ''' The descriptors need no preparing here.
        ''' </summary>
        Public Shared Sub TabellenzugriffSicherstellen()
        End Sub

        ''' <summary>
        ''' Creates the table with its key column; the other columns are added with CreateField.
        ''' </summary>
        Public Shared Function CreateTable(ByVal Table As clsTable, ByVal Cnn As OleDbConnection, ByVal Transaction As OleDbTransaction, ByVal CommandTimeOut As Integer, ByRef ErrorMsg As String) As Boolean
            Dim sKeyField As String = "ID_Daten"
            If Table.Table = clsTables.eTables.tblOrte Then sKeyField = "ID_Ort"
            Return Run(Cnn, "CREATE TABLE " & Table.TableName & " (" & sKeyField & " INT)", ErrorMsg)
        End Function

        Public Shared Function CreateField(ByVal Table As clsTable, ByVal Field As clsField, ByVal Cnn As OleDbConnection, ByVal Transaction As OleDbTransaction, ByVal CommandTimeOut As Integer, ByRef ErrorMsg As String) As Boolean
            Return Run(Cnn, "ALTER TABLE " & Table.TableName & " ADD COLUMN " & Field.FieldName & " " & ColumnType(Field), ErrorMsg)
        End Function

        ''' <summary>
        ''' A plain index on the column, named after table and column.
        ''' </summary>
        Public Shared Function CreateIndex(ByVal Table As clsTable, ByVal Field As clsField, ByVal Cnn As OleDbConnection, ByVal Transaction As OleDbTransaction, ByVal CommandTimeOut As Integer, ByRef ErrorMsg As String) As Boolean
            Return Run(Cnn, "CREATE INDEX IX_" & Table.TableName & "_" & Field.FieldName & " ON " & Table.TableName & " (" & Field.FieldName & ")", ErrorMsg)
        End Function

        ''' <summary>
        ''' Integer is a 32-bit integer (never an autonumber), String with FieldLength 0 unbounded
        ''' text, Guid the braced text, Boolean a bit; a DefaultValue is the column's default.
        ''' </summary>
        Private Shared Function ColumnType(ByVal Field As clsField) As String
            Dim sType As String
            Select Case Field.FieldType
                Case GetType(Integer) : sType = "INT"
                Case GetType(Boolean) : sType = "BIT"
                Case GetType(Date) : sType = "DATETIME"
                Case GetType(Guid) : sType = "VARCHAR(38)"
                Case Else
                    If Field.FieldLength = 0 Then
                        sType = "TEXT"
                    ElseIf Field.FieldLength > 0 Then
                        sType = "VARCHAR(" & Field.FieldLength & ")"
                    Else
                        sType = "VARCHAR(255)"
                    End If
            End Select
            If NZ(Field.DefaultValue, "") <> "" Then sType &= " DEFAULT " & Field.DefaultValue
            Return sType
        End Function

        ''' <summary>
        ''' False with the message when the statement fails.
        ''' </summary>
        Private Shared Function Run(ByVal Cnn As OleDbConnection, ByVal SQL As String, ByRef ErrorMsg As String) As Boolean
            Try
                Call New clsAccess().Execute(Cnn, SQL)
                Return True
            Catch ex As Exception
                ErrorMsg = ex.Message
                Return False
            End Try
        End Function

    End Class

End Namespace
