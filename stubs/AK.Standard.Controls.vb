' Stand-in for the maker's WinForms helpers that frmMain uses: the path field Eingabe, the ribbon
' builder clsRibbon, the message dialogs (clsTaskDialog and the dialog behind
' clsGlobalFunctions.ShowTaskDialog), the taskbar progress clsTaskleiste, and the names of the
' icons (no art).

Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon
Imports AK.Standard.RessourcenFiles

Namespace Global.AK.Standard.RessourcenFiles

    Public Enum eIcons16
        Datenbank16 = 1
        IDAnlegen16
        SQLFile16
        Datei16
        Benutzerdatenbanken16
        Datenbankkonstrukt16
        Kontrollieren16
        Import16
        Abbrechen16
    End Enum

    Public Enum eIcons32
        BlankPage32 = 1001
        Datenbank32
        IDAnlegen32
        SQLFile32
        Datei32
        Benutzerdatenbanken32
        Datenbankkonstrukt32
        Kontrollieren32
        Import32
        Abbrechen32
    End Enum

End Namespace

Namespace Global.AK.Standard.Controls.DevEx

    ''' <summary>A text field with a "…" button at its right; the button raises ButtonClick.</summary>
    Public Class Eingabe
        Inherits UserControl

        Public Enum eButtonImage
            Open
        End Enum

        Public Enum eType
            Dateiname
        End Enum

        Public Event ButtonClick(Sender As Object)

        Private ReadOnly _TextBox As New TextBox With {.Dock = DockStyle.Fill}
        Private WithEvents _Button As New Button With {.Text = "…", .Dock = DockStyle.Right, .Width = 26}
        Private ReadOnly _ToolTip As New ToolTip()
        Private _ButtonToolTip As String = ""

        Public Property ButtonImage As eButtonImage
        Public Property Type As eType
        Public Shadows Property BorderStyle As Global.DevExpress.XtraEditors.Controls.BorderStyles

        Public Sub New()
            Controls.Add(_TextBox)
            Controls.Add(_Button)
        End Sub

        Public Property Value As String
            Get
                Return _TextBox.Text
            End Get
            Set(value As String)
                _TextBox.Text = value
            End Set
        End Property

        Public Property IsButtonVisible As Boolean
            Get
                Return _Button.Visible
            End Get
            Set(value As Boolean)
                _Button.Visible = value
            End Set
        End Property

        Public Property IsReadOnly As Boolean
            Get
                Return _TextBox.ReadOnly
            End Get
            Set(value As Boolean)
                _TextBox.ReadOnly = value
            End Set
        End Property

        Public Property ButtonTabStop As Boolean
            Get
                Return _Button.TabStop
            End Get
            Set(value As Boolean)
                _Button.TabStop = value
            End Set
        End Property

        Public Property ButtonToolTip As String
            Get
                Return _ButtonToolTip
            End Get
            Set(value As String)
                _ButtonToolTip = value
                _ToolTip.SetToolTip(_Button, value)
            End Set
        End Property

        Private Sub _Button_Click(sender As Object, e As EventArgs) Handles _Button.Click
            RaiseEvent ButtonClick(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Builds tab, groups and buttons into a RibbonControl. Buttons are WinForms buttons showing
    ''' their caption; a click calls the handler with the button as sender.
    ''' </summary>
    Public Class clsRibbon

        Public Enum eStyles
            GeneralEffects
        End Enum

        Private ReadOnly _Ribbon As RibbonControl
        Private ReadOnly _Buttons As New Dictionary(Of Integer, Button)
        Private ReadOnly _ToolTip As New ToolTip()

        Public Sub New(ribbon As RibbonControl)
            _Ribbon = ribbon
        End Sub

        Public Function GetRibbonStyle(style As eStyles) As String
            Return style.ToString()
        End Function

        Public Function AddTab(caption As String, id As Integer, name As String, keyTip As String, accessibleDescription As String, accessibleName As String, role As AccessibleRole, visible As Boolean) As RibbonPage
            Dim page As New RibbonPage With {.Text = caption, .Name = name, .AccessibleDescription = accessibleDescription, .AccessibleName = accessibleName, .AccessibleRole = role}
            _Ribbon.Tabs.TabPages.Add(page)
            Return page
        End Function

        Public Function AddGroup(page As RibbonPage, caption As String, id As Integer, imageIndex As Integer, glyph As eIcons32, description As String, visible As Boolean) As RibbonPageGroup
            Dim group As New RibbonPageGroup With {.Text = caption, .AccessibleDescription = description}
            page.Controls.Add(group)
            Return group
        End Function

        Public Function AddBigButton(group As RibbonPageGroup, caption As String, id As Integer, imageIndex As Integer, smallGlyph As eIcons16, largeGlyph As Integer, toolTip As String, accessibleName As String, shortcut As Keys, keyTip As String, visibility As BarItemVisibility, enabled As Boolean, handler As EventHandler, Optional beginGroup As Boolean = False) As Button
            Return AddButton(group, True, caption, id, toolTip, accessibleName, enabled, handler, beginGroup)
        End Function

        Public Function AddSmallButton(group As RibbonPageGroup, caption As String, id As Integer, imageIndex As Integer, smallGlyph As eIcons16, largeGlyph As Integer, toolTip As String, accessibleName As String, shortcut As Keys, keyTip As String, visibility As BarItemVisibility, enabled As Boolean, handler As EventHandler, Optional beginGroup As Boolean = False) As Button
            Return AddButton(group, False, caption, id, toolTip, accessibleName, enabled, handler, beginGroup)
        End Function

        Private Function AddButton(group As RibbonPageGroup, big As Boolean, caption As String, id As Integer, toolTip As String, accessibleName As String, enabled As Boolean, handler As EventHandler, beginGroup As Boolean) As Button
            Dim button As New Button With {.Text = caption, .AccessibleName = accessibleName, .Enabled = enabled}
            _ToolTip.SetToolTip(button, toolTip)
            AddHandler button.Click, handler
            group.AddButton(button, big, beginGroup)
            _Buttons(id) = button
            Return button
        End Function

        ''' <summary>The id of the clicked button, or 0 for a sender that is none of them.</summary>
        Public Function GetMenuConstants(sender As Object, e As EventArgs) As Integer
            For Each pair In _Buttons
                If pair.Value Is sender Then Return pair.Key
            Next
            Return 0
        End Function

        ''' <summary>An id without a button reads False, and setting it changes nothing.</summary>
        Public Property ButtonIsEnabled(id As Integer) As Boolean
            Get
                Return _Buttons.ContainsKey(id) AndAlso _Buttons(id).Enabled
            End Get
            Set(value As Boolean)
                If _Buttons.ContainsKey(id) Then _Buttons(id).Enabled = value
            End Set
        End Property

    End Class

    Public Class clsTaskDialog

        ''' <summary>A modal message with heading and text; returns the button chosen.</summary>
        Public Shared Function ZeigeMeldung(owner As IWin32Window, mainInstruction As String, content As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon, defaultButton As MessageBoxDefaultButton) As DialogResult
            Dim results As DialogResult()
            Select Case buttons
                Case MessageBoxButtons.OKCancel : results = {DialogResult.OK, DialogResult.Cancel}
                Case MessageBoxButtons.YesNo : results = {DialogResult.Yes, DialogResult.No}
                Case MessageBoxButtons.YesNoCancel : results = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}
                Case MessageBoxButtons.RetryCancel : results = {DialogResult.Retry, DialogResult.Cancel}
                Case MessageBoxButtons.AbortRetryIgnore : results = {DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore}
                Case Else : results = {DialogResult.OK}
            End Select

            Dim image As Icon = Nothing
            Select Case icon
                Case MessageBoxIcon.Error : image = SystemIcons.Error
                Case MessageBoxIcon.Warning : image = SystemIcons.Warning
                Case MessageBoxIcon.Information : image = SystemIcons.Information
                Case MessageBoxIcon.Question : image = SystemIcons.Question
            End Select

            Dim index As Integer = 0
            If defaultButton = MessageBoxDefaultButton.Button2 Then index = 1
            If defaultButton = MessageBoxDefaultButton.Button3 Then index = 2

            Return frmMeldung.Zeige(owner, caption, mainInstruction, image, content, results, index, "", 0, "")
        End Function

    End Class

    ''' <summary>
    ''' Stands in for the Windows taskbar button's progress, which this desktop lacks: it only keeps
    ''' the last state and value.
    ''' </summary>
    Public Class clsTaskleiste

        Private Shared _Modus As Global.DevExpress.Utils.Taskbar.Core.TaskbarButtonProgressMode
        Private Shared _Wert As Integer
        Private Shared _Maximum As Integer

        Public Shared ReadOnly Property Modus As Global.DevExpress.Utils.Taskbar.Core.TaskbarButtonProgressMode
            Get
                Return _Modus
            End Get
        End Property

        Public Shared ReadOnly Property Wert As Integer
            Get
                Return _Wert
            End Get
        End Property

        Public Shared ReadOnly Property Maximum As Integer
            Get
                Return _Maximum
            End Get
        End Property

        Public Shared Sub Zustand(form As Form, mode As Global.DevExpress.Utils.Taskbar.Core.TaskbarButtonProgressMode)
            _Modus = mode
        End Sub

        Public Shared Sub Fortschritt(form As Form, value As Integer, max As Integer)
            _Wert = value
            _Maximum = max
        End Sub

    End Class

    ''' <summary>
    ''' The modal dialog behind clsTaskDialog.ZeigeMeldung and clsGlobalFunctions.ShowTaskDialog:
    ''' icon, heading, text, optional details that a button shows and hides, optional footer, and a
    ''' row of buttons.
    ''' </summary>
    Friend Class frmMeldung
        Inherits Form

        Private Const cRand As Integer = 12

        Private ReadOnly _Bild As New PictureBox With {.Size = New Size(32, 32), .SizeMode = PictureBoxSizeMode.StretchImage}
        Private ReadOnly _Ueberschrift As New Label With {.ForeColor = Color.Navy}
        Private ReadOnly _Text As New Label()
        Private ReadOnly _DetailsSchalter As New Button With {.Text = "Details einblenden", .AutoSize = True}
        Private ReadOnly _Details As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Visible = False}
        Private ReadOnly _Fusszeile As New Label With {.ForeColor = SystemColors.GrayText}
        Private ReadOnly _Schaltflaechen As New List(Of Button)
        Private ReadOnly _Breite As Integer

        ''' <summary>The task dialog: what clsGlobalFunctions.ShowTaskDialog calls.</summary>
        Friend Shared Function ZeigeTaskDialog(owner As IWin32Window, windowTitle As String, mainInstruction As String, mainIcon As Global.Microsoft.Samples.TaskDialogIcon, content As String, buttons As Global.Microsoft.Samples.TaskDialogCommonButtons, expandedInfo As String, width As Integer, footer As String, footerIcon As Global.Microsoft.Samples.TaskDialogIcon) As DialogResult
            Dim image As Icon = Nothing
            ' Only the Information and Error icons are mapped here, so any other TaskDialogIcon
            ' value, such as Warning, leaves the dialog without an icon, unlike a Windows task
            ' dialog, which shows every one of its main icons.
            Select Case mainIcon
                Case Global.Microsoft.Samples.TaskDialogIcon.Information : image = SystemIcons.Information
                Case Global.Microsoft.Samples.TaskDialogIcon.Error : image = SystemIcons.Error
            End Select
            ' The Close button closes the dialog as Cancel does.
            Return Zeige(owner, windowTitle, mainInstruction, image, content, {DialogResult.Cancel}, 0, expandedInfo, width, footer)
        End Function

        ''' <summary>
        ''' Shows the dialog and returns the result of the button pressed. Closing it by its title bar
        ''' gives Cancel when a Cancel button exists, else the result of the last button.
        ''' </summary>
        Friend Shared Function Zeige(owner As IWin32Window, title As String, heading As String, image As Icon, content As String, results As DialogResult(), defaultIndex As Integer, details As String, width As Integer, footer As String) As DialogResult
            Using dialog As New frmMeldung(title, heading, image, content, results, defaultIndex, details, width, footer)
                Dim result As DialogResult = If(owner Is Nothing, dialog.ShowDialog(), dialog.ShowDialog(owner))
                ' With YesNo or AbortRetryIgnore buttons, closing by the title bar still ends the
                ' dialog here and yields No or Ignore, unlike a Windows message box, which
                ' disables its Close box for those button sets so that a button must be chosen.
                If Not results.Contains(result) Then result = results(results.Length - 1)
                Return result
            End Using
        End Function

        Private Sub New(title As String, heading As String, image As Icon, content As String, results As DialogResult(), defaultIndex As Integer, details As String, width As Integer, footer As String)
            Text = title
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterScreen

            ' The width comes in dialog units, as a Windows task dialog takes it.
            _Breite = Math.Max(320, If(width > 0, width * 3 \ 2, 360))

            If image IsNot Nothing Then
                _Bild.Image = image.ToBitmap()
                Controls.Add(_Bild)
            End If

            _Ueberschrift.Font = New Font(Font.FontFamily, Font.Size + 3, FontStyle.Regular)
            _Ueberschrift.Text = If(heading, "")
            Controls.Add(_Ueberschrift)

            _Text.Text = If(content, "")
            Controls.Add(_Text)

            If Not String.IsNullOrEmpty(details) Then
                _Details.Text = details.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
                AddHandler _DetailsSchalter.Click, AddressOf DetailsUmschalten
                Controls.Add(_DetailsSchalter)
                Controls.Add(_Details)
            End If

            If Not String.IsNullOrEmpty(footer) Then
                _Fusszeile.Text = footer
                Controls.Add(_Fusszeile)
            End If

            For Each result In results
                Dim button As New Button With {.Text = Beschriftung(result), .DialogResult = result, .Size = New Size(90, 26)}
                If result = DialogResult.Cancel Then CancelButton = button
                _Schaltflaechen.Add(button)
                Controls.Add(button)
            Next
            Dim defaultButton As Button = _Schaltflaechen(Math.Min(defaultIndex, _Schaltflaechen.Count - 1))
            AcceptButton = defaultButton
            ActiveControl = defaultButton

            Anordnen()
        End Sub

        Private Shared Function Beschriftung(result As DialogResult) As String
            Select Case result
                Case DialogResult.Yes : Return "&Ja"
                Case DialogResult.No : Return "&Nein"
                Case DialogResult.Cancel : Return "Schließen"
                Case DialogResult.Retry : Return "&Wiederholen"
                Case DialogResult.Abort : Return "&Abbrechen"
                Case DialogResult.Ignore : Return "&Ignorieren"
                Case Else : Return "OK"
            End Select
        End Function

        Private Sub DetailsUmschalten(sender As Object, e As EventArgs)
            _Details.Visible = Not _Details.Visible
            _DetailsSchalter.Text = If(_Details.Visible, "Details ausblenden", "Details einblenden")
            Anordnen()
        End Sub

        Private Function Hoehe(label As Label, width As Integer) As Integer
            If label.Text = "" Then Return 0
            Return label.GetPreferredSize(New Size(width, 0)).Height
        End Function

        ''' <summary>Places the parts top to bottom and sizes the dialog to fit them.</summary>
        Private Sub Anordnen()
            Dim left As Integer = cRand + If(Controls.Contains(_Bild), _Bild.Width + 10, 0)
            Dim y As Integer = cRand
            _Bild.Location = New Point(cRand, cRand)

            _Ueberschrift.Bounds = New Rectangle(left, y, _Breite, Hoehe(_Ueberschrift, _Breite))
            y = _Ueberschrift.Bottom + 8
            _Text.Bounds = New Rectangle(left, y, _Breite, Hoehe(_Text, _Breite))
            y = Math.Max(_Text.Bottom, _Bild.Bottom) + cRand

            Dim totalWidth As Integer = left + _Breite + cRand

            If Controls.Contains(_DetailsSchalter) Then
                _DetailsSchalter.Location = New Point(left, y)
                y = _DetailsSchalter.Bottom + 6
                If _Details.Visible Then
                    _Details.Bounds = New Rectangle(cRand, y, totalWidth - 2 * cRand, 150)
                    y = _Details.Bottom + 6
                End If
                y += 4
            End If

            Dim x As Integer = totalWidth - cRand
            For i As Integer = _Schaltflaechen.Count - 1 To 0 Step -1
                x -= _Schaltflaechen(i).Width
                _Schaltflaechen(i).Location = New Point(x, y)
                x -= 6
            Next
            y += 26 + cRand

            If Controls.Contains(_Fusszeile) Then
                _Fusszeile.Bounds = New Rectangle(cRand, y, totalWidth - 2 * cRand, Hoehe(_Fusszeile, totalWidth - 2 * cRand))
                y = _Fusszeile.Bottom + cRand
            End If

            ClientSize = New Size(totalWidth, y)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Controls.Contains(_Fusszeile) Then
                e.Graphics.DrawLine(SystemPens.ControlDark, 0, _Fusszeile.Top - cRand \ 2, ClientSize.Width, _Fusszeile.Top - cRand \ 2)
            End If
        End Sub

    End Class

End Namespace
