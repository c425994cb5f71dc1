' Stand-in for the maker's MultiBaseCS import classes (AK/NORNERIO.MultiBaseCS.BaseClasses), which
' are not available: the import log record, the bulk buffer and the observation records.
Imports System.Data.OleDb
Imports AK.Standard.Components

Namespace Global.AK.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' The import log record in tblImport. The first Store inserts it with a new GUID_Import, every
    ''' later Store updates that record.
    ''' </summary>
    Public Class clsImport

        Private ReadOnly _App As clsApplication

        Public Sub New(ByVal App As clsApplication)
            _App = App
        End Sub

        Public Property ID_Importtyp As Integer
        Public Property FileName As String
        Public Property DateImport As Date
        Public Property DateFile As Date
        Public Property GUID_Import As String = ""
        Public Property Flag_Commit As Boolean

        Public Function Store() As Boolean
            If GUID_Import = "" Then
                GUID_Import = FormatGUID_Std(Guid.NewGuid.ToString)
                InsertZiel(_App, "tblImport", "GUID_Import", GUID_Import, "ID_Importtyp", ID_Importtyp, "FileName", FileName,
                           "DateImport", DateImport, "DateFile", DateFile, "Flag_Commit", Flag_Commit)
            Else
                ExecuteZiel(_App, "UPDATE tblImport SET ID_Importtyp = ?, FileName = ?, DateImport = ?, DateFile = ?, Flag_Commit = ? WHERE GUID_Import = ?",
                            ID_Importtyp, FileName, DateImport, DateFile, Flag_Commit, GUID_Import)
            End If
            Return True
        End Function

    End Class

    ''' <summary>
    ''' Buffers observations and writes them with Flush.
    ''' </summary>
    Public Class clsMultiImport

        Private ReadOnly _App As clsApplication
        Private ReadOnly _Beobachtungen As New List(Of clsMultiImport_Beobachtung)

        Public Sub New(ByVal App As clsApplication)
            _App = App
        End Sub

        Public Property AllowBulkImport As Boolean

        Public Sub Add_Beobachtung(ByVal Beobachtung As clsMultiImport_Beobachtung)
            _Beobachtungen.Add(Beobachtung)
        End Sub

        ''' <summary>
        ''' Writes the buffered observations and empties the buffer. When the import has already
        ''' closed the target (a stop or a cancel), the buffered observations are dropped.
        ''' </summary>
        Public Sub Flush()
            Dim qCnn As OleDbConnection = _App.Database.OLEDBConnection
            If qCnn IsNot Nothing AndAlso qCnn.State = ConnectionState.Open Then
                For Each qBeobachtung As clsMultiImport_Beobachtung In _Beobachtungen
                    qBeobachtung.Write()
                Next
            End If
            _Beobachtungen.Clear()
        End Sub

    End Class

    Public Class clsZusatz
        Public Property WeitereBeobachter As String = ""
    End Class

    ''' <summary>
    ''' One observation: a tblDaten row with its counts (tblDatenAnzahl) and details (tblDatenDetails).
    ''' </summary>
    Public Class clsMultiImport_Beobachtung

        Protected ReadOnly _App As clsApplication
        Protected _Ortsbezeichnung As String = ""
        Private _GUID_Ort As String = ""
        Private _Flag_Basisort As Boolean
        Private _Bemerkung As String = ""
        Private ReadOnly _Anzahlen As New List(Of Object())
        Private ReadOnly _Details As New List(Of Object())

        Public Sub New(ByVal App As clsApplication, ByVal GUID_Daten As String)
            _App = App
            _GUID_Daten = GUID_Daten
        End Sub

        Public ReadOnly Property GUID_Daten As String
        Public Property ID_Daten As Integer
        Public Property GUID_Import As String
        Public Property Flag_LastImport As Boolean
        Public Property ID_Kategorie As Integer
        Public Property ID_Art As Integer
        Public Property ID_Art_Negativnachweis As Integer
        Public Property Detail_DummyArt As String
        Public Property Erfassungsname As String
        Public Property Merkmal As String
        ''' <summary>
        ''' Nothing until a date is set.
        ''' </summary>
        Public Property Datum As Object
        Public Property Monat As Integer
        Public Property Jahr As Integer
        Public Property GUID_Beobachter As String = ""
        Public Property GUID_Bestimmer As String = ""
        Public Property GUID_Sammlung As String = ""
        Public Property GUID_Herkunft As String = ""
        Public Property GUID_Group As String = ""
        Public Property Quelle As String
        Public ReadOnly Property Zusatz As New clsZusatz
        Public Property Biotop As String
        Public Property Region As String
        Public Property Hoehe As Integer
        Public Property xWGS84 As Double
        Public Property yWGS84 As Double
        Public Property ID_Toleranz As Integer
        Public Property AnzahlMin As Integer
        Public Property AnzahlMax As Integer
        Public Property AnzahlMaennlich As Integer
        Public Property AnzahlWeiblich As Integer
        Public Property AnzahlJuvenil As Integer
        Public Property AnzahlAdult As Integer
        Public Property AnzahlDetails As String = ""
        Public Property Allochthonie As Boolean
        Public Property Ringnummer As String
        Public Property LenUnterarm As Double
        Public Property Masse As Double
        Public Property Len5Finger As Double
        Public Property LenDaumen As Double
        Public Property sDBHerkunft As String
        Public Property ReferenzNr As String
        Public Property GUID_Datenbankherkunft As String
        Public Property ID_Alter As Integer
        Public Property ID_Besatz As Integer
        Public Property ID_Einheit As Integer
        Public Property ID_GenauigkeitAnzahl As Integer
        Public Property ID_GenauigkeitDatum As Integer
        Public Property ID_Herausgabegenauigkeit As Integer
        Public Property ID_Nachweistyp As Integer
        Public Property ID_Qualitaet As Integer
        Public Property ID_Quartiertyp As Integer
        Public Property ID_Reproduktion As Integer
        Public Property ID_Revierstatus As Integer
        Public Property ID_Verhalten As Integer
        Public Property ID_Verwendung As Integer
        Public Property ID_AddIn As Integer

        Public Sub SetNegativnachweis(ByVal ID_Kategorie As Integer, ByVal ID_Art_Negativnachweis As Integer)
            Me.ID_Kategorie = ID_Kategorie
            Me.ID_Art_Negativnachweis = ID_Art_Negativnachweis
        End Sub

        Public Sub SetDummyArt(ByVal ID_Kategorie As Integer, ByVal Name As String)
            Me.ID_Kategorie = ID_Kategorie
            Detail_DummyArt = Name
        End Sub

        Public Sub SetGUID_Ort(ByVal GUID_Ort As String, ByVal Flag_Basisort As Boolean)
            _GUID_Ort = GUID_Ort
            _Flag_Basisort = Flag_Basisort
        End Sub

        Public Sub Add_Ortsbezeichnung(ByVal Text As String)
            _Ortsbezeichnung = Anhaengen(_Ortsbezeichnung, Text, ", ")
        End Sub

        ''' <summary>
        ''' Sets the WGS84 point from X/Y in the EPSG system; Toleranz is not used.
        ''' </summary>
        Public Sub SetNewFundpunkt(ByVal X As Double, ByVal Y As Double, ByVal EPSG As Integer, Optional ByVal Toleranz As Object = Nothing)
            With _App.NetObjects.Fundpunkt
                .SetNewFundpunkt(X, Y, EPSG)
                xWGS84 = .X
                yWGS84 = .Y
            End With
        End Sub

        ''' <summary>
        ''' Sets the WGS84 point to the middle of a TK25 map sheet (MTB, e.g. 5818) or of its
        ''' quadrant (MTBQ 1 to 4: north-west, north-east, south-west, south-east). The sheets are
        ''' 10' wide and 6' high in DHDN, sheet 0101 starting at 55°54' N, 5°50' E.
        ''' </summary>
        Public Sub SetNewFundpunktTK25(ByVal MTB As Object, ByVal MTBQ As Object)
            Dim nMTB As Integer = CInt(Val(MTB))
            Dim nQuadrant As Integer = CInt(Val(MTBQ))
            If nMTB <= 0 Then Exit Sub

            Dim dBreite As Double = 55.9 - (nMTB \ 100 - 1) * 0.1 - 0.05
            Dim dLaenge As Double = 35 / 6 + (nMTB Mod 100 - 1) / 6 + 1 / 12
            Select Case nQuadrant
                Case 1 : dBreite += 0.025 : dLaenge -= 1 / 24
                Case 2 : dBreite += 0.025 : dLaenge += 1 / 24
                Case 3 : dBreite -= 0.025 : dLaenge -= 1 / 24
                Case 4 : dBreite -= 0.025 : dLaenge += 1 / 24
            End Select
            SetNewFundpunkt(dLaenge, dBreite, 4314)
        End Sub

        Public Sub Add_AnzahlDetails(ByVal Text As String)
            AnzahlDetails = Anhaengen(AnzahlDetails, Text, "; ")
        End Sub

        Public Sub Add_Anzahl(ByVal ID_Anzahltyp As Integer, ByVal Anzahl As Object)
            _Anzahlen.Add(New Object() {ID_Anzahltyp, Anzahl})
        End Sub

        ''' <summary>
        ''' Adds a line to the remark; Gruppe is not used.
        ''' </summary>
        Public Sub Add_Bemerkung(ByVal Text As String, ByVal Gruppe As String)
            _Bemerkung = Anhaengen(_Bemerkung, Text, vbCrLf)
        End Sub

        Public Sub Add_Leerzeile_Bemerkung()
            If _Bemerkung <> "" Then _Bemerkung &= vbCrLf
        End Sub

        Public Sub Add_Detail(ByVal ID_UF As Integer, ByVal Name As String, ByVal Wert As String)
            _Details.Add(New Object() {ID_UF, Name, Wert})
        End Sub

        ''' <summary>
        ''' Writes the tblDaten row with its ID_Daten, then its counts and details.
        ''' </summary>
        Friend Sub Write()
            InsertZiel(_App, "tblDaten",
                       "ID_Daten", ID_Daten, "GUID_Daten", GuidWert(GUID_Daten), "GUID_Import", GuidWert(GUID_Import),
                       "Flag_LastImport", Flag_LastImport, "ID_Kategorie", ID_Kategorie, "ID_Art", ID_Art,
                       "ID_Art_Negativnachweis", ID_Art_Negativnachweis, "Detail_DummyArt", Detail_DummyArt,
                       "Erfassungsname", Erfassungsname, "Merkmal", Merkmal, "Datum", Datum, "Monat", Monat, "Jahr", Jahr,
                       "GUID_Beobachter", GuidWert(GUID_Beobachter), "GUID_Bestimmer", GuidWert(GUID_Bestimmer),
                       "GUID_Sammlung", GuidWert(GUID_Sammlung), "GUID_Herkunft", GuidWert(GUID_Herkunft),
                       "GUID_Group", GuidWert(GUID_Group), "Quelle", Quelle, "WeitereBeobachter", Zusatz.WeitereBeobachter,
                       "GUID_Ort", GuidWert(_GUID_Ort), "Flag_Basisort", _Flag_Basisort, "Ortsbezeichnung", _Ortsbezeichnung,
                       "Biotop", Biotop, "Region", Region, "Hoehe", Hoehe, "xWGS84", xWGS84, "yWGS84", yWGS84,
                       "ID_Toleranz", ID_Toleranz, "AnzahlMin", AnzahlMin, "AnzahlMax", AnzahlMax,
                       "AnzahlMaennlich", AnzahlMaennlich, "AnzahlWeiblich", AnzahlWeiblich, "AnzahlJuvenil", AnzahlJuvenil,
                       "AnzahlAdult", AnzahlAdult, "AnzahlDetails", AnzahlDetails, "Allochthonie", Allochthonie,
                       "Ringnummer", Ringnummer, "LenUnterarm", LenUnterarm, "Masse", Masse, "Len5Finger", Len5Finger,
                       "LenDaumen", LenDaumen, "Bemerkung", _Bemerkung, "sDBHerkunft", sDBHerkunft, "ReferenzNr", ReferenzNr,
                       "GUID_Datenbankherkunft", GuidWert(GUID_Datenbankherkunft), "ID_Alter", ID_Alter, "ID_Besatz", ID_Besatz,
                       "ID_Einheit", ID_Einheit, "ID_GenauigkeitAnzahl", ID_GenauigkeitAnzahl,
                       "ID_GenauigkeitDatum", ID_GenauigkeitDatum, "ID_Herausgabegenauigkeit", ID_Herausgabegenauigkeit,
                       "ID_Nachweistyp", ID_Nachweistyp, "ID_Qualitaet", ID_Qualitaet, "ID_Quartiertyp", ID_Quartiertyp,
                       "ID_Reproduktion", ID_Reproduktion, "ID_Revierstatus", ID_Revierstatus, "ID_Verhalten", ID_Verhalten,
                       "ID_Verwendung", ID_Verwendung, "ID_AddIn", ID_AddIn)

            For Each aAnzahl As Object() In _Anzahlen
                InsertZiel(_App, "tblDatenAnzahl", "ID_Daten", ID_Daten, "ID_Anzahltyp", aAnzahl(0), "Anzahl", aAnzahl(1))
            Next
            For Each aDetail As Object() In _Details
                WriteDetail(_App, GUID_Daten, aDetail(0), aDetail(1), aDetail(2))
            Next
        End Sub

    End Class

    ''' <summary>
    ''' Writing into the target database: on App.Database's connection, inside its transaction.
    ''' </summary>
    Friend Module modZiel

        Friend Function ExecuteZiel(ByVal App As clsApplication, ByVal SQL As String, ParamArray Werte() As Object) As Integer
            Using cmd As New OleDbCommand(SQL, App.Database.OLEDBConnection)
                For Each oWert As Object In Werte
                    cmd.Parameters.AddWithValue("?", If(oWert, DBNull.Value))
                Next
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' Inserts a row; NameWert holds column name, value, column name, value, ...
        ''' </summary>
        Friend Sub InsertZiel(ByVal App As clsApplication, ByVal Tabelle As String, ParamArray NameWert() As Object)
            Dim lNamen As New List(Of String)
            Dim lWerte As New List(Of Object)
            For i As Integer = 0 To NameWert.Length - 1 Step 2
                lNamen.Add(NameWert(i))
                lWerte.Add(NameWert(i + 1))
            Next
            ExecuteZiel(App, "INSERT INTO " & Tabelle & " (" & String.Join(", ", lNamen) & ") VALUES (" & String.Join(", ", lNamen.Select(Function(s) "?")) & ")", lWerte.ToArray)
        End Sub

        ''' <summary>
        ''' A detail of an observation, named by its ID_UF or, with ID_UF 0, by its name.
        ''' </summary>
        Friend Sub WriteDetail(ByVal App As clsApplication, ByVal GUID_Daten As String, ByVal ID_UF As Integer, ByVal Name As String, ByVal Wert As String)
            InsertZiel(App, "tblDatenDetails", "GUID_Daten", GuidWert(GUID_Daten), "ID_UF", ID_UF, "Bezeichnung", Name, "Wert", Wert)
        End Sub

        ''' <summary>
        ''' A GUID in the braced upper-case form, or Null for an empty one.
        ''' </summary>
        Friend Function GuidWert(ByVal sGUID As String) As Object
            If GUID_Empty(sGUID) Then Return DBNull.Value
            Return FormatGUID_Std(sGUID)
        End Function

        ''' <summary>
        ''' The GUID in the braced upper-case form, or a new one for an empty GUID.
        ''' </summary>
        Friend Function GuidOderNeu(ByVal sGUID As String) As String
            If GUID_Empty(sGUID) Then sGUID = Guid.NewGuid.ToString
            Return FormatGUID_Std(sGUID)
        End Function

        ''' <summary>
        ''' Appends Text to Liste with Trenner between; empty text adds nothing.
        ''' </summary>
        Friend Function Anhaengen(ByVal Liste As String, ByVal Text As String, ByVal Trenner As String) As String
            If Text Is Nothing OrElse Text.Trim = "" Then Return Liste
            If Liste = "" Then Return Text
            Return Liste & Trenner & Text
        End Function

    End Module

End Namespace
