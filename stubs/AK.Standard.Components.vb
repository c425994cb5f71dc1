' Stand-in for the maker's library AK.Standard.Components (NORNERIO.Standard.Components), which is
' not available: the database helper clsAccess and the global helper functions that the program
' calls, written from their callers.
Imports System.Data.OleDb
Imports AK.Standard.BaseClasses.Enums

Namespace Global.AK.Standard.Components

    ''' <summary>
    ''' Access-style helper on the OleDb stand-in: connect, run SQL, domain aggregates and schema tests.
    ''' </summary>
    Public Class clsAccess

        Public Function ConnectDataBase_File(ByVal FileName As String, ByVal Password As String, ByVal Exclusive As Boolean, ByVal Open As Boolean) As Object
            Throw New NotImplementedException()
        End Function

        Public Function Execute(ByVal Cnn As OleDbConnection, ByVal SQL As String, Optional ByVal CommandTimeOut As Integer = 0, Optional ByVal Transaction As OleDbTransaction = Nothing, Optional ByVal RaiseErrors As Boolean = True) As Integer
            Throw New NotImplementedException()
        End Function

        Public Function GetDataSet(ByVal Cnn As OleDbConnection, ByVal SQL As String, Optional ByVal CommandTimeOut As Integer = 0, Optional ByVal WithSchema As Boolean = False, Optional ByVal Transaction As OleDbTransaction = Nothing, Optional ByVal RaiseErrors As Boolean = True, Optional ByVal MaxRecords As Integer = 0) As DataSet
            Throw New NotImplementedException()
        End Function

        Public Function DLookup(ByVal Cnn As OleDbConnection, ByVal Expr As String, ByVal Domain As String, ByVal Criteria As String, Optional ByVal CommandTimeOut As Integer = 0, Optional ByVal Transaction As OleDbTransaction = Nothing, Optional ByVal RaiseErrors As Boolean = True) As Object
            Throw New NotImplementedException()
        End Function

        Public Function DCount(ByVal Cnn As OleDbConnection, ByVal Expr As String, ByVal Domain As String, ByVal Criteria As String, Optional ByVal CommandTimeOut As Integer = 0, Optional ByVal Transaction As OleDbTransaction = Nothing, Optional ByVal RaiseErrors As Boolean = True) As Integer
            Throw New NotImplementedException()
        End Function

        Public Function DMax(ByVal Cnn As OleDbConnection, ByVal Expr As String, ByVal Domain As String, ByVal Criteria As String, Optional ByVal CommandTimeOut As Integer = 0, Optional ByVal Transaction As OleDbTransaction = Nothing, Optional ByVal RaiseErrors As Boolean = True) As Object
            Throw New NotImplementedException()
        End Function

        Public Function ExistField(ByVal Cnn As OleDbConnection, ByVal TableName As String, ByVal FieldName As String, ByVal Transaction As OleDbTransaction) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function ExistIndex(ByVal Cnn As OleDbConnection, ByVal TableName As String, ByVal FieldName As String, ByVal CommandTimeOut As Integer, ByVal Transaction As OleDbTransaction, ByVal RaiseErrors As Boolean) As String
            Throw New NotImplementedException()
        End Function

        Public Function ExistTable(ByVal Cnn As OleDbConnection, ByVal TableName As String, ByVal Transaction As OleDbTransaction, ByVal RaiseErrors As Boolean) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function DBMS(ByVal Cnn As OleDbConnection) As eDBMS
            Throw New NotImplementedException()
        End Function

    End Class

    ''' <summary>
    ''' The helper functions that the program calls unqualified or as clsGlobalFunctions.X.
    ''' </summary>
    Public Module clsGlobalFunctions

        ''' <summary>
        ''' Returns Fallback when Value is Nothing or DBNull, otherwise Value.
        ''' </summary>
        Public Function NZ(ByVal Value As Object, ByVal Fallback As Object) As Object
            If Value Is Nothing OrElse IsDBNull(Value) Then Return Fallback
            Return Value
        End Function

        ''' <summary>
        ''' True for Nothing, "" and the all-zero GUID, with or without braces.
        ''' </summary>
        Public Function GUID_Empty(ByVal sGUID As String) As Boolean
            Dim g As Guid
            If sGUID Is Nothing OrElse sGUID.Trim = "" Then Return True
            Return Guid.TryParse(sGUID.Trim, g) AndAlso g = Guid.Empty
        End Function

        ''' <summary>
        ''' The braced upper-case form {XXXXXXXX-XXXX-XXXX-XXXX-XXXXXXXXXXXX}; text that is no GUID
        ''' comes back trimmed.
        ''' </summary>
        Public Function FormatGUID_Std(ByVal sGUID As String) As String
            Dim g As Guid
            If sGUID Is Nothing Then Return ""
            If Not Guid.TryParse(sGUID.Trim, g) Then Return sGUID.Trim
            Return g.ToString("B").ToUpperInvariant()
        End Function

        ''' <summary>
        ''' OLEDB gives the braced form, Access the same form in single quotes.
        ''' </summary>
        Public Function FormatGUID(ByVal sGUID As String, ByVal DBMS As eDBMS) As String
            If DBMS = eDBMS.Access Then Return "'" & FormatGUID_Std(sGUID) & "'"
            Return FormatGUID_Std(sGUID)
        End Function

        Public Function FormatTausendertrennzeichen(ByVal Value As Integer) As String
            Return Value.ToString("#,##0")
        End Function

        Public Function StringListToString(ByVal List As IEnumerable(Of String), ByVal Prefix As String, ByVal Suffix As String, ByVal SkipEmpty As Boolean, ByVal Separator As String, ByVal NewLine As String) As String
            Throw New NotImplementedException()
        End Function

        Public Function GetDateFromString(ByVal sDate As String, ByRef Datum As Date, ByRef Tag As Integer, ByRef Monat As Integer, ByRef Jahr As Integer) As Boolean
            Throw New NotImplementedException()
        End Function

        Public Function FormatDate(ByVal sDate As String, ByVal Cnn As OleDbConnection) As String
            Throw New NotImplementedException()
        End Function

        Public Sub WriteLineToFile(ByVal FileName As String, ByVal Text As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub WriteLogLineToFile(ByVal FileName As String, ByVal Text As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub TryDelete(ByVal FileName As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub OpenDocument(ByVal FileName As String)
            Throw New NotImplementedException()
        End Sub

        Public Function ShowTaskDialog(ByVal Owner As IWin32Window, ByVal WindowTitle As String, ByVal MainInstruction As String, ByVal MainIcon As Microsoft.Samples.TaskDialogIcon, ByVal Content As String, ByVal Buttons As Microsoft.Samples.TaskDialogCommonButtons, ByVal ExpandedInfo As String, ByVal Width As Integer, ByVal Footer As String, ByVal FooterIcon As Microsoft.Samples.TaskDialogIcon) As DialogResult
            Return Global.AK.Standard.Controls.DevEx.frmMeldung.ZeigeTaskDialog(Owner, WindowTitle, MainInstruction, MainIcon, Content, Buttons, ExpandedInfo, Width, Footer, FooterIcon)
        End Function

    End Module

End Namespace
