<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.RibbonControl = New DevExpress.XtraBars.Ribbon.RibbonControl()
        Me.RibbonStatusBar = New DevExpress.XtraBars.Ribbon.RibbonStatusBar()
        Me.LayoutControl = New DevExpress.XtraLayout.LayoutControl()
        Me.txtQuelle = New AK.Standard.Controls.DevEx.Eingabe()
        Me.txtZiel = New AK.Standard.Controls.DevEx.Eingabe()
        Me.txtSQLFile = New AK.Standard.Controls.DevEx.Eingabe()
        Me.cboProzedur = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblProgress = New DevExpress.XtraEditors.LabelControl()
        Me.ProgressBar = New DevExpress.XtraEditors.ProgressBarControl()
        Me.chkUseTransaction = New DevExpress.XtraEditors.CheckEdit()
        Me.lblProgressInfo = New DevExpress.XtraEditors.LabelControl()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.itemQuelle = New DevExpress.XtraLayout.LayoutControlItem()
        Me.itemZiel = New DevExpress.XtraLayout.LayoutControlItem()
        Me.itemSQLFile = New DevExpress.XtraLayout.LayoutControlItem()
        Me.itemProzedur = New DevExpress.XtraLayout.LayoutControlItem()
        Me.itemProgressText = New DevExpress.XtraLayout.LayoutControlItem()
        Me.itemProgress = New DevExpress.XtraLayout.LayoutControlItem()
        Me.itemTransaktion = New DevExpress.XtraLayout.LayoutControlItem()
        Me.itemProgressInfo = New DevExpress.XtraLayout.LayoutControlItem()
        Me.spaceRest = New DevExpress.XtraLayout.EmptySpaceItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl.SuspendLayout()
        CType(Me.cboProzedur.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProgressBar.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkUseTransaction.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.itemQuelle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.itemZiel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.itemSQLFile, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.itemProzedur, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.itemProgressText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.itemProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.itemTransaktion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.itemProgressInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spaceRest, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.RibbonControl.ExpandCollapseItem})
        Me.RibbonControl.Location = New System.Drawing.Point(0, 0)
        Me.RibbonControl.MaxItemId = 1
        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.Size = New System.Drawing.Size(815, 158)
        Me.RibbonControl.StatusBar = Me.RibbonStatusBar
        '
        'RibbonStatusBar
        '
        Me.RibbonStatusBar.Location = New System.Drawing.Point(0, 482)
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl
        Me.RibbonStatusBar.Size = New System.Drawing.Size(815, 24)
        '
        'LayoutControl
        '
        Me.LayoutControl.Controls.Add(Me.txtQuelle)
        Me.LayoutControl.Controls.Add(Me.txtZiel)
        Me.LayoutControl.Controls.Add(Me.txtSQLFile)
        Me.LayoutControl.Controls.Add(Me.cboProzedur)
        Me.LayoutControl.Controls.Add(Me.lblProgress)
        Me.LayoutControl.Controls.Add(Me.ProgressBar)
        Me.LayoutControl.Controls.Add(Me.chkUseTransaction)
        Me.LayoutControl.Controls.Add(Me.lblProgressInfo)
        Me.LayoutControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl.Location = New System.Drawing.Point(0, 158)
        Me.LayoutControl.Name = "LayoutControl"
        Me.LayoutControl.Root = Me.Root
        Me.LayoutControl.Size = New System.Drawing.Size(815, 324)
        Me.LayoutControl.TabIndex = 1
        '
        'txtQuelle
        '
        Me.txtQuelle.AccessibleDescription = "Pfad der Quell-Datenbank; die Schaltfläche öffnet die Dateiauswahl."
        Me.txtQuelle.AccessibleName = "Quelle"
        Me.txtQuelle.AccessibleRole = System.Windows.Forms.AccessibleRole.Application
        Me.txtQuelle.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.txtQuelle.ButtonImage = AK.Standard.Controls.DevEx.Eingabe.eButtonImage.Open
        Me.txtQuelle.ButtonTabStop = False
        Me.txtQuelle.ButtonToolTip = "Quell-Datenbank auswählen"
        Me.txtQuelle.IsButtonVisible = True
        Me.txtQuelle.IsReadOnly = False
        Me.txtQuelle.Location = New System.Drawing.Point(78, 33)
        Me.txtQuelle.MinimumSize = New System.Drawing.Size(0, 21)
        Me.txtQuelle.Name = "txtQuelle"
        Me.txtQuelle.Size = New System.Drawing.Size(726, 21)
        Me.txtQuelle.TabIndex = 0
        Me.txtQuelle.Type = AK.Standard.Controls.DevEx.Eingabe.eType.Dateiname
        Me.txtQuelle.Value = ""
        '
        'txtZiel
        '
        Me.txtZiel.AccessibleDescription = "Verbindung zur Ziel-Datenbank; die Schaltfläche öffnet die Auswahl."
        Me.txtZiel.AccessibleName = "Ziel"
        Me.txtZiel.AccessibleRole = System.Windows.Forms.AccessibleRole.Application
        Me.txtZiel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.txtZiel.ButtonImage = AK.Standard.Controls.DevEx.Eingabe.eButtonImage.Open
        Me.txtZiel.ButtonTabStop = False
        Me.txtZiel.ButtonToolTip = "Ziel-Datenbank auswählen"
        Me.txtZiel.IsButtonVisible = True
        Me.txtZiel.IsReadOnly = False
        Me.txtZiel.Location = New System.Drawing.Point(78, 58)
        Me.txtZiel.MinimumSize = New System.Drawing.Size(0, 21)
        Me.txtZiel.Name = "txtZiel"
        Me.txtZiel.Size = New System.Drawing.Size(726, 21)
        Me.txtZiel.TabIndex = 1
        Me.txtZiel.Type = AK.Standard.Controls.DevEx.Eingabe.eType.Dateiname
        Me.txtZiel.Value = ""
        '
        'txtSQLFile
        '
        Me.txtSQLFile.AccessibleDescription = "SQL-Datei, die auf der Quell-Datenbank ausgeführt wird; die Schaltfläche öffnet" &
    " die Dateiauswahl."
        Me.txtSQLFile.AccessibleName = "SQL-Datei"
        Me.txtSQLFile.AccessibleRole = System.Windows.Forms.AccessibleRole.Application
        Me.txtSQLFile.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.txtSQLFile.ButtonImage = AK.Standard.Controls.DevEx.Eingabe.eButtonImage.Open
        Me.txtSQLFile.ButtonTabStop = False
        Me.txtSQLFile.ButtonToolTip = "SQL-Datei auswählen"
        Me.txtSQLFile.IsButtonVisible = True
        Me.txtSQLFile.IsReadOnly = False
        Me.txtSQLFile.Location = New System.Drawing.Point(78, 83)
        Me.txtSQLFile.MinimumSize = New System.Drawing.Size(0, 21)
        Me.txtSQLFile.Name = "txtSQLFile"
        Me.txtSQLFile.Size = New System.Drawing.Size(726, 21)
        Me.txtSQLFile.TabIndex = 2
        Me.txtSQLFile.Type = AK.Standard.Controls.DevEx.Eingabe.eType.Dateiname
        Me.txtSQLFile.Value = ""
        '
        'cboProzedur
        '
        Me.cboProzedur.AccessibleDescription = "Wählt die Datenbankherkunft und damit die Konvertierungsprozedur."
        Me.cboProzedur.AccessibleName = "Prozedur"
        Me.cboProzedur.Location = New System.Drawing.Point(78, 108)
        Me.cboProzedur.MenuManager = Me.RibbonControl
        Me.cboProzedur.Name = "cboProzedur"
        Me.cboProzedur.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboProzedur.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboProzedur.Size = New System.Drawing.Size(726, 20)
        Me.cboProzedur.StyleController = Me.LayoutControl
        Me.cboProzedur.TabIndex = 3
        '
        'lblProgress
        '
        Me.lblProgress.AccessibleDescription = "Fortschritt des laufenden Vorgangs in Prozent."
        Me.lblProgress.AccessibleName = "Fortschritt in Prozent"
        Me.lblProgress.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblProgress.Appearance.Options.UseTextOptions = True
        Me.lblProgress.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.lblProgress.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblProgress.Location = New System.Drawing.Point(11, 132)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(63, 18)
        Me.lblProgress.StyleController = Me.LayoutControl
        Me.lblProgress.TabIndex = 4
        Me.lblProgress.Text = "100 %"
        '
        'ProgressBar
        '
        Me.ProgressBar.AccessibleDescription = "Fortschritt des laufenden Vorgangs."
        Me.ProgressBar.AccessibleName = "Fortschritt"
        Me.ProgressBar.Location = New System.Drawing.Point(78, 132)
        Me.ProgressBar.MenuManager = Me.RibbonControl
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(726, 18)
        Me.ProgressBar.StyleController = Me.LayoutControl
        Me.ProgressBar.TabIndex = 5
        '
        'chkUseTransaction
        '
        Me.chkUseTransaction.AccessibleDescription = "Führt den Import in einer Transaktion aus, die bei einem Fehler vollständig zurü" &
    "ckgenommen wird."
        Me.chkUseTransaction.AccessibleName = "Import mit Transaktion durchführen"
        Me.chkUseTransaction.Location = New System.Drawing.Point(78, 154)
        Me.chkUseTransaction.MenuManager = Me.RibbonControl
        Me.chkUseTransaction.Name = "chkUseTransaction"
        Me.chkUseTransaction.Properties.Caption = "Import mit &Transaktion durchführen"
        Me.chkUseTransaction.Size = New System.Drawing.Size(726, 20)
        Me.chkUseTransaction.StyleController = Me.LayoutControl
        Me.chkUseTransaction.TabIndex = 6
        '
        'lblProgressInfo
        '
        Me.lblProgressInfo.AccessibleDescription = "Nennt den gerade laufenden Arbeitsgang."
        Me.lblProgressInfo.AccessibleName = "Arbeitsgang"
        Me.lblProgressInfo.AccessibleRole = System.Windows.Forms.AccessibleRole.StaticText
        Me.lblProgressInfo.Appearance.Options.UseTextOptions = True
        Me.lblProgressInfo.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.lblProgressInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        Me.lblProgressInfo.Location = New System.Drawing.Point(78, 178)
        Me.lblProgressInfo.Name = "lblProgressInfo"
        Me.lblProgressInfo.Size = New System.Drawing.Size(726, 18)
        Me.lblProgressInfo.StyleController = Me.LayoutControl
        Me.lblProgressInfo.TabIndex = 7
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[False]
        Me.Root.GroupStyle = DevExpress.Utils.GroupStyle.Light
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.itemQuelle, Me.itemZiel, Me.itemSQLFile, Me.itemProzedur, Me.itemProgressText, Me.itemProgress, Me.itemTransaktion, Me.itemProgressInfo, Me.spaceRest})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(815, 324)
        Me.Root.Text = "Einstellungen"
        '
        'itemQuelle
        '
        Me.itemQuelle.Control = Me.txtQuelle
        Me.itemQuelle.Location = New System.Drawing.Point(0, 0)
        Me.itemQuelle.Name = "itemQuelle"
        Me.itemQuelle.Size = New System.Drawing.Size(797, 25)
        Me.itemQuelle.Text = "Quelle"
        '
        'itemZiel
        '
        Me.itemZiel.Control = Me.txtZiel
        Me.itemZiel.Location = New System.Drawing.Point(0, 25)
        Me.itemZiel.Name = "itemZiel"
        Me.itemZiel.Size = New System.Drawing.Size(797, 25)
        Me.itemZiel.Text = "Ziel"
        '
        'itemSQLFile
        '
        Me.itemSQLFile.Control = Me.txtSQLFile
        Me.itemSQLFile.Location = New System.Drawing.Point(0, 50)
        Me.itemSQLFile.Name = "itemSQLFile"
        Me.itemSQLFile.Size = New System.Drawing.Size(797, 25)
        Me.itemSQLFile.Text = "SQL-Datei"
        '
        'itemProzedur
        '
        Me.itemProzedur.Control = Me.cboProzedur
        Me.itemProzedur.Location = New System.Drawing.Point(0, 75)
        Me.itemProzedur.Name = "itemProzedur"
        Me.itemProzedur.Size = New System.Drawing.Size(797, 24)
        Me.itemProzedur.Text = "Prozedur"
        '
        'itemProgressText
        '
        Me.itemProgressText.Control = Me.lblProgress
        Me.itemProgressText.Location = New System.Drawing.Point(0, 99)
        Me.itemProgressText.MaxSize = New System.Drawing.Size(67, 0)
        Me.itemProgressText.MinSize = New System.Drawing.Size(67, 22)
        Me.itemProgressText.Name = "itemProgressText"
        Me.itemProgressText.Size = New System.Drawing.Size(67, 22)
        Me.itemProgressText.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.itemProgressText.TextVisible = False
        '
        'itemProgress
        '
        Me.itemProgress.Control = Me.ProgressBar
        Me.itemProgress.Location = New System.Drawing.Point(67, 99)
        Me.itemProgress.Name = "itemProgress"
        Me.itemProgress.Size = New System.Drawing.Size(730, 22)
        Me.itemProgress.TextVisible = False
        '
        'itemTransaktion
        '
        Me.itemTransaktion.Control = Me.chkUseTransaction
        Me.itemTransaktion.Location = New System.Drawing.Point(0, 121)
        Me.itemTransaktion.Name = "itemTransaktion"
        Me.itemTransaktion.Size = New System.Drawing.Size(797, 24)
        Me.itemTransaktion.TextVisible = False
        '
        'itemProgressInfo
        '
        Me.itemProgressInfo.Control = Me.lblProgressInfo
        Me.itemProgressInfo.Location = New System.Drawing.Point(0, 145)
        Me.itemProgressInfo.Name = "itemProgressInfo"
        Me.itemProgressInfo.Size = New System.Drawing.Size(797, 22)
        Me.itemProgressInfo.TextVisible = False
        '
        'spaceRest
        '
        Me.spaceRest.AllowHotTrack = False
        Me.spaceRest.Location = New System.Drawing.Point(0, 167)
        Me.spaceRest.Name = "spaceRest"
        Me.spaceRest.Size = New System.Drawing.Size(797, 125)
        Me.spaceRest.TextSize = New System.Drawing.Size(0, 0)
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(815, 506)
        Me.Controls.Add(Me.LayoutControl)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.Controls.Add(Me.RibbonControl)
        Me.IconOptions.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmMain"
        Me.Ribbon = Me.RibbonControl
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.StatusBar = Me.RibbonStatusBar
        Me.Text = "MultiBaseCS - Datenkonverter"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl.ResumeLayout(False)
        CType(Me.cboProzedur.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProgressBar.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkUseTransaction.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.itemQuelle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.itemZiel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.itemSQLFile, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.itemProzedur, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.itemProgressText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.itemProgress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.itemTransaktion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.itemProgressInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spaceRest, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RibbonControl As DevExpress.XtraBars.Ribbon.RibbonControl
    Friend WithEvents RibbonStatusBar As DevExpress.XtraBars.Ribbon.RibbonStatusBar
    Friend WithEvents LayoutControl As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents txtQuelle As AK.Standard.Controls.DevEx.Eingabe
    Friend WithEvents txtZiel As AK.Standard.Controls.DevEx.Eingabe
    Friend WithEvents txtSQLFile As AK.Standard.Controls.DevEx.Eingabe
    Friend WithEvents cboProzedur As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblProgress As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProgressBar As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents chkUseTransaction As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents lblProgressInfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents itemQuelle As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents itemZiel As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents itemSQLFile As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents itemProzedur As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents itemProgressText As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents itemProgress As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents itemTransaktion As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents itemProgressInfo As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents spaceRest As DevExpress.XtraLayout.EmptySpaceItem

End Class
