' Stand-in for System.Data.OleDb, which does not run under Mono (and whose Jet/ACE provider is a
' Windows DLL): the OleDb types the program uses, on a SQLite file through Mono.Data.Sqlite.
' A ".mdb" is a SQLite file; a ".udl" is a text file that names one on its "Data Source=" line.
' The commands accept the Jet and SQL Server dialect that the program's SQL uses.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        ''' <summary>
        ''' The SQLite connection. Its transaction is the connection's: every command runs inside it.
        ''' </summary>
        Friend Sqlite As SqliteConnection

        ''' <summary>
        ''' The Jet functions that the criteria use; SQLite binds them to every connection opened later.
        ''' </summary>
        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(JetLen))
            SqliteFunction.RegisterFunction(GetType(JetYear))
            SqliteFunction.RegisterFunction(GetType(JetIsDate))
        End Sub

        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        Public Property ConnectionString As String

        ''' <summary>
        ''' The path of the SQLite file: the connection string's Data Source, or the one its .udl names.
        ''' </summary>
        Public ReadOnly Property DataSource As String
            Get
                Dim sFile As String = ReadDataSource(ConnectionString)
                If sFile.EndsWith(".udl", StringComparison.OrdinalIgnoreCase) Then sFile = ReadDataSource(File.ReadAllText(sFile))
                Return sFile
            End Get
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                If Sqlite Is Nothing Then Return ConnectionState.Closed
                Return Sqlite.State
            End Get
        End Property

        ''' <summary>
        ''' Fails, as Jet does, when the file is missing or no database.
        ''' </summary>
        Public Sub Open()
            Sqlite = New SqliteConnection("Data Source=" & DataSource & ";FailIfMissing=True")
            Sqlite.Open()
        End Sub

        ''' <summary>
        ''' An open transaction ends with the connection, rolled back.
        ''' </summary>
        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Close()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Sqlite.BeginTransaction())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub

        Private Shared Function ReadDataSource(ByVal Text As String) As String
            Return Regex.Match(Text, "Data Source\s*=\s*([^;\r\n]*)", RegexOptions.IgnoreCase).Groups(1).Value.Trim.Trim(""""c)
        End Function

    End Class

    Public Class OleDbTransaction

        Private ReadOnly _Sqlite As SqliteTransaction

        Friend Sub New(ByVal Sqlite As SqliteTransaction)
            _Sqlite = Sqlite
        End Sub

        Public Sub Commit()
            _Sqlite.Commit()
        End Sub

        Public Sub Rollback()
            _Sqlite.Rollback()
        End Sub

    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Private ReadOnly _CommandText As String
        Private ReadOnly _Connection As OleDbConnection

        Public Sub New(ByVal CommandText As String, ByVal Connection As OleDbConnection)
            _CommandText = CommandText
            _Connection = Connection
        End Sub

        Public ReadOnly Property Parameters As New OleDbParameterCollection

        ''' <summary>
        ''' The rows changed; 0 for a statement that changes none, such as DDL.
        ''' </summary>
        Public Function ExecuteNonQuery() As Integer
            Dim nBefore As Long = TotalChanges()
            Using cmd As SqliteCommand = ToSqlite()
                cmd.ExecuteNonQuery()
            End Using
            Return CInt(TotalChanges() - nBefore)
        End Function

        ''' <summary>
        ''' The first value of the first row; Nothing when there is no row.
        ''' </summary>
        Friend Function ExecuteScalar() As Object
            Using cmd As SqliteCommand = ToSqlite()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' Fills a DataSet as a data adapter does: a closed connection is opened for it and closed again.
        ''' </summary>
        Friend Function Fill() As DataSet
            Dim bOpened As Boolean = False
            If _Connection.State <> ConnectionState.Open Then
                _Connection.Open()
                bOpened = True
            End If
            Try
                Dim ds As New DataSet
                Using cmd As SqliteCommand = ToSqlite()
                    Using da As New SqliteDataAdapter(cmd)
                        da.Fill(ds)
                    End Using
                End Using
                Return ds
            Finally
                If bOpened Then _Connection.Close()
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Private Function TotalChanges() As Long
            Using cmd As New SqliteCommand("SELECT total_changes()", _Connection.Sqlite)
                Return CLng(cmd.ExecuteScalar())
            End Using
        End Function

        ''' <summary>
        ''' The SQLite command: the SQL in SQLite's dialect, the ? values in order.
        ''' </summary>
        Private Function ToSqlite() As SqliteCommand
            Dim cmd As New SqliteCommand(Translate(_CommandText), _Connection.Sqlite)
            For Each oValue As Object In Parameters.Values
                ' GUID columns hold the braced upper-case text.
                If TypeOf oValue Is Guid Then oValue = CType(oValue, Guid).ToString("B").ToUpperInvariant()
                cmd.Parameters.Add(New SqliteParameter With {.Value = oValue})
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' Jet and SQL Server dialect to SQLite: SELECT TOP n (LIMIT n), DELETE TOP (n) FROM (DELETE
        ''' FROM), SET table.column (SET column), + beside a string literal (||), a bare braced GUID
        ''' (that text as a literal).
        ''' </summary>
        Private Shared Function Translate(ByVal SQL As String) As String
            Dim sText As String = SQL.Trim
            Dim m As Match = Regex.Match(sText, "^SELECT\s+TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If m.Success Then sText = "SELECT " & sText.Substring(m.Length) & " LIMIT " & m.Groups(1).Value
            sText = Regex.Replace(sText, "^DELETE\s+TOP\s*\(\s*\d+\s*\)\s+FROM\s", "DELETE FROM ", RegexOptions.IgnoreCase)
            Dim sUpdateTable As String = Regex.Match(sText, "^UPDATE\s+(\w+)\s", RegexOptions.IgnoreCase).Groups(1).Value

            ' The even parts lie outside the string literals.
            Dim aParts() As String = sText.Split("'"c)
            For i As Integer = 0 To aParts.Length - 1 Step 2
                If i > 0 Then aParts(i) = Regex.Replace(aParts(i), "^\s*\+", " ||")
                If i < aParts.Length - 1 Then aParts(i) = Regex.Replace(aParts(i), "\+\s*$", "|| ")
                aParts(i) = Regex.Replace(aParts(i), "\{[0-9A-Fa-f]{8}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{4}-[0-9A-Fa-f]{12}\}", "'$0'")
                If sUpdateTable <> "" Then aParts(i) = Regex.Replace(aParts(i), "\b" & sUpdateTable & "\.", "", RegexOptions.IgnoreCase)
            Next
            Return String.Join("'", aParts)
        End Function

    End Class

    Public Class OleDbParameterCollection

        Friend ReadOnly Values As New List(Of Object)

        ''' <summary>
        ''' The values are bound by position, in the order of the ? markers; the name is not used.
        ''' </summary>
        Public Function AddWithValue(ByVal ParameterName As String, ByVal Value As Object) As Object
            Values.Add(Value)
            Return Value
        End Function

    End Class

    ''' <summary>
    ''' Jet's Len: the length of the value's text.
    ''' </summary>
    <SqliteFunction(Name:="LEN", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetLen
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Return args(0).ToString.Length
        End Function

    End Class

    ''' <summary>
    ''' Jet's Year: the year of a date; NULL for a value that is no date.
    ''' </summary>
    <SqliteFunction(Name:="YEAR", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetYear
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsDBNull(args(0)) OrElse Not IsDate(args(0)) Then Return DBNull.Value
            Return CDate(args(0)).Year
        End Function

    End Class

    ''' <summary>
    ''' Jet's IsDate: -1 for a date, 0 otherwise.
    ''' </summary>
    <SqliteFunction(Name:="ISDATE", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetIsDate
        Inherits SqliteFunction

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If IsDBNull(args(0)) OrElse Not IsDate(args(0)) Then Return 0
            Return -1
        End Function

    End Class

End Namespace
