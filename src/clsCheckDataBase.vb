' Brings the columns and indexes of two database tables into line with fixed field lists, adding a
' column when it is missing and, depending on the database system, adding an index when that is
' missing. Both public functions take the same path: build clsField specs bound to the caller's
' table name, raise StartProgress, walk the list raising Progress, pump messages and check
' CancelImport, then reset progress and the flag in Finally. Existence checks and DBMS detection
' go through _Acc, while creation goes through clsFunctions.CreateTable, CreateField and
' CreateIndex, which return False and leave the reason in sErrorMsg. CheckANDCreateTableOrte first
' creates its table when it is missing; CheckDataBase does not check for or create the table.
Option Strict On
Option Explicit On
Option Infer Off

Imports AK.MultiBaseCS.BaseClasses.clsFunctions
Imports AK.MultiBaseCS.Tables
Imports AK.Standard.BaseClasses.Enums
Imports AK.Standard.Components
Imports AK.Standard.Controls

Imports System.Data.OleDb
Imports System.ComponentModel

Imports DevExpress.Data

''' <summary>
''' Each instance has its own _Acc and CancelImport, so checks run on one instance share one cancel
''' flag.
''' </summary>
Public Class clsCheckDataBase

    ''' <summary>
    ''' Raised with min 0 and max FieldList.Count - 1 before a check starts, and raised again with
    ''' an empty label when the check ends.
    ''' </summary>
    Public Event StartProgress(ByVal nMin As Single, ByVal nMax As Single, ByVal sArbeitsgang As String)
    ''' <summary>
    ''' Raised once per field with the zero-based field index and an empty label, so the values stay
    ''' inside the range announced by StartProgress.
    ''' </summary>
    Public Event Progress(ByVal nValue As Single, ByVal sArbeitsgang As String)
    Public Event ProgressStep(ByVal sArbeitsgang As String)

    ' Prüfen ob der Import abgebrochen worden ist.
    ' Er wir von Innen aber immer von außen gesetzt
    ' Events können nicht zurückgemeldet werden.
    Public CancelImport As Boolean

    ''' <summary>
    ''' Used only through ExistTable, ExistField, ExistIndex and DBMS, and each of these calls gets
    ''' the caller's qCnn.
    ''' </summary>
    Private _Acc As clsAccess = New clsAccess
    ''' <summary>
    ''' Runs once, before the first instance is created or a shared member is used, so
    ''' TabellenzugriffSicherstellen has run before either check function.
    ''' </summary>
    Shared Sub New()
        ' Prepair clsTables for use as important tabels for maniulate in the Database
        TabellenzugriffSicherstellen()
    End Sub
    ''' <summary>
    ''' Returns Erfolgreich when every listed field passes and Benutzerabbruch when CancelImport is
    ''' seen. It returns Fehler as soon as CreateField or CreateIndex returns False, with the reason
    ''' in sErrorMsg, and columns created for earlier fields stay in place. sTablename is used as
    ''' given, with no default for an empty name, and any exception is rethrown wrapped.
    ''' </summary>
    Public Function CheckDataBase(ByRef qCnn As OleDbConnection _
                                , ByRef sErrorMsg As String _
                                , ByVal sTablename As String) As eImportResult

        Dim qTable As clsTable
        Dim qField As clsField

        ' Feldliste aufbauen
        Dim FieldList As New List(Of clsField)

        ' FieldList already holds an empty list rather than Nothing. If the Try fails before the
        ' real list is assigned, Finally can still read Count and raises StartProgress(0, -1, "").
        Try
            ' The table object starts from the tblData entry, but its name is replaced by
            ' sTablename. Every clsField below takes qTable.TableName, so all checks and creations
            ' target the caller's table name.
            qTable = New clsTable(clsTables.eTables.tblData)
            qTable.TableName = sTablename

            ' Create tabel Fieldlist
            FieldList = New List(Of clsField) From {
                New clsField(qTable.TableName, "ID_Daten", "ID_Daten", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},   ' DB: automatisch generiert für MS Access
                New clsField(qTable.TableName, "GUID_Daten", "GUID_Daten", GetType(Guid)) With {.FieldLength = 0, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "GUID_Beobachter", "GUID_Beobachter", GetType(Guid)) With {.FieldLength = 0, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "GUID_Bestimmer", "GUID_Bestimmer", GetType(Guid)) With {.FieldLength = 0, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "GUID_Herkunft", "GUID_Herkunft", GetType(Guid)) With {.FieldLength = 0, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "GUID_Ort", "GUID_Ort", GetType(Guid)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "GUID_Group", "GUID_Group", GetType(Guid)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Flag_Basisort", "Flag_Basisort", GetType(Boolean)) With {.DefaultValue = "0", .DefaultVisible = False, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "ID_Art", "ID_Art", GetType(Integer)) With {.DefaultVisible = False, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ID_Art_Negativnachweis", "ID_Art_Negativnachweis", GetType(Integer)) With {.DefaultVisible = False, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ID_Nachweistyp", "ID_Nachweistyp", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ID_Reproduktion", "ID_Reproduktion", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ID_Verhalten", "ID_Verhalten", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ID_Einheit", "ID_Einheit", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Ortsbezeichnung", "Ortsbezeichnung", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "WeitereBeobachter", "WeitereBeobachter", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Bemerkung", "Bemerkung", GetType(String)) With {.FieldLength = 0, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Bemerkung_1", "Bemerkung_1", GetType(String)) With {.FieldLength = 0, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Bemerkung_2", "Bemerkung_2", GetType(String)) With {.FieldLength = 0, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Bemerkung_3", "Bemerkung_3", GetType(String)) With {.FieldLength = 0, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Bemerkung_4", "Bemerkung_4", GetType(String)) With {.FieldLength = 0, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Bemerkung_5", "Bemerkung_5", GetType(String)) With {.FieldLength = 0, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Art_wissenschaftlich", "Art_wissenschaftlich", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Datum", "Datum", GetType(Date)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Jahr", "Jahr", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Monat", "Monat", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "x", "x", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "y", "y", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "EPSG", "EPSG", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Anzahl_min", "Anzahl_min", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},  ' DB: Zahl
                New clsField(qTable.TableName, "Anzahl_max", "Anzahl_max", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Anzahl_maennlich", "Anzahl_maennlich", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},  ' DB: Zahl
                New clsField(qTable.TableName, "Anzahl_weiblich", "Anzahl_weiblich", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},  ' DB: Zahl
                New clsField(qTable.TableName, "ID_Kategorie", "ID_Kategorie", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ID_GenauigkeitDatum", "ID_GenauigkeitDatum", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ID_GenauigkeitAnzahl", "ID_GenauigkeitAnzahl", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ID_Toleranz", "ID_Toleranz", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ID_Alter", "ID_Alter", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ID_Verwendung", "ID_Verwendung", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ID_Herausgabegenauigkeit", "ID_Herausgabegenauigkeit", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ReferenzNr", "ReferenzNr", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "ID_Qualitaet", "ID_Qualitaet", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "ID_AddIn", "ID_AddIn", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Quelle", "Quelle", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Biotop", "Biotop", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Toleranz", "Toleranz", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Raster", "Raster", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Verhalten", "Verhalten", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Reproduktion", "Reproduktion", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Nachweistyp", "Nachweistyp", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Qualitaet", "Qualitaet", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "MB_Gebiet", "MB_Gebiet", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Herausgabegenauigkeit", "Herausgabegenauigkeit", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Verwendung", "Verwendung", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "GenauigkeitDatum", "GenauigkeitDatum", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "GenauigkeitAnzahl", "GenauigkeitAnzahl", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Weitere_Beobachter", "Weitere_Beobachter", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Beobachter", "Beobachter", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Erfasser_Nachname", "Erfasser_Nachname", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Erfasser_Vorname", "Erfasser_Vorname", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Herkunft", "Herkunft", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Herkunft_Kontakt", "Herkunft_Kontakt", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Herkunft_Erfassungstyp", "Herkunft_Erfassungstyp", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "Herkunft_Bem", "Herkunft_Bem", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True},
                New clsField(qTable.TableName, "DatumText", "DatumText", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = True}
                }
            ' The range is zero-based to match the loop index passed to Progress; a list of 12
            ' fields gives 0 to 11.
            RaiseEvent StartProgress(0, FieldList.Count - 1, "Tabellenstruktur wird geprüft...")

            ' Fields are handled in list order, so a failure or cancel at field i leaves fields 0
            ' to i-1 fully processed. Field i may already have its column, and later fields are
            ' not touched.
            For i As Integer = 0 To FieldList.Count - 1 Step 1

                ' Basis Handlung, Abbruch und Progressbar
                If CancelImport Then Return eImportResult.Benutzerabbruch
                ' The index is reported before any work on the field, so the bar shows the field
                ' being checked, not the count already finished.
                RaiseEvent Progress(i, "")
                ' Pumps pending window messages on the calling thread, so the progress display
                ' repaints and a handler such as a cancel button can set CancelImport before the
                ' next check.
                My.Application.DoEvents()

                ' Header Daten
                qField = FieldList(i)

                ' Only a guard, since the list above has no Nothing entries; a skipped entry would
                ' still count in the announced progress range.
                If qField Is Nothing Then Continue For

                ' Prüfen ob Feld schon besteht
                If Not _Acc.ExistField(qCnn, qTable.TableName, qField.FieldName, Nothing) Then
                    ' Field erstellen
                    If Not clsFunctions.CreateField(qTable, qField, qCnn, Nothing, 0, sErrorMsg) Then Return eImportResult.Fehler
                End If

                ' A cancel seen here leaves this field's column in place and skips its index step.
                If CancelImport Then Return eImportResult.Benutzerabbruch

                ' Prüfen ob Index vorhanden
                If Not (_Acc.DBMS(qCnn) = eDBMS.Access) Or Not qField.ExcludeIndexOnAccess Then
                    ' The enclosing condition is true for every field on a non-Access system, but
                    ' on Access only for fields with ExcludeIndexOnAccess False. For example,
                    ' GUID_Beobachter gets an index check on other systems but not on Access,
                    ' while ID_Art is checked on both. ExcludeIndex is not read here. CreateIndex
                    ' is called only when ExistIndex returns an empty string, so rerunning the
                    ' check adds no second index on a field.
                    If _Acc.ExistIndex(qCnn, qTable.TableName, qField.FieldName, 0, Nothing, False) = "" Then
                        If Not clsFunctions.CreateIndex(qTable, qField, qCnn, Nothing, 0, sErrorMsg) Then Return eImportResult.Fehler
                    End If
                End If

            Next i

            ' Ergebnis liefern
            Return eImportResult.Erfolgreich

        Catch ex As Exception

            ' Every exception from the checks or creation calls is wrapped with this message, with
            ' the original as InnerException; the Finally block still runs before the exception
            ' reaches the caller.
            Throw New Exception("Die Datenbankstruktur konnte nicht erfolgreich geprüft werden.", ex)

        Finally
            ' Runs on every exit, including the returns inside the loop, and resets the progress
            ' display with an empty label.
            RaiseEvent StartProgress(0, FieldList.Count - 1, "")
            ' Clearing the flag here means a cancel applies to one call only. A flag already set
            ' before the call is consumed by the first loop check, which returns Benutzerabbruch.
            CancelImport = False
        End Try

    End Function

    ''' <summary>
    ''' Runs the same field-by-field check as CheckDataBase, but on the Orte table, which it first
    ''' creates when missing; an empty name falls back to tblOrte. Every field here has
    ''' ExcludeIndexOnAccess False, so each column gets an index check on Access and on every other
    ''' system.
    ''' </summary>
    Public Function CheckANDCreateTableOrte(ByRef qCnn As OleDbConnection _
                                            , ByRef sErrorMsg As String _
                                            , ByVal sTablename As String) As eImportResult


        Dim qTable As clsTable
        Dim qField As clsField

        ' Feldliste aufbauen
        Dim FieldList As New List(Of clsField)

        Try
            ' Nothing also equals "" under VB string comparison, so a Nothing name becomes tblOrte
            ' as well.
            If sTablename = "" Then sTablename = "tblOrte"

            ' Built from the tblOrte entry and then given the possibly custom name, which
            ' CreateTable, CreateField and CreateIndex all receive through qTable.
            qTable = New clsTable(clsTables.eTables.tblOrte)
            qTable.TableName = sTablename

            ' Create tabel Fieldlist
            FieldList = New List(Of clsField) From {
                New clsField(qTable.TableName, "ID_Ort", "ID_Ort", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False}, ' automatisch generiert für MS Access
                New clsField(qTable.TableName, "GUID_Ort", "GUID_Ort", GetType(Guid)) With {.FieldLength = 0, .AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Ortsbezeichnung", "Ortsbezeichnung", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "x", "x", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "y", "y", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "Toleranz", "Toleranz", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "G_PROBESTELLEN_ID", "G_PROBESTELLEN_ID", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "G_PROBESTELLEN_LAENGE", "G_PROBESTELLEN_LAENGE", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "G_PROBESTELLEN_BREITE", "G_PROBESTELLEN_BREITE", GetType(Integer)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "G_ABSCHNITT", "G_ABSCHNITT", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "G_GEWASESSERTYP", "G_GEWASESSERTYP", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False},
                New clsField(qTable.TableName, "G_BEMERKUNG", "G_BEMERKUNG", GetType(String)) With {.AllowNull = True, .ExcludeIndex = True, .ExcludeIndexOnAccess = False}
                }
            ' Raised before the table check, so the label is already shown while CreateTable runs,
            ' and the Finally reset covers a failure there too.
            RaiseEvent StartProgress(0, FieldList.Count - 1, "Tabellenstruktur wird geprüft...")

            ' Prüfen ob Tabelle schon besteht
            If Not _Acc.ExistTable(qCnn, qTable.TableName, Nothing, False) Then
                ' On this Fehler sErrorMsg holds the reason that CreateTable gives. The table exists
                ' before the field loop, so ExistField always checks an existing table.
                If Not clsFunctions.CreateTable(qTable, qCnn, Nothing, 0, sErrorMsg) Then Return eImportResult.Fehler
            End If

            ' From here the loop repeats CheckDataBase step by step, so a change to the cancel,
            ' progress or index logic in one function does not carry over to the other.
            For i As Integer = 0 To FieldList.Count - 1 Step 1

                ' Basis Handlung, Abbruch und Progressbar
                If CancelImport Then Return eImportResult.Benutzerabbruch
                ' Here i runs from 0 to 11, inside the range announced above.
                RaiseEvent Progress(i, "")
                My.Application.DoEvents()

                ' Header Daten
                qField = FieldList(i)

                ' Only a guard; the 12 entries built above are never Nothing.
                If qField Is Nothing Then Continue For

                ' Prüfen ob Feld schon besteht
                If Not _Acc.ExistField(qCnn, qTable.TableName, qField.FieldName, Nothing) Then
                    ' Field erstellen
                    If Not clsFunctions.CreateField(qTable, qField, qCnn, Nothing, 0, sErrorMsg) Then Return eImportResult.Fehler
                End If

                ' As in CheckDataBase, a cancel seen here keeps this field's new column and skips
                ' its index step.
                If CancelImport Then Return eImportResult.Benutzerabbruch

                ' Prüfen ob Index vorhanden
                If Not (_Acc.DBMS(qCnn) = eDBMS.Access) Or Not qField.ExcludeIndexOnAccess Then
                    ' With no Orte field excluded on Access, this test runs for every field on
                    ' every system. An empty result means no index yet, and a False from
                    ' CreateIndex returns Fehler with sErrorMsg set.
                    If _Acc.ExistIndex(qCnn, qTable.TableName, qField.FieldName, 0, Nothing, False) = "" Then
                        If Not clsFunctions.CreateIndex(qTable, qField, qCnn, Nothing, 0, sErrorMsg) Then Return eImportResult.Fehler
                    End If
                End If

            Next i

            ' Ergebnis liefern
            Return eImportResult.Erfolgreich

        Catch ex As Exception

            ' Same wrapping as CheckDataBase. A Fehler from CreateTable, CreateField or
            ' CreateIndex comes back as a return value, not an exception, so it does not pass
            ' through here.
            Throw New Exception("Die Datenbankstruktur konnte nicht erfolgreich geprüft werden.", ex)

        Finally
            ' Still runs when CreateTable fails before the loop, resetting progress over the 0 to
            ' 11 range with an empty label.
            RaiseEvent StartProgress(0, FieldList.Count - 1, "")
            ' Reset on every exit path, as in CheckDataBase, including the return right after a
            ' failed CreateTable.
            CancelImport = False
        End Try

    End Function

End Class
