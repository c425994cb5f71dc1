' Stand-in for the DevExpress WinForms controls that frmMain uses: thin subclasses of WinForms
' controls with the members the Designer and frmMain set and read, and nothing else.

Namespace Global.DevExpress.XtraBars

    Public Enum BarItemLinkAlignment
        Left
        Right
    End Enum

    Public Enum BarItemVisibility
        Always
    End Enum

    ''' <summary>An item of the ribbon or its status bar; in the status bar it shows as a label.</summary>
    Public Class BarItem

        Friend ReadOnly Label As New ToolStripStatusLabel()

        Public Property Id As Integer

        Public Property Caption As String
            Get
                Return Label.Text
            End Get
            Set(value As String)
                Label.Text = value
                Dim bar As ToolStrip = Label.Owner
                If bar IsNot Nothing AndAlso bar.IsHandleCreated Then bar.Refresh()
            End Set
        End Property

        Public Property AccessibleName As String
            Get
                Return Label.AccessibleName
            End Get
            Set(value As String)
                Label.AccessibleName = value
            End Set
        End Property

        Public Property AccessibleDescription As String
            Get
                Return Label.AccessibleDescription
            End Get
            Set(value As String)
                Label.AccessibleDescription = value
            End Set
        End Property

    End Class

    Public Class BarStaticItem
        Inherits BarItem

        Public Property Alignment As BarItemLinkAlignment

    End Class

End Namespace

Namespace Global.DevExpress.XtraBars.Ribbon

    Public Class RibbonForm
        Inherits Form

        Public Property Ribbon As RibbonControl
        Public Property StatusBar As RibbonStatusBar
        Public ReadOnly Property IconOptions As FormIconOptions

        Public Sub New()
            IconOptions = New FormIconOptions(Me)
        End Sub

        Public Class FormIconOptions

            Private ReadOnly _Form As Form

            Friend Sub New(form As Form)
                _Form = form
            End Sub

            Public Property Icon As Icon
                Get
                    Return _Form.Icon
                End Get
                Set(value As Icon)
                    If value IsNot Nothing Then _Form.Icon = value
                End Set
            End Property

        End Class

    End Class

    ''' <summary>
    ''' The ribbon: a strip at the top of the form holding a tab control; clsRibbon adds the pages,
    ''' groups and buttons.
    ''' </summary>
    Public Class RibbonControl
        Inherits Panel
        Implements System.ComponentModel.ISupportInitialize

        Friend ReadOnly Tabs As New TabControl()

        Public ReadOnly Property Items As New List(Of BarItem)
        Public ReadOnly Property ExpandCollapseItem As New BarItem()
        Public Property MaxItemId As Integer
        Public Property StatusBar As RibbonStatusBar

        Public Sub New()
            Dock = DockStyle.Top
            Tabs.Dock = DockStyle.Fill
            Controls.Add(Tabs)
        End Sub

        ''' <summary>
        ''' BeginInit and EndInit do nothing in this stub, so each property the Designer sets
        ''' between them takes effect at once. DevExpress controls hold back layout updates until
        ''' EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

    End Class

    ''' <summary>A ribbon tab; its groups stand side by side, left to right.</summary>
    Public Class RibbonPage
        Inherits TabPage

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            Dim x As Integer = 0
            For Each group In Controls.OfType(Of RibbonPageGroup)()
                group.SetBounds(x, 0, group.GroupWidth(), ClientSize.Height)
                x = group.Right
            Next
        End Sub

    End Class

    ''' <summary>
    ''' A group of buttons with its caption below them. Big buttons take the full height; small
    ''' buttons stack two to a column. A group start draws a thin line before its button.
    ''' </summary>
    Public Class RibbonPageGroup
        Inherits Panel

        Private Class Entry
            Public Button As Button
            Public Big As Boolean
            Public Line As Label
            Public Bounds As Rectangle
        End Class

        Private ReadOnly _Caption As New Label With {.Dock = DockStyle.Bottom, .Height = 16, .TextAlign = ContentAlignment.MiddleCenter, .ForeColor = SystemColors.GrayText}
        Private ReadOnly _Entries As New List(Of Entry)

        Public Sub New()
            Controls.Add(_Caption)
            ResizeRedraw = True
        End Sub

        Public Overrides Property Text As String
            Get
                Return _Caption.Text
            End Get
            Set(value As String)
                _Caption.Text = value
            End Set
        End Property

        Friend Sub AddButton(button As Button, big As Boolean, beginGroup As Boolean)
            Dim entry As New Entry With {.Button = button, .Big = big}
            If beginGroup Then
                entry.Line = New Label With {.BackColor = SystemColors.ControlDark}
                Controls.Add(entry.Line)
            End If
            _Entries.Add(entry)
            Controls.Add(button)
            If Parent IsNot Nothing Then Parent.PerformLayout()
            PerformLayout()
        End Sub

        ''' <summary>Sets each entry's Bounds for the current height and returns the group's width.</summary>
        Private Function Arrange() As Integer
            Dim height As Integer = Math.Max(20, ClientSize.Height - _Caption.Height - 4)
            Dim x As Integer = 3
            Dim upper As Entry = Nothing

            For Each entry In _Entries
                Dim width As Integer = TextRenderer.MeasureText(entry.Button.Text, entry.Button.Font).Width + 8
                If entry.Line IsNot Nothing Then
                    entry.Line.Bounds = New Rectangle(x + 2, 2, 1, height)
                    x += 6
                    upper = Nothing
                End If
                If entry.Big Then
                    entry.Bounds = New Rectangle(x, 2, width, height)
                    upper = Nothing
                ElseIf upper IsNot Nothing Then
                    width = Math.Max(width, upper.Bounds.Width)
                    upper.Bounds = New Rectangle(upper.Bounds.X, 2, width, height \ 2)
                    entry.Bounds = New Rectangle(upper.Bounds.X, 2 + height \ 2, width, height - height \ 2)
                    upper = Nothing
                Else
                    entry.Bounds = New Rectangle(x, 2, width, height \ 2)
                    upper = entry
                End If
                x = entry.Bounds.Right + 2
            Next
            Return x + 5
        End Function

        Friend Function GroupWidth() As Integer
            Return Arrange()
        End Function

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            Arrange()
            For Each entry In _Entries
                entry.Button.Bounds = entry.Bounds
            Next
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawLine(SystemPens.ControlDark, Width - 1, 2, Width - 1, Height - 3)
        End Sub

    End Class

    ''' <summary>The status bar: shows the BarStaticItems linked to it, left-aligned ones first.</summary>
    Public Class RibbonStatusBar
        Inherits StatusStrip

        Public Property Ribbon As RibbonControl
        Public ReadOnly Property ItemLinks As BarItemLinks

        Public Sub New()
            ItemLinks = New BarItemLinks(Me)
        End Sub

        Public Class BarItemLinks

            Private ReadOnly _Bar As RibbonStatusBar

            Friend Sub New(bar As RibbonStatusBar)
                _Bar = bar
            End Sub

            Public Sub Add(item As BarItem)
                Dim staticItem = TryCast(item, BarStaticItem)
                ' Links are shown in the order Add is called, and only the Spring setting pushes
                ' later labels right. A Right item added before a Left one therefore shows at the
                ' left end in this stub, whereas a DevExpress status bar keeps right-aligned links
                ' at the right end whatever the order.
                If staticItem IsNot Nothing AndAlso staticItem.Alignment = BarItemLinkAlignment.Left Then
                    item.Label.Spring = True
                    item.Label.TextAlign = ContentAlignment.MiddleLeft
                Else
                    item.Label.BorderSides = ToolStripStatusLabelBorderSides.Left
                End If
                _Bar.Items.Add(item.Label)
            End Sub

        End Class

    End Class

