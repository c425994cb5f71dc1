''' <summary>
''' "Beobachter anlegen", "Herkunft anlegen" and "Orte anlegen": clsTransformData stores into the
''' target inside its transaction, as frmMain runs them with the transaction box ticked.
''' </summary>
Public Class DomainTests

    ''' <summary>
    ''' A GUID placed in the target beforehand, in the braced upper-case form the GUID columns hold,
    ''' so a test can see an existing entry reused.
    ''' </summary>
    Private Const GuidSchulz As String = "{11111111-2222-3333-4444-555555555555}"

    ''' <summary>
    ''' Runs the command on the source file inside a target transaction and commits; gives the
    ''' target file.
    ''' </summary>
    Private Shared Function Run(ByVal sQuelle As String, ByVal Befehl As Func(Of clsTransformData, Object, AK.MultiBaseCS.BaseClasses.clsApplication, eImportResult), Optional ByVal sZielSQL As String = "") As String
        Dim oApp = NewApp()
        ' The target's file path, which the connection's DataSource resolves, also through a .udl.
        Dim sZiel As String = oApp.Database.OLEDBConnection.DataSource
        ' Seed rows go in before the transaction starts, so they count as existing data.
        If sZielSQL <> "" Then Query(sZiel, sZielSQL)
        Dim qCnn = Connect(sQuelle)
        oApp.Database.BeginTransaction()

        ' Each command gets a fresh clsTransformData, the open source connection and the app whose
        ' transaction is open.
        Assert.Equal(eImportResult.Erfolgreich, Befehl(New clsTransformData, qCnn, oApp))

        ' The commit comes before returning, so the assertions read the stored rows from the file.
        oApp.Database.CommitTransaction()
        oApp.Database.CloseConnection()
        qCnn.Close()
        Return sZiel
    End Function

    <Fact>
    Public Sub ImportBeobachterStoresEachNewNameOnceAndMapsTheSource()
        Dim sQuelle As String = NewDatabase("CREATE TABLE tblDaten (Beobachter TEXT, GUID_Beobachter TEXT, Erfasser_Vorname TEXT, Erfasser_Nachname TEXT);" &
            "INSERT INTO tblDaten VALUES ('Meier, Hans', NULL, 'Hans', 'Meier'), ('Meier, Hans', NULL, 'Hans', 'Meier'), ('Schulz, Eva', NULL, 'Eva', 'Schulz');")

        ' Schulz already exists in the target, and Meier appears twice in the source.
        Dim sZiel As String = Run(sQuelle, Function(t, q, a) t.ImportBeobachter(q, a, "", "tblDaten"),
                                  "INSERT INTO tblBeobachter (GUID_Beobachter, Beobachter) VALUES ('" & GuidSchulz & "', 'Schulz, Eva');")

        ' The preset Schulz plus one Meier make 2. The repeated Meier adds nothing, and Schulz is
        ' not stored again.
        Assert.Equal(2L, Query(sZiel, "SELECT COUNT(*) FROM tblBeobachter"))
        Dim sMeier As String = Query(sZiel, "SELECT GUID_Beobachter FROM tblBeobachter WHERE Beobachter = 'Meier, Hans' AND Vorname = 'Hans' AND Nachname = 'Meier'")
        ' A new GUID is braced, upper-case hex, 38 characters in all.
        Assert.Matches("^\{[0-9A-F-]{36}\}$", sMeier)
        ' Both Meier source rows are written back with the new GUID.
        Assert.Equal(2L, Query(sQuelle, "SELECT COUNT(*) FROM tblDaten WHERE GUID_Beobachter = '" & sMeier & "'"))
        Assert.Equal(GuidSchulz, Query(sQuelle, "SELECT GUID_Beobachter FROM tblDaten WHERE Beobachter = 'Schulz, Eva'"))
    End Sub

    <Fact>
    Public Sub ImportHerkunftStoresEachNewOriginOnceAndMapsTheSource()
        Dim sQuelle As String = NewDatabase("CREATE TABLE tblDaten (Herkunft TEXT, GUID_Herkunft TEXT, Herkunft_Kontakt TEXT, Herkunft_Erfassungstyp TEXT, Herkunft_Bem TEXT);" &
            "INSERT INTO tblDaten VALUES ('Kartierung', NULL, 'Amt', 'Zählung', 'Bem'), ('Kartierung', NULL, 'Amt', 'Zählung', 'Bem'), ('Altdaten', NULL, '', '', '');")

        ' Altdaten is preset in the target. The constant serves only as a known GUID.
        Dim sZiel As String = Run(sQuelle, Function(t, q, a) t.ImportHerkunft(q, a, "", "tblDaten"),
                                  "INSERT INTO tblHerkunft (GUID_Herkunft, Herkunft) VALUES ('" & GuidSchulz & "', 'Altdaten');")

        Assert.Equal(2L, Query(sZiel, "SELECT COUNT(*) FROM tblHerkunft"))
        ' Kontakt, Erfassungstyp and Bemerkung come from the Herkunft_ source columns.
        Dim sNeu As String = Query(sZiel, "SELECT GUID_Herkunft FROM tblHerkunft WHERE Herkunft = 'Kartierung' AND Kontakt = 'Amt' AND Erfassungstyp = 'Zählung' AND Bemerkung = 'Bem'")
        Assert.Equal(2L, Query(sQuelle, "SELECT COUNT(*) FROM tblDaten WHERE GUID_Herkunft = '" & sNeu & "'"))
        Assert.Equal(GuidSchulz, Query(sQuelle, "SELECT GUID_Herkunft FROM tblDaten WHERE Herkunft = 'Altdaten'"))
    End Sub

    <Fact>
    Public Sub ImportOrteStoresEachPlaceWithItsWgs84Point()
        ' Nidda appears twice with the same coordinates. The third row has no name and no
        ' coordinates.
        Dim sQuelle As String = NewDatabase("CREATE TABLE tblDaten (Ortsbezeichnung TEXT, X INT, Y INT, Toleranz TEXT, G_PROBESTELLEN_ID TEXT, G_PROBESTELLEN_LAENGE INT, " &
            "G_PROBESTELLEN_BREITE INT, G_ABSCHNITT TEXT, G_GEWASESSERTYP TEXT, GUID_Ort TEXT);" &
            "INSERT INTO tblDaten VALUES ('Nidda', 3477733, 5553735, 'genau bis 100 m', 'P1', 100, 5, 'A', 'Bach', NULL), " &
            "('Nidda', 3477733, 5553735, 'genau bis 100 m', 'P1', 100, 5, 'A', 'Bach', NULL), (NULL, NULL, NULL, 'ungenau', NULL, NULL, NULL, NULL, 'Stillgewässer', NULL);")

        Dim sZiel As String = Run(sQuelle, Function(t, q, a) t.ImportOrte(q, a, "", "tblDaten"))

        ' One place for Nidda and one for the nameless row.
        Assert.Equal(2L, Query(sZiel, "SELECT COUNT(*) FROM tblOrte"))
        ' These are the ID values expected for Nidda's Toleranz and water type texts.
        Dim sNidda As String = Query(sZiel, "SELECT GUID_Ort FROM tblOrte WHERE Ortsbezeichnung = 'Nidda' AND ID_Ortstyp = 18 AND ID_Toleranz = 1 AND ID_Gewaessertyp = 18")
        ' The nameless row is stored under "Ohne Ortsbezeichnung".
        Assert.Equal(1L, Query(sZiel, "SELECT COUNT(*) FROM tblOrte WHERE Ortsbezeichnung = 'Ohne Ortsbezeichnung' AND ID_Toleranz = 9 AND ID_Gewaessertyp = 14"))
        Assert.Equal(2L, Query(sQuelle, "SELECT COUNT(*) FROM tblDaten WHERE GUID_Ort = '" & sNidda & "'"))
        ' The point as PROJ gives it for DHDN / Gauss-Krüger zone 3 with the DHDN datum shift.
        Assert.Equal(1L, Query(sZiel, "SELECT COUNT(*) FROM tblGeometrie"))
        ' Only Nidda gets a geometry row. The precision 4 compares both values rounded to four
        ' decimals, so 8.68761 is checked as 8.6876.
        Assert.Equal(8.68761, CDbl(Query(sZiel, "SELECT xWGS84 FROM tblGeometrie WHERE GUID_Ort = '" & sNidda & "'")), 4)
        Assert.Equal(50.1194, CDbl(Query(sZiel, "SELECT yWGS84 FROM tblGeometrie WHERE GUID_Ort = '" & sNidda & "'")), 4)
    End Sub

End Class
