' The windows, their dialogs and the timers that answer them belong to the whole process, so the
' test classes run one after the other.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The window's lock while "Bulk-Import starten" runs, and the target transaction of "Orte anlegen",
''' clicked as a user clicks the ribbon.
''' </summary>
Public Class WindowLockTests

    Private Shared Function Schalter(ByVal oControl As Control, ByVal sName As String) As Button
        For Each oKind As Control In oControl.Controls
            Dim oSchalter As Button = If(oKind.AccessibleName = sName, TryCast(oKind, Button), Schalter(oKind, sName))
            If oSchalter IsNot Nothing Then Return oSchalter
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub CancelAnsweredNoLeavesTheRunningImportLockedUntilItEnds()
        Dim sZiel As String = NewApp().Database.OLEDBConnection.DataSource
        Dim sQuelle As String = NewDatabase("CREATE TABLE tblDaten (ID_Daten INT, GUID_Daten TEXT, ID_Art INT, Beobachter TEXT, X INT, Y INT, EPSG INT);" &
            "WITH RECURSIVE n(i) AS (SELECT 1 UNION ALL SELECT i + 1 FROM n WHERE i < 200) " &
            "INSERT INTO tblDaten SELECT i, printf('{A0000000-0000-0000-0000-%012d}', i), 10, 'Meier', 3477733, 5553735, 31467 FROM n;")
        Dim aGesperrt As New List(Of Boolean)
        Using frm As New frmMain
            frm.Show()
            frm.cboProzedur.SelectedIndex = 0
            frm.txtQuelle.Value = sQuelle
            frm.txtZiel.Value = sZiel
            frm.chkUseTransaction.Checked = True
            Dim btnAbbrechen As Button = Schalter(frm, "Aktion abbrechen")
            Dim btnIDDaten As Button = Schalter(frm, "ID_Daten anlegen")
            ' Answers each dialog by closing it: the question with No, the final message with OK.
            Dim tMeldung As New Timer With {.Interval = 100}
            AddHandler tMeldung.Tick, Sub() Application.OpenForms.OfType(Of Form).Where(Function(f) f IsNot frm).ToList.ForEach(Sub(f) f.Close())
            ' Clicks "Aktion abbrechen" once while the import runs, then notes whether the window is still locked.
            Dim tBenutzer As New Timer With {.Interval = 50}
            AddHandler tBenutzer.Tick, Sub()
                                           If aGesperrt.Count > 0 OrElse Not btnAbbrechen.Enabled Then Return
                                           btnAbbrechen.PerformClick()
                                           aGesperrt.Add(btnAbbrechen.Enabled AndAlso Not btnIDDaten.Enabled AndAlso Not frm.txtQuelle.Enabled)
                                       End Sub
            tMeldung.Start()
            tBenutzer.Start()

            Schalter(frm, "Bulk-Import starten").PerformClick()
            tBenutzer.Stop()
            tMeldung.Stop()

            Assert.Equal({True}, aGesperrt)
            Assert.True(btnIDDaten.Enabled AndAlso Not btnAbbrechen.Enabled)
        End Using
        Assert.Equal(200L, Query(sZiel, "SELECT COUNT(*) FROM tblDaten"))
    End Sub

    <Fact>
    Public Sub OrteAnlegenRollsBackAFailedRunAndCommitsASuccessfulOne()
        Dim sZiel As String = NewApp().Database.OLEDBConnection.DataSource
        Query(sZiel, "INSERT INTO tblGeometrie VALUES ('{C1}', 8.5, 50.1);")
        Dim sSpalten As String = "CREATE TABLE tblDaten (Ortsbezeichnung TEXT, X INT, Y INT, Toleranz TEXT, GUID_Ort TEXT"
        Dim sEinfuegen As String = "); INSERT INTO tblDaten (Ortsbezeichnung, X, Y) VALUES ('Nidda', 3477733, 5553735);"
        Using frm As New frmMain
            frm.Show()
            frm.cboProzedur.SelectedIndex = 0
            frm.txtZiel.Value = sZiel
            frm.chkUseTransaction.Checked = True
            Dim tMeldung As New Timer With {.Interval = 100}
            AddHandler tMeldung.Tick, Sub() Application.OpenForms.OfType(Of Form).Where(Function(f) f IsNot frm).ToList.ForEach(Sub(f) f.Close())
            tMeldung.Start()

            ' Without the sampling columns the step fails after it has cleared tblGeometrie.
            frm.txtQuelle.Value = NewDatabase(sSpalten & sEinfuegen)
            Schalter(frm, "Orte anlegen").PerformClick()
            Assert.Equal("{C1}", Query(sZiel, "SELECT group_concat(GUID_Ort) FROM tblGeometrie"))

            frm.txtQuelle.Value = NewDatabase(sSpalten & ", G_PROBESTELLEN_ID TEXT, G_PROBESTELLEN_LAENGE INT, G_PROBESTELLEN_BREITE INT, G_ABSCHNITT TEXT, G_GEWASESSERTYP TEXT" & sEinfuegen)
            Schalter(frm, "Orte anlegen").PerformClick()
            tMeldung.Stop()
        End Using
        Assert.Equal(1L, Query(sZiel, "SELECT COUNT(*) FROM tblOrte o, tblGeometrie g WHERE o.GUID_Ort = g.GUID_Ort AND o.Ortsbezeichnung = 'Nidda'"))
    End Sub

End Class
