' Registers text code pages, routes unhandled Windows Forms thread exceptions to a handler, then
' runs the main form. The handler shows the message and stack trace in a critical box and exits.
Imports System.Threading

Module Start

    Sub Main()

        NORNERIO.Standard.BaseClasses.clsTextKodierung.CodepagesAnmelden()

        ' Attached before Application.Run so exceptions from the form's message loop reach the
        ' handler.
        AddHandler Application.ThreadException, AddressOf GeneralErrorHandler
        Application.Run(New frmMain)

    End Sub

    Private Sub GeneralErrorHandler(sender As Object, e As System.Threading.ThreadExceptionEventArgs)

        Dim strError As String = "Anwendungsfehler: " & vbNewLine _
                                 & e.Exception.Message.ToString & vbNewLine & vbNewLine _
                                 & "Source: " & e.Exception.StackTrace.ToString & vbNewLine & vbNewLine _
                                 & "Bitte kontaktieren Sie den Hersteller"

        MsgBox(strError, MsgBoxStyle.Critical, "Fehler...")
        Application.Exit()

    End Sub

End Module
