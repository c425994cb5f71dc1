' Prepares an imported observation table and carries its values into a target database. Text
' columns are mapped to numeric IDs, observers and origins get GUIDs that are looked up in or
' added to the target, places and group GUIDs are built, running ID_Daten numbers are assigned,
' and SQL script files can be run one statement at a time. The long steps report through the three
' progress events, and most call Application.DoEvents so a handler can set the shared CancelImport
' flag between steps. Order matters: Create_ID_Daten stops on a row without GUID_Daten, and both
' group methods match on GUID_Ort, which ImportOrte writes.
Imports System.IO
Imports System.Data.OleDb
Imports System.Text
Imports System.Threading
Imports AK.MultiBaseCS.BaseClasses
Imports AK.Standard.BaseClasses
Imports AK.Standard.BaseClasses.Enums
Imports AK.Standard.Components
Imports AK.MultiBaseCS.BaseClasses.clsEnums


''' <summary>
''' Keeps no state besides the clsAccess helper and the cancel flag, so one instance can run the
''' import steps one after another. Each public step takes the source connection by reference and
''' returns an eImportResult. Most steps wrap unexpected exceptions in a new exception with a German
''' message, keeping the original as InnerException. Create_GUID_Daten and Create_GUID_Group have no
''' Try, so their exceptions reach the caller as they are.
''' </summary>
Public Class clsTransformData

#Region " Declarations "

    ''' <summary>
    ''' Single helper behind every Execute, GetDataSet, DLookup, DCount and DMax call. It serves
    ''' both the source connection qCnn and the target connection and transaction taken from
    ''' oApp.Database.
    ''' </summary>
    Private _Acc As New clsAccess

    ''' <summary>
    ''' Raised when a stage starts, with the range that the following ProgressStep events move
    ''' through. ImportBeobachter, for example, raises it three times, once per stage, each time
    ''' with 0 and that stage's row count.
    ''' </summary>
    Public Event StartProgress(ByVal nMin As Single, ByVal nMax As Single, ByVal sArbeitsgang As String)
    ''' <summary>
    ''' Raised when a stage ends, with the stage's row count as value, so a listener can show the
    ''' bar as full even when rows were skipped or not updated.
    ''' </summary>
    Public Event Progress(ByVal nValue As Single, ByVal sArbeitsgang As String)
    ''' <summary>
    ''' Raised once per processed row or statement. ImportSQLFile passes the statement being run as
    ''' text, and the other methods pass an empty string.
    ''' </summary>
    Public Event ProgressStep(ByVal sArbeitsgang As String)

    ''' <summary>
    ''' Public so that code outside the class can stop a running step. A handler that runs during
    ''' Application.DoEvents can set it, and the loops test it before each row or statement.
    ''' TransformDataSQL and ImportBeobachter put it back to False in their Finally blocks. The
    ''' other methods leave it as it is.
    ''' </summary>
    Public CancelImport As Boolean

#End Region

#Region " Erstellen der Ausgangsdaten "

    ''' <summary>
    ''' Transformiert bestimmte Werte in Ausgngsdaten (z.B. "durchziehend /rastend" nach "durchziehend/ rastend").
    ''' </summary>
    Public Function TransformDataSQL(ByRef qCnn As OleDbConnection,
                              ByRef oApp As clsApplication,
                              ByRef sErrorMsg As String,
                              ByVal sTableName As String,
                              ByVal bCreateAufnahme As Boolean) As eImportResult
        Try
            ' The range 1 to 142 is fixed in code. One ProgressStep follows each UPDATE below, so
            ' adding or removing a mapping changes how far the bar gets rather than the range
            ' itself.
            RaiseEvent StartProgress(1, 142, "Ausgangsdaten werden aufbereitet...")

            ' Each ID mapping fills an ID column from its text column, but only where the ID is
            ' NULL or 0, so IDs that came with the source data are kept. Example: a row with
            ' Toleranz 'genau bis 100 m' and ID_Toleranz NULL gets 1 two statements further on,
            ' while a row with the same text and ID_Toleranz 3 keeps 3. The patterns hold no %
            ' wildcard, so each one has to match the whole text.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Toleranz = 0 " &
                           "WHERE Toleranz LIKE 'Keine Angabe' " &
                           "AND (ID_Toleranz IS NULL OR ID_Toleranz = 0)")
            ' This ProgressStep, DoEvents and CancelImport check follows each UPDATE of the
            ' method, so a cancel takes effect between two statements. Statements that already ran
            ' are not undone by this method.
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            ' Returning from inside the Try still runs the Finally, which sets CancelImport back
            ' to False for the next run.
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Toleranz = 1 " &
                           "WHERE Toleranz LIKE 'genau bis 100 m' " &
                           "AND (ID_Toleranz IS NULL OR ID_Toleranz = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Toleranz = 2 " &
                           "WHERE Toleranz LIKE 'genau 100 - 500 m' " &
                           "AND (ID_Toleranz IS NULL OR ID_Toleranz = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Toleranz = 3 " &
                           "WHERE Toleranz LIKE 'genau 500 - 1000 m' " &
                           "AND (ID_Toleranz IS NULL OR ID_Toleranz = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Toleranz = 9 " &
                           "WHERE Toleranz LIKE 'ungenau' " &
                           "AND (ID_Toleranz IS NULL OR ID_Toleranz = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' ID_Verhalten receives the same ID for several texts. 'Keine Angabe', 'nicht
            ' bekannt', 'emergierend/schlüpfend/Exuvie', 'Frisch', 'Reifend' and 'Unausgefärbt'
            ' all end up as 35.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 74 " &
                           "WHERE Verhalten LIKE 'abgeflogenes Alttier' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 35 " &
                           "WHERE Verhalten LIKE 'Keine Angabe' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' Writing 0 still changes a row whose ID_Verhalten was NULL. After this statement such
            ' 'LEER' rows hold 0, and the conditions in this method treat 0 and NULL alike as
            ' unset.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 0  " &
                           "WHERE Verhalten LIKE 'LEER' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 9  " &
                           "WHERE Verhalten LIKE 'durchziehend/ rastend' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 4  " &
                           "WHERE Verhalten LIKE 'Eiablage' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 5  " &
                           "WHERE Verhalten LIKE 'Fliegend' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 35 " &
                           "WHERE Verhalten LIKE 'nicht bekannt' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 6  " &
                           "WHERE Verhalten LIKE 'Paarung' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 8  " &
                           "WHERE Verhalten LIKE 'Jagdflug' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 11 " &
                           "WHERE Verhalten LIKE 'ruhend / Schlafplatzbeobachtung' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 15 " &
                           "WHERE Verhalten LIKE 'Territorialverhalten' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 35 " &
                           "WHERE Verhalten LIKE 'emergierend/schlüpfend/Exuvie' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 35 " &
                           "WHERE Verhalten LIKE 'Frisch' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 35 " &
                           "WHERE Verhalten LIKE 'Reifend' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 35 " &
                           "WHERE Verhalten LIKE 'Unausgefärbt' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten =120 " &
                           "WHERE Verhalten LIKE 'Nahrungsaufnahme' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 15 " &
                           "WHERE Verhalten LIKE 'Territorialverhalten' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten =125 " &
                           "WHERE Verhalten LIKE 'subrezent Mollusken' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten =126 " &
                           "WHERE Verhalten LIKE 'frischtot gefundene Mollusken' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten =124 " &
                           "WHERE Verhalten LIKE 'eiertragend' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' From here on, the calls pass 500 as an extra argument. ImportSQLFile uses the same
            ' argument position for its CommandTimeOut, so these statements run with 500 as the
            ' timeout value.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 69 " &
                           "WHERE Verhalten LIKE 'blühend' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 70 " &
                           "WHERE Verhalten LIKE 'fruchtend' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten =122 " &
                           "WHERE Verhalten LIKE 'Keimling' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 35 " &
                           "WHERE Verhalten LIKE 'Keine Angabe' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten =123 " &
                           "WHERE Verhalten LIKE 'Prothallium' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)",
                           500)

            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten = 71 " &
                           "WHERE Verhalten LIKE 'steril' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' Both the long text here and the plain 'vegetativ' in the next statement map to 127.
            ' Because each pattern must match a whole text, both forms need their own statement.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten =127 " &
                           "WHERE Verhalten LIKE 'vegetativ (ohne Früchte und Blüten, vital)' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verhalten =127 " &
                           "WHERE Verhalten LIKE 'vegetativ' " &
                           "AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch


            ' Reproduktion texts map to ID_Reproduktion in the same way. The spellings 'Keine
            ' Angabe' and 'Keine Angaben' both give 9.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Reproduktion = 2 " &
                           "WHERE Reproduktion LIKE 'Reproduktion möglich' " &
                           "AND (ID_Reproduktion IS NULL OR ID_Reproduktion = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Reproduktion = 3 " &
                           "WHERE Reproduktion LIKE 'B - Reproduktion wahrscheinlich' " &
                           "AND (ID_Reproduktion IS NULL OR ID_Reproduktion = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Reproduktion = 4 " &
                           "WHERE Reproduktion LIKE 'C - Reproduktion sicher' " &
                           "AND (ID_Reproduktion IS NULL OR ID_Reproduktion = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Reproduktion = 1 " &
                           "WHERE Reproduktion LIKE 'Kein Hinweis auf Reproduktion' " &
                           "AND (ID_Reproduktion IS NULL OR ID_Reproduktion = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Reproduktion = 9 " &
                           "WHERE Reproduktion LIKE 'Keine Angabe' " &
                           "AND (ID_Reproduktion IS NULL OR ID_Reproduktion = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Reproduktion = 9 " &
                           "WHERE Reproduktion LIKE 'Keine Angaben' " &
                           "AND (ID_Reproduktion IS NULL OR ID_Reproduktion = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Reproduktion = 9 " &
                           "WHERE Reproduktion LIKE 'Keine Angabe' " &
                           "AND (ID_Reproduktion IS NULL OR ID_Reproduktion = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Reproduktion =77 " &
                           "WHERE Reproduktion LIKE 'ausgebracht' " &
                           "AND (ID_Reproduktion IS NULL OR ID_Reproduktion = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Reproduktion =40 " &
                           "WHERE Reproduktion LIKE 'kultiviert' " &
                           "AND (ID_Reproduktion IS NULL OR ID_Reproduktion = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Reproduktion =67 " &
                           "WHERE Reproduktion LIKE 'Normalstatus' " &
                           "AND (ID_Reproduktion IS NULL OR ID_Reproduktion = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' Nachweistyp is mapped the same way, and differently worded texts share IDs.
            ' 'Exuviensuche' and 'Entw.: Exuvien' both give 62, 'Sichtnachweis' and 'Sicht:
            ' Sichtbeobachtung' both give 18, and 'nicht bekannt' and 'Keine Angabe' both give 19.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 62  " &
                           "WHERE Nachweistyp LIKE 'Exuviensuche' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 19  " &
                           "WHERE Nachweistyp LIKE 'nicht bekannt' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 18  " &
                           "WHERE Nachweistyp LIKE 'Sichtnachweis' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' 'Totfund', 'Totfund (unbekannt)' and the spelling 'Todfund (unbekannt)' all map to
            ' 229. 'Totfund (Verkehr)' further down gets 69 instead.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 229 " &
                           "WHERE Nachweistyp LIKE 'Totfund' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 82  " &
                           "WHERE Nachweistyp LIKE 'Beleg (Foto)' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 62  " &
                           "WHERE Nachweistyp LIKE 'Entw.: Exuvien' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 18  " &
                           "WHERE Nachweistyp LIKE 'Sicht: Sichtbeobachtung' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 19  " &
                           "WHERE Nachweistyp LIKE 'Keine Angabe' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 12  " &
                           "WHERE Nachweistyp LIKE 'Fang: Netzfang/Keschern' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 229 " &
                           "WHERE Nachweistyp LIKE 'Totfund (unbekannt)' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 229 " &
                           "WHERE Nachweistyp LIKE 'Todfund (unbekannt)' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 83  " &
                           "WHERE Nachweistyp LIKE 'Fang: Handfang' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 153 " &
                           "WHERE Nachweistyp LIKE 'Fang: Wasserkescher/-sieb' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp =  35 " &
                           "WHERE Nachweistyp LIKE 'Suche: Bodenprobe/Abgraben/Gesiebe' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp =  59 " &
                           "WHERE Nachweistyp LIKE 'Akustik: Verhören' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp =   1 " &
                           "WHERE Nachweistyp LIKE 'Akustik: Detektor' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp =  43 " &
                           "WHERE Nachweistyp LIKE 'Suche: Kot' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp =  64 " &
                           "WHERE Nachweistyp LIKE 'Fang: Amphibienschutzanlage' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp =   2 " &
                           "WHERE Nachweistyp LIKE 'Fang: Bodenfalle' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 195 " &
                           "WHERE Nachweistyp LIKE 'Fang: Wasserfalle/-reuse' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp =  69 " &
                           "WHERE Nachweistyp LIKE 'Totfund (Verkehr)' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 249 " &
                           "WHERE Nachweistyp LIKE 'Fang: Bodengreifer/Dredge' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' The two wordings 'Besatz/ Ausbringung' and 'Besatz/ Ausbringen' are separate whole
            ' texts, and both map to 245.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 245 " &
                           "WHERE Nachweistyp LIKE 'Besatz/ Ausbringung' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 245 " &
                           "WHERE Nachweistyp LIKE 'Besatz/ Ausbringen' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp = 127 " &
                           "WHERE Nachweistyp LIKE 'Suche: Gesiebe-Bodenstreu' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Nachweistyp =  67 " &
                           "WHERE Nachweistyp LIKE 'Beleg (Herbar, Sammlung)' " &
                           "AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' Qualitaet texts map to IDs 1 to 5. The short forms further down, such as 'Geprüft:
            ' s' or 'nicht gepr', are whole-text matches as well. They catch only values stored in
            ' exactly that shortened form, not every text that starts with it.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Qualitaet = 1 " &
                           "WHERE Qualitaet LIKE 'unsicher' " &
                           "AND (ID_Qualitaet IS NULL OR ID_Qualitaet = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Qualitaet = 2 " &
                           "WHERE Qualitaet LIKE 'Geprüft: sicher' " &
                           "AND (ID_Qualitaet IS NULL OR ID_Qualitaet = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Qualitaet = 3 " &
                           "WHERE Qualitaet LIKE 'Geprüft: falsch' " &
                           "AND (ID_Qualitaet IS NULL OR ID_Qualitaet = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Qualitaet = 4 " &
                           "WHERE Qualitaet LIKE 'Geprüft: plausibel' " &
                           "AND (ID_Qualitaet IS NULL OR ID_Qualitaet = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Qualitaet = 5 " &
                           "WHERE Qualitaet LIKE 'nicht geprüft' " &
                           "AND (ID_Qualitaet IS NULL OR ID_Qualitaet = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Qualitaet = 2 " &
                           "WHERE Qualitaet LIKE 'Geprüft: s' " &
                           "AND (ID_Qualitaet IS NULL OR ID_Qualitaet = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Qualitaet = 3 " &
                           "WHERE Qualitaet LIKE 'Geprüft: f' " &
                           "AND (ID_Qualitaet IS NULL OR ID_Qualitaet = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Qualitaet = 4 " &
                           "WHERE Qualitaet LIKE 'Geprüft: p' " &
                           "AND (ID_Qualitaet IS NULL OR ID_Qualitaet = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Qualitaet = 5 " &
                           "WHERE Qualitaet LIKE 'nicht gepr' " &
                           "AND (ID_Qualitaet IS NULL OR ID_Qualitaet = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' Einheit mappings again fold variants onto one ID. 'Imago', 'Alttier/Imago' and
            ' 'Imago alt' give 8. 'Ei' and 'Eier' give 13. 'Emergenz' and 'Imago frisch' give 28.
            ' 'Exuvie' and 'Exuvien' give 21.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 8  " &
                           "WHERE Einheit LIKE 'Imago' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 8  " &
                           "WHERE Einheit LIKE 'Alttier/Imago' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 13 " &
                           "WHERE Einheit LIKE 'Ei' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 13 " &
                           "WHERE Einheit LIKE 'Eier' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 28 " &
                           "WHERE Einheit LIKE 'Emergenz' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 28 " &
                           "WHERE Einheit LIKE 'Imago frisch' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 21 " &
                           "WHERE Einheit LIKE 'Exuvie' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 21 " &
                           "WHERE Einheit LIKE 'Exuvien' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 22 " &
                           "WHERE Einheit LIKE 'nicht bekannt' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 22 " &
                           "WHERE Einheit LIKE 'Keine Angaben' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 11 " &
                           "WHERE Einheit LIKE 'Larve' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 8  " &
                           "WHERE Einheit LIKE 'Imago alt' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit =  4 " &
                           "WHERE Einheit LIKE 'Individuum (unbest. Altersklassen)' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit =  9 " &
                           "WHERE Einheit LIKE 'Jungtier' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 14 " &
                           "WHERE Einheit LIKE 'Laich (-ballen, Eier)' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 16 " &
                           "WHERE Einheit LIKE 'Rufende/singende Männchen' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 27 " &
                           "WHERE Einheit LIKE 'Subadult' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' The spelling 'unbst.' gets the same ID 4 as 'unbest.', so both forms of this text
            ' end up alike.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit =  4 " &
                           "WHERE Einheit LIKE 'Individuum (unbst. Altersklassen)' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit =  4 " &
                           "WHERE Einheit LIKE 'Individuum (unbest. Altersklassen)' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 22 " &
                           "WHERE Einheit LIKE 'Keine Angabe' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 22 " &
                           "WHERE Einheit LIKE 'Keine Angaben' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 39 " &
                           "WHERE Einheit LIKE 'Rosette' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 38 " &
                           "WHERE Einheit LIKE 'Spross' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' 'cm²' and 'm²' are different whole texts, so neither pattern catches the other. A
            ' row gets 2 or 15 according to its exact unit text.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit =  2 " &
                           "WHERE Einheit LIKE 'cm²' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 15 " &
                           "WHERE Einheit LIKE 'm²' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Einheit = 37 " &
                           "WHERE Einheit LIKE 'Horst' " &
                           "AND (ID_Einheit IS NULL OR ID_Einheit = 0)",
                           500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' Verwendung texts map to 1, 2 and 3. Any other text leaves ID_Verwendung NULL or 0.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verwendung = 1 " &
                           "WHERE Verwendung LIKE 'ohne Einschränkung' " &
                           "AND (ID_Verwendung IS NULL OR ID_Verwendung = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verwendung = 2 " &
                           "WHERE Verwendung LIKE 'Herausgabe mit reduzierten Informationen' " &
                           "AND (ID_Verwendung IS NULL OR ID_Verwendung = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Verwendung = 3 " &
                           "WHERE Verwendung LIKE 'Keine Herausgabe' " &
                           "AND (ID_Verwendung IS NULL OR ID_Verwendung = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' Herausgabegenauigkeit has only this one mapping. Rows with any other text keep their
            ' ID as it is.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Herausgabegenauigkeit = 6 " &
                           "WHERE Herausgabegenauigkeit LIKE 'Raster Quadrant' " &
                           "AND (ID_Herausgabegenauigkeit IS NULL OR ID_Herausgabegenauigkeit = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' GenauigkeitDatum maps to IDs in the 288 to 297 range. 'innerhalb einiger Jahre' and
            ' the longer 'innerhalb einiger Jahre oder unbekannt' both give 297.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitDatum = 288 " &
                           "WHERE GenauigkeitDatum LIKE 'genaues Datum' " &
                           "AND (ID_GenauigkeitDatum IS NULL OR ID_GenauigkeitDatum = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitDatum = 297 " &
                           "WHERE GenauigkeitDatum LIKE 'innerhalb einiger Jahre' " &
                           "AND (ID_GenauigkeitDatum IS NULL OR ID_GenauigkeitDatum = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitDatum = 297 " &
                           "WHERE GenauigkeitDatum LIKE 'innerhalb einiger Jahre oder unbekannt' " &
                           "AND (ID_GenauigkeitDatum IS NULL OR ID_GenauigkeitDatum = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitDatum = 293 " &
                           "WHERE GenauigkeitDatum LIKE 'monatsgenau' " &
                           "AND (ID_GenauigkeitDatum IS NULL OR ID_GenauigkeitDatum = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitDatum = 296 " &
                           "WHERE GenauigkeitDatum LIKE 'jahresgenau' " &
                           "AND (ID_GenauigkeitDatum IS NULL OR ID_GenauigkeitDatum = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' 'keine Angabe' here and 'unbekannt' in the next statement are set to 0, so these
            ' rows count as unset by the conditions of this method.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitDatum = 0   " &
                           "WHERE GenauigkeitDatum LIKE 'keine Angabe' " &
                           "AND (ID_GenauigkeitDatum IS NULL OR ID_GenauigkeitDatum = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitDatum = 0   " &
                           "WHERE GenauigkeitDatum LIKE 'unbekannt' " &
                           "AND (ID_GenauigkeitDatum IS NULL OR ID_GenauigkeitDatum = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' GenauigkeitAnzahl texts map to 256 to 259 and 319. 'Negativnachweis (-)' further
            ' down is set to 0 like the empty cases above.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitAnzahl = 319 " &
                           "WHERE GenauigkeitAnzahl LIKE 'Bereich' " &
                           "AND (ID_GenauigkeitAnzahl IS NULL OR ID_GenauigkeitAnzahl = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitAnzahl = 256 " &
                           "WHERE GenauigkeitAnzahl LIKE 'Genauer Wert' " &
                           "AND (ID_GenauigkeitAnzahl IS NULL OR ID_GenauigkeitAnzahl = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitAnzahl = 259 " &
                           "WHERE GenauigkeitAnzahl LIKE 'Maximum' " &
                           "AND (ID_GenauigkeitAnzahl IS NULL OR ID_GenauigkeitAnzahl = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitAnzahl = 257 " &
                           "WHERE GenauigkeitAnzahl LIKE 'Minimum' " &
                           "AND (ID_GenauigkeitAnzahl IS NULL OR ID_GenauigkeitAnzahl = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitAnzahl = 258 " &
                           "WHERE GenauigkeitAnzahl LIKE 'Schätzung' " &
                           "AND (ID_GenauigkeitAnzahl IS NULL OR ID_GenauigkeitAnzahl = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_GenauigkeitAnzahl = 0   " &
                           "WHERE GenauigkeitAnzahl LIKE 'Negativnachweis (-)' " &
                           "AND (ID_GenauigkeitAnzahl IS NULL OR ID_GenauigkeitAnzahl = 0)")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' Beobachter is built from the Erfasser name columns, and only where it is still NULL.
            ' This statement handles rows with no first name. It must run before the next
            ' statement, which would otherwise also take these rows and write the last name
            ' followed by ', ' and an empty first name. Example: last name ' A ' with no first
            ' name gives 'A'.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "Beobachter = RTRIM(LTRIM(Erfasser_Nachname)) " &
                           "WHERE Beobachter IS NULL AND (Erfasser_Vorname IS NULL OR Erfasser_Vorname LIKE '')")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' The remaining rows get 'Nachname, Vorname', both trimmed. Example: ' A ' and 'B '
            ' give 'A, B'. Rows filled by the statement before no longer have a NULL Beobachter,
            ' so they are left alone.
            _Acc.Execute(qCnn, "UPDATE " & sTableName &
                        " SET Beobachter = RTRIM(LTRIM(Erfasser_Nachname)) + ', ' + RTRIM(LTRIM(Erfasser_Vorname))" &
                        " WHERE Beobachter IS NULL")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' ID_Art is taken from the remark text. The % on both sides lets the scientific name
            ' appear anywhere in Bemerkung. A row whose ID_Art is already set keeps it, and the
            ' two names do not contain each other, so their order does not matter.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Art = 1082514      " &
                           "WHERE (ID_Art IS NULL OR ID_Art = 0) AND Bemerkung LIKE '%Salamandra salamandra salamandra%'")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "ID_Art = 1082513      " &
                           "WHERE (ID_Art IS NULL OR ID_Art = 0) AND Bemerkung LIKE '%Salamandra salamandra terrestris%'")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' Unlike the mappings above, this statement has no condition on the flag's current
            ' value. Every run sets -1 on each row whose MB_Gebiet is exactly that text.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " SET " &
                           "Flag_Basisort = -1 " &
                           "WHERE MB_Gebiet LIKE 'Punktkoordinate mit Gebiet'")
            RaiseEvent ProgressStep("")
            Application.DoEvents()
            If CancelImport Then Return eImportResult.Benutzerabbruch

            ' This call runs inside the Try, so its exceptions are wrapped by the message below; its
            ' result, such as a cancel, is returned.
            If bCreateAufnahme Then
                Return Create_GUID_Group(qCnn,
                                            oApp,
                                            sErrorMsg,
                                            sTableName)
            End If

            ' Reached only when bCreateAufnahme is False. In that case no group GUIDs are made
            ' here.
            Return eImportResult.Erfolgreich

        Catch ex As Exception
            ' The original exception is kept as InnerException. Callers see only this German text
            ' unless they look inside.
            Throw New Exception("Das Transformieren der Ausgangsdaten war nicht erfolgreich.", ex)
        Finally
            ' Runs on every exit, including a cancel return, a cancel inside Create_GUID_Group and
            ' the rethrow, so the next run starts with the flag cleared.
            CancelImport = False
        End Try
    End Function

