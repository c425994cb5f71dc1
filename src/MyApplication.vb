Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Title of the error dialog that frmMain.ShowErrorMessage shows.
        ''' </summary>
        Public ReadOnly Property Fehlertitel As String
            Get
                Return Info.Title & " - Fehler"
            End Get
        End Property

    End Class

End Namespace
