Imports AK.MultiBaseCS.BaseClasses

Public Class StartTests

    <Fact>
    Public Sub ComboHoldsBothOriginsAndLoadsTheStoredPaths()
        ' The stored source path is keyed by the GUID of the origin, so each entry in the combo
        ' finds its own setting.
        Dim sKey As String = "QuellDB_" & clsDatenbankherkunftData.GUID_Datenbankherkunft(eID_tblDaten.IMPORT_MOZART_ACCESS)
        ' The old value is read first and written back in the Finally block, so the test leaves
        ' the user's settings as they were.
        Dim sOld As String = GetSetting("MultiBaseCS", "Importer", sKey, "")
        SaveSetting("MultiBaseCS", "Importer", sKey, "/tmp/quelle46.mdb")
        Try
            Using frm As New frmMain
                frm.Show()
                Dim Items = frm.cboProzedur.Properties.Items
                ' The combo must hold exactly the origins 45 and 46, in that order.
                Assert.Equal({45, 46}, Enumerable.Range(0, Items.Count).Select(Function(i) CType(Items(i), ComboListItem).ID_Datenbankherkunft))
                ' Index 1 is origin 46, whose stored path must then appear in txtQuelle.
                frm.cboProzedur.SelectedIndex = 1
                Assert.Equal("/tmp/quelle46.mdb", frm.txtQuelle.Value)
            End Using
        Finally
            SaveSetting("MultiBaseCS", "Importer", sKey, sOld)
        End Try
    End Sub

End Class
