''' <summary>
''' "Datenbank prüfen": clsCheckDataBase on a source file, as frmMain.CheckDataBase runs it.
''' </summary>
Public Class CheckDataBaseTests

    ''' <summary>
    ''' CheckDataBase, then CheckANDCreateTableOrte as for origin 46.
    ''' </summary>
    Private Shared Sub CheckDataBase(ByVal sFile As String)
        Dim qCnn = Connect(sFile)
        Dim sErr As String = ""
        Dim oCheck As New clsCheckDataBase
        ' Both checks share one connection and run in this order. A failing first assertion
        ' throws, so CheckANDCreateTableOrte then never runs.
        Assert.Equal(eImportResult.Erfolgreich, oCheck.CheckDataBase(qCnn, sErr, "tblDaten"))
        Assert.Equal(eImportResult.Erfolgreich, oCheck.CheckANDCreateTableOrte(qCnn, sErr, "tblOrte"))
        qCnn.Close()
    End Sub

    <Fact>
    Public Sub AddsMissingColumnsAndIndexesAndCreatesTblOrte()
        Dim sFile As String = NewDatabase("CREATE TABLE tblDaten (ID_Daten INT, ReferenzNr TEXT); INSERT INTO tblDaten VALUES (1, 'R1'), (2, 'R2');")

        CheckDataBase(sFile)

        ' COUNT(*) comes back from SQLite as a Long, so the expected values are Long literals,
        ' which a boxed Integer would not equal. The two seeded columns plus those the check adds
        ' make 65.
        Assert.Equal(65L, Query(sFile, "SELECT COUNT(*) FROM pragma_table_info('tblDaten')"))
        Assert.Equal(30L, Query(sFile, "SELECT COUNT(*) FROM pragma_index_list('tblDaten')"))
        ' Both seeded rows keep their ReferenzNr and read 0 in the added Flag_Basisort column.
        Assert.Equal(2L, Query(sFile, "SELECT COUNT(*) FROM tblDaten WHERE Flag_Basisort = 0 AND ReferenzNr LIKE 'R_'"))
        Assert.Equal(12L, Query(sFile, "SELECT COUNT(*) FROM pragma_table_info('tblOrte')"))
        Assert.Equal(12L, Query(sFile, "SELECT COUNT(*) FROM pragma_index_list('tblOrte')"))
    End Sub

    <Fact>
    Public Sub RerunChangesNothing()
        Dim sFile As String = NewDatabase("CREATE TABLE tblDaten (ID_Daten INT);")
        CheckDataBase(sFile)
        ' The CREATE statements of every table and index are joined into one value, so anything a
        ' second run adds or alters changes it.
        Dim sSchema As Object = Query(sFile, "SELECT group_concat(sql, ';') FROM sqlite_master")

        CheckDataBase(sFile)

        Assert.Equal(sSchema, Query(sFile, "SELECT group_concat(sql, ';') FROM sqlite_master"))
    End Sub

    <Fact>
    Public Sub FindsAnExistingIndexByItsColumn()
        Dim sFile As String = NewDatabase("CREATE TABLE tblDaten (GUID_Daten TEXT); CREATE INDEX MeinIndex ON tblDaten (GUID_Daten);")

        CheckDataBase(sFile)

        ' One index entry on GUID_Daten means MeinIndex was recognised by its column, whatever its
        ' name, and no second index was added on it.
        Assert.Equal(1L, Query(sFile, "SELECT COUNT(*) FROM pragma_index_list('tblDaten') il, pragma_index_info(il.name) ii WHERE ii.name = 'GUID_Daten'"))
    End Sub

End Class