End Namespace

Namespace Global.DevExpress.LookAndFeel

    Public Class UserLookAndFeel

        Public Shared ReadOnly Property [Default] As New UserLookAndFeel()

        ''' <summary>Skins do not exist on plain WinForms; this changes nothing.</summary>
        Public Sub SetSkinStyle(skinName As String)
        End Sub

    End Class

End Namespace

Namespace Global.DevExpress.Utils

    Public Enum HorzAlignment
        Far
    End Enum

    Public Enum Trimming
        EllipsisCharacter
    End Enum

    Public Enum DefaultBoolean
        [False]
    End Enum

    Public Enum GroupStyle
        Light
    End Enum

End Namespace

Namespace Global.DevExpress.Utils.Taskbar.Core

    Public Enum TaskbarButtonProgressMode
        NoProgress
        Normal
        Paused
    End Enum

End Namespace

Namespace Global.DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        NoBorder
    End Enum

    Public Enum ButtonPredefines
        Combo
    End Enum

    Public Enum TextEditStyles
        Standard
        DisableTextEditor
    End Enum

    Public Class EditorButton

        Public Property Kind As ButtonPredefines

        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

    End Class

End Namespace

Namespace Global.DevExpress.XtraEditors

    Public Enum LabelAutoSizeMode
        Vertical
    End Enum

    ''' <summary>Settings object behind the editors' Properties; the Designer brackets it with BeginInit/EndInit.</summary>
    Public Class EditProperties
        Implements System.ComponentModel.ISupportInitialize

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

    End Class

    ''' <summary>A drop-down list; Properties.Items is the list's own item collection.</summary>
    Public Class ComboBoxEdit
        Inherits ComboBox

        Public ReadOnly Property Properties As ComboBoxProperties
        ''' <summary>
        ''' MenuManager and StyleController are only stored here. In DevExpress a StyleController
        ''' gives the editor its appearance settings; in this stub setting it changes nothing on
        ''' screen.
        ''' </summary>
        Public Property MenuManager As Object
        Public Property StyleController As Object

        Public Sub New()
            ' This stub starts every ComboBoxEdit with typing disabled (TextEditStyle reads
            ' DisableTextEditor until it is set to Standard). A DevExpress ComboBoxEdit starts
            ' with TextEditStyle Standard, where the user can type into the box.
            DropDownStyle = ComboBoxStyle.DropDownList
            Properties = New ComboBoxProperties(Me)
        End Sub

        Public Class ComboBoxProperties
            Inherits EditProperties

            Private ReadOnly _Combo As ComboBoxEdit

            ''' <summary>
            ''' The buttons in this list are kept but never read or drawn. A DevExpress editor shows
            ''' the buttons in Properties.Buttons; here the combo arrow comes only from the WinForms
            ''' ComboBox itself.
            ''' </summary>
            Public ReadOnly Property Buttons As New List(Of Global.DevExpress.XtraEditors.Controls.EditorButton)

            Friend Sub New(combo As ComboBoxEdit)
                _Combo = combo
            End Sub

            Public ReadOnly Property Items As ComboBox.ObjectCollection
                Get
                    Return _Combo.Items
                End Get
            End Property

            Public Property Sorted As Boolean
                Get
                    Return _Combo.Sorted
                End Get
                Set(value As Boolean)
                    _Combo.Sorted = value
                End Set
            End Property

            Public Property TextEditStyle As Global.DevExpress.XtraEditors.Controls.TextEditStyles
                Get
                    Return If(_Combo.DropDownStyle = ComboBoxStyle.DropDownList, Global.DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor, Global.DevExpress.XtraEditors.Controls.TextEditStyles.Standard)
                End Get
                Set(value As Global.DevExpress.XtraEditors.Controls.TextEditStyles)
                    _Combo.DropDownStyle = If(value = Global.DevExpress.XtraEditors.Controls.TextEditStyles.Standard, ComboBoxStyle.DropDown, ComboBoxStyle.DropDownList)
                End Set
            End Property

        End Class

    End Class

    Public Class LabelControl
        Inherits Label

        Public ReadOnly Property Appearance As LabelAppearance
        Public Property StyleController As Object
        ''' <summary>
        ''' Shadows the WinForms member, and the value is only stored. In DevExpress, Vertical makes
        ''' the label wrap its text and grow in height to fit; this stub keeps the label's size as
        ''' the Designer set it.
        ''' </summary>
        Public Shadows Property AutoSizeMode As LabelAutoSizeMode

        Public Sub New()
            Appearance = New LabelAppearance(Me)
        End Sub

        Public Class LabelAppearance

            Public ReadOnly Property Options As New AppearanceOptions()
            Public ReadOnly Property TextOptions As TextOptionsData

            Friend Sub New(label As Label)
                TextOptions = New TextOptionsData(label)
            End Sub

        End Class

        Public Class AppearanceOptions
            ''' <summary>
            ''' UseTextOptions is stored but never checked. HAlignment and Trimming below change the
            ''' label as soon as they are set. DevExpress applies TextOptions only while
            ''' Options.UseTextOptions is True.
            ''' </summary>
            Public Property UseTextOptions As Boolean
        End Class

        Public Class TextOptionsData

            Private ReadOnly _Label As Label
            Private _HAlignment As Global.DevExpress.Utils.HorzAlignment
            Private _Trimming As Global.DevExpress.Utils.Trimming

            Friend Sub New(label As Label)
                _Label = label
            End Sub

            ''' <summary>
            ''' Only Far gives a right alignment; every other value falls back to MiddleLeft.
            ''' </summary>
            Public Property HAlignment As Global.DevExpress.Utils.HorzAlignment
                Get
                    Return _HAlignment
                End Get
                Set(value As Global.DevExpress.Utils.HorzAlignment)
                    _HAlignment = value
                    Select Case value
                        Case Global.DevExpress.Utils.HorzAlignment.Far : _Label.TextAlign = ContentAlignment.MiddleRight
                        Case Else : _Label.TextAlign = ContentAlignment.MiddleLeft
                    End Select
                End Set
            End Property

            Public Property Trimming As Global.DevExpress.Utils.Trimming
                Get
                    Return _Trimming
                End Get
                Set(value As Global.DevExpress.Utils.Trimming)
                    _Trimming = value
                    _Label.AutoEllipsis = (value = Global.DevExpress.Utils.Trimming.EllipsisCharacter)
                End Set
            End Property

        End Class

    End Class

    ''' <summary>
    ''' A progress bar whose Position is clamped into Minimum..Maximum. Maximum may lie below
    ''' Minimum (Position then stays at Minimum); the bar shows Position - Minimum.
    ''' </summary>
    Public Class ProgressBarControl
        Inherits ProgressBar

        Private _Position As Integer

        Public ReadOnly Property Properties As ProgressBarProperties
        Public Property MenuManager As Object
        Public Property StyleController As Object

        Public Sub New()
            Properties = New ProgressBarProperties(Me)
        End Sub

        Public Property Position As Integer
            Get
                Return _Position
            End Get
            Set(value As Integer)
                _Position = Math.Max(Properties.Minimum, Math.Min(Properties.Maximum, value))
                Dim span As Integer = Math.Max(0, Properties.Maximum - Properties.Minimum)
                Me.Value = 0
                Maximum = Math.Max(1, span)
                Me.Value = Math.Min(span, _Position - Properties.Minimum)
            End Set
        End Property

        Public Class ProgressBarProperties
            Inherits EditProperties

            Private ReadOnly _Bar As ProgressBarControl
            Private _Minimum As Integer = 0
            Private _Maximum As Integer = 100

            Friend Sub New(bar As ProgressBarControl)
                _Bar = bar
            End Sub

            Public Property Minimum As Integer
                Get
                    Return _Minimum
                End Get
                Set(value As Integer)
                    _Minimum = value
                    _Bar.Position = _Bar.Position
                End Set
            End Property

            Public Property Maximum As Integer
                Get
                    Return _Maximum
                End Get
                Set(value As Integer)
                    _Maximum = value
                    _Bar.Position = _Bar.Position
                End Set
            End Property

        End Class

    End Class

    Public Class CheckEdit
        Inherits CheckBox

        Public ReadOnly Property Properties As CheckEditProperties
        Public Property MenuManager As Object
        Public Property StyleController As Object

        Public Sub New()
            Properties = New CheckEditProperties(Me)
        End Sub

        Public Class CheckEditProperties
            Inherits EditProperties

            Private ReadOnly _Check As CheckEdit

            Friend Sub New(check As CheckEdit)
                _Check = check
            End Sub

            Public Property Caption As String
                Get
                    Return _Check.Text
                End Get
                Set(value As String)
                    _Check.Text = value
                End Set
            End Property

        End Class

    End Class

