''' <summary>
''' "Ausgangsdaten prüfen": clsCheckData writes the report beside the source, as frmMain.CheckData runs it.
''' </summary>
Public Class CheckDataTests

    ''' <summary>
    ''' Builds a line in the report's layout: the label padded to 55 characters, a tab, the count, a
    ''' tab, and "!" when flagged. For example, Line("A", 1, True) gives "A", 54 spaces, tab, "1",
    ''' tab, "!".
    ''' </summary>
    Private Shared Function Line(ByVal sLabel As String, ByVal nCount As Integer, ByVal bFlag As Boolean) As String
        Return sLabel.PadRight(55) & vbTab & nCount & vbTab & If(bFlag, "!", "")
    End Function

    <Fact>
    Public Sub WritesTheCountsOfTheReport()
        ' Two rows have ID_Kategorie 4. The second row lacks ID_Art, has 'abc' as its GUID, a date
        ' before 1753 and X 0. The third has category 9, ID_Art 0, no GUID, date or EPSG, and an
        ' empty place name.
        Dim sFile As String = NewDatabase(TblDaten &
            "INSERT INTO tblDaten (ID_Kategorie, ID_Art, GUID_Daten, Datum, X, Y, EPSG, Ortsbezeichnung, Verhalten, ID_Verhalten) VALUES " &
            "(4, 10, '{6F9619FF-8B86-D011-B42D-00C04FC964FF}', '2020-05-13', 1, 1, 25832, 'Bach', 'Eiablage', 4), " &
            "(4, NULL, 'abc', '1700-01-01', 0, 1, 25832, 'Bach', 'Fliegend', NULL), " &
            "(9, 0, NULL, NULL, 1, 1, NULL, '', NULL, NULL);")
        ' Today's date plus the fixed suffix, in the source's folder, built the same way as the
        ' report name so the test can open that file.
        Dim sReport As String = Path.Combine(Path.GetDirectoryName(sFile), Now.ToString("yyyy-MM-dd") & "_Report_DataCheck.txt")
        Dim qCnn = Connect(sFile)

        Assert.True(New clsCheckData().CheckData(qCnn, sReport, "tblDaten"))

        Dim aLines() As String = File.ReadAllLines(sReport)
        Assert.EndsWith("quelle.mdb", aLines(0))
        ' Assert.Contains on the line array matches whole lines only, so both totals lines end
        ' right after the count, without the tab and flag that Line appends.
        Assert.Contains("Anzahl Beobachtungen".PadRight(55) & vbTab & "3", aLines)
        Assert.Contains("Anzahl Beobachtungen (Vögel)".PadRight(55) & vbTab & "2", aLines)
        Assert.Contains(Line("Beobachtungen ohne gültige Kategorie", 1, True), aLines)
        Assert.Contains(Line("Beobachtungen ohne Art (ID_Art nicht gefüllt)", 2, True), aLines)
        Assert.Contains(Line("Beobachtungen ohne gültige GUID_Daten", 2, True), aLines)
        Assert.Contains(Line("Beobachtungen ohne gültiges Datum", 1, True), aLines)
        Assert.Contains(Line("Beobachtungen mit Datum vor dem 01.01.1753", 1, True), aLines)
        Assert.Contains(Line("Beobachtungen ohne gültige Koordinaten", 1, True), aLines)
        Assert.Contains(Line("Beobachtungen ohne Ortsbezeichnung", 1, True), aLines)
        Assert.Contains(Line("Beobachtungen ohne zugeordnetes Verhalten", 1, True), aLines)
    End Sub

End Class
