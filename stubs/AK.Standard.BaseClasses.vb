' Stand-in for the maker's library AK.Standard.BaseClasses (NORNERIO.Standard.BaseClasses), which
' is not available: the text encodings and the DBMS enum that the program uses.
Namespace Global.AK.Standard.BaseClasses

    Public Class clsTextKodierung

        ''' <summary>
        ''' .NET Framework and Mono carry the Windows code pages built in, so there is nothing to register.
        ''' </summary>
        Public Shared Sub CodepagesAnmelden()
        End Sub

        ''' <summary>
        ''' The "ANSI" code page of the SQL files: Windows-1252.
        ''' </summary>
        Public Shared ReadOnly Property Ansi As System.Text.Encoding
            Get
                Return System.Text.Encoding.GetEncoding(1252)
            End Get
        End Property

    End Class

End Namespace

Namespace Global.AK.Standard.BaseClasses.Enums

    Public Enum eDBMS
        Access = 1
        OLEDB = 2
    End Enum

End Namespace