End Namespace

Namespace Global.DevExpress.XtraLayout

    Public Enum SizeConstraintsType
        Custom
    End Enum

    Public Class BaseLayoutItem
        Implements System.ComponentModel.ISupportInitialize

        Public Property Name As String
        Public Property Location As Point
        Public Property Size As Size
        Private _Text As String = ""

        Public Overridable Property Text As String
            Get
                Return _Text
            End Get
            Set(value As String)
                _Text = value
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

    End Class

    ''' <summary>The root group; its Text is drawn as the heading of the layout.</summary>
    Public Class LayoutControlGroup
        Inherits BaseLayoutItem

        Public ReadOnly Property Items As New List(Of BaseLayoutItem)
        Public Property EnableIndentsWithoutBorders As Global.DevExpress.Utils.DefaultBoolean
        Public Property GroupStyle As Global.DevExpress.Utils.GroupStyle

    End Class

    ''' <summary>Places its Control, with a caption label to its left unless TextVisible is False.</summary>
    Public Class LayoutControlItem
        Inherits BaseLayoutItem

        Friend ReadOnly CaptionLabel As New Label With {.TextAlign = ContentAlignment.MiddleLeft}
        Private _Enabled As Boolean = True

        Public Property Control As Control
        Public Property TextVisible As Boolean = True
        ''' <summary>
        ''' MaxSize, MinSize and SizeConstraintsType are stored but never used by LayoutControl,
        ''' which sizes each control only from Location and Size. In DevExpress, with
        ''' SizeConstraintsType Custom, the item is kept between MinSize and MaxSize.
        ''' </summary>
        Public Property MaxSize As Size
        Public Property MinSize As Size
        Public Property SizeConstraintsType As SizeConstraintsType

        Public Overrides Property Text As String
            Get
                Return CaptionLabel.Text
            End Get
            Set(value As String)
                CaptionLabel.Text = value
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _Enabled
            End Get
            Set(value As Boolean)
                _Enabled = value
                CaptionLabel.Enabled = value
                If Control IsNot Nothing Then Control.Enabled = value
            End Set
        End Property

        Friend ReadOnly Property ShowsCaption As Boolean
            Get
                Return TextVisible AndAlso Text <> ""
            End Get
        End Property

    End Class

    Public Class EmptySpaceItem
        Inherits BaseLayoutItem

        Public Property AllowHotTrack As Boolean
        Public Property TextSize As Size

    End Class

    ''' <summary>
    ''' A panel that places each LayoutControlItem's control at the item's Location and Size (from
    ''' the Designer), below the heading Root.Text. Items that reach the right edge of Root grow
    ''' with the panel. Captions share one column width.
    ''' </summary>
    Public Class LayoutControl
        Inherits Panel
        Implements System.ComponentModel.ISupportInitialize

        Private Const cLeft As Integer = 9
        Private Const cTop As Integer = 31
        Private Const cPad As Integer = 2

        ' The Designer's item coordinates are in the form's design font; the form's scaling to the
        ' actual font is applied to them here.
        Private _Scale As New SizeF(1, 1)

        ' Width of the caption column in design units, taken from where the Designer put the controls.
        Private _CaptionWidth As Integer = 0

        Public Property Root As LayoutControlGroup

        Protected Overrides Sub ScaleControl(factor As SizeF, specified As BoundsSpecified)
            MyBase.ScaleControl(factor, specified)
            _Scale = New SizeF(_Scale.Width * factor.Width, _Scale.Height * factor.Height)
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            If Root Is Nothing Then Return
            ' Only LayoutControlItems held directly in Root.Items get captions or positions.
            ' EmptySpaceItems and items inside nested groups are skipped by this stub, while
            ' DevExpress lays out the whole tree of items and groups.
            For Each item In Root.Items.OfType(Of LayoutControlItem)()
                If item.ShowsCaption Then
                    Controls.Add(item.CaptionLabel)
                    If item.Control IsNot Nothing Then _CaptionWidth = Math.Max(_CaptionWidth, item.Control.Left - cLeft - cPad - item.Location.X)
                End If
            Next
            PerformLayout()
        End Sub

        Protected Overrides Sub OnLayout(levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            If Root Is Nothing Then Return

            Dim captionWidth As Integer = CInt(_CaptionWidth * _Scale.Width)
            For Each item In Root.Items.OfType(Of LayoutControlItem)()
                If item.ShowsCaption Then
                    captionWidth = Math.Max(captionWidth, TextRenderer.MeasureText(item.Text, item.CaptionLabel.Font).Width + 4)
                End If
            Next

            Dim rootWidth As Integer = Root.Size.Width - 2 * cLeft
            Dim availWidth As Integer = ClientSize.Width - 2 * cLeft

            For Each item In Root.Items.OfType(Of LayoutControlItem)()
                If item.Control Is Nothing Then Continue For
                Dim x As Integer = CInt(item.Location.X * _Scale.Width)
                Dim y As Integer = CInt(item.Location.Y * _Scale.Height)
                Dim width As Integer = CInt(item.Size.Width * _Scale.Width)
                Dim height As Integer = CInt(item.Size.Height * _Scale.Height)
                If item.Location.X + item.Size.Width >= rootWidth Then width = Math.Max(10, availWidth - x)
                Dim r As New Rectangle(cLeft + x + cPad, CInt(cTop * _Scale.Height) + y + cPad, width - 2 * cPad, height - 2 * cPad)
                If item.ShowsCaption Then
                    item.CaptionLabel.Bounds = New Rectangle(r.X, r.Y, captionWidth, r.Height)
                    r.X += captionWidth
                    r.Width -= captionWidth
                End If
                item.Control.Bounds = r
            Next
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Root Is Nothing OrElse Root.Text = "" Then Return
            Using f As New Font(Font, FontStyle.Bold)
                TextRenderer.DrawText(e.Graphics, Root.Text, f, New Point(cLeft, 8), ForeColor)
            End Using
            Dim lineY As Integer = CInt(cTop * _Scale.Height) - 5
            e.Graphics.DrawLine(SystemPens.ControlDark, cLeft, lineY, ClientSize.Width - cLeft, lineY)
        End Sub

    End Class

End Namespace
