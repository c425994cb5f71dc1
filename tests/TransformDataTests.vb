''' <summary>
''' "Daten aufbereiten", "GUID_Daten anlegen", "ID_Daten anlegen" and "SQL-Datei ausführen":
''' clsTransformData on a source file, as frmMain runs them; SetGUID_Group as a caller runs it.
''' </summary>
Public Class TransformDataTests

    ''' <summary>
    ''' In a LIKE pattern each underscore matches one character, so only a braced value with the
    ''' 8-4-4-4-12 hyphen layout of a GUID matches; SQLite's LIKE ignores case for ASCII letters.
    ''' </summary>
    Private Const GuidForm As String = "'{________-____-____-____-____________}'"

    <Fact>
    Public Sub TransformDataSQLMapsTextsAndGroupsRows()
        ' Rows 1 and 2 share place, coordinates and date, while row 3 has the next day, so
        ' grouping has to give exactly two groups; row 1 also carries padded names and lower-case
        ' text.
        Dim sFile As String = NewDatabase(TblDaten &
            "INSERT INTO tblDaten (ID_Daten, Toleranz, Verhalten, Erfasser_Nachname, Erfasser_Vorname, MB_Gebiet, DatumText, X, Y, GUID_Ort) VALUES " &
            "(1, 'genau bis 100 m', 'eiablage', ' Muster ', 'Max ', 'Punktkoordinate mit Gebiet', '13.05.2020', 10, 20, '{A}'), " &
            "(2, 'genau bis 100 m', 'Fliegend', 'Meier', NULL, NULL, '13.05.2020', 10, 20, '{A}'), " &
            "(3, 'genau bis 100 m', 'Fliegend', 'Meier', '', NULL, '14.05.2020', 10, 20, '{A}');")

        Assert.Equal(eImportResult.Erfolgreich, New clsTransformData().TransformDataSQL(Connect(sFile), NewApp(), "", "tblDaten", True))

        ' For row 1 the text "genau bis 100 m" has to map to ID_Toleranz 1 and "eiablage" to
        ' ID_Verhalten 4, in spite of its case; the observer becomes "Nachname, Vorname" with both
        ' parts trimmed; and Flag_Basisort has to end up set.
        Assert.Equal("1|4|Muster, Max|1", Query(sFile, "SELECT ID_Toleranz || '|' || ID_Verhalten || '|' || Beobachter || '|' || (Flag_Basisort <> 0) FROM tblDaten WHERE ID_Daten = 1"))
        ' With a NULL first name only the surname is kept, with no trailing comma.
        Assert.Equal("Meier", Query(sFile, "SELECT Beobachter FROM tblDaten WHERE ID_Daten = 2"))
        ' Two distinct GUIDs mean row 3 got a group of its own and did not go without one, since
        ' one shared value would count as one.
        Assert.Equal(2L, Query(sFile, "SELECT COUNT(DISTINCT GUID_Group) FROM tblDaten WHERE GUID_Group LIKE " & GuidForm))
        Assert.Equal(1L, Query(sFile, "SELECT COUNT(*) FROM tblDaten a, tblDaten b WHERE a.ID_Daten = 1 AND b.ID_Daten = 2 AND a.GUID_Group = b.GUID_Group"))

        ' A cancel while the rows are grouped ends the run as cancelled.
        Dim oTransformData As New clsTransformData
        ' The lambda captures oTransformData and raises its cancel flag from the progress event
        ' whose text marks the grouping step, so the run has to stop there.
        AddHandler oTransformData.StartProgress, Sub(nMin, nMax, sText) If sText = "GUIDs werden gefüllt..." Then oTransformData.CancelImport = True
        Assert.Equal(eImportResult.Benutzerabbruch, oTransformData.TransformDataSQL(Connect(sFile), NewApp(), "", "tblDaten", True))
    End Sub

    <Fact>
    Public Sub TransformDataSQLKeepsAnIDAlreadySet()
        ' ID_Toleranz is already 3, although the same text maps to 1 in the first test, so the row
        ' checks that the mapping does not overwrite it.
        Dim sFile As String = NewDatabase(TblDaten & "INSERT INTO tblDaten (Toleranz, ID_Toleranz) VALUES ('genau bis 100 m', 3);")

        Call New clsTransformData().TransformDataSQL(Connect(sFile), NewApp(), "", "tblDaten", False)

        ' SQLite hands back integers as Long, hence 3L.
        Assert.Equal(3L, Query(sFile, "SELECT ID_Toleranz FROM tblDaten"))
    End Sub

    <Fact>
    Public Sub CreateGUIDDatenGivesRowsWithReferenzNrANewGUID()
        ' Only rows with a ReferenzNr should get a GUID; the NULL row has to stay without one.
        Dim sFile As String = NewDatabase(TblDaten & "INSERT INTO tblDaten (ReferenzNr) VALUES ('R1'), ('R2'), (NULL);")

        Assert.Equal(eImportResult.Erfolgreich, New clsTransformData().Create_GUID_Daten(Connect(sFile), NewApp(), "", "tblDaten"))

        ' The upper() check is needed because LIKE alone would accept lower-case hex digits.
        Assert.Equal(2L, Query(sFile, "SELECT COUNT(DISTINCT GUID_Daten) FROM tblDaten WHERE GUID_Daten LIKE " & GuidForm & " AND GUID_Daten = upper(GUID_Daten) AND ReferenzNr <> ''"))
        Assert.Equal(1L, Query(sFile, "SELECT COUNT(*) FROM tblDaten WHERE GUID_Daten IS NULL"))

        ' Without a table name tblDaten is filled.
        Query(sFile, "INSERT INTO tblDaten (ReferenzNr) VALUES ('R3');")
        ' An empty table name has to fall back to tblDaten, so the row added after the first run
        ' gets a GUID too.
        Assert.Equal(eImportResult.Erfolgreich, New clsTransformData().Create_GUID_Daten(Connect(sFile), NewApp(), "", ""))
        Assert.Equal(1L, Query(sFile, "SELECT COUNT(*) FROM tblDaten WHERE ReferenzNr = 'R3' AND GUID_Daten LIKE " & GuidForm))
    End Sub

    <Fact>
    Public Sub CreateIDDatenNumbersTheRowsWithoutID()
        ' Both NULL and 0 count as a missing ID, while the row with 1 keeps its value.
        Dim sFile As String = NewDatabase(TblDaten & "INSERT INTO tblDaten (GUID_Daten, ID_Daten) VALUES " &
            "('{11111111-1111-1111-1111-111111111111}', NULL), ('{22222222-2222-2222-2222-222222222222}', 0), ('{33333333-3333-3333-3333-333333333333}', 1);")

        Assert.Equal(eImportResult.Erfolgreich, New clsTransformData().Create_ID_Daten(Connect(sFile), ""))

        ' The sorted result 1,2,3 shows that the two rows without an ID were numbered after the
        ' existing 1, with no duplicate.
        Assert.Equal("1,2,3", Query(sFile, "SELECT group_concat(ID_Daten) FROM (SELECT ID_Daten FROM tblDaten ORDER BY ID_Daten)"))
    End Sub

    <Fact>
    Public Sub SetGUIDGroupGroupsByPlaceAndDateThenMonthThenYear()
        ' Rows a and b share place and date, and c differs by day; d and e have only month 6, and
        ' f and l have only the year, with month 0 taken like NULL; g has no place and stays
        ' ungrouped; h and i share the time 10:00, while j does not; k has a date, so it stays
        ' apart from d and e, and m has only a year.
        Dim sFile As String = NewDatabase("CREATE TABLE tblDaten (ReferenzNr TEXT, GUID_Ort TEXT, Datum DATETIME, Monat INT, Jahr INT, GUID_Group TEXT);" &
            "INSERT INTO tblDaten VALUES ('a', '{C1}', '2020-05-13', 5, 2020, NULL), ('b', '{C1}', '2020-05-13', 5, 2020, NULL), ('c', '{C1}', '2020-05-14', 5, 2020, NULL), " &
            "('d', '{C1}', NULL, 6, 2020, NULL), ('e', '{C1}', NULL, 6, 2020, NULL), ('f', '{C2}', NULL, NULL, 2021, NULL), ('g', NULL, '2020-05-13', 5, 2020, NULL), " &
            "('h', '{C3}', '2020-05-13 10:00:00', 5, 2020, NULL), ('i', '{C3}', '2020-05-13 10:00:00', 5, 2020, NULL), ('j', '{C3}', '2020-05-13 11:00:00', 5, 2020, NULL), " &
            "('k', '{C1}', '2020-06-01', 6, 2020, NULL), ('l', '{C2}', NULL, 0, 2021, NULL), ('m', '{C3}', NULL, NULL, 2020, NULL);")

        Assert.Equal(eImportResult.Erfolgreich, New clsTransformData().SetGUID_Group(Connect(sFile), NewApp(), "", "tblDaten"))

        ' The rows of each valid GUID_Group are joined in ReferenzNr order and the groups are
        ' sorted, so rows without a GUID_Group, such as g, drop out.
        Assert.Equal("ab c de fl hi j k m", Query(sFile, "SELECT group_concat(r, ' ') FROM (SELECT group_concat(ReferenzNr, '') r FROM (SELECT * FROM tblDaten ORDER BY ReferenzNr) " &
                                                  "WHERE GUID_Group LIKE " & GuidForm & " GROUP BY GUID_Group ORDER BY r)"))
    End Sub

    ''' <summary>
    ''' A Windows-1252 file with a comment line and a GO line.
    ''' </summary>
    Private Shared Function NewSQLFile(ByVal sFile As String, ByVal ParamArray aLines() As String) As String
        Dim sSQLFile As String = Path.Combine(Path.GetDirectoryName(sFile), "skript.sql")
        ' The file is written in code page 1252 after a leading comment line, so the umlaut in
        ' "Mühlbach" has to survive reading.
        File.WriteAllLines(sSQLFile, {"-- Ortsbezeichnung setzen"}.Concat(aLines), Text.Encoding.GetEncoding(1252))
        Return sSQLFile
    End Function

    <Fact>
    Public Sub ImportSQLBatchRunsTheStatementsOfTheFile()
        Dim sFile As String = NewDatabase(TblDaten & "INSERT INTO tblDaten (ID_Daten) VALUES (1); CREATE TABLE tblCargo (ID INT);")
        ' Four statements, separated by a GO line; the EPSG update has no semicolon and names the
        ' table in its SET clause.
        Dim sSQLFile As String = NewSQLFile(sFile, "UPDATE tblDaten SET Ortsbezeichnung = 'Mühlbach';", "GO", "UPDATE tblDaten SET tblDaten.EPSG = 25832", "DELETE FROM tblCargo;", "DROP TABLE tblCargo")
        Dim sMsg As String = ""

        Assert.Equal(eImportResult.Erfolgreich, New clsTransformData().ImportSQLBatch(Connect(sFile), sSQLFile, True, 500, sMsg))

        ' The GO and comment lines are not counted, so four statements are reported.
        Assert.Equal("Es wurden 4 SQL-Befehle erfolgreich ausgeführt.", sMsg)
        Assert.Equal("Mühlbach|25832", Query(sFile, "SELECT Ortsbezeichnung || '|' || EPSG FROM tblDaten"))
    End Sub

    <Fact>
    Public Sub ImportSQLBatchRollsBackAFailingFile()
        Dim sFile As String = NewDatabase(TblDaten & "INSERT INTO tblDaten (ID_Daten) VALUES (1);")
        ' The second statement names a column that does not exist.
        Dim sSQLFile As String = NewSQLFile(sFile, "UPDATE tblDaten SET Ortsbezeichnung = 'Bach'", "UPDATE tblDaten SET KeineSpalte = 1")
        Dim sMsg As String = ""

        Assert.Equal(eImportResult.Fehler, New clsTransformData().ImportSQLBatch(Connect(sFile), sSQLFile, True, 500, sMsg))

        ' The message has to name the failing statement by its position, 2.
        Assert.Contains("Nummer: 2", sMsg)
        ' Ortsbezeichnung is still NULL, so the first update, which had succeeded, was undone as
        ' well.
        Assert.IsType(Of DBNull)(Query(sFile, "SELECT Ortsbezeichnung FROM tblDaten"))
    End Sub

End Class
