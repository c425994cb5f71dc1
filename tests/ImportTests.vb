''' <summary>
''' "Bulk-Import starten": clsImport.BulkImport and ImportAufnahmen into a target, with the
''' transaction box ticked, as frmMain.BulkImport runs them.
''' clsImport.Import, which the window does not reach, as a caller runs it.
''' </summary>
Public Class ImportTests

    ''' <summary>
    ''' Source columns: X, Y and EPSG give the point, K_LNG1 and K_LNG2 counts, and the Benutzer_
    ''' column a detail.
    ''' </summary>
    Private Const Quelle As String = "CREATE TABLE tblDaten (ID_Daten INT, GUID_Daten TEXT, ID_Art INT, Beobachter TEXT, X INT, Y INT, EPSG INT, K_LNG1 INT, K_LNG2 INT, Benutzer_Wasser_Temp TEXT);"
    ''' <summary>
    ''' A valid row. Its GUID is unbraced and lower-case, while the target stores braced upper-case.
    ''' The point is the same Gauss-Krüger one as in DomainTests.
    ''' </summary>
    Private Const Zeile1 As String = "(1, 'a0000000-0000-0000-0000-000000000001', 10, 'Meier', 3477733, 5553735, 31467, 2, 0, '12')"
    ''' <summary>
    ''' A row with zero coordinates, EPSG, counts and no detail value.
    ''' </summary>
    Private Const Zeile2 As String = "(2, 'a0000000-0000-0000-0000-000000000002', 11, 'Meier', 0, 0, 0, 0, 0, NULL)"

    ''' <summary>
    ''' Every test passes this same read-only list entry to the import.
    ''' </summary>
    Private Shared ReadOnly Liste As New ComboListItem("Import", "{0B7D93A4-2E61-4F0C-8A5B-3C9E1D7F2A46}", "tblDaten", False, 46, True)

    ''' <summary>
    ''' One run of the import inside a target transaction, committed when it succeeds and rolled back
    ''' otherwise.
    ''' </summary>
    Private Shared Function Import(ByVal oApp As AK.MultiBaseCS.BaseClasses.clsApplication, ByVal sQuelle As String, Optional ByVal oImport As clsImport = Nothing) As eImportResult
        ' A caller passes its own importer to hook Progress or set CancelImport.
        If oImport Is Nothing Then oImport = New clsImport(oApp)
        oApp.Database.BeginTransaction()
        Dim Result As eImportResult = oImport.BulkImport(Connect(sQuelle), Liste, "")
        ' A failed or cancelled run is rolled back, so it leaves no trace in the target.
        If Result = eImportResult.Erfolgreich Then oApp.Database.CommitTransaction() Else oApp.Database.RollbackTransaction()
        Return Result
    End Function

    <Fact>
    Public Sub BulkImportWritesEachNewObservationWithItsCountsDetailsPointAndObserver()
        Dim oApp = NewApp()
        Dim sZiel As String = oApp.Database.OLEDBConnection.DataSource
        ' The second row repeats the first GUID_Daten, the third has no species.
        Dim sQuelle As String = NewDatabase(Quelle & "INSERT INTO tblDaten VALUES " & Zeile1 & ", " & Zeile1.Replace("(1,", "(2,") & ", " &
                                            "(3, 'a0000000-0000-0000-0000-000000000003', 0, 'Schulz', 0, 0, 0, 0, 0, NULL), " & Zeile2.Replace("(2,", "(4,") & ";")

        Assert.Equal(eImportResult.Erfolgreich, Import(oApp, sQuelle))

        ' Of four source rows only 1 and 4 are stored: row 2 repeats a GUID and row 3 has ID_Art
        ' 0. They are numbered 1 and 2 in the target, which does not keep the source ID 4.
        Assert.Equal("1:{A0000000-0000-0000-0000-000000000001},2:{A0000000-0000-0000-0000-000000000002}",
                     Query(sZiel, "SELECT group_concat(ID_Daten || ':' || GUID_Daten) FROM (SELECT * FROM tblDaten ORDER BY ID_Daten)"))
        ' A single count row. Its Anzahl 2 is Zeile1's K_LNG1.
        Assert.Equal("1:1497:2", Query(sZiel, "SELECT group_concat(ID_Daten || ':' || ID_Anzahltyp || ':' || Anzahl) FROM tblDatenAnzahl"))
        ' Benutzer_Wasser_Temp becomes a detail named "Wasser Temp" holding 12. Row 4's NULL adds
        ' no detail.
        Assert.Equal("{A0000000-0000-0000-0000-000000000001}:Wasser Temp:12", Query(sZiel, "SELECT group_concat(GUID_Daten || ':' || Bezeichnung || ':' || Wert) FROM tblDatenDetails"))
        ' X and Y under EPSG 31467 are stored converted to WGS84 degrees.
        Assert.Equal(8.68761, CDbl(Query(sZiel, "SELECT xWGS84 FROM tblDaten WHERE ID_Daten = 1")), 4)
        Assert.Equal(50.1194, CDbl(Query(sZiel, "SELECT yWGS84 FROM tblDaten WHERE ID_Daten = 1")), 4)
        ' Both stored observations point to the one Meier observer.
        Assert.Equal(2L, Query(sZiel, "SELECT COUNT(*) FROM tblDaten d, tblBeobachter b WHERE d.GUID_Beobachter = b.GUID_Beobachter AND b.Beobachter = 'Meier'"))
        ' Schulz occurs only on the skipped row 3, so no observer is stored for it.
        Assert.Equal(1L, Query(sZiel, "SELECT COUNT(*) FROM tblBeobachter"))
        ' The run's tblImport row has Flag_Commit set, and the stored observation carries its
        ' GUID_Import.
        Assert.Equal(1L, Query(sZiel, "SELECT COUNT(*) FROM tblImport i, tblDaten d WHERE i.Flag_Commit <> 0 AND d.GUID_Import = i.GUID_Import AND d.ID_Daten = 1"))
        Assert.Equal(1L, Query(sZiel, "SELECT COUNT(*) FROM tblImport"))
    End Sub

    <Fact>
    Public Sub ImportStoresEachNewObservationWithItsObserverOriginPointCountAndDetail()
        Dim oApp = NewApp()
        Dim sZiel As String = oApp.Database.OLEDBConnection.DataSource
        ' The second row repeats the first GUID_Daten, the third has no species; there is no ID_Art_Negativnachweis column.
        Dim sQuelle As String = NewDatabase("CREATE TABLE tblDaten (GUID_Daten TEXT, ID_Art INT, ID_Verwendung INT, Beobachter TEXT, Herkunft TEXT, xWGS84 DOUBLE, yWGS84 DOUBLE, Anzahl_min INT, Benutzer_Wasser_Temp TEXT);" &
            "INSERT INTO tblDaten VALUES ('a0000000-0000-0000-0000-000000000001', 10, 7, 'Meier', 'Kartierung', 8.5, 50.1, 3, '12'), " &
            "('a0000000-0000-0000-0000-000000000001', 11, 0, 'Schulz', NULL, 0, 0, NULL, NULL), ('a0000000-0000-0000-0000-000000000002', 0, 0, 'Schulz', NULL, 0, 0, NULL, NULL);")
        oApp.Database.BeginTransaction()

        ' Import takes the source's xWGS84 and yWGS84 directly, with no X, Y or EPSG columns.
        Assert.Equal(eImportResult.Erfolgreich, New clsImport(oApp).Import(Connect(sQuelle), Liste, ""))
        oApp.Database.CommitTransaction()

        ' In SQLite, || with a NULL yields NULL and group_concat skips NULLs. So this one string
        ' also proves that observer and origin were joined. It holds only the first row, with
        ' Anzahl_min as AnzahlMin and ID_Verhalten 0.
        Assert.Equal("{A0000000-0000-0000-0000-000000000001}|10|Meier|Kartierung|8.5|50.1|3|7|0", Query(sZiel, "SELECT group_concat(d.GUID_Daten || '|' || ID_Art || '|' || b.Beobachter || '|' || h.Herkunft || '|' || " &
                     "xWGS84 || '|' || yWGS84 || '|' || AnzahlMin || '|' || ID_Verwendung || '|' || ID_Verhalten) FROM tblDaten d LEFT JOIN tblBeobachter b ON d.GUID_Beobachter = b.GUID_Beobachter LEFT JOIN tblHerkunft h ON d.GUID_Herkunft = h.GUID_Herkunft"))
        Assert.Equal("{A0000000-0000-0000-0000-000000000001}:Wasser Temp:12", Query(sZiel, "SELECT group_concat(GUID_Daten || ':' || Bezeichnung || ':' || Wert) FROM tblDatenDetails"))
        ' One committed import is linked to the stored observation.
        Assert.Equal(1L, Query(sZiel, "SELECT COUNT(*) FROM tblImport i, tblDaten d WHERE i.Flag_Commit <> 0 AND d.GUID_Import = i.GUID_Import"))
    End Sub

    <Fact>
    Public Sub ImportAufnahmenStoresOneEventPerGroupWithItsDetails()
        Dim oApp = NewApp()
        Dim sZiel As String = oApp.Database.OLEDBConnection.DataSource
        ' Two rows share GUID_Group ...001 and differ only in F_ABSCHNITT. The third row, mostly
        ' NULL, forms group ...002.
        Dim sQuelle As String = NewDatabase("CREATE TABLE tblDaten (GUID_Ort TEXT, Datum DATETIME, Monat INT, Jahr INT, GUID_Group TEXT, HERAUSGABEGENAUIGKEIT TEXT, Verwendung TEXT, " &
            "Weitere_Beobachter TEXT, F_PROBESTELLEN_ID TEXT, GUID_Beobachter TEXT, X INT, Y INT, EPSG INT, F_BEHOERDE TEXT, F_LAGEBESCHREIBUNG TEXT, F_ABSCHNITT TEXT, " &
            "F_STRECKEN_LAENGE INT, F_STRECKEN_BREITE INT, F_ANLASS TEXT, F_ANLASS_SONSTIGES TEXT, F_GERAET TEXT, F_STROMART TEXT, F_FANGEFFEKTIVITAET TEXT, F_ERFASSUNGSTYP TEXT, F_BEMERKUNG TEXT);" &
            "INSERT INTO tblDaten VALUES ('c0000000-0000-0000-0000-000000000001', '2020-05-13', 5, 2020, 'b0000000-0000-0000-0000-000000000001', NULL, NULL, " &
            "'Eva', 'P7', NULL, 3477733, 5553735, 31467, 'OFB RP KS', 'am Wehr', 'A2', 120, 0, 'Bestandsaufnahme', NULL, 'EFGI 650', 'Gleichstrom', '3', NULL, 'gut'), " &
            "('c0000000-0000-0000-0000-000000000001', '2020-05-13', 5, 2020, 'b0000000-0000-0000-0000-000000000001', NULL, NULL, " &
            "'Eva', 'P7', NULL, 3477733, 5553735, 31467, 'OFB RP KS', 'am Wehr', 'A3', 120, 0, 'Bestandsaufnahme', NULL, 'EFGI 650', 'Gleichstrom', '3', NULL, 'gut'), " &
            "(NULL, NULL, NULL, NULL, 'b0000000-0000-0000-0000-000000000002', NULL, NULL, NULL, NULL, NULL, 0, 0, 0, NULL, NULL, NULL, 0, 0, NULL, NULL, NULL, NULL, NULL, NULL, NULL);")
        oApp.Database.BeginTransaction()

        Assert.Equal(eImportResult.Erfolgreich, New clsImport(oApp).ImportAufnahmen(Connect(sQuelle), Liste, ""))
        oApp.Database.CommitTransaction()

        ' One event per GUID_Group: 2.
        Assert.Equal(2L, Query(sZiel, "SELECT COUNT(*) FROM tblAufnahmen"))
        ' The event's GUID is the group GUID, braced and upper-case. Its point is converted from
        ' Gauss-Krüger as in BulkImport.
        Assert.Equal(1L, Query(sZiel, "SELECT COUNT(*) FROM tblAufnahmen WHERE GUID_Aufnahme = '{B0000000-0000-0000-0000-000000000001}' AND WeitereBeobachter = 'Eva' " &
                                      "AND Lagebeschreibung = 'am Wehr' AND Bemerkung = 'gut' AND ROUND(xWGS84, 4) = 8.6876 AND ROUND(yWGS84, 4) = 50.1194"))
        ' Each element is ID_UF:Wert:ID_Auswahl, in ID_UF order. A NULL Wert would drop its
        ' element from group_concat, so "121::1508" shows an empty text Wert beside an ID_Auswahl.
        ' EFGI 650, 120 and P7 are stored as text with ID_Auswahl 0.
        Assert.Equal("121::1508,122::1498,123:3:3,124:EFGI 650:0,126:120:0,127::1512,131:P7:0",
                     Query(sZiel, "SELECT group_concat(ID_UF || ':' || Wert || ':' || ID_Auswahl) FROM (SELECT * FROM tblAufnahmenDetails WHERE GUID_Aufnahme = '{B0000000-0000-0000-0000-000000000001}' ORDER BY ID_UF)"))
        ' The all-NULL group gets an event but no detail rows.
        Assert.Equal(0L, Query(sZiel, "SELECT COUNT(*) FROM tblAufnahmenDetails WHERE GUID_Aufnahme = '{B0000000-0000-0000-0000-000000000002}'"))
    End Sub

    <Fact>
    Public Sub SecondImportNumbersOnAfterTheFirstAndReusesTheObserver()
        Dim oApp = NewApp()
        Dim sZiel As String = oApp.Database.OLEDBConnection.DataSource
        ' The first import stores Zeile1 as ID_Daten 1.
        Assert.Equal(eImportResult.Erfolgreich, Import(oApp, NewDatabase(Quelle & "INSERT INTO tblDaten VALUES " & Zeile1 & ";")))

        ' The second source also numbers its row 1. The target continues at 2 instead of copying
        ' the source ID.
        Assert.Equal(eImportResult.Erfolgreich, Import(oApp, NewDatabase(Quelle & "INSERT INTO tblDaten VALUES " & Zeile2.Replace("(2,", "(1,") & ";")))

        Assert.Equal("{A0000000-0000-0000-0000-000000000002}", Query(sZiel, "SELECT GUID_Daten FROM tblDaten WHERE ID_Daten = 2"))
        ' Both runs use Meier, and the second run reuses the stored observer.
        Assert.Equal(1L, Query(sZiel, "SELECT COUNT(*) FROM tblBeobachter"))
    End Sub

    <Fact>
    Public Sub UnsupportedEpsgStopsTheImportAndLeavesTheTargetAsItWas()
        Dim oApp = NewApp()
        Dim sZiel As String = oApp.Database.OLEDBConnection.DataSource
        ' The second row gets coordinates 1, 1 under EPSG 4711, a code the import stops on.
        Dim sQuelle As String = NewDatabase(Quelle & "INSERT INTO tblDaten VALUES " & Zeile1 & ", " & Zeile2.Replace(" 0, 0, 0, 0, 0, NULL)", " 1, 1, 4711, 0, 0, NULL)") & ";")
        ' Closes the message that the stop shows.
        Dim tMeldung As New Timer With {.Interval = 100}
        ' Every 100 ms the timer closes each open form, so the stop's message cannot wait for a
        ' click. ToList copies OpenForms first, because closing a form removes it from that
        ' collection during the loop.
        AddHandler tMeldung.Tick, Sub() Application.OpenForms.OfType(Of Form).ToList.ForEach(Sub(f) f.Close())
        tMeldung.Start()

        ' The stop reports Benutzerabbruch, so Import rolls back.
        Assert.Equal(eImportResult.Benutzerabbruch, Import(oApp, sQuelle))
        ' Stopped so that later tests keep their forms.
        tMeldung.Stop()

        ' The valid first row is gone too, and neither an import record nor an observer remains.
        Assert.Equal(0L, Query(sZiel, "SELECT (SELECT COUNT(*) FROM tblDaten) + (SELECT COUNT(*) FROM tblImport) + (SELECT COUNT(*) FROM tblBeobachter)"))
    End Sub

    <Fact>
    Public Sub CancelledImportLeavesTheTargetAsItWas()
        Dim oApp = NewApp()
        Dim sZiel As String = oApp.Database.OLEDBConnection.DataSource
        ' Three rows: Zeile1, Zeile2, and a copy of Zeile2 with ID 3 and its own GUID.
        Dim sQuelle As String = NewDatabase(Quelle & "INSERT INTO tblDaten VALUES " & Zeile1 & ", " & Zeile2 & ", " & Zeile2.Replace("(2, 'a0000000-0000-0000-0000-000000000002'", "(3, 'a0000000-0000-0000-0000-000000000003'") & ";")
        Dim oImport As New clsImport(oApp)
        ' The handler cancels when progress reports 2, partway through the rows.
        AddHandler oImport.Progress, Sub(nValue, sText) If nValue = 2 Then oImport.CancelImport = True

        Assert.Equal(eImportResult.Benutzerabbruch, Import(oApp, sQuelle, oImport))

        ' The rollback removes whatever the run had stored.
        Assert.Equal(0L, Query(sZiel, "SELECT (SELECT COUNT(*) FROM tblDaten) + (SELECT COUNT(*) FROM tblImport) + (SELECT COUNT(*) FROM tblBeobachter)"))
        ' Without a transaction the row buffered before the cancel is not written either.
        oImport.CancelImport = False
        ' No transaction is open here, so nothing could be rolled back.
        Assert.Equal(eImportResult.Benutzerabbruch, oImport.BulkImport(Connect(sQuelle), Liste, ""))
        ' The count reads 0, so nothing was written before the cancel.
        Assert.Equal(0L, Query(sZiel, "SELECT COUNT(*) FROM tblDaten"))
    End Sub

End Class
