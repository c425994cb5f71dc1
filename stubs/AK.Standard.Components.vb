' Stand-in for the maker's library AK.Standard.Components (NORNERIO.Standard.Components), which is
' not available: the database helper clsAccess and the global helper functions that the program
' calls, written from their callers.
Imports System.Data.OleDb
Imports System.IO
Imports AK.Standard.BaseClasses.Enums

Namespace Global.AK.Standard.Components

    ''' <summary>
    ''' Access-style helper on the OleDb stand-in: connect, run SQL, domain aggregates and schema tests.
    ''' </summary>
    Public Class clsAccess

        ''' <summary>
        ''' The open connection to the file (an .mdb, or a .udl naming one); Nothing when it cannot be opened.
        ''' </summary>
        Public Function ConnectDataBase_File(ByVal FileName As String, ByVal Password As String, ByVal Exclusive As Boolean, ByVal Open As Boolean) As Object
            Dim qCnn As New OleDbConnection("Data Source=" & FileName)
            Try
                qCnn.Open()
                Return qCnn
            Catch ex As Exception
                qCnn.Close()
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Runs the statement inside the connection's open transaction and gives the rows changed.
        ''' With RaiseErrors False a failing statement gives -1 instead of an exception.
        ''' </summary>
        Public Function Execute(ByVal Cnn As OleDbConnection, ByVal SQL As String, Optional ByVal CommandTimeOut As Integer = 0, Optional ByVal Transaction As OleDbTransaction = Nothing, Optional ByVal RaiseErrors As Boolean = True) As Integer
            Try
                Using cmd As New OleDbCommand(SQL, Cnn)
                    Return cmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception When Not RaiseErrors
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' The result of the query in Tables(0); a closed connection is opened for it and closed again.
        ''' </summary>
        Public Function GetDataSet(ByVal Cnn As OleDbConnection, ByVal SQL As String, Optional ByVal CommandTimeOut As Integer = 0, Optional ByVal WithSchema As Boolean = False, Optional ByVal Transaction As OleDbTransaction = Nothing, Optional ByVal RaiseErrors As Boolean = True, Optional ByVal MaxRecords As Integer = 0) As DataSet
            Using cmd As New OleDbCommand(SQL, Cnn)
                Return cmd.Fill()
            End Using
        End Function

        ''' <summary>
        ''' The first value of Expr in Domain where Criteria holds; Nothing when no row matches.
        ''' </summary>
        Public Function DLookup(ByVal Cnn As OleDbConnection, ByVal Expr As String, ByVal Domain As String, ByVal Criteria As String, Optional ByVal CommandTimeOut As Integer = 0, Optional ByVal Transaction As OleDbTransaction = Nothing, Optional ByVal RaiseErrors As Boolean = True) As Object
            Return Scalar(Cnn, "SELECT TOP 1 " & Expr, Domain, Criteria)
        End Function

        ''' <summary>
        ''' The number of rows (Expr "*") or of values of Expr in Domain where Criteria holds.
        ''' </summary>
        Public Function DCount(ByVal Cnn As OleDbConnection, ByVal Expr As String, ByVal Domain As String, ByVal Criteria As String, Optional ByVal CommandTimeOut As Integer = 0, Optional ByVal Transaction As OleDbTransaction = Nothing, Optional ByVal RaiseErrors As Boolean = True) As Integer
            Return CInt(Scalar(Cnn, "SELECT COUNT(" & Expr & ")", Domain, Criteria))
        End Function

        ''' <summary>
        ''' The highest value of Expr in Domain where Criteria holds; 0 when no row matches.
        ''' </summary>
        Public Function DMax(ByVal Cnn As OleDbConnection, ByVal Expr As String, ByVal Domain As String, ByVal Criteria As String, Optional ByVal CommandTimeOut As Integer = 0, Optional ByVal Transaction As OleDbTransaction = Nothing, Optional ByVal RaiseErrors As Boolean = True) As Object
            Return NZ(Scalar(Cnn, "SELECT MAX(" & Expr & ")", Domain, Criteria), 0)
        End Function

        Public Function ExistField(ByVal Cnn As OleDbConnection, ByVal TableName As String, ByVal FieldName As String, ByVal Transaction As OleDbTransaction) As Boolean
            Using cmd As New OleDbCommand("SELECT COUNT(*) FROM pragma_table_info(?) WHERE name = ? COLLATE NOCASE", Cnn)
                cmd.Parameters.AddWithValue("?", TableName)
                cmd.Parameters.AddWithValue("?", FieldName)
                Return CInt(cmd.ExecuteScalar()) > 0
            End Using
        End Function

        ''' <summary>
        ''' The name of an index that begins with the column, whatever its name; "" when there is none.
        ''' </summary>
        Public Function ExistIndex(ByVal Cnn As OleDbConnection, ByVal TableName As String, ByVal FieldName As String, ByVal CommandTimeOut As Integer, ByVal Transaction As OleDbTransaction, ByVal RaiseErrors As Boolean) As String
            Using cmd As New OleDbCommand("SELECT il.name FROM pragma_index_list(?) il, pragma_index_info(il.name) ii WHERE ii.seqno = 0 AND ii.name = ? COLLATE NOCASE", Cnn)
                cmd.Parameters.AddWithValue("?", TableName)
                cmd.Parameters.AddWithValue("?", FieldName)
                Return NZ(cmd.ExecuteScalar(), "").ToString
            End Using
        End Function

        Public Function ExistTable(ByVal Cnn As OleDbConnection, ByVal TableName As String, ByVal Transaction As OleDbTransaction, ByVal RaiseErrors As Boolean) As Boolean
            Using cmd As New OleDbCommand("SELECT COUNT(*) FROM sqlite_master WHERE type = 'table' AND name = ? COLLATE NOCASE", Cnn)
                cmd.Parameters.AddWithValue("?", TableName)
                Return CInt(cmd.ExecuteScalar()) > 0
            End Using
        End Function

        ''' <summary>
        ''' The files stand in for Access databases.
        ''' </summary>
        Public Function DBMS(ByVal Cnn As OleDbConnection) As eDBMS
            Return eDBMS.Access
        End Function

        Private Function Scalar(ByVal Cnn As OleDbConnection, ByVal SelectPart As String, ByVal Domain As String, ByVal Criteria As String) As Object
            Dim sSQL As String = SelectPart & " FROM " & Domain
            If Criteria <> "" Then sSQL &= " WHERE " & Criteria
            Using cmd As New OleDbCommand(sSQL, Cnn)
                Return cmd.ExecuteScalar()
            End Using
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

        ''' <summary>
        ''' The items between Prefix and Suffix, joined by Separator; SkipEmpty leaves out the empty
        ''' ones. NewLine is not used here. "" for no list.
        ''' </summary>
        Public Function StringListToString(ByVal List As IEnumerable(Of String), ByVal Prefix As String, ByVal Suffix As String, ByVal SkipEmpty As Boolean, ByVal Separator As String, ByVal NewLine As String) As String
            Dim aItems As New List(Of String)
            If List Is Nothing Then Return ""
            For Each sItem As String In List
                If SkipEmpty AndAlso NZ(sItem, "").ToString.Trim = "" Then Continue For
                aItems.Add(Prefix & sItem & Suffix)
            Next
            Return String.Join(Separator, aItems)
        End Function

        ''' <summary>
        ''' True when the text is a whole date; Datum, Tag, Monat and Jahr then hold it.
        ''' </summary>
        Public Function GetDateFromString(ByVal sDate As String, ByRef Datum As Date, ByRef Tag As Integer, ByRef Monat As Integer, ByRef Jahr As Integer) As Boolean
            If Not Date.TryParse(NZ(sDate, "").ToString.Trim, Datum) Then Return False
            Tag = Datum.Day
            Monat = Datum.Month
            Jahr = Datum.Year
            Return True
        End Function

        ''' <summary>
        ''' The date literal of the connection's SQL for a date text: the text that the SQLite files
        ''' hold, 'yyyy-MM-dd' for a date without a time, else 'yyyy-MM-dd HH:mm:ss'.
        ''' </summary>
        Public Function FormatDate(ByVal sDate As String, ByVal Cnn As OleDbConnection) As String
            Dim datDate As Date = CDate(sDate)
            Return "'" & datDate.ToString(If(datDate.TimeOfDay = TimeSpan.Zero, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), Globalization.CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>
        ''' Appends the text and a line break to the file, which is created when missing.
        ''' </summary>
        Public Sub WriteLineToFile(ByVal FileName As String, ByVal Text As String)
            File.AppendAllText(FileName, Text & vbCrLf)
        End Sub

        ''' <summary>
        ''' Appends the text as a log line, after the time.
        ''' </summary>
        Public Sub WriteLogLineToFile(ByVal FileName As String, ByVal Text As String)
            WriteLineToFile(FileName, Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & Text)
        End Sub

        ''' <summary>
        ''' Deletes the file if it is there; a file that cannot be deleted stays.
        ''' </summary>
        Public Sub TryDelete(ByVal FileName As String)
            Try
                If File.Exists(FileName) Then File.Delete(FileName)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Hands the file to the desktop's opener. On Linux that is xdg-open, given the path with "/"
        ''' for "\": MONO_IOMAP maps it for the program's own file calls only.
        ''' </summary>
        Public Sub OpenDocument(ByVal FileName As String)
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                Process.Start("xdg-open", """" & FileName.Replace("\", "/") & """")
            Else
                Process.Start(FileName)
            End If
        End Sub

        Public Function ShowTaskDialog(ByVal Owner As IWin32Window, ByVal WindowTitle As String, ByVal MainInstruction As String, ByVal MainIcon As Microsoft.Samples.TaskDialogIcon, ByVal Content As String, ByVal Buttons As Microsoft.Samples.TaskDialogCommonButtons, ByVal ExpandedInfo As String, ByVal Width As Integer, ByVal Footer As String, ByVal FooterIcon As Microsoft.Samples.TaskDialogIcon) As DialogResult
            Return Global.AK.Standard.Controls.DevEx.frmMeldung.ZeigeTaskDialog(Owner, WindowTitle, MainInstruction, MainIcon, Content, Buttons, ExpandedInfo, Width, Footer, FooterIcon)
        End Function

    End Module

End Namespace
