' Hosts the main window of a converter that prepares a source database file and then imports its
' records into a target database. Each ribbon command goes through Menu_Clicked to one step
' method. That method sets _InProgress, saves the settings of the selected source kind, opens both
' connections with SetConnection, runs a freshly created worker held in a WithEvents field, and
' closes everything again in its Finally through CloseConnection. All four worker types raise the
' same StartProgress, Progress and ProgressStep events, which drive the progress bar, the two
' labels and the taskbar button. _InProgress is the shared state: LockControls turns it into
' enabled states, and FormClosing reads it to hold the window open.
Imports System.IO
Imports DevExpress.XtraBars
Imports AK.Standard
Imports AK.Standard.DevEx
Imports AK.Standard.Components
Imports AK.Standard.Controls.DevEx
Imports AK.Standard.RessourcenFiles
Imports DevExpress.XtraBars.Ribbon
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports AK.MultiBaseCS.BaseClasses
Imports Microsoft.Samples
Imports System.Diagnostics

Public Class frmMain
    Inherits RibbonForm

    ''' <summary>
    ''' True while a step runs. LockControls then disables every input and command except cancel,
    ''' and FormClosing refuses user closes. Every step sets it at its start and clears it again in
    ''' its Finally.
    ''' </summary>
    Private _InProgress As Boolean
    ''' <summary>
    ''' Application name and section passed to GetSetting/SaveSetting; every stored key, including
    ''' the per-source path keys, lives under these two.
    ''' </summary>
    Private Const cSection As String = "Importer"
    Private Const sAppTitle As String = "MultiBaseCS"

    ''' <summary>
    ''' Created on first use by InitApplication and then reused by every later step. It owns the
    ''' target connection and its transaction, which SetConnection opens and CloseConnection ends.
    ''' </summary>
    Private _App As clsApplication = Nothing
    Private _Ribbon As clsRibbon = Nothing

    ''' <summary>
    ''' Built once in Create_StatusBar; StatusTextSetzen and StatusDatumSetzen check for Nothing
    ''' before writing captions.
    ''' </summary>
    Private _StatusText As BarStaticItem = Nothing
    Private _StatusDatum As BarStaticItem = Nothing
    Private _StatusVersion As BarStaticItem = Nothing

    ''' <summary>
    ''' Source connection, opened by SetConnection through ConnectDatabase and passed to every
    ''' worker call. CloseConnection closes and disposes it after each step, so each step gets a new
    ''' one.
    ''' </summary>
    Private _qOLECnn As System.Data.OleDb.OleDbConnection = Nothing

    ''' <summary>
    ''' Each step assigns a new worker here. WithEvents lets the progress handlers below subscribe
    ''' to all four fields at once, and CancelClick flags whichever instances exist.
    ''' </summary>
    Private WithEvents _Import As clsImport
    Private WithEvents _CheckDataBase As clsCheckDataBase = Nothing
    Private WithEvents _CheckData As clsCheckData = Nothing
    Private WithEvents _TransformData As clsTransformData = Nothing

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' The ribbon must exist before LockControls runs, because LockControls sets button states
        ' through _Ribbon. The status bar must exist before StatusTextSetzen can show anything.
        Create_ModulRibbonButtons()
        Create_StatusBar()

        lblProgress.Text = ""
        lblProgressInfo.Text = ""

        ' With _InProgress still False, this enables every command except cancel and resets the
        ' progress display.
        LockControls()

    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' FillCombo restores the stored selection. The selection handler then loads the stored
        ' paths for that source kind.
        FillCombo()

        ' SaveSettings stores "1" or "0". VB's implicit string-to-Boolean conversion turns "1"
        ' into True and "0" into False, and the default "1" starts with transactions on.
        chkUseTransaction.Checked = GetSetting(sAppTitle, cSection, "UseTransaction", "1")

        LockControls()

    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Only user and Task Manager closes are checked; other close reasons pass through even
        ' while a step runs.
        If e.CloseReason = CloseReason.UserClosing Or e.CloseReason = CloseReason.TaskManagerClosing Then

            If _InProgress Then

                clsTaskDialog.ZeigeMeldung(Nothing, "Vorgang läuft noch", "Bitte beenden Sie erst den laufenden Prozess!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                ' Cancelling the close keeps the form, and with it the worker's event handlers,
                ' alive until the step ends.
                e.Cancel = True

            End If

        End If

    End Sub

    ''' <summary>
    ''' Checks both paths, opens the source and target connections, and starts a target transaction
    ''' when asked. The first failing check shows a warning and returns False, and the callers then
    ''' unlock the form. Callers must run InitApplication first, because _App is used without a null
    ''' check.
    ''' </summary>
    Private Function SetConnection(bTransaction As Boolean) As Boolean

        SetConnection = False

        Dim sQuelle As String = txtQuelle.Value
        Dim sZiel As String = txtZiel.Value

        ' The empty check comes before FileInfo because new FileInfo("") throws instead of giving
        ' a warning.
        If sQuelle = "" Then
            clsTaskDialog.ZeigeMeldung(Nothing, "Keine Quell-Datenbank angegeben", "Bitte geben Sie die Quell-Datenbank an!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Exit Function
        End If

        Dim MyFileInfo As New FileInfo(sQuelle)
        If Not MyFileInfo.Exists Then
            clsTaskDialog.ZeigeMeldung(Nothing, "Ungültige Quell-Datenbank", "Bitte geben Sie eine gültige Quell-Datenbank an!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Exit Function
        End If

        If sZiel = "" Then
            clsTaskDialog.ZeigeMeldung(Nothing, "Keine Ziel-Datenbank angegeben", "Bitte geben Sie die Ziel-Datenbank an!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Exit Function
        End If

        ' Both files are confirmed to exist before either connection is opened, so a bad target
        ' path leaves no source connection open.
        MyFileInfo = New FileInfo(sZiel)
        If Not MyFileInfo.Exists Then
            clsTaskDialog.ZeigeMeldung(Nothing, "Ungültige Ziel-Datenbank", "Bitte geben Sie eine gültige Ziel-Datenbank an!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Exit Function
        End If

        ' ConnectDatabase gives Nothing both when opening fails and when the result is not an
        ' OleDbConnection, so both cases show the same warning.
        _qOLECnn = ConnectDatabase(sQuelle)
        If _qOLECnn Is Nothing Then
            clsTaskDialog.ZeigeMeldung(Nothing, "Ungültige Quell-Datenbank", "Bitte geben Sie eine gültige Quell-Datenbank an!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            Exit Function
        End If

        ' The target connection is opened and held by _App. Workers that receive _App write to the
        ' target through it.
        _App.Database.ConnectDataBase(sZiel, False, True, "")
        _App.User.LoadAdmin()

        ' With the checkbox on, all target writes of a step share one transaction. The step
        ' commits it on success; if it is still open when CloseConnection runs, it is rolled back.
        If bTransaction Then
            _App.Database.BeginTransaction()
        End If

        Return True

    End Function

    ''' <summary>
    ''' Every access is null-conditional, so this can run from a Finally even when SetConnection
    ''' stopped early or _App was never created. A transaction that the step has not ended itself,
    ''' after an error or a cancel, is rolled back before the connections are closed.
    ''' </summary>
    Private Sub CloseConnection(bTransaction As Boolean)

        If bTransaction AndAlso _App?.Database?.OLEDBTransaction IsNot Nothing Then
            _App.Database.RollbackTransaction()
        End If

        ' The target's OLE DB connection is closed before _App's own close; the source connection
        ' is closed and disposed last.
        _App?.Database?.OLEDBConnection?.Close()
        _App?.Database?.CloseConnection()

        _qOLECnn?.Close()
        _qOLECnn?.Dispose()

    End Sub

    ''' <summary>
    ''' Opens a file through clsAccess and keeps the result only if it is an OleDbConnection.
    ''' Nothing, or any other object type, gives Nothing, which SetConnection reports as an invalid
    ''' source.
    ''' </summary>
    Private Function ConnectDatabase(ByVal FileName As String) As System.Data.OleDb.OleDbConnection

        ' *** Datenbank öffnen

        Dim MyDB As New clsAccess()

        Dim MyCnn As Object = MyDB.ConnectDataBase_File(FileName, "", False, True)

        If MyCnn Is Nothing Then
            Return Nothing
        End If

        If TypeOf MyCnn Is System.Data.OleDb.OleDbConnection Then
            ConnectDatabase = MyCnn
            Exit Function
        End If

        ConnectDatabase = Nothing

    End Function

    ''' <summary>
    ''' Syncs every input and ribbon command with _InProgress: while a step runs only cancel is
    ''' enabled, otherwise everything else is. Steps call it right after setting the flag and again
    ''' in their Finally. When idle, it also resets the progress bar, the labels and the taskbar
    ''' state, so no trace of the last step remains.
    ''' </summary>
    Private Sub LockControls()

        txtQuelle.Enabled = Not _InProgress
        txtZiel.Enabled = Not _InProgress
        txtSQLFile.Enabled = Not _InProgress
        cboProzedur.Enabled = Not _InProgress

        With _Ribbon
            .ButtonIsEnabled(eMenu.cCheckDataBase) = Not _InProgress
            .ButtonIsEnabled(eMenu.cCheckData) = Not _InProgress
            .ButtonIsEnabled(eMenu.cCreateGUID) = Not _InProgress
            .ButtonIsEnabled(eMenu.cCreateID_Daten) = Not _InProgress
            .ButtonIsEnabled(eMenu.cCreateBeobachter) = Not _InProgress
            .ButtonIsEnabled(eMenu.cCreateHerkunft) = Not _InProgress
            .ButtonIsEnabled(eMenu.cPrepareData) = Not _InProgress
            .ButtonIsEnabled(eMenu.cSQLFile) = Not _InProgress
            .ButtonIsEnabled(eMenu.cCreateOrte) = Not _InProgress
            .ButtonIsEnabled(eMenu.cBulkImport) = Not _InProgress
            ' Cancel is the inverse of all other buttons, so it can only be clicked while a step
            ' is running.
            .ButtonIsEnabled(eMenu.cCancel) = _InProgress
        End With

        itemProzedur.Enabled = Not _InProgress

        ' Resets the status text on every call. Steps therefore call StatusTextSetzen after
        ' LockControls, so their own text is not overwritten.
        StatusTextSetzen("MultiBaseCS Datenkonverter")
        StatusDatumSetzen(Now.ToShortDateString)

        If _InProgress = False Then

            ProgressBar.Position = ProgressBar.Properties.Minimum

            lblProgress.Text = ""
            lblProgressInfo.Text = ""

            clsTaskleiste.Zustand(Me, DevExpress.Utils.Taskbar.Core.TaskbarButtonProgressMode.NoProgress)

        End If

    End Sub

    ''' <summary>
    ''' Loads the three paths stored for the selected source kind. The paths are keyed by the kind's
    ''' GUID in ItemData, for example QuellDB_&lt;GUID&gt;. The SQL file falls back to a .sql beside
    ''' the executable, e.g. C:\Tools\Conv.exe gives C:\Tools\Conv.sql.
    ''' </summary>
    Private Sub cboProzedur_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboProzedur.SelectedIndexChanged

        Dim ListItem As ComboListItem = Nothing
        Dim sGUID_Datenbankherkunft As String
        Dim sSQLFile As String = Application.ExecutablePath.Replace(".exe", ".sql")

        ListItem = cboProzedur.Properties.Items(cboProzedur.SelectedIndex)
        sGUID_Datenbankherkunft = ListItem.ItemData

        txtQuelle.Value = GetSetting(sAppTitle, cSection, "QuellDB_" & sGUID_Datenbankherkunft, "")
        txtZiel.Value = GetSetting(sAppTitle, cSection, "ZielDB_" & sGUID_Datenbankherkunft, "")
        txtSQLFile.Value = GetSetting(sAppTitle, cSection, "SQLFile_" & sGUID_Datenbankherkunft, sSQLFile)

        ' Focus returns to the combo, so keyboard selection can continue after the fields are
        ' filled.
        cboProzedur.Focus()

    End Sub

    ''' <summary>
    ''' Stores the current paths under keys ending in the selected kind's GUID, so every source kind
    ''' remembers its own files. The kind itself is stored by numeric ID under "Prozedur", which
    ''' FillCombo reads back. Nothing is saved without a selection, because the keys would have no
    ''' suffix.
    ''' </summary>
    Private Sub SaveSettings()

        Dim ListItem As ComboListItem
        Dim sGUID_Datenbankherkunft As String

        If cboProzedur.SelectedIndex < 0 Then
            Exit Sub
        End If

        ListItem = cboProzedur.Properties.Items(cboProzedur.SelectedIndex)
        sGUID_Datenbankherkunft = ListItem.ItemData

        SaveSetting(sAppTitle, cSection, "QuellDB_" & sGUID_Datenbankherkunft, txtQuelle.Value)
        SaveSetting(sAppTitle, cSection, "ZielDB_" & sGUID_Datenbankherkunft, txtZiel.Value)
        SaveSetting(sAppTitle, cSection, "SQLFile_" & sGUID_Datenbankherkunft, txtSQLFile.Value)

        SaveSetting(sAppTitle, cSection, "Prozedur", ListItem.ID_Datenbankherkunft)

        ' Written as "1"/"0" text so it matches the default that frmMain_Load passes to
        ' GetSetting.
        SaveSetting(sAppTitle, cSection, "UseTransaction", IIf(chkUseTransaction.Checked, "1", "0"))

    End Sub

    ''' <summary>
    ''' Creates _App only once so later steps share it. The two option values are assigned again on
    ''' every call.
    ''' </summary>
    Private Sub InitApplication()

        If _App Is Nothing Then
            _App = New clsApplication
        End If

        With _App
            .Optionen.ViewSettings.VisualTheme = 15
            .Version.AppType = clsEnums.eAppType.MultiBaseImportKassierer
        End With

    End Sub

    ''' <summary>
    ''' Builds the list of supported source kinds by walking IDs 1 to eMaxDBs and keeping those
    ''' matched by a Case; each kept ID brings its GUID, source table and two flags. It then
    ''' restores the stored selection by ID. If nothing matches, it selects the first entry, or none
    ''' when the list is empty.
    ''' </summary>
    Private Sub FillCombo()

        Dim nDatenbankherkunft As Integer
        Dim nCounter As Integer
        Dim nID_Datenbankherkunft As Integer
        Dim sGUID_Datenbankherkunft As String = ""
        Dim sSourceTable As String = ""
        Dim bCreateAufnahme As Boolean
        Dim bCreateADresse As Boolean
        Dim aryDatenbanken As New ArrayList

        cboProzedur.Properties.Items.Clear()
        cboProzedur.Properties.Sorted = False

        For nDatenbankherkunft = 1 To eMaxDBs
            ' Only this variable is reset on each pass. The GUID, table and flags keep whatever
            ' the last matched Case set, so a new Case must set every field it needs.
            nID_Datenbankherkunft = 0

            ' The loop counter is compared with enum values, so a kind appears only if its
            ' eID_tblDaten value lies in 1..eMaxDBs.
            Select Case nDatenbankherkunft

                Case eID_tblDaten.IMPORT_AVH_MDB_45 : nID_Datenbankherkunft = eID_tblDaten.IMPORT_AVH_MDB_45 : sGUID_Datenbankherkunft = clsDatenbankherkunftData.GUID_Datenbankherkunft(nID_Datenbankherkunft) : sSourceTable = "tblDaten" : bCreateAufnahme = True
                Case eID_tblDaten.IMPORT_MOZART_ACCESS : nID_Datenbankherkunft = eID_tblDaten.IMPORT_MOZART_ACCESS : sGUID_Datenbankherkunft = clsDatenbankherkunftData.GUID_Datenbankherkunft(nID_Datenbankherkunft) : sSourceTable = "tblDaten" : bCreateAufnahme = True : bCreateADresse = True

            End Select

            ' Counter values without a Case keep the ID at 0 and are skipped, so every listed ID
            ' is greater than 0.
            If (nID_Datenbankherkunft > 0) Then
                aryDatenbanken.Add(New ComboListItem(clsDatenbankherkunftData.GetDBName(nID_Datenbankherkunft), sGUID_Datenbankherkunft, sSourceTable, bCreateAufnahme, nID_Datenbankherkunft, bCreateADresse))
            End If

        Next

        cboProzedur.Properties.Items.Clear()

        Dim MyListItem As ComboListItem
        For Each MyListItem In aryDatenbanken
            cboProzedur.Properties.Items.Add(MyListItem)
        Next

        ' A stored value that is not numeric counts as 0. No listed ID is 0, so the loop below
        ' finds no match and the first entry is selected.
        If IsNumeric(GetSetting(sAppTitle, cSection, "Prozedur", "0")) Then
            nID_Datenbankherkunft = GetSetting(sAppTitle, cSection, "Prozedur", "0")
        Else
            nID_Datenbankherkunft = 0
        End If

        ' Walks the list in order and stops at the first item whose ID equals the stored one;
        ' duplicates after it are never selected.
        For nCounter = 0 To cboProzedur.Properties.Items.Count - 1

            Dim MyItem As ComboListItem = cboProzedur.Properties.Items(nCounter)
            If IsNumeric(MyItem.ID_Datenbankherkunft) Then
                If nID_Datenbankherkunft = MyItem.ID_Datenbankherkunft Then
                    cboProzedur.SelectedIndex = nCounter
                    Exit For
                End If
            End If
        Next

        If cboProzedur.SelectedIndex < 0 Then
            If cboProzedur.Properties.Items.Count > 0 Then
                cboProzedur.SelectedIndex = 0
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates _Ribbon on the form's ribbon the first time, applies the skin, and adds one tab with
    ''' two groups. Every button calls Menu_Clicked, which tells them apart by their eMenu constant.
    ''' A new command needs a button here, a Case in Menu_Clicked and a line in LockControls.
    ''' </summary>
    Private Sub Create_ModulRibbonButtons()

        If _Ribbon Is Nothing Then
            _Ribbon = New clsRibbon(RibbonControl)
        End If

        DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(_Ribbon.GetRibbonStyle(clsRibbon.eStyles.GeneralEffects))

        With _Ribbon
            Dim MyPage As RibbonPage
            Dim MyGroup As RibbonPageGroup

            MyPage = .AddTab("Funktionen", eMenu.cRibbon_Group_Functions, "TabFunktionen", "F", "Register Funktionen", "Funktionen", AccessibleRole.PageTab, True)

            MyGroup = .AddGroup(MyPage, "Funktionen", eMenu.cRibbon_Group_Functions, 0, eIcons32.BlankPage32, "Enthält die Prüf- und Vorbereitungsschritte für die Quell-Datenbank", True)

            .AddBigButton(MyGroup, "Datenbank" & vbNewLine & "prüfen", eMenu.cCheckDataBase, 0, eIcons16.Datenbank16, eIcons32.Datenbank32, "Prüft die Quell-Datenbank auf fehlende Felder und legt für alle Felder Indizes an.", "Datenbank prüfen", Keys.None, "", BarItemVisibility.Always, True, AddressOf Menu_Clicked)

            .AddBigButton(MyGroup, "GUID_Daten" & vbNewLine & "anlegen", eMenu.cCreateGUID, 0, eIcons16.IDAnlegen16, eIcons32.IDAnlegen32, "Füllt in der Quell-Datenbank das Feld [GUID_Daten].", "GUID_Daten anlegen", Keys.None, "", BarItemVisibility.Always, True, AddressOf Menu_Clicked)

            .AddSmallButton(MyGroup, "ID_Daten" & vbNewLine & "anlegen", eMenu.cCreateID_Daten, 0, eIcons16.IDAnlegen16, eIcons16.IDAnlegen16, "Füllt in der Quell-Datenbank das Feld [ID_Daten].", "ID_Daten anlegen", Keys.None, "", BarItemVisibility.Always, True, AddressOf Menu_Clicked)

            .AddBigButton(MyGroup, "Daten" & vbNewLine & "aufbereiten", eMenu.cPrepareData, 0, eIcons16.SQLFile16, eIcons32.SQLFile32, "Bereitet die Daten der Quell-Datenbank für den Import vor. Führt zahlreiche SQL-Anweisungen aus.", "Daten aufbereiten", Keys.None, "", BarItemVisibility.Always, True, AddressOf Menu_Clicked, True)

            .AddBigButton(MyGroup, "SQL-Datei" & vbNewLine & "ausführen", eMenu.cSQLFile, 0, eIcons16.Datei16, eIcons32.Datei32, "Führt die SQL-Anweisungen der angegebenen SQL-Datei auf der Quell-Datenbank aus.", "SQL-Datei ausführen", Keys.None, "", BarItemVisibility.Always, True, AddressOf Menu_Clicked)

            .AddBigButton(MyGroup, "Beobachter" & vbNewLine & "anlegen", eMenu.cCreateBeobachter, 0, eIcons16.Benutzerdatenbanken16, eIcons32.Benutzerdatenbanken32, "Erstellt in der Zieldatenbank die Beobachter und mappt diese in der Quell-Datenbank. Bitte zuerst die Datenaufbereitung durchführen!", "Beobachter anlegen", Keys.None, "", BarItemVisibility.Always, True, AddressOf Menu_Clicked, True)

            .AddBigButton(MyGroup, "Herkunft" & vbNewLine & "anlegen", eMenu.cCreateHerkunft, 0, eIcons16.Datenbankkonstrukt16, eIcons32.Datenbankkonstrukt32, "Erstellt in der Zieldatenbank die Herkunft und mappt diese in der Quell-Datenbank. Bitte zuerst die Datenaufbereitung durchführen!", "Herkunft anlegen", Keys.None, "", BarItemVisibility.Always, True, AddressOf Menu_Clicked)

            .AddBigButton(MyGroup, "Orte" & vbNewLine & "anlegen", eMenu.cCreateOrte, 0, eIcons16.Datenbankkonstrukt16, eIcons32.Datenbankkonstrukt32, "Erstellt in der Zieldatenbank die Orte und mappt diese in der Quell-Datenbank. Bitte zuerst die Datenaufbereitung durchführen!", "Orte anlegen", Keys.None, "", BarItemVisibility.Always, True, AddressOf Menu_Clicked)

            .AddBigButton(MyGroup, "Ausgangsdaten" & vbNewLine & "prüfen", eMenu.cCheckData, 0, eIcons16.Kontrollieren16, eIcons32.Kontrollieren32, "Prüft die angegebene Quell-Datenbank auf Plausibilität.", "Ausgangsdaten prüfen", Keys.None, "", BarItemVisibility.Always, True, AddressOf Menu_Clicked, True)

            ' Second group: the bulk import and the cancel button, which is the only one
            ' LockControls enables during a step.
            MyGroup = .AddGroup(MyPage, "Import", eMenu.cRibbon_Group_Cancel, 0, eIcons32.BlankPage32, "Startet den Bulk-Import oder bricht den laufenden Vorgang ab", True)

            .AddBigButton(MyGroup, "Bulk-Import" & vbNewLine & "starten", eMenu.cBulkImport, 0, eIcons16.Import16, eIcons32.Import32, "Startet den Bulk-Import in die angegebene Ziel-Datenbank.", "Bulk-Import starten", Keys.None, "", BarItemVisibility.Always, True, AddressOf Menu_Clicked)

            .AddBigButton(MyGroup, "Aktion" & vbNewLine & "abbrechen", eMenu.cCancel, 0, eIcons16.Abbrechen16, eIcons32.Abbrechen32, "Bricht den aktuellen Vorgang ab.", "Aktion abbrechen", Keys.None, "", BarItemVisibility.Always, True, AddressOf Menu_Clicked)

        End With

    End Sub

    ''' <summary>
    ''' Creates the three status items, registers them with the ribbon's item collection, and links
    ''' them into the status bar. The step text sits on the left; the date and the version sit on
    ''' the right.
    ''' </summary>
    Private Sub Create_StatusBar()

        _StatusText = New BarStaticItem() With {.Caption = "", .Id = 2, .Alignment = BarItemLinkAlignment.Left}
        _StatusDatum = New BarStaticItem() With {.Caption = "", .Id = 3, .Alignment = BarItemLinkAlignment.Right}
        ' The version caption is set once here and never refreshed.
        _StatusVersion = New BarStaticItem() With {.Caption = "Version: " & Application.ProductVersion, .Id = 4, .Alignment = BarItemLinkAlignment.Right}

        _StatusText.AccessibleName = "Vorgang"
        _StatusText.AccessibleDescription = "Nennt den laufenden Vorgang."
        _StatusDatum.AccessibleName = "Datum"
        _StatusVersion.AccessibleName = "Versionsnummer"
        _StatusVersion.AccessibleDescription = "Zeigt die aktuelle Versionsnummer der Anwendung an."

        RibbonControl.Items.AddRange(New BarItem() {_StatusText, _StatusDatum, _StatusVersion})
        RibbonStatusBar.ItemLinks.Add(_StatusText)
        RibbonStatusBar.ItemLinks.Add(_StatusDatum)
        RibbonStatusBar.ItemLinks.Add(_StatusVersion)

    End Sub

    ''' <summary>
    ''' Guarded, so calls made before Create_StatusBar do nothing instead of failing.
    ''' </summary>
    Private Sub StatusTextSetzen(ByVal Text As String)
        If _StatusText IsNot Nothing Then
            _StatusText.Caption = Text
        End If
    End Sub

    Private Sub StatusDatumSetzen(ByVal Text As String)
        If _StatusDatum IsNot Nothing Then
            _StatusDatum.Caption = Text
        End If
    End Sub

    ''' <summary>
    ''' Single error boundary for all commands. Steps wrap their exceptions with a step-specific
    ''' message, which ShowErrorMessage shows with the inner causes. An exception unlocks the form; a
    ''' cancel click answered No leaves the running step locked.
    ''' </summary>
    Private Sub Menu_Clicked(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ' GetMenuConstants maps the clicked item back to its eMenu value. Values without a
            ' Case do nothing, but the Finally still refreshes the enabled states.
            Select Case _Ribbon.GetMenuConstants(sender, e)

                Case eMenu.cCheckDataBase : CheckDataBase()
                Case eMenu.cCheckData : CheckData()

                Case eMenu.cPrepareData : PrepareData()
                Case eMenu.cCreateGUID : CreateGUID()
                Case eMenu.cCreateID_Daten : CreateID_Daten()
                Case eMenu.cCreateBeobachter : CreateBeobachter()
                Case eMenu.cCreateHerkunft : CreateHerkunft()
                Case eMenu.cCreateOrte : CreateOrte()

                Case eMenu.cCancel : CancelClick()

                Case eMenu.cSQLFile : SQLFile()
                Case eMenu.cBulkImport : BulkImport()

            End Select

        Catch ex As Exception

            _InProgress = False
            ShowErrorMessage(ex, "")

        Finally

            LockControls()

        End Try

    End Sub

    ''' <summary>
    ''' Shared by all four workers. It sets the bar range to nMin..nMax and starts at nMin. The
    ''' taskbar is reset to 0 of 100, because later handlers pass it a percentage from Prozent. CInt
    ''' rounds the Single bounds, e.g. 99.6 becomes 100.
    ''' </summary>
    Private Sub _Import_StartProgress(ByVal nMin As Single, ByVal nMax As Single, ByVal sArbeitsgang As String) Handles _Import.StartProgress, _TransformData.StartProgress, _CheckDataBase.StartProgress, _CheckData.StartProgress

        clsTaskleiste.Fortschritt(Me, 0, 100)

        If lblProgressInfo.Text <> sArbeitsgang Then
            lblProgressInfo.Text = sArbeitsgang
            ' The message loop is pumped only when the step name changes, so the new label text is
            ' painted without extra work on repeated starts.
            My.Application.DoEvents()
        End If

        ProgressBar.Properties.Minimum = CInt(nMin)
        ProgressBar.Properties.Maximum = CInt(nMax)
        ProgressBar.Position = CInt(nMin)

    End Sub

    ''' <summary>
    ''' Sets the absolute bar position, then turns it into a percentage of Maximum for the label and
    ''' the taskbar. Example: Maximum 400 and nValue 150 give 37.50 %, and CInt(37.5) sends 38 to
    ''' the taskbar.
    ''' </summary>
    Private Sub _Import_Progress(ByVal nValue As Single, ByVal sArbeitsgang As String) Handles _Import.Progress, _TransformData.Progress, _CheckDataBase.Progress, _CheckData.Progress

        ProgressBar.Position = nValue

        nValue = Prozent(nValue)

        lblProgress.Text = Math.Round(nValue, 2).ToString("0.00") & " %"

        If sArbeitsgang <> "" Then
            ' The chained replacements shrink runs of spaces, longest pattern first. A run of six
            ' spaces becomes two after the first replacement and one after the last. DoEvents then
            ' paints the label while the worker keeps the UI thread.
            lblProgressInfo.Text = sArbeitsgang.Replace("     ", " ").Replace("    ", " ").Replace("   ", " ").Replace("  ", " ")
            Application.DoEvents()
        End If

        clsTaskleiste.Fortschritt(Me, CInt(nValue), 100)

    End Sub

    ''' <summary>
    ''' Advances the bar by one and stops at Maximum; e.g. Position 99 with Maximum 100 moves to 100
    ''' and stays there on further steps. Wert is an Integer, so the percentage from Prozent is
    ''' rounded when assigned back, and the label shows whole numbers.
    ''' </summary>
    Private Sub _TransformData_ProgressStep(sArbeitsgang As String) Handles _Import.ProgressStep, _TransformData.ProgressStep, _CheckDataBase.ProgressStep, _CheckData.ProgressStep

        Dim Wert As Integer

        Wert = ProgressBar.Position + 1

        If Wert <= ProgressBar.Properties.Maximum Then
            ProgressBar.Position = Wert
        Else
            ProgressBar.Position = ProgressBar.Properties.Maximum
        End If

        Wert = Prozent(Wert)

        lblProgress.Text = Math.Round(Wert, 2) & " %"

        If sArbeitsgang <> "" Then
            lblProgressInfo.Text = sArbeitsgang.Replace("     ", " ").Replace("    ", " ").Replace("   ", " ").Replace("  ", " ")
            Application.DoEvents()
        End If

        clsTaskleiste.Fortschritt(Me, CInt(Wert), 100)

    End Sub

    ''' <summary>
    ''' Converts a bar value to a percentage of Maximum, clamped to 0..100. A Maximum of 0 or less
    ''' counts as finished (100), which avoids dividing by zero. Example: Maximum 250 and value 50
    ''' give 20; value 300 gives 120, which is clamped to 100.
    ''' </summary>
    Private Function Prozent(ByVal Wert As Single) As Single

        Dim MaxWert As Single = ProgressBar.Properties.Maximum

        If MaxWert <= 0 Then
            Return 100.0F
        End If

        Return Math.Max(0.0F, Math.Min(100.0F, (100.0F / MaxWert) * Wert))

    End Function

    ''' <summary>
    ''' Asks for confirmation with No as the default, and the taskbar shows a paused state while the
    ''' question is open. On Yes, every worker instance that exists gets its cancel flag.
    ''' CloseProgress then rolls back the target transaction and closes both connections.
    ''' </summary>
    Private Sub CancelClick()

        'Trotzdem fragen, ob wirklich!
        clsTaskleiste.Zustand(Me, DevExpress.Utils.Taskbar.Core.TaskbarButtonProgressMode.Paused)
        Dim answer As DialogResult = clsTaskDialog.ZeigeMeldung(Nothing, "Arbeitsschritt abbrechen?", "Möchten Sie den aktuellen Arbeitsschritt abbrechen?", "Aktion abbrechen?", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
        clsTaskleiste.Zustand(Me, DevExpress.Utils.Taskbar.Core.TaskbarButtonProgressMode.Normal)

        If answer = System.Windows.Forms.DialogResult.Yes Then

            ' Workers from earlier steps stay in their fields and get flagged too; this does not
            ' affect later runs, because every step assigns a new worker before it runs.
            If _Import IsNot Nothing Then
                _Import.CancelImport = True
            End If

            If _CheckDataBase IsNot Nothing Then
                _CheckDataBase.CancelImport = True
            End If

            If _CheckData IsNot Nothing Then
                _CheckData.CancelImport = True
            End If

            If _TransformData IsNot Nothing Then
                _TransformData.CancelImport = True
            End If

            CloseProgress(True)

        End If

        ' A No answer leaves _InProgress set, so this call keeps the form locked for the step that
        ' is still running.
        LockControls()

    End Sub

    ''' <summary>
    ''' Ends a step from outside its own method. It clears _InProgress, commits or rolls back the
    ''' target transaction, and closes both connections through CloseConnection. It then returns the
    ''' progress display and the taskbar to their idle state.
    ''' </summary>
    Private Sub CloseProgress(bRollBack As Boolean)

        _InProgress = False

        LockControls()

        If Not bRollBack Then
            _App.Database.CommitTransaction()
        Else
            _App.Database.RollbackTransaction()
        End If

        ' Commit or rollback has already ended the transaction here, so CloseConnection finds
        ' nothing more to roll back unless one is still open.
        CloseConnection(chkUseTransaction.Checked)

        ProgressBar.Position = ProgressBar.Properties.Minimum

        lblProgress.Text = ""
        lblProgressInfo.Text = ""

        clsTaskleiste.Zustand(Me, DevExpress.Utils.Taskbar.Core.TaskbarButtonProgressMode.NoProgress)

    End Sub

    ''' <summary>
    ''' Lets the user pick a .mdb or .udl file as the source. The field changes only when the dialog
    ''' returns OK with a file name. RestoreDirectory puts back the process's current directory
    ''' after the dialog closes.
    ''' </summary>
    Private Sub txtQuelle_ButtonClick(ByVal Sender As Object) Handles txtQuelle.ButtonClick

        Dim MyFileDialog As New OpenFileDialog
        Dim sFilePath As String = ""
        Dim MyFileInfo As FileInfo

        With MyFileDialog
            .Filter = "Microsoft Access Datenbanken (*.mdb;*.udl)|*.mdb;*.udl"
            .FilterIndex = 1

            If sFilePath <> "" Then
                MyFileInfo = New FileInfo(sFilePath)
                sFilePath = MyFileInfo.DirectoryName
            End If

            .InitialDirectory = sFilePath
            .Title = "Quelldatenbank angeben"
            .CheckPathExists = True
            .RestoreDirectory = True
            .DefaultExt = "*.mdb"

            ' Any result other than OK leaves the field as it was.
            If .ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then
            Else

                sFilePath = .FileName

                If sFilePath <> "" Then

                    txtQuelle.Value = sFilePath

                End If

            End If

        End With

        MyFileDialog.Dispose()

    End Sub

    ''' <summary>
    ''' Same pattern as the source picker, for the target file, with .udl as the default extension.
    ''' </summary>
    Private Sub txtZiel_ButtonClick(ByVal Sender As Object) Handles txtZiel.ButtonClick

        Dim MyFileDialog As New OpenFileDialog
        Dim sFilePath As String = ""
        Dim MyFileInfo As FileInfo

        With MyFileDialog
            .Filter = "MultiBaseCS Datenbanken (*.mdb;*.udl)|*.mdb;*.udl"
            .FilterIndex = 1

            If sFilePath <> "" Then
                MyFileInfo = New FileInfo(sFilePath)
                sFilePath = MyFileInfo.DirectoryName
            End If

            .InitialDirectory = sFilePath
            .Title = "Zieldatenbank angeben"
            .CheckPathExists = True
            .RestoreDirectory = True
            .DefaultExt = "*.udl"

            If .ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then
            Else

                sFilePath = .FileName

                If sFilePath <> "" Then

                    txtZiel.Value = sFilePath

                End If

            End If

        End With

        MyFileDialog.Dispose()

    End Sub

    ''' <summary>
    ''' Same pattern again for the SQL file, which SQLFile later runs against the source.
    ''' </summary>
    Private Sub txtSQLFile_ButtonClick(Sender As Object) Handles txtSQLFile.ButtonClick

        Dim MyFileDialog As New OpenFileDialog
        Dim sFilePath As String = ""
        Dim MyFileInfo As FileInfo

        With MyFileDialog
            .Filter = "SQL-Dateien (*.sql;*.txt)|*.sql;*.txt"
            .FilterIndex = 1

            If sFilePath <> "" Then
                MyFileInfo = New FileInfo(sFilePath)
                sFilePath = MyFileInfo.DirectoryName
            End If

            .InitialDirectory = sFilePath
            .Title = "SQL-Datei angeben"
            .CheckPathExists = True
            .RestoreDirectory = True
            .DefaultExt = "*.sql"

            If .ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then
            Else

                sFilePath = .FileName

                If sFilePath <> "" Then

                    txtSQLFile.Value = sFilePath

                End If

            End If

        End With

        MyFileDialog.Dispose()

    End Sub

    ''' <summary>
    ''' Runs the main import. It reads the selected kind, saves the settings, and opens both
    ''' connections. It then calls BulkImport and, only if that succeeds and the kind has
    ''' CreateAufnahme, ImportAufnahmen. The final result decides commit or rollback before any
    ''' message is shown. An exception is wrapped with a step message for Menu_Clicked, and the
    ''' Finally always closes the connections and unlocks the form.
    ''' </summary>
    Private Sub BulkImport()

        Dim sErrorMessage As String = ""
        Dim sGUID_Datenbankherkunft As String

        Try

            _InProgress = True

            LockControls()

            StatusTextSetzen("Bulk-Import wird durchgeführt...")
            Application.DoEvents()

            Dim ListItem As ComboListItem
            Dim Result As eImportResult

            ListItem = cboProzedur.Properties.Items(cboProzedur.SelectedIndex)
            sGUID_Datenbankherkunft = ListItem.ItemData

            SaveSettings()

            InitApplication()

            ' SetConnection has already shown the reason for the failure. Exit Sub inside Try
            ' still runs the Finally, so the connections get closed there.
            If Not SetConnection(chkUseTransaction.Checked) Then
                _InProgress = False
                LockControls()
                Exit Sub
            End If

            ' A new instance per run, so cancel flags from earlier runs cannot carry over; the
            ' flag is also cleared explicitly.
            _Import = New clsImport(_App)

            _Import.CancelImport = False
            Result = _Import.BulkImport(_qOLECnn, ListItem, sErrorMessage)

            ' The second phase runs only after a successful first one, and its result replaces the
            ' first. Erfolgreich followed by Fehler therefore rolls back the writes of both phases
            ' when a transaction is used.
            If Result = eImportResult.Erfolgreich Then
                If ListItem.CreateAufnahme Then
                    Result = _Import.ImportAufnahmen(_qOLECnn, ListItem, sErrorMessage)
                End If

            End If

            Select Case Result
                Case eImportResult.Benutzerabbruch
                    _App.Database.RollbackTransaction()
                Case eImportResult.Erfolgreich
                    _App.Database.CommitTransaction()
                Case eImportResult.Fehler
                    _App.Database.RollbackTransaction()
            End Select

            _InProgress = False

            LockControls()

            Select Case Result

                ' A user cancel ends without a message.
                Case eImportResult.Benutzerabbruch

                Case eImportResult.Erfolgreich
                    clsTaskDialog.ZeigeMeldung(Nothing, "Import abgeschlossen", "Der Import wurde erfolgreich abgeschlossen.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Case eImportResult.Fehler
                    clsTaskDialog.ZeigeMeldung(Nothing, "Import abgebrochen", "Der Import wurde durch einen Fehler abgebrochen." & vbNewLine & vbNewLine & sErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End Select

        Catch ex As Exception

            ' The original exception is kept as InnerException, so ShowErrorMessage lists its
            ' message as the cause under this step-level heading.
            Throw New Exception("Der Bulk-Import war nicht erfolgreich.", ex)

        Finally

            CloseConnection(chkUseTransaction.Checked)

            _InProgress = False

            LockControls()

        End Try

    End Sub

    ''' <summary>
    ''' Runs the plausibility check on the source table and writes a report beside the source file,
    ''' named yyyy-MM-dd_Report_DataCheck.txt after the current day. A report from the same day is
    ''' deleted first. The report is opened only when the check returns True.
    ''' </summary>
    Private Sub CheckData()

        Try

            ' Created before _InProgress is set, so a cancel during this step always finds this
            ' worker in its field.
            _CheckData = New clsCheckData

            _InProgress = True

            LockControls()

            StatusTextSetzen("Ausgangsdaten werden auf Plausibilität geprüft...")
            Application.DoEvents()

            Dim ListItem As ComboListItem
            Dim sReportFile As String
            Dim bResult As Boolean

            ListItem = cboProzedur.Properties.Items(cboProzedur.SelectedIndex)

            SaveSettings()

            ' Exit Sub here still runs the Finally, which clears _InProgress, unlocks the form and
            ' calls CloseConnection, which copes with connections that were never opened.
            If clsGlobalFunctions.NZ(txtQuelle.Value, "") = "" Then
                clsTaskDialog.ZeigeMeldung(Nothing, "Keine Datenbankdatei angegeben", "Bitte geben Sie eine Datenbankdatei an.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                Exit Sub
            End If

            InitApplication()

            If Not SetConnection(chkUseTransaction.Checked) Then
                _InProgress = False
                LockControls()
                Exit Sub
            End If

            Dim fi As FileInfo = My.Computer.FileSystem.GetFileInfo(txtQuelle.Value)
            Dim ZielVerzeichnis As String = fi.DirectoryName

            ' Example: a source at D:\Data\src.mdb gives D:\Data\<today as
            ' yyyy-MM-dd>_Report_DataCheck.txt.
            sReportFile = ZielVerzeichnis & "\" & Now.ToString("yyyy-MM-dd") & "_Report_DataCheck.txt"

            clsGlobalFunctions.TryDelete(sReportFile)

            bResult = _CheckData.CheckData(_qOLECnn, sReportFile, ListItem.SourceTable)

            lblProgressInfo.Text = "Ergebnisbericht wird geöffnet..."
            Application.DoEvents()

            If bResult Then
                clsGlobalFunctions.OpenDocument(sReportFile)
            End If

            _InProgress = False

            ' The form stays locked for two seconds with the "report is opening" text before the
            ' Finally unlocks it.
            Threading.Thread.Sleep(2000)

        Catch ex As Exception
            Throw New Exception("Die Datenprüfung war nicht erfolgreich.", ex)
        Finally

            _InProgress = False

            CloseConnection(chkUseTransaction.Checked)
            LockControls()

        End Try

    End Sub

    ''' <summary>
    ''' Checks the structure of the source table. For kinds with CreateAufnahme, and only after a
    ''' successful first check, it then checks and creates tblOrte as well. Nothing is committed
    ''' here, so with transactions on, the Finally's CloseConnection rolls back any open target
    ''' transaction.
    ''' </summary>
    Private Sub CheckDataBase()

        Dim sErrorMessage As String = ""

        Try

            _InProgress = True

            LockControls()

            Dim ListItem As ComboListItem
            Dim Result As eImportResult

            SaveSettings()

            InitApplication()

            StatusTextSetzen("Datenbankstruktur der Quell-Datenbank wird geprüft...")
            Application.DoEvents()

            ListItem = cboProzedur.Properties.Items(cboProzedur.SelectedIndex)

            If Not SetConnection(chkUseTransaction.Checked) Then
                _InProgress = False
                LockControls()
                Exit Sub
            End If

            _CheckDataBase = New clsCheckDataBase

            _CheckDataBase.CancelImport = False

            Result = _CheckDataBase.CheckDataBase(_qOLECnn, sErrorMessage, ListItem.SourceTable)

            ' The second result replaces the first, so a failure in the tblOrte check is what the
            ' dialog below reports.
            If ListItem.CreateAufnahme Then

                If Result = eImportResult.Erfolgreich Then
                    Result = _CheckDataBase.CheckANDCreateTableOrte(_qOLECnn, sErrorMessage,
                                                                    "tblOrte")
                End If

            End If

            _InProgress = False

            LockControls()

            Select Case Result

                Case eImportResult.Benutzerabbruch

                Case eImportResult.Erfolgreich
                    clsTaskDialog.ZeigeMeldung(Nothing, "Tabellenstruktur geprüft", "Die Prüfung der Tabellenstruktur wurde erfolgreich abgeschlossen.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Case eImportResult.Fehler
                    clsTaskDialog.ZeigeMeldung(Nothing, "Prüfung abgebrochen", "Die Prüfung der Tabellenstruktur durch einen Fehler abgebrochen." & vbNewLine & vbNewLine & sErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End Select

        Catch ex As Exception

            Throw New Exception("Die Prüfung der Datenbankstruktur war nicht erfolgreich.", ex)

        Finally

            CloseConnection(chkUseTransaction.Checked)

            _InProgress = False

            LockControls()

        End Try

    End Sub

    ''' <summary>
    ''' Fills GUID_Daten in the source table through the worker, which also receives _App. This
    ''' method commits nothing, so any target transaction still open when the Finally runs is rolled
    ''' back there.
    ''' </summary>
    Private Sub CreateGUID()

        Dim sErrorMessage As String = ""

        Try

            _InProgress = True

            LockControls()

            Dim ListItem As ComboListItem
            Dim Result As eImportResult

            SaveSettings()

            InitApplication()

            StatusTextSetzen("Das Feld «GUID_Daten» wird in der Quell-Datenbank gefüllt...")
            Application.DoEvents()

            ListItem = cboProzedur.Properties.Items(cboProzedur.SelectedIndex)

            If Not SetConnection(chkUseTransaction.Checked) Then
                _InProgress = False
                LockControls()
                Exit Sub
            End If

            ' A new worker for each run, so earlier cancel flags do not carry over.
            _TransformData = New clsTransformData

            Result = _TransformData.Create_GUID_Daten(_qOLECnn, _App, sErrorMessage, ListItem.SourceTable)

            _InProgress = False

            LockControls()

            Select Case Result

                Case eImportResult.Benutzerabbruch

                Case eImportResult.Erfolgreich
                    clsTaskDialog.ZeigeMeldung(Nothing, "GUIDs erstellt", "Die Erstellung der GUIDs wurde erfolgreich abgeschlossen.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Case eImportResult.Fehler
                    clsTaskDialog.ZeigeMeldung(Nothing, "Erstellung der GUIDs abgebrochen", "Die Erstellung der GUIDs wurde durch einen Fehler abgebrochen." & vbNewLine & vbNewLine & sErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End Select

        Catch ex As Exception

            _InProgress = False

            Throw New Exception("Das Füllen des Feldes «GUID_Daten» war nicht erfolgreich.", ex)

        Finally

            CloseConnection(chkUseTransaction.Checked)

            _InProgress = False

            LockControls()

        End Try

    End Sub

    ''' <summary>
    ''' Fills ID_Daten in the source. Unlike CreateGUID, the worker gets neither _App nor the table
    ''' name, only the source connection.
    ''' </summary>
    Private Sub CreateID_Daten()

        Dim sErrorMessage As String = ""

        Try

            _InProgress = True

            LockControls()

            Dim ListItem As ComboListItem
            Dim Result As eImportResult

            SaveSettings()

            InitApplication()

            StatusTextSetzen("Das Feld «ID_Daten» wird in der Quell-Datenbank gefüllt...")
            Application.DoEvents()

            ListItem = cboProzedur.Properties.Items(cboProzedur.SelectedIndex)

            If Not SetConnection(chkUseTransaction.Checked) Then
                _InProgress = False
                LockControls()
                Exit Sub
            End If

            _TransformData = New clsTransformData

            Result = _TransformData.Create_ID_Daten(_qOLECnn, sErrorMessage)

            _InProgress = False

            LockControls()

            Select Case Result

                Case eImportResult.Benutzerabbruch

                Case eImportResult.Erfolgreich
                    clsTaskDialog.ZeigeMeldung(Nothing, "ID_Daten erstellt", "Die Erstellung der ID_Daten wurde erfolgreich abgeschlossen.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Case eImportResult.Fehler
                    clsTaskDialog.ZeigeMeldung(Nothing, "Erstellung der ID_Daten abgebrochen", "Die Erstellung der ID_Daten wurde durch einen Fehler abgebrochen." & vbNewLine & vbNewLine & sErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End Select

        Catch ex As Exception

            _InProgress = False

            Throw New Exception("Das Erstellen der ID_Daten war nicht erfolgreich.", ex)

        Finally

            CloseConnection(chkUseTransaction.Checked)

            _InProgress = False

            LockControls()

        End Try

    End Sub

    ''' <summary>
    ''' Creates the Beobachter records in the target and maps them in the source. On success, the
    ''' target transaction is committed here before the message. On error or cancel it stays open
    ''' and CloseConnection rolls it back.
    ''' </summary>
    Private Sub CreateBeobachter()

        Dim sErrorMessage As String = ""

        Try

            _InProgress = True

            LockControls()

            Dim ListItem As ComboListItem
            Dim Result As eImportResult

            SaveSettings()

            InitApplication()

            StatusTextSetzen("Beobachter werden erstellt und gemappt...")
            Application.DoEvents()

            ListItem = cboProzedur.Properties.Items(cboProzedur.SelectedIndex)

            If Not SetConnection(chkUseTransaction.Checked) Then
                _InProgress = False
                LockControls()
                Exit Sub
            End If

            _TransformData = New clsTransformData

            Result = _TransformData.ImportBeobachter(_qOLECnn, _App, sErrorMessage, ListItem.SourceTable)

            _InProgress = False

            LockControls()

            Select Case Result

                Case eImportResult.Benutzerabbruch

                Case eImportResult.Erfolgreich
                    ' The commit must come before the Finally, because CloseConnection rolls back
                    ' any transaction that is still open.
                    _App.Database.CommitTransaction()
                    clsTaskDialog.ZeigeMeldung(Nothing, "Beobachter erstellt", "Die Erstellung der Beobachter wurde erfolgreich abgeschlossen.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Case eImportResult.Fehler
                    clsTaskDialog.ZeigeMeldung(Nothing, "Erstellung der Beobachter abgebrochen", "Die Erstellung der Beobachter wurde durch einen Fehler abgebrochen." & vbNewLine & vbNewLine & sErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End Select

        Catch ex As Exception

            _InProgress = False

            Throw New Exception("Das Erstellen der Beobachter war nicht erfolgreich.", ex)

        Finally

            CloseConnection(chkUseTransaction.Checked)

            _InProgress = False

            LockControls()

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as CreateBeobachter for the Herkunft records: create in the target, map in the
    ''' source, and commit only on success.
    ''' </summary>
    Private Sub CreateHerkunft()

        Dim sErrorMessage As String = ""

        Try

            _InProgress = True

            LockControls()

            Dim ListItem As ComboListItem
            Dim Result As eImportResult

            SaveSettings()

            InitApplication()

            StatusTextSetzen("Herkunft wird erstellt und gemappt...")
            Application.DoEvents()

            ListItem = cboProzedur.Properties.Items(cboProzedur.SelectedIndex)

            If Not SetConnection(chkUseTransaction.Checked) Then
                _InProgress = False
                LockControls()
                Exit Sub
            End If

            _TransformData = New clsTransformData

            Result = _TransformData.ImportHerkunft(_qOLECnn, _App, sErrorMessage, ListItem.SourceTable)

            _InProgress = False

            LockControls()

            Select Case Result

                Case eImportResult.Benutzerabbruch

                Case eImportResult.Erfolgreich
                    ' Committed before the Finally; otherwise CloseConnection would roll these
                    ' writes back.
                    _App.Database.CommitTransaction()
                    clsTaskDialog.ZeigeMeldung(Nothing, "Herkunft erstellt", "Die Erstellung der Herkunft wurde erfolgreich abgeschlossen.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Case eImportResult.Fehler
                    clsTaskDialog.ZeigeMeldung(Nothing, "Erstellung der Herkunft abgebrochen", "Die Erstellung der Herkunft wurde durch einen Fehler abgebrochen." & vbNewLine & vbNewLine & sErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End Select

        Catch ex As Exception

            _InProgress = False

            Throw New Exception("Das Erstellen der Herkunft war nicht erfolgreich.", ex)

        Finally

            CloseConnection(chkUseTransaction.Checked)

            _InProgress = False

            LockControls()

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as CreateBeobachter for the Orte records, using the selected kind's source table.
    ''' </summary>
    Private Sub CreateOrte()

        Dim sErrorMessage As String = ""

        Try

            _InProgress = True

            LockControls()

            Dim ListItem As ComboListItem
            Dim Result As eImportResult

            SaveSettings()

            InitApplication()

            StatusTextSetzen("Orte werden erstellt und gemappt...")
            Application.DoEvents()

            ListItem = cboProzedur.Properties.Items(cboProzedur.SelectedIndex)

            If Not SetConnection(chkUseTransaction.Checked) Then
                _InProgress = False
                LockControls()
                Exit Sub
            End If

            _TransformData = New clsTransformData

            Result = _TransformData.ImportOrte(_qOLECnn, _App, sErrorMessage, ListItem.SourceTable)

            _InProgress = False

            LockControls()

            Select Case Result

                Case eImportResult.Benutzerabbruch

                Case eImportResult.Erfolgreich
                    ' As in the other mapping steps, only Erfolgreich commits; every other result
                    ' leaves the rollback to CloseConnection.
                    _App.Database.CommitTransaction()
                    clsTaskDialog.ZeigeMeldung(Nothing, "Orte erstellt", "Die Erstellung der Orte wurde erfolgreich abgeschlossen.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Case eImportResult.Fehler
                    clsTaskDialog.ZeigeMeldung(Nothing, "Erstellung der Orte abgebrochen", "Die Erstellung der Orte wurde durch einen Fehler abgebrochen." & vbNewLine & vbNewLine & sErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End Select

        Catch ex As Exception

            _InProgress = False

            Throw New Exception("Das Erstellen der Orte war nicht erfolgreich.", ex)

        Finally

            CloseConnection(chkUseTransaction.Checked)

            _InProgress = False

            LockControls()

        End Try

    End Sub

    ''' <summary>
    ''' Runs the worker's SQL preparation on the source table and passes the kind's CreateAufnahme
    ''' flag. It commits nothing itself, so any open target transaction is rolled back when the
    ''' Finally closes the connections.
    ''' </summary>
    Private Sub PrepareData()

        Dim sErrorMessage As String = ""

        Try

            _InProgress = True

            LockControls()

            Dim ListItem As ComboListItem
            Dim Result As eImportResult

            SaveSettings()

            InitApplication()

            StatusTextSetzen("Ausgangsdaten werden aufbereitet...")
            Application.DoEvents()

            ListItem = cboProzedur.Properties.Items(cboProzedur.SelectedIndex)

            If Not SetConnection(chkUseTransaction.Checked) Then
                _InProgress = False
                LockControls()
                Exit Sub
            End If

            _TransformData = New clsTransformData

            Result = _TransformData.TransformDataSQL(_qOLECnn, _App, sErrorMessage, ListItem.SourceTable, ListItem.CreateAufnahme)

            _InProgress = False

            LockControls()

            Select Case Result

                Case eImportResult.Benutzerabbruch

                Case eImportResult.Erfolgreich
                    clsTaskDialog.ZeigeMeldung(Nothing, "Ausgangsdaten vorbereitet", "Die Vorbereitung der Ausgangsdaten wurde erfolgreich abgeschlossen.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                Case eImportResult.Fehler
                    clsTaskDialog.ZeigeMeldung(Nothing, "Vorbereitung abgebrochen", "Die Vorbereitung der Ausgangsdaten wurde durch einen Fehler abgebrochen." & vbNewLine & vbNewLine & sErrorMessage, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
            End Select

        Catch ex As Exception

            _InProgress = False

            Throw New Exception("Die Aufbereitung der Ausgangsdaten war nicht erfolgreich.", ex)

        Finally

            CloseConnection(chkUseTransaction.Checked)

            _InProgress = False

            LockControls()

        End Try

    End Sub

    ''' <summary>
    ''' Runs the statements of an SQL file against the source. The file is checked before anything
    ''' is locked or opened. The worker receives the transaction flag and 500 as further arguments,
    ''' and the text it returns is shown in both the success and the failure dialog.
    ''' </summary>
    Private Sub SQLFile()

        Dim sErrorMessage As String = ""
        Dim sSQLFile As String = txtSQLFile.Value

        Try

            If sSQLFile = "" Then
                ' An empty field falls back to the .sql beside the executable, matching the
                ' default used by the selection handler.
                sSQLFile = Application.ExecutablePath.Replace(".exe", ".sql")
            End If

            If Not FileIO.FileSystem.FileExists(sSQLFile) Then

                clsTaskDialog.ZeigeMeldung(Nothing, "SQL-Datei nicht gefunden", "Die angegebene SQL-Datei ist nicht vorhanden.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                ' Leaves before _InProgress is set; the Finally still runs and only unlocks an
                ' already unlocked form.
                Exit Sub

            End If

            _InProgress = True

            LockControls()

            SaveSettings()

            Dim Result As eImportResult

            StatusTextSetzen("SQL-Datei wird abgearbeitet vorbereitet...")
            Application.DoEvents()

            InitApplication()

            If Not SetConnection(chkUseTransaction.Checked) Then
                _InProgress = False
                LockControls()
                Exit Sub
            End If

            _TransformData = New clsTransformData

            Result = _TransformData.ImportSQLBatch(_qOLECnn, sSQLFile, chkUseTransaction.Checked, 500, sErrorMessage)

            _InProgress = False

            LockControls()

            Select Case Result

                Case eImportResult.Benutzerabbruch

                Case eImportResult.Erfolgreich

                    clsGlobalFunctions.ShowTaskDialog(Me, Application.ProductName, "Bearbeitung erfolgreich", TaskDialogIcon.Information, sErrorMessage, TaskDialogCommonButtons.Close, "", 180, "", TaskDialogIcon.Information)

                Case eImportResult.Fehler

                    clsGlobalFunctions.ShowTaskDialog(Me, Application.ProductName, "Abarbeitung nicht erfolgreich", TaskDialogIcon.Error, sErrorMessage, TaskDialogCommonButtons.Close, "", 350, "", TaskDialogIcon.Information)

            End Select

        Catch ex As Exception

            _InProgress = False

            Throw New Exception("Das Verarbeiten der SQL-Datei war nicht erfolgreich.", ex)

        Finally

            CloseConnection(chkUseTransaction.Checked)

            _InProgress = False

            LockControls()

        End Try

    End Sub

    ''' <summary>
    ''' Builds an error dialog from the exception chain. The outer message becomes the heading, each
    ''' distinct inner message becomes a cause, and the method names from all stack traces form a
    ''' call list with repeats removed. The same data is logged through _App when it exists. Any
    ''' failure inside is swallowed, so reporting an error cannot raise a second one.
    ''' </summary>
    Private Sub ShowErrorMessage(ByRef exc As Exception, Optional sDebugInfo As String = "")

        Dim MyFrame As StackFrame
        Dim MyStackTrace As New StackTrace
        Dim sMethodName As String = ""
        Dim sModulFullname As String = ""
        Dim sErrorMessage As String = ""
        Dim sDetails As String = ""
        Dim sUrsachen As New Text.StringBuilder
        Dim sAufrufliste As New Text.StringBuilder
        Dim bStackEnd As Boolean = False

        Dim MyException As Exception = exc

        Try

            ' Frame 1 is the caller of this method, normally Menu_Clicked; its name and type go
            ' only into the log.
            MyFrame = MyStackTrace.GetFrame(1)
            sMethodName = MyFrame.GetMethod.Name
            sModulFullname = MyFrame.GetMethod.ReflectedType.FullName

            ' Begins with the outer trace. Each inner trace is inserted before it, so the combined
            ' text runs from the innermost exception outward.
            sAufrufliste.Append(exc.StackTrace.ToString())

            While Not bStackEnd

                If MyException IsNot Nothing Then

                    If MyException.InnerException IsNot Nothing Then
                        ' A message found anywhere in the collected causes is skipped, so the same
                        ' text wrapped twice appears only once.
                        If Not sUrsachen.ToString.Contains(MyException.InnerException.Message) Then     'Einmal hochstufen reicht
                            If sUrsachen.Length > 0 Then
                                sUrsachen.Append(vbNewLine)
                            End If
                            sUrsachen.Append(MyException.InnerException.Message)
                        End If


                        If sAufrufliste.Length > 0 Then
                            sAufrufliste.Insert(0, vbNewLine)
                        End If

                        sAufrufliste.Insert(0, MyException.InnerException.StackTrace)

                        ' Moves one level inward; the loop ends at the first exception that has no
                        ' inner exception.
                        MyException = MyException.InnerException
                    Else
                        Exit While
                    End If

                Else
                    Exit While
                End If

            End While

            If sUrsachen.Length > 0 Then
                sErrorMessage = "Ursache:" & vbNewLine & sUrsachen.ToString()
            End If

            Dim sPreviousFunction As String = ""

            If sAufrufliste.Length > 0 Then

                ' Walking the lines from the end starts at the outer trace's earliest caller,
                ' which gives the calls roughly in the order they were made.
                Dim aryCall As String() = Split(sAufrufliste.ToString, vbNewLine)

                sAufrufliste.Clear()

                For i = aryCall.GetUpperBound(0) To aryCall.GetLowerBound(0) Step -1

                    ' Lines without a "(" after the first character, such as an empty trace or a
                    ' separator line, name no function and are left out.
                    If aryCall(i).IndexOf("(") < 1 Then Continue For

                    ' Takes the text between the first character and the first "(" and trims it;
                    ' e.g. "   bei A.B.C(String s)" gives "bei A.B.C", and the next step strips
                    ' the prefix to leave "A.B.C".
                    Dim sFunction As String = aryCall(i).Substring(1, aryCall(i).IndexOf("(") - 1).Trim

                    If sFunction.StartsWith("bei ") Then
                        sFunction = sFunction.Substring(4).Trim
                    End If

                    ' Consecutive repeats collapse; e.g. a method that appears three lines in a
                    ' row, as in recursion, is listed once.
                    If sPreviousFunction <> sFunction Then
                        If sAufrufliste.Length > 0 Then
                            sAufrufliste.Append(vbNewLine)
                        End If
                        sAufrufliste.Append(sFunction)
                    End If

                    sPreviousFunction = sFunction

                Next

            End If

            If sAufrufliste.Length > 0 Then
                sDetails = "Aufrufliste: " & vbNewLine & sAufrufliste.ToString
            End If

            ' Clears any wait cursor a step may have left before the modal dialog opens.
            UseWaitCursor = False
            Cursor = Cursors.Default

            clsGlobalFunctions.ShowTaskDialog(Me, My.Application.Fehlertitel, exc.Message, TaskDialogIcon.Error, sErrorMessage, TaskDialogCommonButtons.Close, sDetails, 270, "Falls Sie den Fehler nicht selber eingrenzen können, geben Sie bitte diese Informationen an den Anwender-Support weiter.", TaskDialogIcon.Information)

            ' The null-conditional call skips logging when the error happened before
            ' InitApplication created _App.
            _App?.AddErrorLog(exc.Message, sModulFullname, sMethodName, sUrsachen.ToString, sAufrufliste.ToString, sDebugInfo)

        Catch ex As Exception
            ' do nothing
        End Try

    End Sub

End Class
