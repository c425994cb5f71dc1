' Stand-in for the maker's MultiBaseCS import classes (AK/NORNERIO.MultiBaseCS.BaseClasses), which
' are not available: the import log record, the bulk buffer and the observation records.
Namespace Global.AK.MultiBaseCS.BaseClasses

    Public Class clsImport

        Public Sub New(ByVal App As clsApplication)
        End Sub

        Public Property ID_Importtyp As Integer
        Public Property FileName As String
        Public Property DateImport As Date
        Public Property DateFile As Date
        Public Property GUID_Import As String
        Public Property Flag_Commit As Boolean

        Public Function Store() As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

    Public Class clsMultiImport

        Public Sub New(ByVal App As clsApplication)
        End Sub

        Public Property AllowBulkImport As Boolean

        Public Sub Add_Beobachtung(ByVal Beobachtung As clsMultiImport_Beobachtung)
            Throw New NotImplementedException()
        End Sub

        Public Sub Flush()
            Throw New NotImplementedException()
        End Sub

    End Class

    Public Class clsZusatz
        Public Property WeitereBeobachter As String = ""
    End Class

    Public Class clsMultiImport_Beobachtung

        Public Sub New(ByVal App As clsApplication, ByVal GUID_Daten As String)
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
        Public Property AnzahlDetails As String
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
            Throw New NotImplementedException()
        End Sub

        Public Sub SetDummyArt(ByVal ID_Kategorie As Integer, ByVal Name As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub SetGUID_Ort(ByVal GUID_Ort As String, ByVal Flag_Basisort As Boolean)
            Throw New NotImplementedException()
        End Sub

        Public Sub Add_Ortsbezeichnung(ByVal Text As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub SetNewFundpunkt(ByVal X As Double, ByVal Y As Double, ByVal EPSG As Integer, Optional ByVal Toleranz As Object = Nothing)
            Throw New NotImplementedException()
        End Sub

        Public Sub SetNewFundpunktTK25(ByVal MTB As Object, ByVal MTBQ As Object)
            Throw New NotImplementedException()
        End Sub

        Public Sub Add_AnzahlDetails(ByVal Text As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub Add_Anzahl(ByVal ID_Anzahltyp As Integer, ByVal Anzahl As Object)
            Throw New NotImplementedException()
        End Sub

        Public Sub Add_Bemerkung(ByVal Text As String, ByVal Gruppe As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub Add_Leerzeile_Bemerkung()
            Throw New NotImplementedException()
        End Sub

        Public Sub Add_Detail(ByVal ID_UF As Integer, ByVal Name As String, ByVal Wert As String)
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