#End Region

#Region " Importieren von Daten in die Zieldatenbank "

    ''' <summary>
    '''  Ermittelt / Erstellt die Beobachter.
    ''' </summary>
    Public Function ImportBeobachter(ByRef qCnn As OleDbConnection,
                                     ByRef oApp As clsApplication,
                                     ByRef sErrorMsg As String,
                                     ByVal sTableName As String) As eImportResult
        Try
            ' Names that still lack a GUID. The query runs once before the lookup loop and once
            ' after it, so the second run returns only the names the target's tblBeobachter did
            ' not know.
            Dim SQLSelect1 As String = "SELECT DISTINCT Beobachter " &
                                       "FROM " & sTableName & " " &
                                       "WHERE GUID_Beobachter IS NULL"
            ' Every distinct combination of GUID and name parts, used in the last stage to create
            ' missing target records. One GUID can appear on several rows here when the same
            ' Beobachter text came with different Erfasser names.
            Dim SQLSelect2 As String = "SELECT DISTINCT GUID_Beobachter, Erfasser_Vorname, Erfasser_Nachname, Beobachter " &
                                       "FROM " & sTableName & " " &
                                       "WHERE NOT GUID_Beobachter IS NULL"

            ' All source GUIDs are cleared first, so every name is looked up again and no GUID
            ' from an earlier run survives.
            _Acc.Execute(qCnn, "UPDATE " & sTableName & " " &
                               "SET GUID_Beobachter = NULL")
            RaiseEvent ProgressStep("")
            Application.DoEvents()

            Dim dsDaten As DataSet = _Acc.GetDataSet(qCnn, SQLSelect1)
            Dim nLen As Integer = dsDaten.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nLen, "Beobachternamen werden vorbereitet / GUID wird zugewiesen ... (1 von 3)")
            Application.DoEvents()

            Dim oBeobachter As clsBeobachter
            Dim sBeobachter As String
            Dim sGUID As String

            ' Stage 1 reuses observers that the target already holds, matched by their whole
            ' Beobachter text.
            For Each dr As DataRow In dsDaten.Tables(0).Rows
                If CancelImport Then Return eImportResult.Benutzerabbruch

                With dr
                    ' Beobachter
                    sBeobachter = NZ(.Item("Beobachter").ToString, "")

                    ' The lookup runs on the target connection inside its open transaction and
                    ' returns the GUID of a tblBeobachter row whose Beobachter text matches.
                    ' Doubling single quotes keeps a name with an apostrophe inside the SQL
                    ' literal.
                    sGUID = NZ(_Acc.DLookup(oApp.Database.OLEDBConnection,
                                   "GUID_Beobachter",
                                   "tblBeobachter",
                                   "Beobachter LIKE '" & sBeobachter.Replace("'", "''") & "'",
                                   0,
                                   oApp.Database.OLEDBTransaction), "").ToString

                    ' A found name gets the target's GUID on all source rows with that text. A
                    ' name that is not found stays NULL and is handled in stage 2.
                    If sGUID <> "" Then
                        sGUID = FormatGUID(sGUID, eDBMS.OLEDB)

                        _Acc.Execute(qCnn, "UPDATE " & sTableName & " " &
                                           "SET " & sTableName & ".GUID_Beobachter = '" & sGUID & "' " &
                                           "WHERE Beobachter LIKE '" & sBeobachter.Replace("'", "''") & "'")
                    End If
                End With

                RaiseEvent ProgressStep("")
                Application.DoEvents()
            Next

            dsDaten.Dispose()
            dsDaten = Nothing

            RaiseEvent Progress(nLen, "")
            Application.DoEvents()

            ' Re-reading after the updates gives only the unresolved names. Example: of 10
            ' distinct names, 7 found in the target leave 3 rows here, and each of the 3 gets a
            ' newly made GUID.
            dsDaten = _Acc.GetDataSet(qCnn, SQLSelect1)
            nLen = dsDaten.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nLen, "Beobachternamen werden vorbereitet / GUID wird zugewiesen ... (2 von 3)")
            Application.DoEvents()

            For Each dr As DataRow In dsDaten.Tables(0).Rows
                If CancelImport Then Return eImportResult.Benutzerabbruch

                With dr
                    sBeobachter = NZ(.Item("Beobachter").ToString, "")
                    ' One new GUID per distinct name. All source rows with that name then share
                    ' it, so an observer named on many rows becomes one record.
                    sGUID = System.Guid.NewGuid.ToString()

                    sGUID = FormatGUID(sGUID, eDBMS.OLEDB)

                    _Acc.Execute(qCnn, "UPDATE " & sTableName & " " &
                                       "SET " & sTableName & ".GUID_Beobachter = '" & sGUID & "' " &
                                       "WHERE Beobachter LIKE '" & sBeobachter.Replace("'", "''") & "'")
                End With

                RaiseEvent ProgressStep("")
                Application.DoEvents()
            Next

            dsDaten.Dispose()
            dsDaten = Nothing

            RaiseEvent Progress(nLen, "")
            Application.DoEvents()

            ' Stage 3 reads every GUID that now exists in the source, both the reused ones and the
            ' new ones.
            dsDaten = _Acc.GetDataSet(qCnn, SQLSelect2)
            nLen = dsDaten.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nLen, "Beobachter werden in Zieldatenbank angelegt... (3 von 3)")
            Application.DoEvents()

            Dim sVorname As String
            Dim sNachname As String
            Dim nCount As Integer

            For Each dr As DataRow In dsDaten.Tables(0).Rows
                If CancelImport Then Return eImportResult.Benutzerabbruch

                With dr
                    sGUID = NZ(.Item("GUID_Beobachter").ToString, "")
                    sBeobachter = NZ(.Item("Beobachter").ToString, "")
                    sVorname = NZ(.Item("Erfasser_Vorname").ToString, "")
                    sNachname = NZ(.Item("Erfasser_Nachname").ToString, "")

                    ' Counts target rows with this GUID. GUIDs taken from tblBeobachter in stage 1
                    ' are found there, so new records come only from GUIDs the target does not
                    ' hold yet.
                    nCount = _Acc.DCount(oApp.Database.OLEDBConnection,
                                         "GUID_Beobachter",
                                         "tblBeobachter",
                                         "GUID_Beobachter LIKE " & FormatGUID(sGUID, eDBMS.Access),
                                         0,
                                         oApp.Database.OLEDBTransaction)

                    If nCount = 0 Then
                        ' The new record is built with the source GUID, and names and the
                        ' Beobachter text are copied from the source row before Store is called.
                        oBeobachter = New clsBeobachter(oApp, sGUID)
                        oBeobachter.Vorname = sVorname
                        oBeobachter.Nachname = sNachname
                        oBeobachter.Beobachter = sBeobachter

                        oBeobachter.Store()
                    End If
                End With

                RaiseEvent ProgressStep("")
                Application.DoEvents()
            Next

            dsDaten.Dispose()
            dsDaten = Nothing
            RaiseEvent Progress(nLen, "")
            Application.DoEvents()

            Return eImportResult.Erfolgreich

        Catch ex As Exception
            ' Any failure in the three stages is wrapped with this message, and the original is
            ' kept as InnerException.
            Throw New Exception("Der Beobachter konnte nicht erfolgreich ermittelt bzw. importiert werden.", ex)
        Finally
            ' Clears the flag on every exit, including the cancel returns inside the loops.
            CancelImport = False
        End Try
    End Function

    ''' <summary>
    ''' Ermittelt / Erstellt die Herkunft.
    ''' </summary>
    Public Function ImportHerkunft(ByRef qCnn As OleDbConnection,
                                   ByRef oApp As clsApplication,
                                   ByRef sErrorMsg As String,
                                   ByVal sTableName As String) As eImportResult
        Try
            Dim SQLSelect1 As String = "SELECT DISTINCT Herkunft " &
                                       "FROM " & sTableName & " " &
                                       "WHERE GUID_Herkunft IS NULL"
            ' Every distinct combination of origin GUID and the origin's text columns, used in
            ' stage 3 to create missing records in tblHerkunft.
            Dim SQLSelect2 As String = "SELECT DISTINCT GUID_Herkunft, Herkunft, Herkunft_Kontakt, Herkunft_Erfassungstyp, Herkunft_Bem " &
                                       "FROM " & sTableName & " " &
                                       "WHERE NOT GUID_Herkunft IS NULL"

            ' Only non-NULL GUIDs are cleared, which has the same effect as clearing all of them.
            ' 500 goes in the timeout position, as in the later updates of this method.
            _Acc.Execute(qCnn,
                    "UPDATE " & sTableName & " SET " &
                       "GUID_Herkunft = NULL " &
                    "WHERE NOT GUID_Herkunft IS NULL", 500)
            RaiseEvent ProgressStep("")
            Application.DoEvents()

            Dim dsDaten As DataSet = _Acc.GetDataSet(qCnn, SQLSelect1)
            Dim nLen As Integer = dsDaten.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nLen, "Herkunft wird in Zieldatenbank angelegt... (1 von 3)")
            Application.DoEvents()

            Dim sHerkunft As String
            Dim sGUID As String

            ' Stage 1 follows the same path as for observers: each distinct origin text is looked
            ' up in the target's tblHerkunft, and a match hands its GUID to all source rows with
            ' that text.
            For Each dr As DataRow In dsDaten.Tables(0).Rows
                If CancelImport Then Return eImportResult.Benutzerabbruch

                With dr
                    sHerkunft = NZ(.Item("Herkunft").ToString, "")

                    ' Looks the text up in the target inside its transaction. Single quotes are
                    ' doubled so the text stays one SQL literal.
                    sGUID = NZ(_Acc.DLookup(oApp.Database.OLEDBConnection,
                                   "GUID_Herkunft",
                                   "tblHerkunft",
                                   "Herkunft LIKE '" & sHerkunft.Replace("'", "''") & "'",
                                   0,
                                   oApp.Database.OLEDBTransaction), "").ToString

                    If sGUID <> "" Then
                        sGUID = FormatGUID(sGUID, eDBMS.OLEDB)

                        _Acc.Execute(qCnn, "UPDATE " & sTableName & " " &
                                            "SET " & sTableName & ".GUID_Herkunft = '" & sGUID & "' " &
                                            "WHERE Herkunft LIKE '" & sHerkunft.Replace("'", "''") & "'", 500)
                    End If
                End With

                RaiseEvent ProgressStep("")
                Application.DoEvents()
            Next

            dsDaten.Dispose()
            dsDaten = Nothing
            RaiseEvent Progress(nLen, "")
            Application.DoEvents()

            ' Only the origins the lookup did not resolve come back here, and each gets a new GUID
            ' in the loop below.
            dsDaten = _Acc.GetDataSet(qCnn, SQLSelect1)
            nLen = dsDaten.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nLen, "Herkunft wird vorbereitet / GUID wird zugewiesen ... (2 von 3)")
            Application.DoEvents()

            For Each dr As DataRow In dsDaten.Tables(0).Rows
                If CancelImport Then Return eImportResult.Benutzerabbruch

                With dr
                    sHerkunft = NZ(.Item("Herkunft").ToString, "")
                    sGUID = System.Guid.NewGuid.ToString()

                    sGUID = FormatGUID(sGUID, eDBMS.OLEDB)

                    _Acc.Execute(qCnn, "UPDATE " & sTableName & " " &
                                       "SET " & sTableName & ".GUID_Herkunft = '" & sGUID & "' " &
                                       "WHERE Herkunft LIKE '" & sHerkunft.Replace("'", "''") & "'", 500)
                End With

                RaiseEvent ProgressStep("")
                Application.DoEvents()
            Next

            dsDaten.Dispose()
            dsDaten = Nothing
            RaiseEvent Progress(nLen, "")
            Application.DoEvents()

            dsDaten = _Acc.GetDataSet(qCnn, SQLSelect2)
            nLen = dsDaten.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nLen, "Herkunft wird in Zieldatenbank angelegt... (3 von 3)")
            Application.DoEvents()

            Dim sKontakt As String
            Dim sArt As String
            Dim sBem As String
            Dim nCount As Integer
            Dim oHerkunft As clsHerkunft

            For Each dr As DataRow In dsDaten.Tables(0).Rows
                If CancelImport Then Return eImportResult.Benutzerabbruch

                With dr
                    sGUID = NZ(.Item("GUID_Herkunft").ToString, "")
                    sHerkunft = NZ(.Item("Herkunft").ToString, "")
                    sKontakt = NZ(.Item("Herkunft_Kontakt").ToString, "")
                    sArt = NZ(.Item("Herkunft_Erfassungstyp").ToString, "")
                    sBem = NZ(.Item("Herkunft_Bem").ToString, "")

                    ' Counts target rows with this GUID. Only GUIDs that are not yet in
                    ' tblHerkunft lead to a new clsHerkunft being stored with the source row's
                    ' Kontakt, Erfassungstyp and Bemerkung.
                    nCount = _Acc.DCount(oApp.Database.OLEDBConnection,
                                         "GUID_Herkunft",
                                         "tblHerkunft",
                                         "GUID_Herkunft LIKE " & FormatGUID(sGUID, eDBMS.Access),
                                         500,
                                         oApp.Database.OLEDBTransaction)

                    If nCount = 0 Then
                        oHerkunft = New clsHerkunft(oApp, sGUID)
                        oHerkunft.Herkunft = sHerkunft
                        oHerkunft.Kontakt = sKontakt
                        oHerkunft.Erfassungstyp = sArt
                        oHerkunft.Bemerkung = sBem

                        oHerkunft.Store()
                    End If
                End With

                RaiseEvent ProgressStep("")
                Application.DoEvents()
            Next

            dsDaten.Dispose()
            dsDaten = Nothing
            RaiseEvent Progress(nLen, "")
            Application.DoEvents()

            Return eImportResult.Erfolgreich

        Catch ex As Exception
            ' There is no Finally here, so CancelImport is still True after a cancel return from
            ' this method.
            Throw New Exception("Die Herkunft konnte nicht erfolgreich ermittelt bzw. importiert werden.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Erstellen der GUID_Daten.
    ''' </summary>
    Public Function Create_GUID_Daten(ByRef qCnn As OleDbConnection,
                                      ByRef oApp As clsApplication,
                                      ByRef sErrorMsg As String,
                                      ByVal sTableName As String) As eImportResult

        ' An empty table name falls back to tblDaten.
        If sTableName = "" Then sTableName = "tblDaten"
        ' Rows whose ReferenzNr is empty are left out, and so are rows where it is NULL, because a
        ' NULL never passes the <> '' test.
        Dim SQLSelect As String = "SELECT ReferenzNr FROM " & sTableName & " WHERE GUID_Daten IS NULL AND ReferenzNr <> ''"

        Dim dsDaten As DataSet = _Acc.GetDataSet(qCnn, SQLSelect)
        Dim nLen As Integer = dsDaten.Tables(0).Rows.Count

        RaiseEvent StartProgress(0, nLen, "GUIDs werden gefüllt...")
        Application.DoEvents()

        Dim sGUID As String
        Dim sReferenzNr As String

        ' The SELECT has no DISTINCT, so a ReferenzNr that appears on several rows is handled once
        ' for each of those rows.
        For Each dr As DataRow In dsDaten.Tables(0).Rows
            If CancelImport Then Return eImportResult.Benutzerabbruch

            With dr

                sReferenzNr = NZ(.Item("ReferenzNr").ToString, "")
                sGUID = System.Guid.NewGuid.ToString()
                sGUID = FormatGUID(sGUID, eDBMS.OLEDB)

                ' Every row with this ReferenzNr gets the GUID. Example: two rows with the same
                ' number get GUID g1 in the first pass and g2 in the second, and both end up
                ' sharing g2.
                _Acc.Execute(qCnn, "UPDATE " & sTableName & " " &
                                   "SET " & sTableName & ".GUID_Daten = '" & sGUID & "' " &
                                   "WHERE ReferenzNr LIKE '" & sReferenzNr.Replace("'", "''") & "'")

            End With

            RaiseEvent ProgressStep("")
            Application.DoEvents()
        Next

        dsDaten.Dispose()
        dsDaten = Nothing
        RaiseEvent Progress(nLen, "")
        Application.DoEvents()

        ' There is no Try here, so exceptions reach the caller unwrapped and CancelImport is not
        ' reset.
        Return eImportResult.Erfolgreich
    End Function

    ''' <summary>
    ''' Erstellen der GUID_Group und Zuordnen der entsprechenden Werte.
    ''' </summary>
    Public Function Create_GUID_Group(ByRef qCnn As OleDbConnection,
                                      ByRef oApp As clsApplication,
                                      ByRef sErrorMsg As String,
                                      ByVal sTableName As String) As eImportResult

        ' Each distinct combination of place, coordinates, tolerance and date text forms one group
        ' and gets one GUID.
        Dim SQLSelect As String = "SELECT DISTINCT tblDaten.Y, tblDaten.X, tblDaten.Toleranz, tblDaten.GUID_Ort, tblDaten.DatumText " &
                                  "FROM tblDaten"
        If sTableName = "" Then sTableName = "tblDaten"

        Dim dsDaten As DataSet = _Acc.GetDataSet(qCnn, SQLSelect)
        Dim nLen As Integer = dsDaten.Tables(0).Rows.Count

        RaiseEvent StartProgress(0, nLen, "GUIDs werden gefüllt...")
        Application.DoEvents()

        Dim sGUID As String
        Dim sToleranz As String
        Dim sDatum As String
        Dim nCount As Integer

        For Each dr As DataRow In dsDaten.Tables(0).Rows
            If CancelImport Then Return eImportResult.Benutzerabbruch

            With dr

                ' ToString turns a NULL DatumText or Toleranz into '', so these two are bound as
                ' empty text rather than as DBNull.
                sDatum = NZ(.Item("DatumText").ToString, "")
                sToleranz = NZ(.Item("Toleranz").ToString, "")

                sGUID = System.Guid.NewGuid.ToString()
                sGUID = FormatGUID(sGUID, eDBMS.OLEDB)

                ' Values are bound by position in the order DatumText, X, Y, Toleranz, GUID_Ort,
                ' which matches the ? marks. A NULL X, Y or GUID_Ort is bound as DBNull and never
                ' equals a column value, so such rows keep their previous GUID_Group. A NULL
                ' Toleranz or DatumText is bound as '' and matches only empty text.
                nCount = ExecuteWithParameters(qCnn, "UPDATE " & sTableName & " SET " &
                                            " GUID_Group = " & sGUID & " " &
                                            "WHERE DatumText = ? AND X = ? AND Y = ? AND Toleranz = ? AND GUID_Ort = ?",
                                            sDatum, .Item("X"), .Item("Y"), sToleranz, .Item("GUID_Ort"))

            End With

            RaiseEvent ProgressStep("")
            Application.DoEvents()
        Next

        dsDaten.Dispose()
        dsDaten = Nothing
        RaiseEvent Progress(nLen, "")
        Application.DoEvents()

        ' Reached after all combinations are done, or with no loop pass at all when the table is
        ' empty.
        Return eImportResult.Erfolgreich
    End Function

    ''' <summary>
    ''' Erstellt /ermittelt die ID_Daten für alle Beobachtungen.
    ''' </summary>
    Public Function Create_ID_Daten(ByRef qCnn As OleDbConnection,
                                    ByRef sErrorMsg As String) As eImportResult

        ' Only rows without a number are read. Rows that already carry an ID_Daten keep it.
        Dim SQLSelect As String = "SELECT GUID_Daten FROM tblDaten WHERE (ID_Daten IS NULL OR ID_Daten = 0)"
        Dim sGUID As String
        Dim dsDaten As DataSet = Nothing
        Dim nLen As Integer
        Dim nCount As Integer
        ' IDs go on from the highest ID_Daten already present, in the order the SELECT returns
        ' rows. Example: with rows numbered up to 2, three unnumbered rows get 3, 4 and 5.
        Dim nID As Integer = 0

        Try
            ' DMax over the whole table gives NULL for a table with no numbered row. NZ turns that
            ' into 0, so numbering then starts at 1.
            nID = CInt(NZ(_Acc.DMax(qCnn, "ID_Daten", "tblDaten", ""), 0))
            dsDaten = _Acc.GetDataSet(qCnn, SQLSelect)
            nLen = dsDaten.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nLen, "ID_Daten wird gefüllt...")
            Application.DoEvents()

            For Each dr As DataRow In dsDaten.Tables(0).Rows
                nID += 1

                If CancelImport Then Return eImportResult.Benutzerabbruch

                With dr

                    sGUID = NZ(.Item("GUID_Daten").ToString, "")
                    ' A row without GUID_Daten cannot be addressed by the update below, so the
                    ' whole step stops with Fehler. Rows numbered before it keep their new IDs.
                    If sGUID.Trim = "" Then
                        sErrorMsg = "Das Feld GUID_Daten ist leer."
                        Return eImportResult.Fehler
                    End If

                    sGUID = FormatGUID(sGUID, eDBMS.OLEDB)
                    ' Execute returns the number of affected rows. It must be exactly 1, so that
                    ' each ID_Daten names one observation.
                    nCount = _Acc.Execute(qCnn, "UPDATE tblDaten " & _
                                                "SET tblDaten.ID_Daten = " & nID & " " & _
                                                "WHERE GUID_Daten = '" & sGUID & "'")

                    ' No updated row means the GUID was not found again. More than one means
                    ' GUID_Daten is shared by several rows, which would give them the same ID.
                    ' Both cases stop the step, and sErrorMsg names the GUID.
                    If nCount = 0 Then
                        sErrorMsg = "Es wurde keine Beobachtung aktualisiert. GUID_Daten = " & sGUID
                        Return eImportResult.Fehler
                    ElseIf nCount > 1 Then
                        sErrorMsg = "Es wurden mehr als eine Beobachtung aktualisiert. GUID_Daten = " & sGUID
                        Return eImportResult.Fehler
                    End If

                End With

                RaiseEvent ProgressStep("")
                Application.DoEvents()
            Next

            RaiseEvent Progress(nLen, "")
            Application.DoEvents()

            Return eImportResult.Erfolgreich

        Catch ex As Exception
            Throw New Exception("Das Erstellen/ Ermitteln der ID_Daten war nicht erfolgreich.", ex)
        Finally
            ' Disposal sits in the Finally, so the data set is released on the error returns and
            ' on exceptions as well.
            If Not dsDaten Is Nothing Then
                dsDaten.Dispose()
            End If
            dsDaten = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Diese Funktion importiert eine Batch-Datei/ SQL-Datei.
    ''' </summary>
    Public Function ImportSQLBatch(ByRef qCnn As OleDbConnection,
                                   ByVal FileName As String,
                                   Optional ByVal UseTransaction As Boolean = False,
                                   Optional ByVal CommandTimeOut As Integer = 500,
                                   Optional ByRef ResultMsg As String = "") As eImportResult

        Dim ExecutedCommands As Integer
        Dim ErrorItem As Integer = 0
        Dim ErrorSQL As String = ""
        Dim ErrorMsg As String = ""
        Dim sbResultMsg As New System.Text.StringBuilder
        Dim result As eImportResult

        ' The arguments are positional: ErrorItem receives the 1-based position of the failing
        ' statement, and ExecutedCommands receives ImportSQLFile's nResult, the number of
        ' statements executed.
        result = ImportSQLFile(qCnn,
                               FileName,
                               UseTransaction,
                               CommandTimeOut,
                               ErrorItem,
                               ErrorSQL,
                               ExecutedCommands)

        ' ErrorItem is 0 here whenever no statement failed. That includes a cancel, a missing
        ' file, an empty script and a null connection. A count of 0 or less then produces the
        ' failure text. Example: a script whose 12 statements all run gives ExecutedCommands 12
        ' and the plural message.
        If ErrorItem = 0 Then
            Select Case ExecutedCommands
                Case Is <= 0
                    sbResultMsg.Append("Die Abarbeitung der SQL-Datei war nicht erfolgreich.")
                Case 1
                    sbResultMsg.Append("Es wurde 1 SQL-Befehl erfolgreich ausgeführt.")
                Case Else
                    sbResultMsg.Append("Es wurden " & FormatTausendertrennzeichen(ExecutedCommands) & " SQL-Befehle erfolgreich ausgeführt.")
            End Select
        Else
            sbResultMsg.Append("Die Abarbeitung der SQL-Datei war nicht erfolgreich.")
            sbResultMsg.Append(vbCrLf & vbCrLf)
            sbResultMsg.Append("Fehlerhaftes SQL-Statement: " & vbCrLf & vbCrLf)
            sbResultMsg.Append("Nummer: " & ErrorItem & vbCrLf & vbCrLf)
            ' The chained Replace calls shrink runs of spaces in a single pass each. Example: six
            ' spaces lose five to one space, leaving two, and the last Replace turns those two
            ' into one.
            sbResultMsg.Append("SQL-Statement: " & vbCrLf & ErrorSQL.Replace("     ", " ").Replace("    ", " ").Replace("   ", " ").Replace("  ", " ") & vbCrLf & vbCrLf)

            If ErrorMsg.Trim <> "" Then
                sbResultMsg.Append("Fehlermeldung:" & vbCrLf & ErrorMsg)
            End If
        End If

        ' The message is passed back through the ByRef argument, while the eImportResult from
        ' ImportSQLFile is returned unchanged.
        ResultMsg = sbResultMsg.ToString

        Return result
    End Function

    ''' <summary>
    ''' Diese Funktion importiert nach einem SQL-Script.
    ''' Die SQL-Datei muss im ANSI-Format gespeichert werden.
    ''' Statements können z.B. durch ";GO" getrennt werden.
    ''' </summary>
    Private Function ImportSQLFile(ByRef qCnn As OleDbConnection,
                                   ByVal FileName As String,
                                   Optional ByVal UseTransaction As Boolean = False,
                                   Optional ByVal CommandTimeOut As Integer = 0,
                                   Optional ByRef ErrorItem As Integer = 0,
                                   Optional ByRef ErrorSQL As String = "",
                                   Optional ByRef nResult As Integer = 0) As eImportResult
        Dim oSR As StreamReader
        Dim line As String
        Dim saScript As New List(Of String)
        Dim ExecutedCommands As Integer = 0
        Dim nTotal As Integer = 0
        Dim BatchIsAborted As Boolean = False
        Dim oTransaction As OleDbTransaction = Nothing

        Try
            ' A missing connection returns DatenbankIstLeer before the file is touched. nResult
            ' keeps the value it came in with.
            If qCnn Is Nothing Then
                Return eImportResult.DatenbankIstLeer
            End If

            ' A missing file returns DateiNichtVorhanden, and no statement runs.
            If Not File.Exists(FileName) Then
                Return eImportResult.DateiNichtVorhanden
            End If

            ' The file is read with the ANSI encoding from clsTextKodierung, as the summary
            ' requires.
            oSR = New StreamReader(FileName, clsTextKodierung.Ansi)

            ' Each kept line becomes one statement. A statement spread over several lines is
            ' therefore run as separate fragments, so a script has to keep every statement on one
            ' line.
            Do
                line = oSR.ReadLine()
                If line Is Nothing Then Exit Do

                ' Blank lines and lines that hold only GO or GO;, in any case, are dropped before
                ' anything else is checked.
                If line.Trim = "" Then
                    'Skip empty lines
                    Continue Do
                ElseIf line.Trim.ToLower = "go" Then
                    'Skip delimiters -- we're delimiting with semicolons
                    Continue Do
                ElseIf line.Trim.ToLower = "go;" Then
                    'Skip delimiters -- we're delimiting with semicolons
                    Continue Do
                Else
                    ' These Replace calls match only upper-case GO. They bring the forms that are
                    ' marked off by spaces or a semicolon into the single form ';GO;' before the
                    ' end checks below run.
                    line = line.Replace(" GO ", ";GO;")
                    line = line.Replace(" GO;", ";GO;")
                    line = line.Replace(";GO ", ";GO;")

                    ' The end checks run in this order on the same line, and ToUpper makes them
                    ' ignore case. A GO counts only after ";" or a space, so "DELETE FROM tblCargo"
                    ' keeps its name. Example: "DELETE FROM t;GO" loses "GO" here and the leftover
                    ' ";" at the last check, giving "DELETE FROM t". Example: "UPDATE t SET a = 1
                    ' GO;" is first rewritten to "UPDATE t SET a = 1;GO;", then cut by the "GO;"
                    ' check and by the ";" check.
                    If line.ToUpper.EndsWith(";GO") OrElse line.ToUpper.EndsWith(" GO") Then
                        line = line.Substring(0, line.Length - 2)
                    End If

                    If line.ToUpper.EndsWith(";GO;") OrElse line.ToUpper.EndsWith(" GO;") Then
                        line = line.Substring(0, line.Length - 3)
                    End If

                    If line.ToUpper.EndsWith(";GO;") Then
                        line = line.Substring(0, line.Length - 4)
                    End If

                    If line.ToUpper.EndsWith(";") Then
                        line = line.Substring(0, line.Length - 1)
                    End If

                    ' Comment lines are tested after the GO handling, so a comment line ending in
                    ' ';GO' is still skipped.
                    If line.Trim.StartsWith("--") Then Continue Do
                    If line.Trim.StartsWith("'") Then Continue Do
                    If line.Trim.StartsWith("//") Then Continue Do

                    ' The statement is stored trimmed. Leading spaces from indentation do not
                    ' reach the database.
                    saScript.Add(line.Trim)
                End If
            Loop

            oSR.Close()

            ' A file holding only blank lines, GO lines or comments returns
            ' KeineInformationenImportierbar.
            If saScript.Count = 0 Then
                Return eImportResult.KeineInformationenImportierbar
            End If

            ' The range is the number of statements, and each statement raises one ProgressStep
            ' with its own text.
            RaiseEvent StartProgress(0, saScript.Count, "Führe SQL-Statements aus... Bitte warten...")

            ' BeginTransaction needs an open connection, and the transaction then goes with every
            ' statement. Without UseTransaction, Nothing is passed and each statement stands on
            ' its own.
            If UseTransaction Then
                oTransaction = qCnn.BeginTransaction
            End If

            For Each sql As String In saScript
                nTotal += 1
                RaiseEvent ProgressStep(sql)

                ' A cancel before a statement rolls back everything when a transaction is in use.
                ' Without one, the statements that already ran stay applied, and nResult is not
                ' set.
                If CancelImport Then
                    If oTransaction Is Nothing Then
                    Else
                        oTransaction.Rollback()
                    End If

                    Return eImportResult.Benutzerabbruch
                End If

                ' Any result of 0 or more counts as success, including an UPDATE that touched no
                ' row. A result of -1 or below stops the batch.
                If _Acc.Execute(qCnn, sql, CommandTimeOut, oTransaction, False) > -1 Then
                    ExecutedCommands += 1
                Else
                    BatchIsAborted = True
                    ' nTotal was raised before this statement ran, so ErrorItem is its 1-based
                    ' position in the list of kept statements, not a line number in the file.
                    ErrorItem = nTotal
                    ErrorSQL = sql
                    Exit For
                End If

                ' Scripts with fewer than 100 statements pause 500 ms after each one. Example: 40
                ' statements add at least 20 seconds.
                If saScript.Count < 100 Then
                    Thread.Sleep(500)
                End If
            Next

            ' Die Transaktion wird im Fehlerfall zurückgesetzt
            If UseTransaction Then
                ' A failed batch in a transaction is rolled back, and ExecutedCommands becomes 0
                ' so the count does not report statements that were undone. Without a transaction,
                ' the count keeps the statements that ran before the failure.
                If BatchIsAborted Then
                    If oTransaction Is Nothing Then
                    Else
                        oTransaction.Rollback()
                    End If

                    ExecutedCommands = 0
                Else
                    If oTransaction Is Nothing Then
                    Else
                        oTransaction.Commit()
                    End If
                End If
            End If

            ' Set only on these normal paths. The cancel return and the exception path leave
            ' nResult as it came in.
            nResult = ExecutedCommands

            If BatchIsAborted Then
                Return eImportResult.Fehler
            Else
                Return eImportResult.Erfolgreich
            End If

        Catch ex As Exception
            ' An exception, for example from BeginTransaction or from a statement, rolls back an
            ' open transaction before the exception is wrapped and rethrown.
            If oTransaction Is Nothing Then
            Else
                oTransaction.Rollback()
            End If

            Throw New Exception("Beim Verarbeiten der SQL-Datei ist ein Fehler aufgetreten.", ex)

        End Try
    End Function

    ''' <summary>
    ''' Erstellen der Orte.
    ''' </summary>
    Public Function ImportOrte(ByRef qCnn As OleDbConnection,
                               ByRef oApp As clsApplication,
                               ByRef sErrorMsg As String,
                               ByVal sTableName As String) As eImportResult

        Dim SQLSelect As String = "SELECT DISTINCT ORTSBEZEICHNUNG, X, Y, TOLERANZ, G_PROBESTELLEN_ID, G_PROBESTELLEN_LAENGE, G_PROBESTELLEN_BREITE, G_ABSCHNITT, G_GEWASESSERTYP FROM tblDaten"
        Dim sGUID As String
        Dim dsDaten As DataSet = Nothing

        ' Existing geometry in the target is deleted first, so every place is built anew on each
        ' run.
        Try
            ' Geometrie löschen
            _Acc.Execute(oApp.Database.OLEDBConnection, "DELETE FROM tblGeometrie")

            ' Koordinaten aufbereiten
            _Acc.Execute(qCnn, "UPDATE tblDaten SET X = 0 WHERE X IS NULL")
            ' NULLs are replaced before the places are read, because the update at the end of the
            ' loop compares each column with = ?, and a NULL never equals a parameter. Without
            ' this step, rows with a missing value would never get a GUID_Ort.
            _Acc.Execute(qCnn, "UPDATE tblDaten SET Y = 0 WHERE Y IS NULL")
            _Acc.Execute(qCnn, "UPDATE tblDaten SET G_PROBESTELLEN_LAENGE = 0 WHERE G_PROBESTELLEN_LAENGE IS NULL")
            _Acc.Execute(qCnn, "UPDATE tblDaten SET G_PROBESTELLEN_BREITE = 0 WHERE G_PROBESTELLEN_BREITE IS NULL")

            ' GUID_Ort löschen
            _Acc.Execute(qCnn, "UPDATE tblDaten SET GUID_Ort = NULL")

            ' The text columns get '' for the same reason. A NULL and an empty text then also fall
            ' into the same distinct combination.
            _Acc.Execute(qCnn, "UPDATE tblDaten SET Toleranz = '' WHERE Toleranz IS NULL")
            _Acc.Execute(qCnn, "UPDATE tblDaten SET G_PROBESTELLEN_ID = '' WHERE G_PROBESTELLEN_ID IS NULL")
            _Acc.Execute(qCnn, "UPDATE tblDaten SET G_ABSCHNITT = '' WHERE G_ABSCHNITT IS NULL")
            _Acc.Execute(qCnn, "UPDATE tblDaten SET G_GEWASESSERTYP = '' WHERE G_GEWASESSERTYP IS NULL")
            _Acc.Execute(qCnn, "UPDATE tblDaten SET Ortsbezeichnung = '' WHERE Ortsbezeichnung IS NULL")

            ' Orte zunächst aus den Ausgangsdaten ermitteln
            dsDaten = _Acc.GetDataSet(qCnn, SQLSelect)
            Dim nLen As Integer = dsDaten.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nLen, "Orte werden erstellt...")
            Application.DoEvents()

            Dim oOrt As clsOrt

            dsDaten = _Acc.GetDataSet(qCnn, SQLSelect)
            nLen = dsDaten.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nLen, "Orte werden in Zieldatenbank angelegt...")
            Application.DoEvents()

            Dim nX As Integer
            Dim nY As Integer
            Dim sToleranz As String
            Dim sGewaesserTyp As String
            Dim nProbestellenBreite As Integer
            Dim nProbestellenLaenge As Integer

            ' One pass per distinct combination of name, coordinates, tolerance and the
            ' sampling-site columns.
            For Each dr As DataRow In dsDaten.Tables(0).Rows
                If CancelImport Then Return eImportResult.Benutzerabbruch

                With dr

                    ' nX and nY are Integer, so a fractional X or Y is rounded to a
                    ' whole number for the new place. The WHERE below still matches rows by their
                    ' unconverted X and Y.
                    nX = NZ(.Item("x").ToString, 0)
                    nY = NZ(.Item("y").ToString, 0)
                    sToleranz = NZ(.Item("Toleranz").ToString, "")
                    sGewaesserTyp = NZ(.Item("G_GEWASESSERTYP").ToString, "")

                    ' Length and width are converted to Integer and then used both for matching
                    ' and as parameters in the update below.
                    nProbestellenLaenge = NZ(.Item("G_PROBESTELLEN_LAENGE"), 0)
                    nProbestellenBreite = NZ(.Item("G_PROBESTELLEN_BREITE"), 0)

                    sGUID = System.Guid.NewGuid.ToString()
                    ' A new place record with its own GUID is built for each distinct combination.
                    ' Two rows that differ in any selected column, even only in G_ABSCHNITT, get
                    ' separate places.
                    oOrt = New clsOrt(oApp, sGUID, False)

                    oOrt.Ortsbezeichnung = NZ(.Item("Ortsbezeichnung").ToString, "")
                    ' The default name applies only to the new place record. The match below still
                    ' binds '' for rows without a name.
                    If oOrt.Ortsbezeichnung = "" Then
                        oOrt.Ortsbezeichnung = "Ohne Ortsbezeichnung"
                    End If

                    ' Every place is given its X and Y with the same third argument, 31467.
                    oOrt.SetNewOrt(nX, nY, 31467)
                    oOrt.Mapping_ID_Ortstyp_Add(18) ' Datensätze in diesem Format sind immer Punktkoordinate mit Gebiet

                    ' Uses the same text-to-ID table as the ID_Toleranz mapping in
                    ' TransformDataSQL. Unknown texts give 0, and Select Case compares whole
                    ' strings.
                    Select Case sToleranz
                        Case "genau 100 - 500 m"
                            oOrt.ID_Toleranz = 2
                        Case "genau 500 - 1000 m"
                            oOrt.ID_Toleranz = 3
                        Case "genau bis 100 m"
                            oOrt.ID_Toleranz = 1
                        Case "Keine Angabe"
                            oOrt.ID_Toleranz = 0
                        Case "ungenau"
                            oOrt.ID_Toleranz = 9
                        Case Else
                            oOrt.ID_Toleranz = 0
                    End Select

                    ' Several texts, including 'Auegewässer', and any text not listed give 0. Only
                    ' the listed water types get a non-zero ID.
                    Select Case sGewaesserTyp
                        Case "Altwasser"
                            oOrt.ID_Gewaessertyp = 1
                        Case "Auegewässer"
                            oOrt.ID_Gewaessertyp = 0
                        Case "Bach"
                            oOrt.ID_Gewaessertyp = 18
                        Case "Fließgewässer"
                            oOrt.ID_Gewaessertyp = 17
                        Case "Graben"
                            oOrt.ID_Gewaessertyp = 3
                        Case "RP Kassel"
                            oOrt.ID_Gewaessertyp = 0
                        Case "Stillgewässer"
                            oOrt.ID_Gewaessertyp = 14
                        Case "Wald"
                            oOrt.ID_Gewaessertyp = 0
                        Case Else
                            oOrt.ID_Gewaessertyp = 0
                    End Select

                    ' Stored before the source rows are updated, so the GUID written below already
                    ' exists in the target.
                    oOrt.Store()

                    ' The values follow the order of the ? marks. X and Y are bound with the
                    ' original column values, so the rows from which this combination was read are
                    ' matched, and all of them get the GUID of the place just stored.
                    ExecuteWithParameters(qCnn, "UPDATE tblDaten " & _
                                        "SET GUID_Ort = " & FormatGUID(sGUID, eDBMS.OLEDB) & " " & _
                                        "WHERE Ortsbezeichnung = ? AND " & _
                                            "X = ? AND " & _
                                            "Y = ? AND " & _
                                            "Toleranz = ? AND " & _
                                            "G_PROBESTELLEN_ID = ? AND " & _
                                            "G_PROBESTELLEN_LAENGE = ? AND " & _
                                            "G_PROBESTELLEN_BREITE = ? AND " & _
                                            "G_ABSCHNITT = ? AND " & _
                                            "G_GEWASESSERTYP = ?",
                                        NZ(.Item("Ortsbezeichnung").ToString, "").ToString,
                                        .Item("X"),
                                        .Item("Y"),
                                        NZ(.Item("Toleranz").ToString, "").ToString,
                                        NZ(.Item("G_PROBESTELLEN_ID").ToString, "").ToString,
                                        nProbestellenLaenge,
                                        nProbestellenBreite,
                                        NZ(.Item("G_ABSCHNITT").ToString, "").ToString,
                                        NZ(.Item("G_GEWASESSERTYP").ToString, "").ToString)
                End With

                RaiseEvent ProgressStep("")
                Application.DoEvents()
            Next

            ' The data set is also disposed in the Finally, which covers the cancel return and
            ' exceptions.
            If Not dsDaten Is Nothing Then
                dsDaten.Dispose()
            End If
            dsDaten = Nothing

            RaiseEvent Progress(nLen, "")
            Application.DoEvents()

            Return eImportResult.Erfolgreich

        Catch ex As Exception
            Throw New Exception("Das Erstellen der Orte war nicht erfolgreich.", ex)
        Finally
            ' Runs on every exit. The cancel return inside the loop also passes through here.
            If Not dsDaten Is Nothing Then
                dsDaten.Dispose()
            End If
            dsDaten = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Setzen der GUID_Group.
    ''' </summary>
    Public Function SetGUID_Group(ByRef qCnn As OleDbConnection,
                                   ByRef oApp As clsApplication,
                                   ByRef sErrorMsg As String,
                                   ByVal sTableName As String) As eImportResult

        Dim SQLSelect As String
        Dim sGUID As String
        Dim sDatum As String
        Dim dsDaten As DataSet = Nothing
        Dim nLen As Integer

        Dim nMonat As Integer
        Dim nJahr As Integer

        Try
            ' There are three passes of falling precision. The first groups by place and exact
            ' date. The second groups by place, month and year for rows without a date. The third
            ' groups by place and year for rows with neither a date nor a month. Each pass selects
            ' only rows without GUID_Group and updates only rows of its own kind, so a row grouped
            ' by an earlier pass keeps its group.
            SQLSelect = "SELECT DISTINCT GUID_Ort, Datum " & _
                         "FROM tblDaten " & _
                         "WHERE NOT Datum IS NULL AND GUID_Group IS NULL"
            dsDaten = _Acc.GetDataSet(qCnn, SQLSelect)
            nLen = dsDaten.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nLen, "GUID_Group wird in Quelldatenbank angelegt (1 von 3)...")
            Application.DoEvents()

            For Each dr As DataRow In dsDaten.Tables(0).Rows
                If CancelImport Then Return eImportResult.Benutzerabbruch

                With dr
                    sGUID = System.Guid.NewGuid.ToString()
                    ' FormatDate turns the Datum value into a literal that is written straight
                    ' into the SQL. Only GUID_Ort is bound as a parameter.
                    sDatum = FormatDate(dr.Item("Datum").ToString, qCnn)

                    ' A row whose GUID_Ort is NULL is bound as DBNull and never matches, so it
                    ' gets no group in any of the three passes.
                    ExecuteWithParameters(qCnn, "UPDATE tblDaten SET " & _
                                        "GUID_Group = " & FormatGUID(sGUID, eDBMS.OLEDB) & " " & _
                                        "WHERE " & _
                                            " GUID_Ort = ? AND " & _
                                            " Datum = " & sDatum & "",
                                        .Item("GUID_Ort"))


                End With

                RaiseEvent ProgressStep("")
                Application.DoEvents()
            Next

            If Not dsDaten Is Nothing Then
                dsDaten.Dispose()
            End If
            dsDaten = Nothing
            RaiseEvent Progress(nLen, "")
            Application.DoEvents()

            '-----------------------------------------------------------------------------------------------------

            SQLSelect = "SELECT DISTINCT GUID_Ort, Monat, Jahr " &
           "FROM tblDaten " &
           "WHERE Datum IS NULL AND GUID_Group IS NULL AND Monat > 0 AND Jahr > 0"
            dsDaten = _Acc.GetDataSet(qCnn, SQLSelect)
            nLen = dsDaten.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nLen, "GUID_Group wird in Quelldatenbank angelegt (2 von 3)...")
            Application.DoEvents()

            For Each dr As DataRow In dsDaten.Tables(0).Rows
                If CancelImport Then Return eImportResult.Benutzerabbruch

                With dr
                    sGUID = System.Guid.NewGuid.ToString()
                    ' Monat and Jahr are converted to Integer and written into the SQL as plain
                    ' numbers.
                    nMonat = dr.Item("Monat").ToString
                    nJahr = dr.Item("Jahr").ToString

                    ' Example: at one place, rows without a Datum that have Monat 5 and the same
                    ' Jahr share one GUID. A row at that place with Monat 0 is left for pass 3.
                    ExecuteWithParameters(qCnn, "UPDATE tblDaten SET " &
                                        "GUID_Group = " & FormatGUID(sGUID, eDBMS.OLEDB) & " " &
                                        "WHERE Datum IS NULL AND " &
                                            " GUID_Ort = ? AND " &
                                            " Monat = " & nMonat & " AND " &
                                            " Jahr = " & nJahr & "",
                                        .Item("GUID_Ort"))

                End With

                RaiseEvent ProgressStep("")
                Application.DoEvents()
            Next

            If Not dsDaten Is Nothing Then
                dsDaten.Dispose()
            End If
            dsDaten = Nothing
            RaiseEvent Progress(nLen, "")
            Application.DoEvents()

            '-----------------------------------------------------------------------------------------------------
            SQLSelect = "SELECT DISTINCT GUID_Ort, Jahr " &
                        "FROM tblDaten " &
                        "WHERE Datum IS NULL AND GUID_Group IS NULL AND (Monat IS NULL OR Monat = 0) AND Jahr > 0"
            ' A row with Monat 0 or no Monat and no date is grouped here. A row with no date and no
            ' Jahr above 0 gets no group at all.
            dsDaten = _Acc.GetDataSet(qCnn, SQLSelect)
            nLen = dsDaten.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nLen, "GUID_Group wird in Quelldatenbank angelegt (3 von 3)...")
            Application.DoEvents()

            For Each dr As DataRow In dsDaten.Tables(0).Rows
                If CancelImport Then Return eImportResult.Benutzerabbruch

                With dr
                    sGUID = System.Guid.NewGuid.ToString()
                    ' Jahr is converted to Integer and written into the SQL as a number, as in
                    ' pass 2.
                    nJahr = dr.Item("Jahr").ToString

                    ' All undated rows at one place with the same Jahr and no month share one
                    ' GUID.
                    ExecuteWithParameters(qCnn, "UPDATE tblDaten SET " &
                                        "GUID_Group = " & FormatGUID(sGUID, eDBMS.OLEDB) & " " &
                                        "WHERE Datum IS NULL AND (Monat IS NULL OR Monat = 0) AND " &
                                            " GUID_Ort = ? AND " &
                                            " Jahr = " & nJahr & "",
                                        .Item("GUID_Ort"))

                End With

                RaiseEvent ProgressStep("")
                Application.DoEvents()
            Next

            If Not dsDaten Is Nothing Then
                dsDaten.Dispose()
            End If
            dsDaten = Nothing
            RaiseEvent Progress(nLen, "")
            Application.DoEvents()

            Return eImportResult.Erfolgreich

        Catch ex As Exception
            Throw New Exception("Das Erstellen der GUID_Group war nicht erfolgreich.", ex)
        Finally
            ' Runs on every exit, so a data set left open by a cancel return or an exception is
            ' released.
            If Not dsDaten Is Nothing Then
                dsDaten.Dispose()
            End If
            dsDaten = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Führt ein SQL-Statement mit positionellen Parametern (?) aus.
    ''' </summary>
    Private Function ExecuteWithParameters(ByVal qCnn As OleDbConnection,
                                           ByVal sSQL As String,
                                           ByVal ParamArray aValues() As Object) As Integer
        ' Opens a closed connection for this call and closes it again only if it opened it here,
        ' so a connection the caller already had open stays open.
        Dim bOpened As Boolean = False
        If qCnn.State <> ConnectionState.Open Then
            qCnn.Open()
            bOpened = True
        End If

        Try
            Using cmd As New OleDbCommand(sSQL, qCnn)
                For Each oValue As Object In aValues
                    ' OleDb binds parameters by position, not by name, so every placeholder is
                    ' named '?' and aValues must follow the order of the ? marks. A Nothing value
                    ' is sent as DBNull.Value. AddWithValue takes the parameter type from the .NET
                    ' type of each value.
                    cmd.Parameters.AddWithValue("?", If(oValue, DBNull.Value))
                Next
                ' Returns the number of affected rows as reported by ExecuteNonQuery.
                Return cmd.ExecuteNonQuery()
            End Using
        Finally
            ' Runs even when the command throws, so a connection opened here is not left open.
            If bOpened Then qCnn.Close()
        End Try
    End Function

#End Region


End Class
