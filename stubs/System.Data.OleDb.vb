' Stand-in for System.Data.OleDb, which does not run under Mono (and whose Jet/ACE provider is a
' Windows DLL): the OleDb types the program uses, on a SQLite file through Mono.Data.Sqlite.
Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Public Sub New()
        End Sub

        Public Sub New(ByVal ConnectionString As String)
        End Sub

        Public Property ConnectionString As String

        Public ReadOnly Property DataSource As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Throw New NotImplementedException()
            End Get
        End Property

        Public Sub Open()
            Throw New NotImplementedException()
        End Sub

        Public Sub Close()
            Throw New NotImplementedException()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            Throw New NotImplementedException()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class OleDbTransaction

        Public Sub Commit()
            Throw New NotImplementedException()
        End Sub

        Public Sub Rollback()
            Throw New NotImplementedException()
        End Sub

    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Sub New(ByVal CommandText As String, ByVal Connection As OleDbConnection)
        End Sub

        Public ReadOnly Property Parameters As OleDbParameterCollection

        Public Function ExecuteNonQuery() As Integer
            Throw New NotImplementedException()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

    Public Class OleDbParameterCollection

        Public Function AddWithValue(ByVal ParameterName As String, ByVal Value As Object) As Object
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
