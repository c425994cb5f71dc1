Imports Mono.Data.Sqlite

''' <summary>
''' SQLite files for the tests, each in a new temp folder: a source made from SQL, a target made from
''' stubs/MultiBaseCS.sql.
''' </summary>
Friend Module TestDatabase

    ''' <summary>
    ''' A source table with the columns that the checks and the transformations read.
    ''' </summary>
    Friend Const TblDaten As String = "CREATE TABLE tblDaten (ID_Daten INT, GUID_Daten TEXT, ReferenzNr TEXT, ID_Kategorie INT, ID_Art INT, ID_Art_Negativnachweis INT, " &
        "Datum DATETIME, DatumText TEXT, X INT, Y INT, EPSG INT, Ortsbezeichnung TEXT, Toleranz TEXT, ID_Toleranz INT, Einheit TEXT, ID_Einheit INT, " &
        "Verhalten TEXT, ID_Verhalten INT, Nachweistyp TEXT, ID_Nachweistyp INT, Reproduktion TEXT, ID_Reproduktion INT, Qualitaet TEXT, ID_Qualitaet INT, " &
        "Herausgabegenauigkeit TEXT, ID_Herausgabegenauigkeit INT, Verwendung TEXT, ID_Verwendung INT, GenauigkeitDatum TEXT, ID_GenauigkeitDatum INT, " &
        "GenauigkeitAnzahl TEXT, ID_GenauigkeitAnzahl INT, Beobachter TEXT, Erfasser_Nachname TEXT, Erfasser_Vorname TEXT, Bemerkung TEXT, MB_Gebiet TEXT, " &
        "Flag_Basisort BIT, GUID_Ort TEXT, GUID_Group TEXT);"

    ''' <summary>
    ''' A new SQLite file made by the statements.
    ''' </summary>
    Friend Function NewDatabase(ByVal SQL As String, Optional ByVal FileName As String = "quelle.mdb") As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "MultiBaseCSDatenkonverter.Tests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(sFolder)
        Dim sFile As String = Path.Combine(sFolder, FileName)
        Query(sFile, SQL)
        Return sFile
    End Function

    ''' <summary>
    ''' The source connection, opened as frmMain opens it.
    ''' </summary>
    Friend Function Connect(ByVal FileName As String) As Object
        Return New AK.Standard.Components.clsAccess().ConnectDataBase_File(FileName, "", False, True)
    End Function

    ''' <summary>
    ''' An application connected to a new empty target, as frmMain.SetConnection connects it.
    ''' </summary>
    Friend Function NewApp() As AK.MultiBaseCS.BaseClasses.clsApplication
        Dim sSchema As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "MultiBaseCS.sql")
        Dim oApp As New AK.MultiBaseCS.BaseClasses.clsApplication
        oApp.Database.ConnectDataBase(NewDatabase(File.ReadAllText(sSchema), "ziel.mdb"), False, True, "")
        oApp.User.LoadAdmin()
        Return oApp
    End Function

    ''' <summary>
    ''' Runs the statements on the file, past the stand-ins; gives the first value of the result.
    ''' </summary>
    Friend Function Query(ByVal FileName As String, ByVal SQL As String) As Object
        Using qCnn As New SqliteConnection("Data Source=" & FileName)
            qCnn.Open()
            Using cmd As New SqliteCommand(SQL, qCnn)
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Module
