' Imports observation rows from a source table, read over an OLE DB connection, into the
' application's database, and separately builds survey records from distinct combinations of row
' values. Import stores one observation object per source row. BulkImport fills buffered
' multi-import rows page by page and flushes each page. ImportAufnahmen stores survey records and
' then their detail values. Every path first reads the source columns, calls setters only for
' columns that exist, skips a GUID already seen in the same run, and reports progress through
' events while polling the public CancelImport flag. Observer, origin and collection names become
' GUIDs through three name caches that persist on the instance, and a record is created for any
' name not yet known.
Imports AK.Standard.Components.clsGlobalFunctions
Imports AK.Standard.Controls.DevEx

''' <summary>
''' A caller constructs this with an application, subscribes to the progress events, then calls one
''' of the import methods. Each of those methods closes the source connection it was passed, when
''' that connection is not Nothing, in its Finally block, whatever the outcome.
''' </summary>
Public Class clsImport
    ''' <summary>
    ''' Every target-database call, record class and the coordinate helper used below is reached
    ''' through this handle, which the constructor sets once; the class does not check it for
    ''' Nothing.
    ''' </summary>
    Private _App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication

    ''' <summary>
    ''' Each import method raises this once with the source row count as maximum, and again in
    ''' Finally with an empty label and the count reached, so a run always ends on a StartProgress
    ''' with an empty label.
    ''' </summary>
    Public Event StartProgress(ByVal nMin As Single, ByVal nMax As Single, ByVal sArbeitsgang As String)
    ''' <summary>
    ''' The value is the running row number, and it counts duplicate and skipped rows as well, so it
    ''' advances in step with the maximum given to StartProgress.
    ''' </summary>
    Public Event Progress(ByVal nValue As Single, ByVal sArbeitsgang As String)
    Public Event ProgressStep(ByVal sArbeitsgang As String)
    ''' <summary>
    ''' Polled at the top of every row iteration; once it is True the running loop returns
    ''' Benutzerabbruch at the next row. My.Application.DoEvents in the loops lets UI code set it
    ''' during a run. Nothing here resets it, so a reused instance keeps a previous cancel until the
    ''' caller clears it.
    ''' </summary>
    Public CancelImport As Boolean

    ''' <summary>
    ''' Name-to-GUID cache used for both observer and determiner columns. Entries are never removed,
    ''' so later imports on the same instance reuse them. The default comparer is case-sensitive, so
    ''' "Abc" and "abc" are two separate keys.
    ''' </summary>
    Private _Mapping_Beobachter As New Dictionary(Of String, String)
    ''' <summary>
    ''' Origin name to GUID cache, filled only by Get_GUID_Herkunft and kept for the lifetime of the
    ''' instance.
    ''' </summary>
    Private _Mapping_Herkunft As New Dictionary(Of String, String)
    ''' <summary>
    ''' Collection name to GUID cache, filled only by Get_GUID_Sammlung and kept for the lifetime of
    ''' the instance.
    ''' </summary>
    Private _Mapping_Sammlung As New Dictionary(Of String, String)


    ''' <summary>
    ''' Resolves an observer name to a GUID in three steps: the cache first, then an optional
    ''' database lookup, and finally a new stored record. Whichever step succeeds caches the result,
    ''' so each distinct name costs at most one lookup and one insert per instance. Import and
    ''' BulkImport pass bCheckIfExist as "tblBeobachter had rows when the run began", which skips
    ''' the lookup against an empty table.
    ''' </summary>
    Private Function Get_GUID_Beobachter(ByVal Beobachter As String, Optional ByVal bCheckIfExist As Boolean = False) As String
        Dim qObj As NORNERIO.MultiBaseCS.BaseClasses.clsBeobachter
        Dim sGuid As String = ""

        ' An empty name returns an empty GUID and is not cached, so blank cells never create a
        ' nameless observer record.
        If Beobachter = "" Then Return ""

        If _Mapping_Beobachter.ContainsKey(Beobachter) = False Then
            ' Single quotes are doubled to keep the SQL literal intact, so A'B becomes 'A''B'.
            ' Other characters pass unchanged into the LIKE pattern, so wildcard characters in a
            ' name act as patterns. This lookup passes Nothing as its transaction argument.
            If bCheckIfExist = True Then sGuid = NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Beobachter", "tblBeobachter", "Beobachter Like '" & Beobachter.Replace("'", "''") & "'", 0, Nothing, True), "").ToString()

            ' This branch covers both a skipped lookup (sGuid still empty) and a lookup that found
            ' nothing. A GUID from the database goes straight into the cache, and only the empty
            ' case creates a record.
            If GUID_Empty(sGuid) Then
                qObj = New NORNERIO.MultiBaseCS.BaseClasses.clsBeobachter(_App)
                With qObj
                    .Beobachter = Beobachter
                    ' The new observer is stored before its GUID is read and cached. Every later
                    ' row with the same name then reuses this record instead of creating another
                    ' one.
                    .Store(False, False)
                End With
                _Mapping_Beobachter.Add(Beobachter, qObj.GUID_Beobachter)
            Else
                _Mapping_Beobachter.Add(Beobachter, sGuid)
            End If
        End If

        ' On the normal path the key was added just above, so this returns the cached GUID.
        If _Mapping_Beobachter.ContainsKey(Beobachter) = False Then Return ""
        Return _Mapping_Beobachter(Beobachter)   'GUID_Beobachter
    End Function
    ''' <summary>
    ''' Same cache, lookup and create sequence as Get_GUID_Beobachter, but for origins. Unlike the
    ''' observer and collection lookups, its DLookup passes the current OLEDBTransaction.
    ''' </summary>
    Private Function Get_GUID_Herkunft(ByVal Herkunft As String, Optional bCheckIfExist As Boolean = False) As String
        Dim qObj As NORNERIO.MultiBaseCS.BaseClasses.clsHerkunft
        Dim sGuid As String = ""

        If Herkunft = "" Then Return ""

        If _Mapping_Herkunft.ContainsKey(Herkunft) = False Then
            ' Quotes are doubled the same way as for observers; the lookup runs only when
            ' tblHerkunft held rows at the start of the run.
            If bCheckIfExist Then sGuid = NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Herkunft", "tblHerkunft", "Herkunft LIKE '" & Herkunft.Replace("'", "''") & "'", 0, _App.Database.OLEDBTransaction, True), "").ToString()

            If GUID_Empty(sGuid) Then
                qObj = New NORNERIO.MultiBaseCS.BaseClasses.clsHerkunft(_App)
                With qObj
                    .Herkunft = Herkunft
                    ' The new origin is stored before its GUID is cached, so later rows naming it
                    ' reuse this record.
                    .Store(False)
                End With
                _Mapping_Herkunft.Add(Herkunft, qObj.GUID_Herkunft)
            Else
                _Mapping_Herkunft.Add(Herkunft, sGuid)
            End If
        End If

        If _Mapping_Herkunft.ContainsKey(Herkunft) = False Then Return ""
        Return _Mapping_Herkunft(Herkunft) 'qObj.GUID_Herkunft
    End Function
    ''' <summary>
    ''' Same cache, lookup and create sequence for collection names. Its DLookup passes Nothing as
    ''' the transaction, as the observer lookup does.
    ''' </summary>
    Private Function Get_GUID_Sammlung(ByVal Sammlung As String, Optional ByVal bCheckIfExist As Boolean = False) As String
        Dim qObj As NORNERIO.MultiBaseCS.BaseClasses.clsSammlung
        Dim sGuid As String = ""

        If Sammlung = "" Then Return ""

        If _Mapping_Sammlung.ContainsKey(Sammlung) = False Then
            ' The lookup runs only when tblSammlung had rows at the start of the run. Otherwise
            ' every new name goes straight to record creation, and the cache prevents duplicates
            ' within the run.
            If bCheckIfExist = True Then sGuid = NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Sammlung", "tblSammlung", "Sammlung LIKE '" & Sammlung.Replace("'", "''") & "'", 0, Nothing, True), "").ToString()

            If GUID_Empty(sGuid) Then
                qObj = New NORNERIO.MultiBaseCS.BaseClasses.clsSammlung(_App)
                With qObj
                    .Sammlung = Sammlung
                    .Store(False)
                End With
                _Mapping_Sammlung.Add(Sammlung, qObj.GUID_Sammlung)
            Else
                _Mapping_Sammlung.Add(Sammlung, sGuid)
            End If
        End If

        If _Mapping_Sammlung.ContainsKey(Sammlung) = False Then Return ""
        Return _Mapping_Sammlung(Sammlung) 'qObj.GUID_Sammlung
    End Function


    ''' <summary>
    ''' Imports rows one at a time. It reads the whole source table, checks that the required
    ''' columns exist, resets the last-import flags, logs an import record, then fills and stores a
    ''' clsBeobachtung for each row, followed by its detail records. A failed store or an
    ''' unsupported coordinate system rolls back the application's transaction and closes its
    ''' connection. A cancel or an exception returns without touching the transaction. The result
    ''' enum separates success, error and user abort.
    ''' </summary>
    Public Function Import(ByRef qOLECnn As OleDb.OleDbConnection,
                           ByVal List As ComboListItem,
                           Optional ByRef sError As String = "") As eImportResult

        Dim qObj As NORNERIO.MultiBaseCS.BaseClasses.clsBeobachtung = Nothing

        Dim nCount As Integer = 0
        ' The table name is concatenated unquoted, so List.SourceTable must already be valid SQL
        ' for the source database; all of its rows are loaded into memory at once.
        Dim sSql As String = "SELECT * FROM " & List.SourceTable
        Dim bOk As Boolean
        Dim sDate As String
        Dim sBeoDate As String
        Dim sGuid As String = ""
        Dim nBeoTag As Integer, nBeoMonat As Integer, nBeoJahr As Integer
        ' Lowercased names of all source columns that do not start with "_", used as a presence
        ' test before each column read. VB Collection keys compare case-insensitively.
        Dim qFields As New Collection
        ' Original-case names of the Benutzer_ columns, each stored later as a free-form detail
        ' whose label comes from the column name.
        Dim qUserFields As New Collection

        Dim sGUID_Import As String
        Dim qImportNachweis As New NORNERIO.MultiBaseCS.BaseClasses.clsImport(_App)
        Dim nAnzahlBeobachter As Integer, nAnzahlHerkunft As Integer, nAnzahlSammlung As Integer
        ' GUIDs already handled in this run, in FormatGUID_Std form. A repeated GUID_Daten is
        ' skipped after its first occurrence. Contains scans the list, so the cost grows with the
        ' row count.
        Dim List_GUID_Import As New List(Of String)

        Dim datBeoDate As DateTime = DateTime.MinValue
        Dim nEPSG As Integer
        Dim X_Coord As Double
        Dim Y_Coord As Double
        Dim qDetail As NORNERIO.MultiBaseCS.BaseClasses.clsDetail

        Dim i As Integer


        Try
            ' The source table is checked before any count or query, so an empty name returns
            ' Fehler with nothing read or written.
            If List.SourceTable = "" Then
                clsTaskDialog.ZeigeMeldung(Nothing, "Keine Quell-Tabelle angegeben", "Es wurde keine Quell-Tabelle angegeben.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Return eImportResult.Fehler
            End If

            ' Provides only the progress maximum. nCount is reused as the row counter once the
            ' data is loaded.
            nCount = _App.NetObjects.Access.DCount(qOLECnn, "GUID_Daten", List.SourceTable, "", 0, Nothing, True)
            ' These three counts are taken once per run. A zero count turns off the database
            ' lookup in the matching Get_GUID_* method for the whole run, because an empty table
            ' cannot match.
            nAnzahlBeobachter = _App.NetObjects.Access.DCount(_App.Database.OLEDBConnection, "GUID_Beobachter", "tblBeobachter", "", 0, _App.Database.OLEDBTransaction, True)
            nAnzahlHerkunft = _App.NetObjects.Access.DCount(_App.Database.OLEDBConnection, "GUID_Herkunft", "tblHerkunft", "", 0, _App.Database.OLEDBTransaction, True)
            nAnzahlSammlung = _App.NetObjects.Access.DCount(_App.Database.OLEDBConnection, "GUID_Sammlung", "tblSammlung", "", 0, _App.Database.OLEDBTransaction, True)

            RaiseEvent StartProgress(0, nCount, "Beobachtungsdaten werden importiert...")

            'Aufnahmedaten importieren:
            Dim ds As DataSet = _App.NetObjects.Access.GetDataSet(qOLECnn, sSql, 0, False, Nothing, True, 0)
            ' From here nCount counts processed rows, starting at 0, and the Finally block reports
            ' it.
            nCount = 0

            ' Both collections are filled from the loaded table's schema. A column such as
            ' Benutzer_Abc lands in qFields as "benutzer_abc" and in qUserFields as
            ' "Benutzer_Abc". A column named exactly "Benutzer_" is excluded from qUserFields by
            ' the length test.
            For i = 0 To ds.Tables(0).Columns.Count - 1
                If ds.Tables(0).Columns(i).ColumnName.Substring(0, 1) <> "_" Then
                    qFields.Add(ds.Tables(0).Columns(i).ColumnName.ToLower, ds.Tables(0).Columns(i).ColumnName.ToLower)
                End If
                ' The length check comes first so Substring(0, 9) cannot throw on shorter column
                ' names.
                If ds.Tables(0).Columns(i).ColumnName.Length > 9 Then
                    If ds.Tables(0).Columns(i).ColumnName.Substring(0, 9) = "Benutzer_" Then
                        qUserFields.Add(ds.Tables(0).Columns(i).ColumnName, ds.Tables(0).Columns(i).ColumnName)
                    End If
                End If
            Next
            ' ID_Art and GUID_Daten are required. Both checks run before the flag reset and before
            ' the import record is stored, so a rejected source changes nothing in the database.
            If qFields.Contains("ID_Art".ToLower) = False Then
                clsTaskDialog.ZeigeMeldung(Nothing, "Feld »ID_Art« fehlt", "Feld »ID_Art« fehlt!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                qObj = Nothing
                Return eImportResult.Benutzerabbruch
            End If
            If qFields.Contains("GUID_Daten".ToLower) = False Then
                clsTaskDialog.ZeigeMeldung(Nothing, "Feld »GUID_Daten« fehlt", "Feld »GUID_Daten« fehlt!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                qObj = Nothing
                Return eImportResult.Benutzerabbruch
            End If

            ' Clears the last-import marker on every existing row, so afterwards only rows stored
            ' by this run carry it. Both 1 and -1 are matched, which covers either stored form of
            ' True.
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "UPDATE tblDaten SET Flag_LastImport = 0 WHERE Flag_LastImport IN (1, -1)", 0, _App.Database.OLEDBTransaction, True)

            'Einzelne Beobachtungen importieren:
            With qImportNachweis
                ' The import record is stored before any row, so its GUID can be stamped on each
                ' observation. Flag_Commit is set only after the loop, so an interrupted run
                ' leaves this record uncommitted.
                .ID_Importtyp = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eImportTypes.Beobachtungsdaten
                .FileName = List.Name & ", " & List.SourceTable
                .DateImport = Now
                .DateFile = Now
                .Store()
                sGUID_Import = .GUID_Import
            End With

            ' Rows are handled in the order the DataSet returns them; the loop exits early only
            ' through cancel, a failed store, an unsupported EPSG code, or an exception caught
            ' below.
            For Each qRow As DataRow In ds.Tables(0).Rows
                With qRow
                    ' A cancel returns before the current row is touched, so every row stored
                    ' earlier in this run stays in the open transaction.
                    If CancelImport = True Then Return eImportResult.Benutzerabbruch

                    nCount += 1

                    RaiseEvent Progress(nCount, "")
                    My.Application.DoEvents()

                    ' A duplicate still advances nCount above, so the progress bar reaches the
                    ' maximum even when rows are skipped.
                    If List_GUID_Import.Contains(FormatGUID_Std(qRow.Item("GUID_Daten").ToString)) = True Then
                        Continue For
                    End If
                    List_GUID_Import.Add(FormatGUID_Std(qRow.Item("GUID_Daten").ToString))

                    ' One clsBeobachtung instance serves the whole run: the first row constructs
                    ' it with its GUID, and later rows retarget it by assigning GUID_Daten.
                    If qObj Is Nothing Then
                        qObj = New NORNERIO.MultiBaseCS.BaseClasses.clsBeobachtung(_App, qRow.Item("GUID_Daten").ToString)
                    Else
                        qObj.GUID_Daten = qRow.Item("GUID_Daten").ToString
                    End If
                    ' Kept outside the object so the Catch block can still name the row being
                    ' processed when the exception occurred.
                    sGuid = qObj.GUID_Daten
                    If qFields.Contains("ID_Kategorie".ToLower) = True Then
                        qObj.ID_Kategorie = NZ(qRow.Item("ID_Kategorie"), 0)
                    End If
                    qObj.ID_Art = NZ(qRow.Item("ID_Art"), 0)
                    If qFields.Contains("ID_Art_Negativnachweis".ToLower) Then
                        qObj.ID_Art_Negativnachweis = NZ(qRow.Item("ID_Art_Negativnachweis"), 0)
                    End If
                    ' Every row is flagged, but a row whose ID_Art is 0 goes through the empty
                    ' branch and is never stored, so only rows with a species ID reach the
                    ' database.
                    qObj.Flag_LastImport = True
                    If qObj.ID_Art = 0 Then
                    Else
                        qObj.GUID_Import = sGUID_Import

                        'Welche Art?
                        If qFields.Contains("Art_wissenschaftlich".ToLower) Then
                            'Negativnachweis:
                            If qObj.ID_Art >= 10000001 And qObj.ID_Art <= 10000007 Then
                                ' IDs from 10000001 to 10000007 are passed to Set_Negativnachweis
                                ' together with the category and the ID_Art_Negativnachweis read
                                ' above. The species text, if present, goes into Merkmal.
                                qObj.Set_Negativnachweis(qObj.ID_Kategorie, qObj.ID_Art_Negativnachweis)
                                If qFields.Contains("Art_wissenschaftlich".ToLower) Then qObj.Merkmal = NZ(qRow.Item("Art_wissenschaftlich"), "")
                            End If

                            ' IDs from 9999991 to 9999997 are handled by Add_DummyArt. Its
                            ' category comes from tblArten for that ID, not from the row's
                            ' ID_Kategorie column, and the scientific-name text is passed along
                            ' and also kept in Merkmal.
                            If qObj.ID_Art >= 9999991 And qObj.ID_Art <= 9999997 Then
                                ' Uses the current transaction argument Nothing. The row's own
                                ' ID_Kategorie value plays no part in this lookup.
                                Dim nID_Kategorie As Integer = NZ(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "ID_Kategorie", "tblArten", "ID_Art = " & qObj.ID_Art, 0, Nothing, True), 0)
                                qObj.Add_DummyArt(nID_Kategorie, NZ(qRow.Item("Art_wissenschaftlich"), ""))
                                qObj.Merkmal = NZ(qRow.Item("Art_wissenschaftlich"), "")
                            End If
                        End If

                        'Datum / BeoDatum:
                        If qFields.Contains("BEO_DATUM".ToLower) Then     '(Type: Text)
                            ' BEO_DATUM is free text that GetDateFromString parses. The day, month
                            ' and year out-parameters are reset first so nothing from the previous
                            ' row leaks into this one.
                            sBeoDate = NZ(qRow.Item("BEO_DATUM"), "")
                            nBeoTag = 0
                            nBeoMonat = 0
                            nBeoJahr = 0
                            ' Only a successful parse sets Datum; text that fails to parse leaves
                            ' Datum as it was.
                            bOk = GetDateFromString(sBeoDate, datBeoDate, nBeoTag, nBeoMonat, nBeoJahr)
                            If bOk Then
                                If IsDate(datBeoDate) Then
                                    qObj.Datum = datBeoDate
                                End If
                            End If
                        End If

                        ' Runs after BEO_DATUM, so when both columns hold a value the Datum column
                        ' wins. For example, a row with BEO_DATUM text and a Datum value ends with
                        ' the Datum value.
                        If qFields.Contains("Datum".ToLower) Then     '(Type: Date / Time)
                            sDate = NZ(qRow.Item("Datum"), "")
                            If NZ(sDate, "").ToString <> "" Then
                                ' CDate throws on a value it cannot convert, and that ends the
                                ' whole import through the Catch block.
                                qObj.Datum = CDate(NZ(qRow.Item("Datum"), 0))
                            End If
                        End If
                        ' Month and year are set only when no full date was taken above, so
                        ' partial dates never overwrite a complete one.
                        If IsDate(qObj.Datum) = False Then
                            If qFields.Contains("Monat".ToLower) Then
                                qObj.Monat = NZ(qRow.Item("Monat"), 0)
                            End If
                            If qFields.Contains("Jahr".ToLower) Then
                                qObj.Jahr = NZ(qRow.Item("Jahr"), 0)
                            End If
                        End If

                        'Beobachter / Bestimmer (per GUID):
                        If qFields.Contains("GUID_Beobachter".ToLower) Then
                            ' Explicit GUID columns are applied before the name columns below. A
                            ' row with both GUID_Beobachter and Beobachter keeps the GUID and
                            ' never resolves the name.
                            If qObj.GUID_Beobachter = "" Then
                                qObj.GUID_Beobachter = NZ(qRow.Item("GUID_Beobachter"), "").ToString
                            End If
                        End If
                        If qFields.Contains("GUID_Bestimmer".ToLower) Then
                            If qObj.GUID_Bestimmer = "" Then
                                qObj.GUID_Bestimmer = NZ(qRow.Item("GUID_Bestimmer"), "").ToString
                            End If
                        End If
                        If qFields.Contains("GUID_Sammlung".ToLower) Then
                            If qObj.GUID_Sammlung = "" Then
                                qObj.GUID_Sammlung = NZ(qRow.Item("GUID_Sammlung"), "").ToString
                            End If
                        End If
                        If qFields.Contains("GUID_Herkunft".ToLower) Then
                            If qObj.GUID_Herkunft = "" Then
                                qObj.GUID_Herkunft = NZ(qRow.Item("GUID_Herkunft"), "").ToString
                            End If
                        End If

                        'Beobachter / Bestimmer (String):
                        If qFields.Contains("Beobachter".ToLower) Then     '(Type: Text)
                            If qObj.GUID_Beobachter = "" Then
                                ' Resolves or creates an observer from the name text. The database
                                ' lookup runs only if tblBeobachter had rows when this run
                                ' started.
                                qObj.GUID_Beobachter = Get_GUID_Beobachter(NZ(qRow.Item("Beobachter"), ""), (nAnzahlBeobachter > 0))
                            End If
                        End If

                        If qFields.Contains("Bestimmer".ToLower) Then     '(Type: Text)
                            If qObj.GUID_Bestimmer = "" Then
                                ' The determiner name uses the same observer cache and table, so
                                ' one name seen as observer and as determiner maps to a single
                                ' record.
                                qObj.GUID_Bestimmer = Get_GUID_Beobachter(NZ(qRow.Item("Bestimmer"), ""), (nAnzahlBeobachter > 0))
                            End If
                        End If

                        If qFields.Contains("Sammlung".ToLower) Then     '(Type: Text)
                            If qObj.GUID_Sammlung = "" Then
                                qObj.GUID_Sammlung = Get_GUID_Sammlung(NZ(qRow.Item("Sammlung"), ""), (nAnzahlSammlung > 0))
                            End If
                        End If

                        If qFields.Contains("Herkunft".ToLower) Then     '(Type: Text)
                            If qObj.GUID_Herkunft = "" Then
                                qObj.GUID_Herkunft = Get_GUID_Herkunft(NZ(qRow.Item("Herkunft"), ""), (nAnzahlHerkunft > 0))
                            End If
                        End If

                        If qFields.Contains("Quelle".ToLower) Then     '(Type: Text)
                            qObj.Quelle = NZ(qRow.Item("Quelle"), "")
                        End If

                        If qFields.Contains("Merkmal".ToLower) Then     '(Type: Text)
                            qObj.Merkmal = NZ(qRow.Item("Merkmal"), "")
                        End If

                        'Usr_Fields:
                        If qFields.Contains("WeitereBeobachter".ToLower) Then   ''''(Type: Text)
                            ' Both spellings are appended when both columns exist, so the object
                            ' collects text from each rather than keeping just one.
                            qObj.Add_WeitereBeobachter(NZ(qRow.Item("WeitereBeobachter"), ""))
                        End If
                        If qFields.Contains("Weitere_Beobachter".ToLower) Then   ''''(Type: Text)
                            qObj.Add_WeitereBeobachter(NZ(qRow.Item("Weitere_Beobachter"), ""))
                        End If

                        If qFields.Contains("GUID_Ort".ToLower) Then  ''''''''''''(Type: Text)
                            If NZ(qRow.Item("GUID_Ort"), "").ToString <> "" Then
                                ' Flag_Basisort is read without a presence check, so a source that
                                ' has GUID_Ort must also have Flag_Basisort, or this line throws
                                ' and the import ends in the Catch.
                                qObj.Set_GUID_Ort(NZ(qRow.Item("GUID_Ort"), "").ToString, NZ(qRow.Item("Flag_Basisort"), 0))
                            End If
                        End If
                        If qFields.Contains("Ortsbezeichnung".ToLower) Then   ''''(Type: Text)
                            ' Ortsbezeichnung, Fundort and Fundort_Zusatz are all appended to one
                            ' place description in that order.
                            qObj.Add_Ortsbezeichnung(NZ(qRow.Item("Ortsbezeichnung"), ""))
                        End If
                        If qFields.Contains("Fundort".ToLower) Then   ''''(Type: Text)
                            qObj.Add_Ortsbezeichnung(NZ(qRow.Item("Fundort"), ""))
                        End If
                        If qFields.Contains("Fundort_Zusatz".ToLower) Then   ''''(Type: Text)
                            qObj.Add_Ortsbezeichnung(NZ(qRow.Item("Fundort_Zusatz"), ""))
                        End If
                        ' The combined text is cut to its first 255 characters after all three
                        ' appends; a shorter string passes through Left unchanged.
                        qObj.Ortsbezeichnung = Left(qObj.Ortsbezeichnung, 255)
                        If qFields.Contains("Biotop".ToLower) Then   ''''(Type: Text)
                            qObj.Biotop = NZ(qRow.Item("Biotop"), "")
                        End If
                        If qFields.Contains("Region".ToLower) Then   ''''(Type: Text)
                            qObj.Region = NZ(qRow.Item("Region"), "")
                        End If
                        If qFields.Contains("Hoehe".ToLower) Then   ''''(Type: Text)
                            ' Only numeric text is converted, so blank or non-numeric heights
                            ' leave Hoehe untouched instead of throwing.
                            If IsNumeric(NZ(qRow.Item("Hoehe"), "")) Then
                                qObj.Hoehe = CInt(NZ(qRow.Item("Hoehe"), 0))
                            End If
                        End If

                        'Koordinaten:
                        If qFields.Contains("xWGS84") And qFields.Contains("yWGS84") Then
                            ' WGS84 columns take precedence. When both exist, the EPSG/X/Y and MTB
                            ' columns are ignored for this row, and the point is set without an
                            ' EPSG code.
                            qObj.SetNewFundpunkt(CDbl(NZ(qRow.Item("xWGS84"), 0)), CDbl(NZ(qRow.Item("yWGS84"), 0)), Nothing)
                        Else
                            ' These keys are not lowercased, but VB Collection key lookup ignores
                            ' case, so they still match the lowercased names in qFields.
                            If qFields.Contains("EPSG") And qFields.Contains("X") And qFields.Contains("Y") Then
                                nEPSG = NZ(qRow.Item("EPSG"), 0)
                                ' Only the listed codes and 0 are accepted. Any other code aborts
                                ' the whole import, not just the row, after rolling back.
                                Select Case nEPSG
                                    Case 2397
                                        bOk = True
                                    Case 2398
                                        bOk = True
                                    Case 2399
                                        bOk = True
                                    Case 3034
                                        bOk = True
                                    Case 3035
                                        bOk = True
                                    Case 3068
                                        bOk = True
                                    Case 4178
                                        bOk = True
                                    Case 4314
                                        bOk = True
                                    Case 4258
                                        bOk = True
                                    Case 4326
                                        bOk = True
                                    Case 25831
                                        bOk = True
                                    Case 25832
                                        bOk = True
                                    Case 25833
                                        bOk = True
                                    Case 325833
                                        bOk = True
                                    Case 3325833
                                        bOk = True
                                    Case 31466
                                        bOk = True
                                    Case 31467
                                        bOk = True
                                    Case 31468
                                        bOk = True
                                    Case 31469
                                        bOk = True
                                    ' A code of 0 passes this whitelist, but the check below needs
                                    ' a non-zero code to set a point. With EPSG 0, X 5 and Y 7,
                                    ' the row gets no point and also skips the MTB fallback,
                                    ' because X and Y are not both 0.
                                    Case 0
                                        bOk = True
                                    Case Else
                                        bOk = False
                                End Select
                                If bOk = False Then
                                    ' The transaction is rolled back and its connection closed
                                    ' before the message is shown. Rows stored earlier in this run
                                    ' are therefore discarded too.
                                    _App.Database.RollbackTransaction()
                                    _App.Database.CloseConnection()

                                    clsTaskDialog.ZeigeMeldung(Nothing, "Referenzsystem nicht unterstützt", "Nicht unterstütztes Referenzsystem.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                                    Return eImportResult.Benutzerabbruch
                                End If
                                X_Coord = NZ(qRow.Item("X"), 0)
                                Y_Coord = NZ(qRow.Item("Y"), 0)
                                ' All three values must be non-zero, so a point at a zero
                                ' coordinate on either axis is never set through this path.
                                If nEPSG <> 0 And X_Coord <> 0 And Y_Coord <> 0 Then
                                    qObj.SetNewFundpunkt(X_Coord, Y_Coord, nEPSG)
                                    ' ID_Toleranz is applied only together with a point, falling
                                    ' back to -1 when no value is supplied.
                                    If qFields.Contains("ID_Toleranz".ToLower) Then
                                        qObj.ID_Toleranz = NZ(qRow.Item("ID_Toleranz"), -1)
                                    End If
                                End If
                                'Koordinaten-Quadrant (erst prüfen, ob XY vorhanden):
                                If X_Coord = 0 And Y_Coord = 0 Then
                                    ' The map sheet and quadrant are used only when both X and Y
                                    ' are 0, and only inside the EPSG/X/Y branch. A source with
                                    ' MTB and MTBQ but no EPSG, X and Y columns gets no point from
                                    ' them.
                                    If qFields.Contains("MTB".ToLower) And qFields.Contains("MTBQ".ToLower) Then
                                        qObj.SetNewFundpunktTK25(NZ(qRow.Item("MTB"), 0), NZ(qRow.Item("MTBQ"), 0))
                                        If qFields.Contains("ID_Toleranz".ToLower) Then
                                            qObj.ID_Toleranz = NZ(qRow.Item("ID_Toleranz"), -1)
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If qFields.Contains("Anzahl_min".ToLower) Then
                            If IsNumeric(NZ(qRow.Item("Anzahl_min"), "")) Then
                                ' IsNumeric guards CInt, and CInt rounds halves to even: "2.5"
                                ' gives 2 and "3.5" gives 4.
                                qObj.AnzahlMin = CInt(qRow.Item("Anzahl_min"))
                            End If
                        End If
                        If qFields.Contains("Anzahl_max".ToLower) Then
                            If IsNumeric(NZ(qRow.Item("Anzahl_max"), "")) Then
                                qObj.AnzahlMax = CInt(qRow.Item("Anzahl_max"))
                            End If
                        End If
                        If qFields.Contains("Anzahl_maennlich".ToLower) Then  ''''''''''''(Type: Text)
                            If IsNumeric(NZ(qRow.Item("Anzahl_maennlich"), "")) Then
                                ' The text is trimmed before conversion, so padded values such as
                                ' " 4 " still convert after passing IsNumeric.
                                qObj.AnzahlMaennlich = CInt(Trim(NZ(qRow.Item("Anzahl_maennlich"), "")))
                            End If
                        End If
                        If qFields.Contains("Anzahl_weiblich".ToLower) Then  ''''''''''''(Type: Text)
                            If IsNumeric(NZ(qRow.Item("Anzahl_weiblich"), "")) Then
                                qObj.AnzahlWeiblich = CInt(Trim(NZ(qRow.Item("Anzahl_weiblich"), "")))
                            End If
                        End If
                        If qFields.Contains("Maennlich".ToLower) Then  ''''''''''''(Type: Text)
                            If IsNumeric(NZ(qRow.Item("Maennlich"), "")) Then
                                ' Runs after Anzahl_maennlich, so when a source has both columns
                                ' the Maennlich value is the one kept; Weiblich below works the
                                ' same way.
                                qObj.AnzahlMaennlich = CInt(Trim(NZ(qRow.Item("Maennlich"), "")))
                            End If
                        End If
                        If qFields.Contains("Weiblich".ToLower) Then  ''''''''''''(Type: Text)
                            If IsNumeric(NZ(qRow.Item("Weiblich"), "")) Then
                                qObj.AnzahlWeiblich = CInt(Trim(NZ(qRow.Item("Weiblich"), "")))
                            End If
                        End If

                        If qFields.Contains("AnzahlJuvenil".ToLower) Then  ''''''''''''(Type: Text)
                            If IsNumeric(NZ(qRow.Item("AnzahlJuvenil"), "")) Then
                                qObj.AnzahlJuvenil = CInt(Trim(NZ(qRow.Item("AnzahlJuvenil"), "")))
                            End If
                        End If

                        If qFields.Contains("AnzahlAdult".ToLower) Then  ''''''''''''(Type: Text)
                            If IsNumeric(NZ(qRow.Item("AnzahlAdult"), "")) Then
                                qObj.AnzahlAdult = CInt(Trim(NZ(qRow.Item("AnzahlAdult"), "")))
                            End If
                        End If

                        If qFields.Contains("Anzahl_Details".ToLower) Then  ''''''''''''(Type: Text)
                            ' Anzahl_Details is appended without a check. The three later variants
                            ' are appended only when their text differs from the current
                            ' AnzahlDetails, which avoids adding the same text twice when it
                            ' already forms the whole value.
                            qObj.Add_AnzahlDetails(Trim(NZ(qRow.Item("Anzahl_Details"), "")))
                        End If
                        If qFields.Contains("Details".ToLower) Then  ''''''''''''(Type: Text)
                            If qObj.AnzahlDetails <> Trim(NZ(qRow.Item("Details"), "")) Then
                                qObj.Add_AnzahlDetails(Trim(NZ(qRow.Item("Details"), "")))
                            End If
                        End If
                        If qFields.Contains("DetailsAnzahl".ToLower) Then  ''''''''''''(Type: Text)
                            If qObj.AnzahlDetails <> Trim(NZ(qRow.Item("DetailsAnzahl"), "")) Then
                                qObj.Add_AnzahlDetails(Trim(NZ(qRow.Item("DetailsAnzahl"), "")))
                            End If
                        End If
                        If qFields.Contains("AnzahlDetails".ToLower) Then  ''''''''''''(Type: Text)
                            If qObj.AnzahlDetails <> Trim(NZ(qRow.Item("AnzahlDetails"), "")) Then
                                qObj.Add_AnzahlDetails(Trim(NZ(qRow.Item("AnzahlDetails"), "")))
                            End If
                        End If

                        If qFields.Contains("Allochthonie".ToLower) Then  ''''''''''''(Type: Text)
                            ' There is no presence or null guard here: a value CBool cannot
                            ' convert raises an exception, which ends the whole import through the
                            ' Catch.
                            qObj.Allochthonie = CBool(qRow.Item("Allochthonie"))
                        End If

                        If qFields.Contains("Ringnummer".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Ringnummer = Trim(NZ(qRow.Item("Ringnummer"), ""))
                        End If

                        If qFields.Contains("LenUnterarm".ToLower) Then  ''''''''''''(Type: Text)
                            ' CDbl has no IsNumeric guard, so text it cannot parse throws and ends
                            ' the import. Masse, Len5Finger and Daumen below behave the same way.
                            qObj.LenUnterarm = CDbl(Trim(NZ(qRow.Item("LenUnterarm"), "")))
                        End If
                        If qFields.Contains("Masse".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Masse = CDbl(Trim(NZ(qRow.Item("Masse"), "")))
                        End If
                        If qFields.Contains("Len5Finger".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Len5Finger = CDbl(Trim(NZ(qRow.Item("Len5Finger"), "")))
                        End If
                        If qFields.Contains("Daumen".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.LenDaumen = CDbl(Trim(NZ(qRow.Item("Daumen"), "")))
                        End If

                        If qFields.Contains("Bemerkung_1".ToLower) Then  ''''''''''''(Type: Text)
                            ' In the numbered remark columns "#" marks a line break and is
                            ' replaced with CRLF. "a#b" becomes two lines.
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung_1"), "").ToString.Replace("#", vbCrLf))
                        End If
                        If qFields.Contains("Bemerkung_2".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung_2"), "").ToString.Replace("#", vbCrLf))
                        End If
                        If qFields.Contains("Bemerkung_3".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung_3"), "").ToString.Replace("#", vbCrLf))
                        End If
                        If qFields.Contains("Bemerkung_4".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung_4"), "").ToString.Replace("#", vbCrLf))
                        End If
                        If qFields.Contains("Bemerkung_5".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung_5"), "").ToString.Replace("#", vbCrLf))
                        End If
                        If qFields.Contains("Bemerkung_6".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung_6"), "").ToString.Replace("#", vbCrLf))
                        End If
                        If qFields.Contains("Bemerkung_7".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung_7"), "").ToString.Replace("#", vbCrLf))
                        End If
                        If qFields.Contains("Bemerkung_8".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung_8"), "").ToString.Replace("#", vbCrLf))
                        End If
                        If qFields.Contains("Bemerkung_9".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung_9"), "").ToString.Replace("#", vbCrLf))
                        End If
                        If qFields.Contains("Bemerkung_10".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung_10"), "").ToString.Replace("#", vbCrLf))
                        End If
                        If qFields.Contains("Bemerkung_11".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung_11"), "").ToString.Replace("#", vbCrLf))
                        End If
                        If qFields.Contains("Bemerkung_12".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung_12"), "").ToString.Replace("#", vbCrLf))
                        End If
                        If qFields.Contains("Bemerkung".ToLower) Then  ''''''''''''(Type: Text)
                            ' The unnumbered Bemerkung and Bemerkungen columns are appended as
                            ' they are, without the "#" replacement.
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkung"), ""))
                        End If
                        If qFields.Contains("Bemerkungen".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Bemerkungen"), ""))
                        End If
                        If qFields.Contains("Bemerkung_Reproduktion".ToLower) Then  ''''''''''''(Type: Text)
                            If NZ(qRow.Item("Bemerkung_Reproduktion"), "") <> "" Then
                                ' These three columns are added only when non-empty, each with a
                                ' label, so "x" in Bemerkung_Reproduktion becomes "Reproduktion:
                                ' x".
                                qObj.Add_Bemerkung("Reproduktion: " & NZ(qRow.Item("Bemerkung_Reproduktion"), ""))
                            End If
                        End If
                        If qFields.Contains("Bemerkung_Verhalten".ToLower) Then  ''''''''''''(Type: Text)
                            If NZ(qRow.Item("Bemerkung_Verhalten"), "") <> "" Then
                                qObj.Add_Bemerkung("Verhalten: " & NZ(qRow.Item("Bemerkung_Verhalten"), ""))
                            End If
                        End If
                        If qFields.Contains("Bemerkung_Einheit".ToLower) Then  ''''''''''''(Type: Text)
                            If NZ(qRow.Item("Bemerkung_Einheit"), "") <> "" Then
                                qObj.Add_Bemerkung("Einheit: " & NZ(qRow.Item("Bemerkung_Einheit"), ""))
                            End If
                        End If
                        ' The blank line is added for every row, before any Hinweis text, whether
                        ' or not Hinweis is present.
                        qObj.Add_Leerzeile_Bemerkung()
                        If qFields.Contains("Hinweis".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.Add_Bemerkung(NZ(qRow.Item("Hinweis"), ""))
                        End If
                        If qFields.Contains("sDBHerkunft".ToLower) Then  ''''''''''''(Type: Text)
                            qObj.sDBHerkunft = NZ(qRow.Item("sDBHerkunft"), "")
                        End If
                        If qFields.Contains("ReferenzNr".ToLower) Then
                            qObj.ReferenzNr = NZ(qRow.Item("ReferenzNr"), "")
                        End If
                        ' Each stored row is tagged with the database origin of the chosen list
                        ' entry, whatever the source columns say.
                        qObj.GUID_Datenbankherkunft = List.GUID_Datenbankherkunft

                        If qFields.Contains("ID_Nachweistyp".ToLower) Then
                            qObj.ID_Nachweistyp = NZ(qRow.Item("ID_Nachweistyp"), 0)
                        End If
                        If qFields.Contains("ID_Reproduktion".ToLower) Then
                            qObj.ID_Reproduktion = NZ(qRow.Item("ID_Reproduktion"), 0)
                        End If
                        If qFields.Contains("ID_Einheit".ToLower) Then
                            qObj.ID_Einheit = NZ(qRow.Item("ID_Einheit"), 0)
                        End If
                        If qFields.Contains("ID_Verhalten".ToLower) Then
                            qObj.ID_Verhalten = NZ(qRow.Item("ID_Verhalten"), 0)
                        End If
                        If qFields.Contains("ID_Besatz".ToLower) Then
                            qObj.ID_Besatz = NZ(qRow.Item("ID_Besatz"), 0)
                        End If

                        If qFields.Contains("ID_Revierstatus".ToLower) Then
                            qObj.ID_Revierstatus = NZ(qRow.Item("ID_Revierstatus"), 0)
                        End If

                        If qFields.Contains("ID_Qualitaet".ToLower) Then
                            qObj.ID_Qualitaet = NZ(qRow.Item("ID_Qualitaet"), 0)
                        End If

                        If qFields.Contains("ID_GenauigkeitAnzahl".ToLower) Then
                            qObj.ID_GenauigkeitAnzahl = NZ(qRow.Item("ID_GenauigkeitAnzahl"), 0)
                        End If

                        If qFields.Contains("ID_GenauigkeitDatum".ToLower) Then
                            qObj.ID_GenauigkeitDatum = NZ(qRow.Item("ID_GenauigkeitDatum"), 0)
                        End If
                        If qFields.Contains("ID_Verwendung".ToLower) Then
                            qObj.ID_Verwendung = NZ(qRow.Item("ID_Verwendung"), 0)
                        End If

                        ' Store(True) runs only after every setter above. A false result ends the
                        ' whole import, because the rollback below discards all rows stored
                        ' earlier in this run.
                        bOk = qObj.Store(True)
                        If bOk = False Then
                            ' The message is built from the object's LastCanStoreErrors list. The
                            ' fallback text below is used only when that list produces an empty
                            ' string.
                            sError = StringListToString(qObj.LastCanStoreErrors, "", "", True, " | ", vbCrLf)
                            Debug.Print(sError)
                            If sError = "" Then sError = "Beobachtung konnte nicht gespeichert werden: " & qObj.GUID_Daten
                            ' The transaction is rolled back and its connection closed before
                            ' returning, and qObj is dropped so nothing later can use the failed
                            ' instance.
                            _App.Database.RollbackTransaction()
                            _App.Database.CloseConnection()
                            qObj = Nothing
                            Return eImportResult.Fehler
                        End If

                        'Zusatzfeld_Erfassungstyp:  ''''''''''''(Type: Text)
                        If qFields.Contains("Zusatzfeld_Erfassungstyp".ToLower) Then
                            ' Details are created after the observation is stored, because each
                            ' one is linked through qObj.GUID_Daten. Erfassungstyp uses ID_UF 9
                            ' and Wetter uses ID_UF 8, in the row's category.
                            With New NORNERIO.MultiBaseCS.BaseClasses.clsDetail(_App, qObj.ID_Kategorie)
                                .ID_UF = 9
                                .Wert = NZ(qRow.Item("Zusatzfeld_Erfassungstyp"), "")
                                .GUID_Daten = qObj.GUID_Daten
                                .Store(False)
                            End With
                        End If

                        'Zusatzfeld_Wetter:  ''''''''''''(Type: Text)
                        If qFields.Contains("Zusatzfeld_Wetter".ToLower) Then
                            With New NORNERIO.MultiBaseCS.BaseClasses.clsDetail(_App, qObj.ID_Kategorie)
                                .ID_UF = 8
                                .Wert = NZ(qRow.Item("Zusatzfeld_Wetter"), "")
                                .GUID_Daten = qObj.GUID_Daten
                                .Store(False)
                            End With
                        End If

                        'IsFeld:
                        For i = 1 To qUserFields.Count
                            sDate = ""
                            ' The loop reuses i and sDate as scratch. That works because the
                            ' column loop over i ended before the row loop began.
                            If Left(qUserFields(i).ToString.ToLower, 9) = "Benutzer_".ToLower Then
                                If NZ(qRow.Item(qUserFields(i).ToString), "").ToString.Trim <> "" Then
                                    ' The label is the column name after its nine-character
                                    ' prefix, with underscores turned into spaces:
                                    ' "Benutzer_Wasser_Temp" becomes "Wasser Temp". Blank values
                                    ' are skipped.
                                    sDate = qRow.Table.Columns(qUserFields(i).ToString).ColumnName.Substring(9)
                                    sDate = sDate.Replace("_", " ")
                                    qDetail = New NORNERIO.MultiBaseCS.BaseClasses.clsDetail(_App, qObj.ID_Kategorie)
                                    With qDetail
                                        .UserItem = sDate
                                        .Wert = NZ(qRow.Item(qUserFields(i).ToString), "").ToString.Trim()
                                        .GUID_Daten = qObj.GUID_Daten
                                        ' Stored one at a time. A failure rolls back the whole
                                        ' run, just like a failed observation store.
                                        bOk = .Store(False)
                                    End With
                                    If bOk = False Then
                                        sError = StringListToString(qDetail.LastCanStoreErrors, "", "", True, " | ", vbCrLf)
                                        Debug.Print(sError)
                                        ' Falls back to a message naming the label, the bracketed
                                        ' value and the observation GUID when LastCanStoreErrors
                                        ' yields nothing.
                                        If sError = "" Then sError = "Zusatzfeld konnte nicht gespeichert werden: " & sDate & ": [" & NZ(qRow.Item(qUserFields(i).ToString), "").ToString.Trim() & "]" & vbNewLine & qObj.GUID_Daten
                                        _App.Database.RollbackTransaction()
                                        _App.Database.CloseConnection()
                                        qObj = Nothing
                                        Return eImportResult.Fehler
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' Also runs for skipped ID_Art = 0 rows. It prints the row index, the running
                    ' count and the instance's current ID_Daten.
                    Debug.Print(ds.Tables(0).Rows.IndexOf(qRow) & vbTab & nCount & vbTab & qObj.ID_Daten)
                End With
            Next

            ' Setting Flag_Commit and storing the import record again happens only after every row
            ' succeeded. Every earlier return leaves the record uncommitted.
            qImportNachweis.Flag_Commit = True
            qImportNachweis.Store()
            Return eImportResult.Erfolgreich

        Catch ex As Exception
            ' The Catch does not roll back. The message includes the last GUID_Daten that was
            ' assigned, which identifies the failing row.
            sError = ex.Message & vbNewLine & "GUID_Daten: " & sGuid
            Return eImportResult.Fehler

        Finally
            ' The source connection is closed on every exit path. The application's own connection
            ' is closed here only on the paths that rolled back above.
            If Not qOLECnn Is Nothing Then qOLECnn.Close()
            ' Reports the number of rows reached with an empty label, signalling the end of the
            ' run to progress listeners.
            RaiseEvent StartProgress(0, nCount, "")
        End Try
    End Function

    ''' <summary>
    ''' Walks the rows flagged by the latest import and raises progress for each one. A cancel ends
    ''' it early without any error result.
    ''' </summary>
    Private Sub CleanBemerkung()
        ' Selects only Flag_LastImport = 1, which, after the reset in the import methods, means
        ' rows stamped during the latest run.
        Dim sSql As String = "SELECT ID_Daten, Bemerkung FROM tblDaten WHERE Flag_LastImport = 1"
        Dim ds As DataSet = _App.NetObjects.Access.GetDataSet(_App.Database.OLEDBConnection, sSql, 0, False, Nothing, True, 0)
        Dim nCount As Integer = ds.Tables(0).Rows.Count
        RaiseEvent StartProgress(0, nCount, "Bemerkung wird aufgeräumt...")

        nCount = 0
        For Each qRow As DataRow In ds.Tables(0).Rows
            With qRow
                ' Exit Sub on cancel leaves the progress range open; no closing StartProgress is
                ' raised on that path.
                If CancelImport = True Then Exit Sub

                nCount += 1

                RaiseEvent Progress(nCount, "")
                My.Application.DoEvents()

            End With
        Next
    End Sub

    ''' <summary>
    ''' Stores the application handle that every other member of this class uses.
    ''' </summary>
    Public Sub New(ByVal Application As NORNERIO.MultiBaseCS.BaseClasses.clsApplication)
        _App = Application
    End Sub

    ''' <summary>
    ''' Page-wise variant of Import built on clsMultiImport. It reads the source columns, logs an
    ''' import record, takes the next ID_Daten from the target, then repeatedly loads up to 50000
    ''' source rows ordered by ID_Daten. It fills one clsMultiImport_Beobachtung per row with a
    ''' species ID and hands it to qObj, flushing after each page. Finally the import record is
    ''' committed and zero counts are removed from tblDatenAnzahl.
    ''' </summary>
    Public Function BulkImport(ByRef qCnn As OleDb.OleDbConnection,
                               ByVal List As ComboListItem,
                               Optional ByRef sError As String = "") As eImportResult
        Dim nCount As Integer = 0
        Dim nGesamtAnzahl As Integer
        ' TOP 50000 sets the page size. WHERE and ORDER BY clauses are appended to this text for
        ' each query.
        Dim sSql As String = "SELECT TOP 50000 * FROM " & List.SourceTable
        Dim bOk As Boolean
        Dim sDate As String
        Dim sBeoDate As String
        Dim sGuid As String = ""
        Dim nBeoTag As Integer, nBeoMonat As Integer, nBeoJahr As Integer
        Dim qFields As New Collection
        Dim qUserFields As New Collection

        ' One multi-import buffer collects the rows of every page. Flush is called after each
        ' page, so memory holds at most one page of prepared rows.
        Dim qObj As New NORNERIO.MultiBaseCS.BaseClasses.clsMultiImport(_App)
        Dim qRow_Bea As NORNERIO.MultiBaseCS.BaseClasses.clsMultiImport_Beobachtung
        Dim sGUID_Import As String
        Dim qImportNachweis As New NORNERIO.MultiBaseCS.BaseClasses.clsImport(_App)
        Dim nAnzahlBeobachter As Integer, nAnzahlHerkunft As Integer, nAnzahlSammlung As Integer
        Dim List_GUID_Import As New List(Of String)

        Dim datBeoDate As DateTime = DateTime.MinValue
        Dim nEPSG As Integer
        Dim X_Coord As Double
        Dim Y_Coord As Double

        Dim i As Integer, j As Integer
        Dim nID_Daten As Integer


        Try
            ' Lets the UI repaint before the first blocking count query runs.
            My.Application.DoEvents()
            If List.SourceTable = "" Then
                clsTaskDialog.ZeigeMeldung(Nothing, "Keine Quell-Tabelle angegeben", "Keine Quell-Tabelle angegeben.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Return eImportResult.Fehler
            End If

            ' The total is kept in nGesamtAnzahl as the stop condition of the page loop, because
            ' nCount is reset and reused as the processed-row counter.
            nCount = _App.NetObjects.Access.DCount(qCnn, "GUID_Daten", List.SourceTable, "", 0, Nothing, True)
            nGesamtAnzahl = nCount

            nAnzahlBeobachter = _App.NetObjects.Access.DCount(_App.Database.OLEDBConnection, "GUID_Beobachter", "tblBeobachter", "", 0, _App.Database.OLEDBTransaction, True)
            nAnzahlHerkunft = _App.NetObjects.Access.DCount(_App.Database.OLEDBConnection, "GUID_Herkunft", "tblHerkunft", "", 0, _App.Database.OLEDBTransaction, True)
            nAnzahlSammlung = _App.NetObjects.Access.DCount(_App.Database.OLEDBConnection, "GUID_Sammlung", "tblSammlung", "", 0, _App.Database.OLEDBTransaction, True)

            With qImportNachweis
                .ID_Importtyp = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eImportTypes.Beobachtungsdaten
                .FileName = List.Name & ", " & List.SourceTable
                .DateImport = Now
                .DateFile = Now
                .Store()
                sGUID_Import = .GUID_Import
            End With

            ' Enables bulk mode on the buffer before any row is added.
            qObj.AllowBulkImport = True

            RaiseEvent StartProgress(0, nCount, "Beobachtungsdaten werden importiert (BulkImport)... ")

            'Einzelne Beobachtungen importieren:
            Dim ds As DataSet = _App.NetObjects.Access.GetDataSet(qCnn, sSql & " WHERE ID_Daten = 0", 0, False, Nothing, True, 0)
            ' The dataset just loaded requests only ID_Daten = 0, so its columns drive field
            ' detection while the real rows are fetched later, page by page. This means the source
            ' must have an ID_Daten column. From here nCount counts processed rows.
            nCount = 0

            ' Same column scan as in Import: lowercased keys for presence tests, and original-case
            ' names for Benutzer_ detail columns.
            For i = 0 To ds.Tables(0).Columns.Count - 1
                If ds.Tables(0).Columns(i).ColumnName.Substring(0, 1) <> "_" Then
                    qFields.Add(ds.Tables(0).Columns(i).ColumnName.ToLower, ds.Tables(0).Columns(i).ColumnName.ToLower)
                End If
                If ds.Tables(0).Columns(i).ColumnName.Length > 9 Then
                    If ds.Tables(0).Columns(i).ColumnName.Substring(0, 9) = "Benutzer_" Then
                        qUserFields.Add(ds.Tables(0).Columns(i).ColumnName, ds.Tables(0).Columns(i).ColumnName)
                    End If
                End If
            Next
            ' Both required columns are checked before the flag reset and the ID allocation, so a
            ' rejected source leaves the target data untouched.
            If qFields.Contains("ID_Art".ToLower) = False Then
                clsTaskDialog.ZeigeMeldung(Nothing, "Feld »ID_Art« fehlt", "Feld »ID_Art« fehlt!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Return eImportResult.Benutzerabbruch
            End If
            If qFields.Contains("GUID_Daten".ToLower) = False Then
                clsTaskDialog.ZeigeMeldung(Nothing, "Feld »GUID_Daten« fehlt", "Feld »GUID_Daten« fehlt!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Return eImportResult.Benutzerabbruch
            End If

            ' Existing last-import markers, stored as 1 or -1, are cleared so that only rows from
            ' this run keep the flag.
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "UPDATE tblDaten SET Flag_LastImport = 0 WHERE Flag_LastImport IN (1, -1)", 0, _App.Database.OLEDBTransaction, True)
            ' IDs are assigned here rather than by the database: with a current maximum of 500,
            ' the first stored row gets 501. Only rows with a species ID consume an ID.
            nID_Daten = CInt(_App.NetObjects.Access.DMax(_App.Database.OLEDBConnection, "ID_Daten", "tblDaten", "", _App.Database.CommandTimeOut, _App.Database.OLEDBTransaction, True))

            ' Paging relies on the source's ID_Daten running from 1 without gaps. Each page starts
            ' after the number of rows processed so far, not after the last ID seen. With 120,000
            ' rows numbered 1 to 120,000, the pages cover 1–50,000, 50,001–100,000 and
            ' 100,001–120,000.
            While nCount < nGesamtAnzahl
                ' ORDER BY keeps the page boundaries in step with the nCount-based start point
                ' above.
                ds = _App.NetObjects.Access.GetDataSet(qCnn, sSql & " WHERE ID_Daten > " & nCount & " ORDER BY ID_Daten", 0, False, Nothing, True, 0)

                For Each qRow As DataRow In ds.Tables(0).Rows
                    With qRow
                        If CancelImport = True Then Return eImportResult.Benutzerabbruch

                        nCount += 1

                        RaiseEvent Progress(nCount, "")
                        My.Application.DoEvents()

                        ' The duplicate check spans all pages, because List_GUID_Import lives for
                        ' the whole method.
                        If List_GUID_Import.Contains(FormatGUID_Std(qRow.Item("GUID_Daten").ToString)) = True Then
                            Continue For
                        End If
                        List_GUID_Import.Add(FormatGUID_Std(qRow.Item("GUID_Daten").ToString))

                        ' Unlike Import, a new row object is built for each source row, so no
                        ' values carry over between rows.
                        qRow_Bea = New NORNERIO.MultiBaseCS.BaseClasses.clsMultiImport_Beobachtung(_App, qRow.Item("GUID_Daten").ToString)
                        sGuid = qRow_Bea.GUID_Daten
                        If qFields.Contains("ID_Kategorie".ToLower) Then
                            qRow_Bea.ID_Kategorie = NZ(qRow.Item("ID_Kategorie"), 0)
                        End If
                        qRow_Bea.ID_Art = NZ(qRow.Item("ID_Art"), 0)
                        If qFields.Contains("ID_Art_Negativnachweis".ToLower) Then
                            qRow_Bea.ID_Art_Negativnachweis = NZ(qRow.Item("ID_Art_Negativnachweis"), 0)
                        End If
                        qRow_Bea.Flag_LastImport = True
                        ' A row with ID_Art 0 goes through the empty branch: it is not added to
                        ' the buffer and does not consume an ID.
                        If qRow_Bea.ID_Art = 0 Then
                        Else
                            nID_Daten += 1
                            ' The ID is assigned in memory from the DMax value read above,
                            ' counting up by one for each buffered row.
                            qRow_Bea.ID_Daten = nID_Daten
                            qRow_Bea.GUID_Import = sGUID_Import

                            'Welche Art?
                            'Negativnachweis:
                            If qRow_Bea.ID_Art >= 10000001 And qRow_Bea.ID_Art <= 10000007 Then
                                ' Unlike Import, this negative-record branch does not depend on an
                                ' Art_wissenschaftlich column. It passes the row's category and
                                ' negative ID to SetNegativnachweis.
                                qRow_Bea.SetNegativnachweis(qRow_Bea.ID_Kategorie, qRow_Bea.ID_Art_Negativnachweis)
                                If qFields.Contains("Art_wissenschaftlich".ToLower) Then qRow_Bea.Merkmal = NZ(qRow.Item("Art_wissenschaftlich"), "")
                            End If

                            If qFields.Contains("Art_wissenschaftlich".ToLower) Then
                                ' For IDs from 9999991 to 9999997 the row's own ID_Kategorie is
                                ' used, with no tblArten lookup as in Import. The text is also
                                ' kept in Merkmal and Detail_DummyArt.
                                If qRow_Bea.ID_Art >= 9999991 And qRow_Bea.ID_Art <= 9999997 Then
                                    qRow_Bea.SetDummyArt(qRow_Bea.ID_Kategorie, NZ(qRow.Item("Art_wissenschaftlich"), ""))
                                    qRow_Bea.Merkmal = NZ(qRow.Item("Art_wissenschaftlich"), "")
                                    qRow_Bea.Detail_DummyArt = NZ(qRow.Item("Art_wissenschaftlich"), "")
                                End If
                                ' Set for every row with an Art_wissenschaftlich column, whatever
                                ' the species ID range.
                                qRow_Bea.Erfassungsname = NZ(qRow.Item("Art_wissenschaftlich"), "")
                            End If

                            'Datum / BeoDatum:
                            If qFields.Contains("BEO_DATUM".ToLower) Then     '(Type: Text)
                                sBeoDate = NZ(qRow.Item("BEO_DATUM"), "")
                                nBeoTag = 0
                                nBeoMonat = 0
                                nBeoJahr = 0
                                bOk = GetDateFromString(sBeoDate, datBeoDate, nBeoTag, nBeoMonat, nBeoJahr)
                                If bOk Then
                                    If IsDate(datBeoDate) Then
                                        qRow_Bea.Datum = datBeoDate
                                    End If
                                End If
                            End If
                            If qFields.Contains("Datum".ToLower) Then     '(Type: Date / Time)
                                sDate = NZ(qRow.Item("Datum"), "")
                                If NZ(sDate, "").ToString <> "" Then
                                    ' The extra IsDate test skips text that cannot be converted,
                                    ' where Import would throw. An invalid Datum therefore keeps
                                    ' any date parsed from BEO_DATUM.
                                    If IsDate(sDate) Then
                                        qRow_Bea.Datum = CDate(NZ(qRow.Item("Datum"), 0))
                                    End If
                                End If
                            End If
                            If IsDate(qRow_Bea.Datum) = False Then
                                If qFields.Contains("Monat".ToLower) Then
                                    ' Val reads the leading number and CInt rounds it: "7a" gives
                                    ' 7, and "12.7" gives 12.7, which CInt turns into 13.
                                    qRow_Bea.Monat = CInt(Val(NZ(qRow.Item("Monat"), 0)))
                                End If
                                If qFields.Contains("Jahr".ToLower) Then
                                    qRow_Bea.Jahr = CInt(Val(NZ(qRow.Item("Jahr"), 0)))
                                End If
                            End If

                            'Beobachter / Bestimmer (per GUID):
                            If qFields.Contains("GUID_Beobachter".ToLower) Then
                                If qRow_Bea.GUID_Beobachter = "" Then
                                    qRow_Bea.GUID_Beobachter = NZ(qRow.Item("GUID_Beobachter"), "").ToString
                                End If
                            End If
                            If qFields.Contains("GUID_Bestimmer".ToLower) Then
                                If qRow_Bea.GUID_Bestimmer = "" Then
                                    qRow_Bea.GUID_Bestimmer = NZ(qRow.Item("GUID_Bestimmer"), "").ToString
                                End If
                            End If
                            If qFields.Contains("GUID_Sammlung".ToLower) Then
                                If qRow_Bea.GUID_Sammlung = "" Then
                                    qRow_Bea.GUID_Sammlung = NZ(qRow.Item("GUID_Sammlung"), "").ToString
                                End If
                            End If
                            If qFields.Contains("GUID_Herkunft".ToLower) Then
                                If qRow_Bea.GUID_Herkunft = "" Then
                                    qRow_Bea.GUID_Herkunft = NZ(qRow.Item("GUID_Herkunft"), "").ToString
                                End If
                            End If
                            ' GUID_Group is copied only by this path; Import has no counterpart.
                            If qFields.Contains("GUID_Group".ToLower) Then
                                If qRow_Bea.GUID_Group = "" Then
                                    qRow_Bea.GUID_Group = NZ(qRow.Item("GUID_Group"), "").ToString
                                End If
                            End If

                            'Beobachter / Bestimmer (String):
                            If qFields.Contains("Beobachter".ToLower) Then     '(Type: Text)
                                If qRow_Bea.GUID_Beobachter = "" Then
                                    qRow_Bea.GUID_Beobachter = Get_GUID_Beobachter(NZ(qRow.Item("Beobachter"), ""), (nAnzahlBeobachter > 0))
                                End If
                            End If
                            If qFields.Contains("Bestimmer".ToLower) Then     '(Type: Text)
                                If qRow_Bea.GUID_Bestimmer = "" Then
                                    qRow_Bea.GUID_Bestimmer = Get_GUID_Beobachter(NZ(qRow.Item("Bestimmer"), ""), (nAnzahlBeobachter > 0))
                                End If
                            End If
                            If qFields.Contains("Sammlung".ToLower) Then     '(Type: Text)
                                If qRow_Bea.GUID_Sammlung = "" Then
                                    qRow_Bea.GUID_Sammlung = Get_GUID_Sammlung(NZ(qRow.Item("Sammlung"), ""), (nAnzahlSammlung > 0))
                                End If
                            End If
                            If qFields.Contains("Herkunft".ToLower) Then     '(Type: Text)
                                If qRow_Bea.GUID_Herkunft = "" Then
                                    qRow_Bea.GUID_Herkunft = Get_GUID_Herkunft(NZ(qRow.Item("Herkunft"), ""), (nAnzahlHerkunft > 0))
                                End If
                            End If
                            If qFields.Contains("Quelle".ToLower) Then     '(Type: Text)
                                qRow_Bea.Quelle = NZ(qRow.Item("Quelle"), "")
                            End If
                            If qFields.Contains("Merkmal".ToLower) Then     '(Type: Text)
                                qRow_Bea.Merkmal = NZ(qRow.Item("Merkmal"), "")
                            End If

                            'Usr_Fields:
                            If qFields.Contains("WeitereBeobachter".ToLower) Then   ''''(Type: Text)
                                ' Four spellings are tried in order, and the first non-empty value
                                ' is assigned. Later columns are read only while WeitereBeobachter
                                ' is still empty, so nothing is appended twice.
                                qRow_Bea.Zusatz.WeitereBeobachter = NZ(qRow.Item("WeitereBeobachter"), "")
                            End If
                            If qRow_Bea.Zusatz.WeitereBeobachter = "" Then
                                If qFields.Contains("Weitere_Beobachter".ToLower) Then   ''''(Type: Text)
                                    qRow_Bea.Zusatz.WeitereBeobachter = NZ(qRow.Item("Weitere_Beobachter"), "")
                                End If
                            End If
                            If qRow_Bea.Zusatz.WeitereBeobachter = "" Then
                                If qFields.Contains("Weiterer_Beobachter".ToLower) Then   ''''(Type: Text)
                                    qRow_Bea.Zusatz.WeitereBeobachter = NZ(qRow.Item("Weiterer_Beobachter"), "")
                                End If
                            End If
                            If qRow_Bea.Zusatz.WeitereBeobachter = "" Then
                                If qFields.Contains("WeitererBeobachter".ToLower) Then   ''''(Type: Text)
                                    qRow_Bea.Zusatz.WeitereBeobachter = NZ(qRow.Item("WeitererBeobachter"), "")
                                End If
                            End If
                            If qFields.Contains("GUID_Ort".ToLower) Then  ''''''''''''(Type: Text)
                                If NZ(qRow.Item("GUID_Ort"), "").ToString <> "" Then
                                    ' As in Import, Flag_Basisort is read unguarded, so it must
                                    ' exist in any source that has GUID_Ort.
                                    qRow_Bea.SetGUID_Ort(NZ(qRow.Item("GUID_Ort"), "").ToString, NZ(qRow.Item("Flag_Basisort"), 0))
                                End If
                            End If
                            If qFields.Contains("Ortsbezeichnung".ToLower) Then   ''''(Type: Text)
                                qRow_Bea.Add_Ortsbezeichnung(NZ(qRow.Item("Ortsbezeichnung"), ""))
                            End If
                            If qFields.Contains("Fundort".ToLower) Then   ''''(Type: Text)
                                qRow_Bea.Add_Ortsbezeichnung(NZ(qRow.Item("Fundort"), ""))
                            End If
                            If qFields.Contains("Fundort_Zusatz".ToLower) Then   ''''(Type: Text)
                                qRow_Bea.Add_Ortsbezeichnung(NZ(qRow.Item("Fundort_Zusatz"), ""))
                            End If
                            If qFields.Contains("Biotop".ToLower) Then   ''''(Type: Text)
                                qRow_Bea.Biotop = NZ(qRow.Item("Biotop"), "")
                            End If
                            If qFields.Contains("Region".ToLower) Then   ''''(Type: Text)
                                qRow_Bea.Region = NZ(qRow.Item("Region"), "")
                            End If
                            If qFields.Contains("Hoehe".ToLower) Then   ''''(Type: Text)
                                If IsNumeric(NZ(qRow.Item("Hoehe"), "")) Then
                                    qRow_Bea.Hoehe = CInt(NZ(qRow.Item("Hoehe"), 0))
                                End If
                            End If

                            'Koordinaten:
                            If qFields.Contains("xWGS84") And qFields.Contains("yWGS84") Then
                                ' WGS84 values are stored straight into the row's properties, with
                                ' no SetNewFundpunkt call, and they take precedence over the EPSG,
                                ' X/Y and MTB columns.
                                qRow_Bea.xWGS84 = CDbl(NZ(qRow.Item("xWGS84"), 0))
                                qRow_Bea.yWGS84 = CDbl(NZ(qRow.Item("yWGS84"), 0))
                            Else
                                If qFields.Contains("EPSG") And qFields.Contains("X") And qFields.Contains("Y") Then
                                    nEPSG = NZ(qRow.Item("EPSG"), 0)
                                    Select Case nEPSG
                                        Case 2397
                                            bOk = True
                                        Case 2398
                                            bOk = True
                                        Case 2399
                                            bOk = True
                                        Case 3034
                                            bOk = True
                                        Case 3035
                                            bOk = True
                                        Case 3068
                                            bOk = True
                                        Case 4178
                                            bOk = True
                                        Case 4314
                                            bOk = True
                                        Case 4258
                                            bOk = True
                                        Case 4326
                                            bOk = True
                                        Case 25831
                                            bOk = True
                                        Case 25832
                                            bOk = True
                                        Case 25833
                                            bOk = True
                                        Case 325833
                                            bOk = True
                                        Case 3325833
                                            bOk = True
                                        Case 31466
                                            bOk = True
                                        Case 31467
                                            bOk = True
                                        Case 31468
                                            bOk = True
                                        Case 31469
                                            bOk = True
                                        Case 0
                                            bOk = True
                                        Case Else
                                            bOk = False
                                    End Select
                                    If bOk = False Then
                                        ' As in Import, one unsupported code rolls back the whole
                                        ' run. Rows already flushed in earlier pages are rolled
                                        ' back with it.
                                        _App.Database.RollbackTransaction()
                                        _App.Database.CloseConnection()

                                        clsTaskDialog.ZeigeMeldung(Nothing, "Referenzsystem nicht unterstützt", "Nicht unterstütztes Referenzsystem.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                                        Return eImportResult.Benutzerabbruch
                                    End If
                                    X_Coord = NZ(qRow.Item("X"), 0)
                                    Y_Coord = NZ(qRow.Item("Y"), 0)
                                    If nEPSG <> 0 And X_Coord <> 0 And Y_Coord <> 0 Then
                                        ' Uses the four-argument overload with Nothing as the last
                                        ' argument; the same zero rules as Import apply to EPSG, X
                                        ' and Y.
                                        qRow_Bea.SetNewFundpunkt(X_Coord, Y_Coord, nEPSG, Nothing)
                                        If qFields.Contains("ID_Toleranz".ToLower) Then
                                            qRow_Bea.ID_Toleranz = NZ(qRow.Item("ID_Toleranz"), -1)
                                        End If
                                    End If
                                    If X_Coord = 0 And Y_Coord = 0 Then         'erst die Prüfung, ob XY vorhanden
                                        If qFields.Contains("MTB".ToLower) And qFields.Contains("MTBQ".ToLower) Then
                                            qRow_Bea.SetNewFundpunktTK25(NZ(qRow.Item("MTB"), 0), NZ(qRow.Item("MTBQ"), 0))
                                            If qFields.Contains("ID_Toleranz".ToLower) Then
                                                qRow_Bea.ID_Toleranz = NZ(qRow.Item("ID_Toleranz"), -1)
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            If qFields.Contains("Anzahl_min".ToLower) Then
                                If IsNumeric(NZ(qRow.Item("Anzahl_min"), "")) Then
                                    ' Same IsNumeric and CInt rounding rules as in Import;
                                    ' Anzahl_max below works the same way.
                                    qRow_Bea.AnzahlMin = CInt(qRow.Item("Anzahl_min"))
                                End If
                            End If
                            If qFields.Contains("Anzahl_max".ToLower) Then
                                If IsNumeric(NZ(qRow.Item("Anzahl_max"), "")) Then
                                    qRow_Bea.AnzahlMax = CInt(qRow.Item("Anzahl_max"))
                                End If
                            End If
                            If qFields.Contains("Anzahl_maennlich".ToLower) Then  ''''''''''''(Type: Text)
                                If IsNumeric(NZ(qRow.Item("Anzahl_maennlich"), "")) Then
                                    qRow_Bea.AnzahlMaennlich = CInt(Trim(NZ(qRow.Item("Anzahl_maennlich"), "")))
                                End If
                            End If
                            If qFields.Contains("Anzahl_weiblich".ToLower) Then  ''''''''''''(Type: Text)
                                If IsNumeric(NZ(qRow.Item("Anzahl_weiblich"), "")) Then
                                    qRow_Bea.AnzahlWeiblich = CInt(Trim(NZ(qRow.Item("Anzahl_weiblich"), "")))
                                End If
                            End If
                            If qFields.Contains("Maennlich".ToLower) Then  ''''''''''''(Type: Text)
                                If IsNumeric(NZ(qRow.Item("Maennlich"), "")) Then
                                    qRow_Bea.AnzahlMaennlich = CInt(Trim(NZ(qRow.Item("Maennlich"), "")))
                                End If
                            End If
                            If qFields.Contains("Weiblich".ToLower) Then  ''''''''''''(Type: Text)
                                If IsNumeric(NZ(qRow.Item("Weiblich"), "")) Then
                                    qRow_Bea.AnzahlWeiblich = CInt(Trim(NZ(qRow.Item("Weiblich"), "")))
                                End If
                            End If
                            If qFields.Contains("AnzahlJuvenil".ToLower) Then  ''''''''''''(Type: Text)
                                If IsNumeric(NZ(qRow.Item("AnzahlJuvenil"), "")) Then
                                    qRow_Bea.AnzahlJuvenil = CInt(Trim(NZ(qRow.Item("AnzahlJuvenil"), "")))
                                End If
                            End If
                            If qFields.Contains("Anzahl_Juvenil".ToLower) Then  ''''''''''''(Type: Text)
                                If IsNumeric(NZ(qRow.Item("Anzahl_Juvenil"), "")) Then
                                    ' The underscored spelling is read after AnzahlJuvenil, so it
                                    ' wins when a source has both.
                                    qRow_Bea.AnzahlJuvenil = CInt(Trim(NZ(qRow.Item("Anzahl_Juvenil"), "")))
                                End If
                            End If
                            If qFields.Contains("AnzahlAdult".ToLower) Then  ''''''''''''(Type: Text)
                                If IsNumeric(NZ(qRow.Item("AnzahlAdult"), "")) Then
                                    qRow_Bea.AnzahlAdult = CInt(Trim(NZ(qRow.Item("AnzahlAdult"), "")))
                                End If
                            End If
                            If qFields.Contains("Details".ToLower) Then  ''''''''''''(Type: Text)
                                ' Details replaces the value outright, and Anzahl_Details is then
                                ' appended to it. The order of these two steps sets the final
                                ' text.
                                qRow_Bea.AnzahlDetails = Trim(NZ(qRow.Item("Details"), ""))
                            End If
                            If qFields.Contains("Anzahl_Details".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_AnzahlDetails(Trim(NZ(qRow.Item("Anzahl_Details"), "")))
                            End If
                            If qFields.Contains("Allochthonie".ToLower) Then  ''''''''''''(Type: Text)
                                ' Unguarded CBool: an unconvertible value ends the whole import
                                ' through the Catch.
                                qRow_Bea.Allochthonie = CBool(qRow.Item("Allochthonie"))
                            End If
                            If qFields.Contains("Ringnummer".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Ringnummer = Trim(NZ(qRow.Item("Ringnummer"), ""))
                            End If
                            If qFields.Contains("LenUnterarm".ToLower) Then  ''''''''''''(Type: Text)
                                ' Unguarded CDbl, as in Import: text it cannot parse throws and
                                ' ends the import.
                                qRow_Bea.LenUnterarm = CDbl(Trim(NZ(qRow.Item("LenUnterarm"), "")))
                            End If
                            If qFields.Contains("Masse".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Masse = CDbl(Trim(NZ(qRow.Item("Masse"), "")))
                            End If
                            If qFields.Contains("Len5Finger".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Len5Finger = CDbl(Trim(NZ(qRow.Item("Len5Finger"), "")))
                            End If
                            If qFields.Contains("Daumen".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.LenDaumen = CDbl(Trim(NZ(qRow.Item("Daumen"), "")))
                            End If

                            If qFields.Contains("Bemerkung_1".ToLower) Then  ''''''''''''(Type: Text)
                                ' Every remark column in this method, including the unnumbered
                                ' ones below, gets the "#" to CRLF replacement.
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung_1"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkung_2".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung_2"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkung_3".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung_3"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkung_4".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung_4"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkung_5".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung_5"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkung_6".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung_6"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkung_7".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung_7"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkung_8".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung_8"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkung_9".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung_9"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkung_10".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung_10"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkung_11".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung_11"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkung_12".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung_12"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkung".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkung"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Bemerkungen".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Bemerkungen"), "").ToString.Replace("#", vbCrLf), "")
                            End If
                            If qFields.Contains("Hinweis".ToLower) Then  ''''''''''''(Type: Text)
                                If NZ(qRow.Item("Hinweis"), "").ToString <> "" Then
                                    ' The blank separator line is added only when Hinweis has
                                    ' text, unlike Import, which adds it for every row.
                                    qRow_Bea.Add_Leerzeile_Bemerkung()
                                    qRow_Bea.Add_Bemerkung(NZ(qRow.Item("Hinweis"), ""), "")
                                End If
                            End If
                            If qFields.Contains("sDBHerkunft".ToLower) Then  ''''''''''''(Type: Text)
                                qRow_Bea.sDBHerkunft = NZ(qRow.Item("sDBHerkunft"), "")
                            End If
                            If qFields.Contains("ReferenzNr".ToLower) Then
                                qRow_Bea.ReferenzNr = NZ(qRow.Item("ReferenzNr"), "")
                            End If
                            ' Every buffered row carries the database origin of the chosen list
                            ' entry.
                            qRow_Bea.GUID_Datenbankherkunft = List.GUID_Datenbankherkunft

                            ' These ID columns are copied when present. ID_Alter,
                            ' ID_Herausgabegenauigkeit, ID_Quartiertyp and ID_AddIn exist only in
                            ' this path.
                            If qFields.Contains("ID_Alter".ToLower) Then
                                qRow_Bea.ID_Alter = NZ(qRow.Item("ID_Alter"), 0)
                            End If
                            If qFields.Contains("ID_Besatz".ToLower) Then
                                qRow_Bea.ID_Besatz = NZ(qRow.Item("ID_Besatz"), 0)
                            End If
                            If qFields.Contains("ID_Einheit".ToLower) Then
                                qRow_Bea.ID_Einheit = NZ(qRow.Item("ID_Einheit"), 0)
                            End If
                            If qFields.Contains("ID_GenauigkeitAnzahl".ToLower) Then
                                qRow_Bea.ID_GenauigkeitAnzahl = NZ(qRow.Item("ID_GenauigkeitAnzahl"), 0)
                            End If
                            If qFields.Contains("ID_GenauigkeitDatum".ToLower) Then
                                qRow_Bea.ID_GenauigkeitDatum = NZ(qRow.Item("ID_GenauigkeitDatum"), 0)
                            End If
                            If qFields.Contains("ID_Herausgabegenauigkeit".ToLower) Then
                                qRow_Bea.ID_Herausgabegenauigkeit = NZ(qRow.Item("ID_Herausgabegenauigkeit"), 0)
                            End If
                            If qFields.Contains("ID_Nachweistyp".ToLower) Then
                                qRow_Bea.ID_Nachweistyp = NZ(qRow.Item("ID_Nachweistyp"), 0)
                            End If
                            If qFields.Contains("ID_Qualitaet".ToLower) Then
                                qRow_Bea.ID_Qualitaet = NZ(qRow.Item("ID_Qualitaet"), 0)
                            End If
                            If qFields.Contains("ID_Quartiertyp".ToLower) Then
                                qRow_Bea.ID_Quartiertyp = NZ(qRow.Item("ID_Quartiertyp"), 0)
                            End If
                            If qFields.Contains("ID_Reproduktion".ToLower) Then
                                qRow_Bea.ID_Reproduktion = NZ(qRow.Item("ID_Reproduktion"), 0)
                            End If
                            If qFields.Contains("ID_Revierstatus".ToLower) Then
                                qRow_Bea.ID_Revierstatus = NZ(qRow.Item("ID_Revierstatus"), 0)
                            End If
                            If qFields.Contains("ID_Verhalten".ToLower) Then
                                qRow_Bea.ID_Verhalten = NZ(qRow.Item("ID_Verhalten"), 0)
                            End If
                            If qFields.Contains("ID_Verwendung".ToLower) Then
                                qRow_Bea.ID_Verwendung = NZ(qRow.Item("ID_Verwendung"), 0)
                            End If
                            If qFields.Contains("ID_AddIn".ToLower) Then
                                qRow_Bea.ID_AddIn = NZ(qRow.Item("ID_AddIn"), 0)
                            End If

                            'IsFeld:
                            For i = 1 To qUserFields.Count
                                ' AndAlso evaluates left to right, so the value is read only for
                                ' Benutzer_ columns. Blank values and the text "0" are both
                                ' skipped.
                                If Left(qUserFields(i).ToString.ToLower, 9) = "Benutzer_".ToLower _
                                    AndAlso NZ(qRow.Item(qUserFields(i).ToString), "").ToString.Trim <> "" _
                                    AndAlso NZ(qRow.Item(qUserFields(i).ToString), "").ToString.Trim <> "0" Then
                                    ' The label is the column name after its nine-character
                                    ' prefix, with underscores turned into spaces and the result
                                    ' trimmed.
                                    sDate = qRow.Table.Columns(qUserFields(i).ToString).ColumnName.Substring(9)
                                    sDate = sDate.Replace("_", " ")
                                    ' Added with detail ID 0, so the detail is identified by its
                                    ' label text alone.
                                    qRow_Bea.Add_Detail(0, sDate.Trim, NZ(qRow.Item(qUserFields(i).ToString), "").ToString.Trim)
                                End If
                            Next

                            Dim sFieldName As String = ""
                            ' The loop tries counter values 1 to 101. GetFieldAnzahl returns a
                            ' non-zero ID only for counters it knows and whose column exists, and
                            ' i is reused to hold that ID.
                            For j = 1 To 101
                                i = GetFieldAnzahl(qFields, j, sFieldName)
                                If i > 0 Then
                                    Select Case sFieldName
                                        Case "K_LNG70"
                                            ' K_LNG65 is folded into K_LNG70: values of 3 and 4
                                            ' give Add_Anzahl(1453, 7). The partner column is read
                                            ' unguarded, so a source with K_LNG70 must also have
                                            ' K_LNG65, and likewise for the three cases below.
                                            qRow_Bea.Add_Anzahl(i, NZ(qRow.Item(sFieldName), 0) + NZ(qRow.Item("K_LNG65"), 0))
                                        Case "K_LNG80"
                                            qRow_Bea.Add_Anzahl(i, NZ(qRow.Item(sFieldName), 0) + NZ(qRow.Item("K_LNG75"), 0))
                                        Case "K_LNG90"
                                            qRow_Bea.Add_Anzahl(i, NZ(qRow.Item(sFieldName), 0) + NZ(qRow.Item("K_LNG85"), 0))
                                        Case "K_LNG100"
                                            qRow_Bea.Add_Anzahl(i, NZ(qRow.Item(sFieldName), 0) + NZ(qRow.Item("K_LNG95"), 0))
                                        Case Else
                                            ' Called for every present column, including a value
                                            ' of 0. The cleanup after the page loop removes such
                                            ' zero counts.
                                            qRow_Bea.Add_Anzahl(i, NZ(qRow.Item(sFieldName), 0))
                                    End Select
                                End If
                            Next
                            ' Only the buffer receives the row here; nothing is written until
                            ' Flush runs for the page.
                            qObj.Add_Beobachtung(qRow_Bea)
                        End If
                    End With
                Next
                ' Runs once per page after its rows are buffered. With nCount at 50,000, the next
                ' query starts at ID_Daten 50,001.
                qObj.Flush()
            End While

            ' Committed only after the last page was flushed, so a run that ended early never
            ' marks its import record as committed.
            qImportNachweis.Flag_Commit = True
            qImportNachweis.Store()

            'Sämtliche Anzahlen löschen, welche 0 sind:
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE TOP (1000000) FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)
            ' Together with the eleven identical statements next to it, this deletes zero counts
            ' in batches of at most 1,000,000 rows. No filter limits the delete to this import, so
            ' zero counts from earlier data are removed too.
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE TOP (1000000) FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE TOP (1000000) FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE TOP (1000000) FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE TOP (1000000) FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE TOP (1000000) FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE TOP (1000000) FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE TOP (1000000) FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE TOP (1000000) FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE TOP (1000000) FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE TOP (1000000) FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE TOP (1000000) FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)
            ' The last statement has no TOP limit and removes any zero counts beyond the twelve
            ' batches of 1,000,000.
            _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "DELETE FROM tblDatenAnzahl WHERE Anzahl = 0", 0, _App.Database.OLEDBTransaction, True)

            Return eImportResult.Erfolgreich

        Catch ex As Exception
            ' The Catch does not roll back. The message names the last GUID_Daten assigned before
            ' the failure.
            sError = ex.Message & vbNewLine & "GUID_Daten: " & sGuid
            Return eImportResult.Fehler

        Finally
            ' Every page is flushed before the import record is committed, so rows still buffered
            ' on a cancel, error or early return are not handed over.
            If qObj IsNot Nothing AndAlso qImportNachweis.Flag_Commit Then qObj.Flush()
            ' Closes the source connection on every exit path, after the conditional flush above.
            If Not qCnn Is Nothing Then qCnn.Close()
            ' Sends the final processed count with an empty label, closing the progress range.
            RaiseEvent StartProgress(0, nCount, "")
        End Try
    End Function
    ''' <summary>
    ''' Maps a counter from the caller's loop to a K_LNG column name and a target ID. The ID is
    ''' returned only if that column exists in Fields; otherwise the result is 0. Counters outside
    ''' the listed cases return 0 with an empty name, so the caller skips them without reading any
    ''' column. Fields is passed ByRef but never modified.
    ''' </summary>
    Private Function GetFieldAnzahl(ByRef Fields As Collection, ByVal Zaehler As Integer, ByRef sFieldName As String) As Integer
        Dim nResult As Integer
        ' Every counter from 1 to 40 has its own case. From 45 upward only multiples of 5 up to
        ' 100 are listed, plus 101; for example, 41 falls through to Case Else.
        Select Case Zaehler
            Case 1
                sFieldName = "K_LNG1"
                nResult = 1497
            Case 2
                sFieldName = "K_LNG2"
                nResult = 1496
            Case 3
                sFieldName = "K_LNG3"
                nResult = 1495
            Case 4
                sFieldName = "K_LNG4"
                nResult = 1494
            Case 5
                sFieldName = "K_LNG5"
                nResult = 1493
            Case 6
                sFieldName = "K_LNG6"
                nResult = 1492
            Case 7
                sFieldName = "K_LNG7"
                nResult = 1491
            Case 8
                sFieldName = "K_LNG8"
                nResult = 1490
            Case 9
                sFieldName = "K_LNG9"
                nResult = 1489
            Case 10
                sFieldName = "K_LNG10"
                nResult = 1488
            Case 11
                sFieldName = "K_LNG11"
                nResult = 1487
            Case 12
                sFieldName = "K_LNG12"
                nResult = 1486
            Case 13
                sFieldName = "K_LNG13"
                nResult = 1485
            Case 14
                sFieldName = "K_LNG14"
                nResult = 1484
            Case 15
                sFieldName = "K_LNG15"
                nResult = 1483
            Case 16
                sFieldName = "K_LNG16"
                nResult = 1482
            Case 17
                sFieldName = "K_LNG17"
                nResult = 1481
            Case 18
                sFieldName = "K_LNG18"
                nResult = 1480
            Case 19
                sFieldName = "K_LNG19"
                nResult = 1479
            Case 20
                sFieldName = "K_LNG20"
                nResult = 1478
            Case 21
                sFieldName = "K_LNG21"
                nResult = 1477
            Case 22
                sFieldName = "K_LNG22"
                nResult = 1476
            Case 23
                sFieldName = "K_LNG23"
                nResult = 1475
            Case 24
                sFieldName = "K_LNG24"
                nResult = 1474
            Case 25
                sFieldName = "K_LNG25"
                nResult = 1473
            Case 26
                sFieldName = "K_LNG26"
                nResult = 1472
            Case 27
                sFieldName = "K_LNG27"
                nResult = 1471
            Case 28
                sFieldName = "K_LNG28"
                nResult = 1470
            Case 29
                sFieldName = "K_LNG29"
                nResult = 1469
            Case 30
                sFieldName = "K_LNG30"
                nResult = 1468
            Case 31
                sFieldName = "K_LNG31"
                nResult = 1467
            Case 32
                sFieldName = "K_LNG32"
                nResult = 1466
            Case 33
                sFieldName = "K_LNG33"
                nResult = 1465
            Case 34
                sFieldName = "K_LNG34"
                nResult = 1464
            Case 35
                sFieldName = "K_LNG35"
                nResult = 1463
            Case 36
                sFieldName = "K_LNG36"
                nResult = 1462
            Case 37
                sFieldName = "K_LNG37"
                nResult = 1461
            Case 38
                sFieldName = "K_LNG38"
                nResult = 1460
            Case 39
                sFieldName = "K_LNG39"
                nResult = 1459
            Case 40
                sFieldName = "K_LNG40"
                nResult = 1458
            ' For example, counter 45 yields "K_LNG45" and returns 1457 if the source has a
            ' k_lng45 column.
            Case 45
                sFieldName = "K_LNG45"
                nResult = 1457
            Case 50
                sFieldName = "K_LNG50"
                nResult = 1456
            Case 55
                sFieldName = "K_LNG55"
                nResult = 1455
            Case 60
                sFieldName = "K_LNG60"
                nResult = 1454
            ' K_LNG65, 75, 85 and 95 map to 0 even when present, so they are never added on their
            ' own. Their values are summed into 70, 80, 90 and 100 by the caller.
            Case 65
                sFieldName = "K_LNG65"
                nResult = 0
            Case 70
                sFieldName = "K_LNG70"
                nResult = 1453
            Case 75
                sFieldName = "K_LNG75"
                nResult = 0
            Case 80
                sFieldName = "K_LNG80"
                nResult = 1452
            Case 85
                sFieldName = "K_LNG85"
                nResult = 0
            Case 90
                sFieldName = "K_LNG90"
                nResult = 1451
            Case 95
                sFieldName = "K_LNG95"
                nResult = 0
            Case 100
                sFieldName = "K_LNG100"
                nResult = 1450
            Case 101
                sFieldName = "K_LNG101"
                nResult = 1449
            ' The name is cleared so the caller's sFieldName does not keep the previous counter's
            ' column.
            Case Else
                sFieldName = ""
                Return 0
        End Select
        ' The lookup uses the lowercased name, matching the keys stored by the column scan.
        If Fields.Contains(sFieldName.ToLower) Then Return nResult Else Return 0
    End Function
    ''' <summary>
    ''' Builds survey records from distinct row combinations. For the first row of each GUID_Group
    ''' it fills a clsAufnahme from the optional columns, converts coordinates through the shared
    ''' Fundpunkt helper, stores the record, then adds or deletes each detail value according to the
    ''' row. Unlike the observation imports, this path logs no import record, sets no last-import
    ''' flag and leaves the transaction alone on failure.
    ''' </summary>
    Public Function ImportAufnahmen(ByRef qOLECnn As OleDb.OleDbConnection,
                                    ByVal List As ComboListItem,
                                    Optional ByRef sError As String = "") As eImportResult

        Dim qObj As NORNERIO.MultiBaseCS.BaseClasses.clsAufnahme = Nothing

        Dim nCount As Integer = 0
        ' The query reads from tblDaten with a fixed column list instead of from List.SourceTable.
        ' The later column reads that skip a presence check rely on these names being in the
        ' SELECT.
        Dim sSql As String = "SELECT DISTINCT GUID_Ort, Datum, Monat, Jahr, GUID_Group, HERAUSGABEGENAUIGKEIT, Verwendung, Weitere_Beobachter, F_PROBESTELLEN_ID, GUID_Beobachter, X, Y, EPSG, F_BEHOERDE, F_LAGEBESCHREIBUNG, F_ABSCHNITT, F_STRECKEN_LAENGE, F_STRECKEN_BREITE, F_ANLASS, F_ANLASS_SONSTIGES, F_PROBESTELLEN_ID, F_GERAET, F_STROMART, F_FANGEFFEKTIVITAET, F_ERFASSUNGSTYP, F_BEMERKUNG FROM tblDaten"
        Dim sWert As String
        Dim sGuid As String = ""
        Dim qListFields As New Collection
        Dim qUserFields As New Collection
        Dim qCacheGuidGroup As New List(Of String)

        Dim nEPSG As Integer, X_Coord As Double, Y_Coord As Double

        Try
            If List.SourceTable = "" Then
                clsTaskDialog.ZeigeMeldung(Nothing, "Keine Quell-Tabelle angegeben", "Es wurde keine Quell-Tabelle angegeben.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                Return eImportResult.Fehler
            End If

            'Aufnahmedaten importieren:
            Dim ds As DataSet = _App.NetObjects.Access.GetDataSet(qOLECnn, sSql, 0, False, Nothing, True, 0)
            ' The number of distinct rows is the progress maximum, including rows later skipped as
            ' duplicate groups.
            nCount = ds.Tables(0).Rows.Count

            RaiseEvent StartProgress(0, nCount, "Aufnahmen werden importiert...")

            nCount = 0

            ' Builds the presence set from the selected columns. Every later qListFields test is
            ' against this fixed list.
            For i = 0 To ds.Tables(0).Columns.Count - 1
                If ds.Tables(0).Columns(i).ColumnName.Substring(0, 1) <> "_" Then
                    qListFields.Add(ds.Tables(0).Columns(i).ColumnName.ToLower, ds.Tables(0).Columns(i).ColumnName.ToLower)
                End If

                If ds.Tables(0).Columns(i).ColumnName.Length > 9 Then
                    If ds.Tables(0).Columns(i).ColumnName.Substring(0, 9) <> "Benutzer_" Then
                        qUserFields.Add(ds.Tables(0).Columns(i).ColumnName, ds.Tables(0).Columns(i).ColumnName)
                    End If
                End If
            Next

            'Einzelne Aufnahmen importieren:
            For Each qRow As DataRow In ds.Tables(0).Rows
                With qRow
                    ' A cancel returns before the current row; records stored earlier stay stored.
                    If CancelImport = True Then Return eImportResult.Benutzerabbruch

                    nCount += 1

                    RaiseEvent Progress(nCount, "")
                    My.Application.DoEvents()

                    ' Only the first distinct row of each GUID_Group is used. Two rows with the
                    ' same group but different dates yield one record, with the values of
                    ' whichever row comes first.
                    If qCacheGuidGroup.Contains(FormatGUID_Std(qRow.Item("GUID_Group").ToString)) = True Then
                        Continue For
                    End If
                    qCacheGuidGroup.Add(FormatGUID_Std(qRow.Item("GUID_Group").ToString))

                    ' One clsAufnahme instance is reused for the whole run and retargeted by
                    ' assigning GUID_Aufnahme for each new group.
                    If qObj Is Nothing Then
                        qObj = New NORNERIO.MultiBaseCS.BaseClasses.clsAufnahme(_App, qRow.Item("GUID_Group").ToString)
                    Else
                        qObj.GUID_Aufnahme = qRow.Item("GUID_Group").ToString
                    End If
                    sGuid = qObj.GUID_Aufnahme
                    ' Every record gets the same survey type, whatever the row contains.
                    qObj.ID_Aufnahmetyp = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eAddInType.GarnitureFischerei

                    If qListFields.Contains("GUID_Ort".ToLower) Then
                        sWert = NZ(qRow.Item("GUID_Ort"), "")
                        If NZ(sWert, "").ToString <> "" Then
                            ' Each optional value is assigned only when its text is non-empty, so
                            ' an empty cell leaves the previous value of the instance unchanged.
                            qObj.GUID_Ort = CStr(qRow.Item("GUID_Ort"))
                        End If
                    End If

                    If qListFields.Contains("GUID_Beobachter".ToLower) Then
                        ' ToString is applied before NZ here; for a DBNull value ToString already
                        ' returns an empty string.
                        sWert = NZ(qRow.Item("GUID_Beobachter").ToString, "")
                        If NZ(sWert, "").ToString <> "" Then
                            qObj.GUID_Beobachter = qRow.Item("GUID_Beobachter").ToString
                        End If
                    End If

                    If qListFields.Contains("Weitere_Beobachter".ToLower) Then
                        sWert = NZ(qRow.Item("Weitere_Beobachter"), "")
                        If NZ(sWert, "").ToString <> "" Then
                            qObj.WeitereBeobachter = CStr(qRow.Item("Weitere_Beobachter"))
                        End If
                    End If

                    If qListFields.Contains("Datum".ToLower) Then
                        sWert = NZ(qRow.Item("Datum"), "")
                        If NZ(sWert, "").ToString <> "" Then
                            ' CDate throws on a value it cannot convert, and that ends the import
                            ' through the Catch.
                            qObj.Datum = CDate(NZ(qRow.Item("Datum"), 0))
                        End If
                    End If

                    If qListFields.Contains("F_Abschnitt".ToLower) Then
                        sWert = NZ(qRow.Item("F_Abschnitt"), "")
                        If NZ(sWert, "").ToString <> "" Then
                            qObj.Abschnitt = CStr(qRow.Item("F_Abschnitt"))
                        End If
                    End If

                    If qListFields.Contains("F_Bemerkung".ToLower) Then
                        sWert = NZ(qRow.Item("F_Bemerkung"), "")
                        If NZ(sWert, "").ToString <> "" Then
                            qObj.Bemerkung = CStr(qRow.Item("F_Bemerkung"))
                        End If
                    End If

                    If qListFields.Contains("F_Lagebeschreibung".ToLower) Then
                        sWert = NZ(qRow.Item("F_Lagebeschreibung"), "")
                        If NZ(sWert, "").ToString <> "" Then
                            qObj.Lagebeschreibung = CStr(qRow.Item("F_Lagebeschreibung"))
                        End If
                    End If

                    ' All three columns must be selected; with the fixed SELECT above, they always
                    ' are.
                    If qListFields.Contains("X".ToLower) And qListFields.Contains("Y".ToLower) And qListFields.Contains("EPSG".ToLower) Then
                        X_Coord = CDbl(NZ(qRow.Item("X"), 0))
                        Y_Coord = CDbl(NZ(qRow.Item("Y"), 0))
                        nEPSG = NZ(qRow.Item("EPSG"), 0)

                        ' Both values must be non-zero. The EPSG code is passed on unchecked;
                        ' there is no whitelist here as in the observation imports.
                        If X_Coord <> 0 AndAlso Y_Coord <> 0 Then
                            ' The shared Fundpunkt object does the conversion. Only when it
                            ' reports coordinates are its X and Y copied as WGS84 values, so a
                            ' failed conversion leaves the record's previous coordinates in place.
                            _App.NetObjects.Fundpunkt.SetNewFundpunkt(X_Coord, Y_Coord, nEPSG)
                            If _App.NetObjects.Fundpunkt.HasCoordinates Then
                                qObj.xWGS84 = _App.NetObjects.Fundpunkt.X
                                qObj.yWGS84 = _App.NetObjects.Fundpunkt.Y
                            End If
                        End If
                    End If

                    ' The record is stored before its details are written, because each Details
                    ' call below refers to the stored record.
                    qObj.Store()

                    ' Each detail is added when the row has a value and deleted otherwise, so
                    ' re-importing a group replaces its earlier detail values instead of leaving
                    ' stale ones behind.
                    If NZ(qRow.Item("F_Geraet"), "") <> "" Then
                        qObj.Details.Add(124, NZ(qRow.Item("F_Geraet").ToString, ""), 0)
                    Else
                        qObj.Details.Delete(124)
                    End If
                    ' Length and width count only when greater than 0. A zero or negative value
                    ' deletes the detail.
                    If NZ(qRow.Item("F_Strecken_Laenge"), 0) > 0 Then
                        qObj.Details.Add(126, NZ(qRow.Item("F_Strecken_Laenge").ToString, ""), 0)
                    Else
                        qObj.Details.Delete(126)
                    End If
                    If NZ(qRow.Item("F_Strecken_Breite"), 0) > 0 Then
                        qObj.Details.Add(130, NZ(qRow.Item("F_Strecken_Breite").ToString, ""), 0)
                    Else
                        qObj.Details.Delete(130)
                    End If
                    If NZ(qRow.Item("F_Probestellen_ID").ToString, "") <> "" Then
                        qObj.Details.Add(131, NZ(qRow.Item("F_Probestellen_ID").ToString, ""), 0)
                    Else
                        qObj.Details.Delete(131)
                    End If

                    If NZ(qRow.Item("F_Behoerde").ToString, "") <> "" Then
                        ' The cell is trimmed and uppercased, and each case label is uppercased
                        ' with the same ToUpper, so the match ignores case and surrounding spaces.
                        Select Case NZ(qRow.Item("F_Behoerde").ToString.Trim.ToUpper, "")
                            Case "OFB RP KS".ToUpper
                                qObj.Details.Add(127, "", 1512)
                            Case "RP GI OFB".ToUpper
                                qObj.Details.Add(127, "", 1515)
                            ' Both word orders map to the same value, 1515. "OFB RP" alone is
                            ' added with 0, and any unlisted text deletes the detail.
                            Case "OFB RP GI".ToUpper
                                qObj.Details.Add(127, "", 1515)
                            Case "OFB RP DA".ToUpper
                                qObj.Details.Add(127, "", 1514)
                            Case "OFB RP".ToUpper
                                qObj.Details.Add(127, "", 0)
                            Case Else
                                qObj.Details.Delete(127)
                        End Select
                    Else
                        qObj.Details.Delete(127)
                    End If

                    If NZ(qRow.Item("F_Stromart").ToString, "") <> "" Then
                        ' Only the two listed current types set a value; anything else, including
                        ' unknown spellings, deletes the detail.
                        Select Case NZ(qRow.Item("F_Stromart").ToString.Trim.ToUpper, "")
                            Case "Gleichstrom".ToUpper
                                qObj.Details.Add(122, "", 1498)
                            Case "Impulsstrom".ToUpper
                                qObj.Details.Add(122, "", 1499)
                            Case Else
                                qObj.Details.Delete(122)
                        End Select
                    Else
                        qObj.Details.Delete(122)
                    End If

                    If NZ(qRow.Item("F_Anlass").ToString, "") <> "" Then
                        ' Each listed reason maps to its own value. Text that matches none of them
                        ' removes the reason detail instead of storing it.
                        Select Case NZ(qRow.Item("F_Anlass").ToString.Trim.ToUpper, "")
                            Case "Bestandsaufnahme".ToUpper
                                qObj.Details.Add(121, "", 1508)
                            Case "Notfall".ToUpper
                                qObj.Details.Add(121, "", 1503)
                            Case "Forschungs- und Lehrzwecke".ToUpper
                                qObj.Details.Add(121, "", 1504)
                            Case "amtliche Untersuchung".ToUpper
                                qObj.Details.Add(121, "", 1505)
                            Case "intensive Gewässerbewirtschaftung hinsichtlich bestimmter Fischarten".ToUpper
                                qObj.Details.Add(121, "", 1506)
                            Case "Fang von Laichfischen".ToUpper
                                qObj.Details.Add(121, "", 1507)
                            Case "fischereirechtliche Hegemaßnahme".ToUpper
                                qObj.Details.Add(121, "", 1509)
                            Case "Abfischung/Bergung".ToUpper
                                qObj.Details.Add(121, "", 1526)
                            Case Else
                                qObj.Details.Delete(121)
                        End Select
                    Else
                        qObj.Details.Delete(121)
                    End If

                    ' This detail is only ever added. When the cell is empty, no delete runs, so
                    ' an earlier value stays on the record.
                    If qListFields.Contains("F_Anlass_sonstiges".ToLower) Then
                        sWert = NZ(qRow.Item("F_Anlass_sonstiges"), "")
                        If NZ(sWert, "").ToString <> "" Then
                            qObj.Details.Add(125, NZ(qRow.Item("F_Anlass_sonstiges").ToString, ""), 0)
                        End If
                    End If

                    If qListFields.Contains("F_Fangeffektivitaet".ToLower) Then
                        sWert = NZ(qRow.Item("F_Fangeffektivitaet"), "")
                        If NZ(sWert, "").ToString <> "" Then
                            ' The value is converted with CInt and stored both as text and as a
                            ' number: "12.6" becomes "13" and 13. Non-numeric text throws and ends
                            ' the import.
                            qObj.Details.Add(123, CStr(CInt(NZ(qRow.Item("F_Fangeffektivitaet").ToString, 0))), CInt(NZ(qRow.Item("F_Fangeffektivitaet").ToString, 0)))
                        End If
                    End If
                End With
            Next

            ' Success is returned without any commit step; no import record is written for this
            ' path.
            Return eImportResult.Erfolgreich

        Catch ex As Exception
            ' The message names the last GUID_Aufnahme assigned. As elsewhere, the Catch does not
            ' roll back.
            sError = ex.Message & vbNewLine & "GUID_Aufnahme: " & sGuid
            Return eImportResult.Fehler

        Finally
            ' Closes the source connection on every exit path and then sends the final count with
            ' an empty label.
            If Not qOLECnn Is Nothing Then qOLECnn.Close()
            RaiseEvent StartProgress(0, nCount, "")
        End Try
    End Function

End Class
