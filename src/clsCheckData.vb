' Runs a fixed, linear series of plausibility checks on one observation table reached through an
' OLE DB connection, and writes the results as an aligned text report into a log file. Each check
' is a single DCount call with a SQL criterion. The report line shows either that count or, for
' checks that count the valid rows, the total minus that count: a label padded to 55 characters, a
' tab, the formatted number and, for problem checks, a tab and "!". The total row count is taken
' first because three later checks depend on it. Progress events frame the run: StartProgress
' once, ProgressStep between lines, and a final Progress.
Imports System.Data.OleDb
Imports System.IO
Imports AK.MultiBaseCS.Tables
Imports DevExpress.XtraEditors.Filtering

Public Class clsCheckData

    ''' <summary>
    ''' Reset to False in the Finally block of CheckData on every exit, whether it returns or
    ''' throws; CheckData does not read it while running.
    ''' </summary>
    Public CancelImport As Boolean
    ''' <summary>
    ''' One helper instance kept for the lifetime of the object; every count in CheckData goes
    ''' through its DCount method with the caller's connection.
    ''' </summary>
    Private _Acc As New NORNERIO.Standard.Components.clsAccess


    ''' <summary>
    ''' Raised once at the start of CheckData with the range 1 to 32 and a heading text for the
    ''' whole run.
    ''' </summary>
    Public Event StartProgress(nMin As Single, nMax As Single, sArbeitsgang As String)
    ''' <summary>
    ''' Raised once at the end of CheckData with the value 32, the maximum announced through
    ''' StartProgress.
    ''' </summary>
    Public Event Progress(nValue As Single, sArbeitsgang As String)
    ''' <summary>
    ''' Raised between report lines; many calls pass an empty string, so handlers must accept "" as
    ''' the text.
    ''' </summary>
    Public Event ProgressStep(sArbeitsgang As String)


    ''' <summary>
    ''' Returns True on success and never False: any failure, including one inside DCount or a log
    ''' write, leaves through the Catch as a wrapped exception. The connection is neither opened nor
    ''' closed here, so the caller owns it and must have it ready for DCount. Lines already written
    ''' to the log stay there when a later check fails.
    ''' </summary>
    Public Function CheckData(ByRef qCnn As OleDbConnection,
                               sPathLogFile As String,
                               Optional sTablename As String = "tblDaten") As Boolean
        Try


            ' The Optional default applies only when the argument is omitted. This line also
            ' catches an explicit "" and, since VB compares Nothing as equal to "", a Nothing. As
            ' a result, the table name spliced into every DCount call is never blank.
            If sTablename = "" Then sTablename = "tblDaten"
            RaiseEvent StartProgress(1, 32, "Ausgangsdaten werden auf Plausibilität geprüft...")


            Dim nCountTotal As Integer
            Dim nCount As Integer
            Dim nCountKategorie As Integer
            Dim sMessage As String
            Dim sFilenameOnly As String
            Dim sDbName As String

            ' For a file-based OLE DB provider, DataSource holds the database path. Only the file
            ' name goes into the log header, followed by a 65-dash rule and a blank line.
            sDbName = qCnn.DataSource
            sFilenameOnly = Path.GetFileName(sDbName)
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLogLineToFile(sPathLogFile, sFilenameOnly)
            RaiseEvent ProgressStep("")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, "".PadRight(65, "-"c))
            RaiseEvent ProgressStep("")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, " ")
            RaiseEvent ProgressStep("")

            RaiseEvent ProgressStep("Anzahl Beobachtungen...")
            ' An empty criterion counts every row. This total is reused below as the base for the
            ' category, GUID and date checks, which count valid rows and report the difference.
            nCountTotal = _Acc.DCount(qCnn, "*", sTablename, "", 0, Nothing, True)
            ' PadRight(55) gives every label the same width so the numbers line up after the tab;
            ' PadRight never truncates, so a label longer than 55 characters would push its number
            ' further right.
            sMessage = "Anzahl Beobachtungen".PadRight(55) & vbTab &
                   NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCountTotal)

            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, "".PadRight(65, "-"c))
            RaiseEvent ProgressStep("")

            RaiseEvent ProgressStep("Anzahl Beobachtungen (Amphibien) wird ermittelt...")
            ' Categories 1 to 7 are counted one by one into the same variable; these lines only
            ' report and carry no "!" marker.
            nCountKategorie = _Acc.DCount(qCnn, "*", sTablename, "ID_Kategorie = 1", 0, Nothing, True)
            sMessage = "Anzahl Beobachtungen (Amphibien)".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCountKategorie)
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Anzahl Beobachtungen (Fische) wird ermittelt...")
            nCountKategorie = _Acc.DCount(qCnn, "*", sTablename, "ID_Kategorie = 2", 0, Nothing, True)
            sMessage = "Anzahl Beobachtungen (Fische)".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCountKategorie)
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Anzahl Beobachtungen (Säugetiere) wird ermittelt...")
            nCountKategorie = _Acc.DCount(qCnn, "*", sTablename, "ID_Kategorie = 3", 0, Nothing, True)
            sMessage = "Anzahl Beobachtungen (Säugetiere)".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCountKategorie)
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Anzahl Beobachtungen (Vögel) wird ermittelt...")
            nCountKategorie = _Acc.DCount(qCnn, "*", sTablename, "ID_Kategorie = 4", 0, Nothing, True)
            sMessage = "Anzahl Beobachtungen (Vögel)".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCountKategorie)
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Anzahl Beobachtungen (Wirbellose) wird ermittelt...")
            nCountKategorie = _Acc.DCount(qCnn, "*", sTablename, "ID_Kategorie = 5", 0, Nothing, True)
            sMessage = "Anzahl Beobachtungen (Wirbellose)".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCountKategorie)
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Anzahl Beobachtungen (Pflanzen) wird ermittelt...")
            nCountKategorie = _Acc.DCount(qCnn, "*", sTablename, "ID_Kategorie = 6", 0, Nothing, True)
            sMessage = "Anzahl Beobachtungen (Pflanzen)".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCountKategorie)
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Anzahl Beobachtungen (Pilze) wird ermittelt...")
            nCountKategorie = _Acc.DCount(qCnn, "*", sTablename, "ID_Kategorie = 7", 0, Nothing, True)
            sMessage = "Anzahl Beobachtungen (Pilze)".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCountKategorie)
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)


            ' A 65-dash rule closes each group of checks, matching the width of the rule under the
            ' header.
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, "".PadRight(65, "-"c))
            RaiseEvent ProgressStep("")


            ' Counts rows whose category is one of the seven above and reports the rest. Rows with
            ' NULL ID_Kategorie fail the IN test, so they land in the remainder. Example: 1,000
            ' rows in total, 990 of them with categories 1 to 7, gives 10 followed by "!".
            nCountKategorie = _Acc.DCount(qCnn, "*", sTablename, "ID_Kategorie IN (1, 2, 3, 4, 5, 6, 7)", 0, Nothing, True)
            sMessage = "Beobachtungen ohne gültige Kategorie".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCountTotal - nCountKategorie) & vbTab &
                       IIf(nCountTotal - nCountKategorie <> 0, "!", "")


            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)


            RaiseEvent ProgressStep("Beobachtungen ohne gültige Kategorie...")
            ' Treats 0 and NULL alike as a missing species ID.
            nCount = _Acc.DCount(qCnn, "*", sTablename, "ID_Art = 0 OR ID_Art IS NULL", 0, Nothing, True)
            sMessage = "Beobachtungen ohne Art (ID_Art nicht gefüllt)".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                       IIf(nCount > 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Beobachtungen ohne Art (ID_Art nicht gefüllt)...")
            ' LIKE '' has no wildcard, so it matches only the empty string; together with IS NULL
            ' this covers both forms of an absent GUID.
            nCount = _Acc.DCount(qCnn, "*", sTablename, "GUID_Daten IS NULL OR GUID_Daten LIKE ''", 0, Nothing, True)
            sMessage = "Beobachtungen ohne GUID_Daten".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                       IIf(nCount > 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Beobachtungen ohne GUID_Daten...")
            ' Counts rows whose GUID text has 36 characters (the hyphenated form) or 38 (the same
            ' in braces) and reports the total minus that. NULL GUIDs fail the LEN test and fall
            ' into the remainder, so rows from the previous check are counted again here. Example:
            ' 500 rows, 497 with length 36 or 38, gives 3. Only the length is tested, not the
            ' characters.
            nCount = _Acc.DCount(qCnn, "*", sTablename, "LEN(GUID_Daten) = 36 OR LEN(GUID_Daten) = 38", 0, Nothing, True)
            sMessage = "Beobachtungen ohne gültige GUID_Daten".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCountTotal - nCount) & vbTab &
                       IIf(nCountTotal - nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)


            RaiseEvent ProgressStep("Beobachtungen ohne gültige GUID_Daten...")
            Dim nCount2 As Integer
            ' Rows carrying one of the seven reserved ID_Art values are compared with rows flagged
            ' through ID_Art_Negativnachweis; only the two counts are compared, not which rows
            ' they are.
            nCount = _Acc.DCount(qCnn, "*", sTablename, "ID_Art IN (10000001, 10000002, 10000003, 10000004, 10000005, 10000006, 10000007)", 0, Nothing, True)

            ' A NULL in ID_Art_Negativnachweis does not satisfy <> 0, so such rows are not
            ' counted.
            nCount2 = _Acc.DCount(qCnn, "*", sTablename, "ID_Art_Negativnachweis <> 0", 0, Nothing, True)

            ' Math.Abs reports the size of the mismatch whichever side is larger: 12 reserved IDs
            ' against 15 flags gives 3 with "!". Equal counts give 0 without a mark.
            sMessage = "Negativnachweise ohne gültige Art".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(Math.Abs(nCount - nCount2)) & vbTab &
                       IIf(nCount - nCount2 <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Negativnachweise ohne gültige Art...")
            ' The criterion pairs category k with ID_Art 1000000k, from category 1 with 10000001
            ' up to 7 with 10000007. It selects rows that carry one of these seven IDs but not the
            ' one paired with their own category, for example ID_Kategorie 4 with ID_Art 10000002.
            ' Rows whose category is NULL or outside 1 to 7 are never matched, even when they
            ' carry a reserved ID.
            Dim sCriteria As String =
                "ID_Art IN (10000001, 10000002, 10000003, 10000004, 10000005, 10000006, 10000007) " &
                "AND ((ID_Kategorie = 1 AND ID_Art <> 10000001) " &
                "OR (ID_Kategorie = 2 AND ID_Art <> 10000002) " &
                "OR (ID_Kategorie = 3 AND ID_Art <> 10000003) " &
                "OR (ID_Kategorie = 4 AND ID_Art <> 10000004) " &
                "OR (ID_Kategorie = 5 AND ID_Art <> 10000005) " &
                "OR (ID_Kategorie = 6 AND ID_Art <> 10000006) " &
                "OR (ID_Kategorie = 7 AND ID_Art <> 10000007))"
            nCount = _Acc.DCount(qCnn, "*", sTablename, sCriteria, 0, Nothing, True)

            sMessage = "Negativnachweise mit falscher ID_Art".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(Math.Abs(nCount)) & vbTab &
                       IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)


            RaiseEvent ProgressStep("Negativnachweise mit falscher ID_Art...")

            ' Only NULL counts here; values that are present but not dates are left to the next
            ' check.
            nCount = _Acc.DCount(qCnn, "*", sTablename, "Datum IS NULL", 0, Nothing, True)
            sMessage = "Beobachtungen ohne Datum".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                       IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Beobachtungen ohne Datum...")
            ' ISDATE yields a nonzero value for a recognised date, so this counts the good rows
            ' and the report shows the total minus them. NULL dates are not recognised, so they
            ' are counted again here.
            nCount = _Acc.DCount(qCnn, "*", sTablename, "ISDATE(Datum) <> 0", 0, Nothing, True)
            sMessage = "Beobachtungen ohne gültiges Datum".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCountTotal - nCount) & vbTab &
                       IIf(nCountTotal - nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Beobachtungen ohne gültiges Datum...")
            ' Rows with a NULL Datum give NULL from YEAR and are not counted. The threshold year
            ' appears both in the criterion and in the label, so the two must change together.
            nCount = _Acc.DCount(qCnn, "*", sTablename, "YEAR(Datum) < 1753", 0, Nothing, True)
            sMessage = "Beobachtungen mit Datum vor dem 01.01.1753".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                       IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)


            RaiseEvent ProgressStep("Beobachtungen mit Datum vor dem 01.01.1753...")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, "".PadRight(65, "-"c))
            RaiseEvent ProgressStep("")


            ' A row counts when either axis is NULL or exactly 0.
            nCount = _Acc.DCount(qCnn, "*", sTablename, "X IS NULL OR X = 0 OR Y IS NULL OR Y = 0", 0, Nothing, True)
            sMessage = "Beobachtungen ohne gültige Koordinaten".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                       IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Beobachtungen ohne gültige Koordinaten...")
            ' NULL and 0 both count as a missing EPSG code.
            nCount = _Acc.DCount(qCnn, "*", sTablename, "EPSG IS NULL OR EPSG = 0", 0, Nothing, True)
            sMessage = "Beobachtungen ohne EPSG".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                       IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Beobachtungen ohne EPSG...")
            ' Same NULL-or-empty pattern as the GUID presence check.
            nCount = _Acc.DCount(qCnn, "*", sTablename, "Ortsbezeichnung IS NULL OR Ortsbezeichnung LIKE ''", 0, Nothing, True)
            sMessage = "Beobachtungen ohne Ortsbezeichnung".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                       IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Beobachtungen ohne Ortsbezeichnung...")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, "".PadRight(65, "-"c))
            RaiseEvent ProgressStep("")


            RaiseEvent ProgressStep("Beobachtungen ohne zugeordnete  Einheit...")
            ' This check and the following ones share one pattern: the text column is filled but
            ' the matching ID column is NULL or 0. A NULL text fails <> '' and is not counted.
            ' Example: a non-empty Einheit with ID_Einheit 0 counts; an empty Einheit with
            ' ID_Einheit 0 does not.
            nCount = _Acc.DCount(qCnn, "*", sTablename, "Einheit <> '' AND (ID_Einheit IS NULL OR ID_Einheit = 0)", 0, Nothing, True)
            sMessage = "Beobachtungen ohne zugeordnete  Einheit".PadRight(55) & vbTab &
                        NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                        IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)


            RaiseEvent ProgressStep("Beobachtungen ohne zugeordnetes Verhalten...")
            nCount = _Acc.DCount(qCnn, "*", sTablename, "Verhalten <> '' AND (ID_Verhalten IS NULL OR ID_Verhalten = 0)", 0, Nothing, True)
            sMessage = "Beobachtungen ohne zugeordnetes Verhalten".PadRight(55) & vbTab &
                        NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                        IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Beobachtungen ohne zugeordneten Nachweistyp...")
            nCount = _Acc.DCount(qCnn, "*", sTablename, "Nachweistyp <> '' AND (ID_Nachweistyp IS NULL OR ID_Nachweistyp = 0)", 0, Nothing, True)
            sMessage = "Beobachtungen ohne zugeordneten Nachweistyp".PadRight(55) & vbTab &
                       NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                       IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)


            RaiseEvent ProgressStep("Beobachtungen ohne zugeordnete Reproduktion...")
            nCount = _Acc.DCount(qCnn, "*", sTablename, "Reproduktion <> '' AND (ID_Reproduktion IS NULL OR ID_Reproduktion = 0)", 0, Nothing, True)
            sMessage = "Beobachtungen ohne zugeordnete  Reproduktion".PadRight(55) & vbTab &
                        NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                        IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)


            RaiseEvent ProgressStep("Beobachtungen ohne zugeordnete Qualitaet...")
            nCount = _Acc.DCount(qCnn, "*", sTablename, "Qualitaet <> '' AND (ID_Qualitaet IS NULL OR ID_Qualitaet = 0)", 0, Nothing, True)
            sMessage = "Beobachtungen ohne zugeordnete  Qualitaet".PadRight(55) & vbTab &
                        NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                        IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)


            RaiseEvent ProgressStep("Beobachtungen ohne zugeordnete Herausgabegenauigkeit...")
            nCount = _Acc.DCount(qCnn, "*", sTablename, "Herausgabegenauigkeit <> '' AND (ID_Herausgabegenauigkeit IS NULL OR ID_Herausgabegenauigkeit = 0)", 0, Nothing, True)
            sMessage = "Beobachtungen ohne zugeordnete  Herausgabegenauigkeit".PadRight(55) & vbTab &
                        NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                        IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Beobachtungen ohne zugeordnete Verwendung...")
            nCount = _Acc.DCount(qCnn, "*", sTablename, "Verwendung <> '' AND (ID_Verwendung IS NULL OR ID_Verwendung = 0)", 0, Nothing, True)
            sMessage = "Beobachtungen ohne zugeordnete  Verwendung".PadRight(55) & vbTab &
                        NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                        IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)


            RaiseEvent ProgressStep("Beobachtungen ohne zugeordnete GenauigkeitDatum")
            nCount = _Acc.DCount(qCnn, "*", sTablename, "GenauigkeitDatum <> '' AND (ID_GenauigkeitDatum IS NULL OR ID_GenauigkeitDatum = 0)", 0, Nothing, True)
            sMessage = "Beobachtungen ohne zugeordnete  GenauigkeitDatum".PadRight(55) & vbTab &
                        NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                        IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            RaiseEvent ProgressStep("Beobachtungen ohne zugeordnete GenauigkeitAnzahl...")
            nCount = _Acc.DCount(qCnn, "*", sTablename, "GenauigkeitAnzahl <> '' AND (ID_GenauigkeitAnzahl IS NULL OR ID_GenauigkeitAnzahl = 0)", 0, Nothing, True)
            sMessage = "Beobachtungen ohne zugeordnete  GenauigkeitAnzahl".PadRight(55) & vbTab &
                        NORNERIO.Standard.Components.clsGlobalFunctions.FormatTausendertrennzeichen(nCount) & vbTab &
                        IIf(nCount <> 0, "!", "")
            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, sMessage)

            NORNERIO.Standard.Components.clsGlobalFunctions.WriteLineToFile(sPathLogFile, "".PadRight(65, "-"c))
            RaiseEvent ProgressStep("")

            ' Sets the progress to its announced maximum, then lets the Windows Forms message loop
            ' run so the final state is processed before the method returns.
            RaiseEvent Progress(32, "")
            Application.DoEvents()
            Return True

        Catch ex As Exception
            ' Wraps every failure with a fixed message; the original exception stays reachable as
            ' InnerException.
            Throw New Exception("Die Datenprüfung war nicht erfolgreich.", ex)
        Finally
            ' Runs on both the success and the failure path, after the return value has been set
            ' or the wrapped exception has been thrown.
            CancelImport = False
        End Try

    End Function

End Class
