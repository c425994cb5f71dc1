' Stand-in for the maker's MultiBaseCS single-observation classes (AK/NORNERIO.MultiBaseCS.BaseClasses),
' which are not available. clsImport.Import uses them; the window does not reach it.
Namespace Global.AK.MultiBaseCS.BaseClasses

    Public Class clsBeobachtung

        Public Sub New(ByVal App As clsApplication, ByVal GUID_Daten As String)
        End Sub

        Public Property GUID_Daten As String
        Public ReadOnly Property ID_Daten As Integer
        Public Property ID_Kategorie As Integer
        Public Property ID_Art As Integer
        Public Property ID_Art_Negativnachweis As Integer
        Public Property Merkmal As String
        Public Property Flag_LastImport As Boolean
        Public Property GUID_Import As String
        Public Property Datum As Object
        Public Property Monat As Integer
        Public Property Jahr As Integer
        Public Property GUID_Beobachter As String = ""
        Public Property GUID_Bestimmer As String = ""
        Public Property GUID_Sammlung As String = ""
        Public Property GUID_Herkunft As String = ""
        Public Property Quelle As String
        Public Property Ortsbezeichnung As String = ""
        Public Property Biotop As String
        Public Property Region As String
        Public Property Hoehe As Integer
        Public Property ID_Toleranz As Integer
        Public Property AnzahlMin As Integer
        Public Property AnzahlMax As Integer
        Public Property AnzahlMaennlich As Integer
        Public Property AnzahlWeiblich As Integer
        Public Property AnzahlJuvenil As Integer
        Public Property AnzahlAdult As Integer
        Public ReadOnly Property AnzahlDetails As String
        Public Property Allochthonie As Boolean
        Public Property Ringnummer As String
        Public Property LenUnterarm As Double
        Public Property Masse As Double
        Public Property Len5Finger As Double
        Public Property LenDaumen As Double
        Public Property sDBHerkunft As String
        Public Property ReferenzNr As String
        Public Property GUID_Datenbankherkunft As String
        Public Property ID_Nachweistyp As Integer
        Public Property ID_Reproduktion As Integer
        Public Property ID_Einheit As Integer
        Public Property ID_Verhalten As Integer
        Public Property ID_Besatz As Integer
        Public Property ID_Revierstatus As Integer
        Public Property ID_Qualitaet As Integer
        Public Property ID_GenauigkeitAnzahl As Integer
        Public Property ID_GenauigkeitDatum As Integer
        Public ReadOnly Property LastCanStoreErrors As New List(Of String)

        Public Sub Set_Negativnachweis(ByVal ID_Kategorie As Integer, ByVal ID_Art_Negativnachweis As Integer)
            Throw New NotImplementedException()
        End Sub

        Public Sub Add_DummyArt(ByVal ID_Kategorie As Integer, ByVal Name As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub Add_WeitereBeobachter(ByVal Name As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub Set_GUID_Ort(ByVal GUID_Ort As String, ByVal Flag_Basisort As Boolean)
            Throw New NotImplementedException()
        End Sub

        Public Sub Add_Ortsbezeichnung(ByVal Text As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub SetNewFundpunkt(ByVal X As Double, ByVal Y As Double, ByVal EPSG As Integer)
            Throw New NotImplementedException()
        End Sub

        Public Sub SetNewFundpunktTK25(ByVal MTB As Object, ByVal MTBQ As Object)
            Throw New NotImplementedException()
        End Sub

        Public Sub Add_AnzahlDetails(ByVal Text As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub Add_Bemerkung(ByVal Text As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub Add_Leerzeile_Bemerkung()
            Throw New NotImplementedException()
        End Sub

        Public Function Store(ByVal b1 As Boolean) As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

    Public Class clsDetail

        Public Sub New(ByVal App As clsApplication, ByVal ID_Kategorie As Integer)
        End Sub

        Public Property ID_UF As Integer
        Public Property UserItem As String
        Public Property Wert As String
        Public Property GUID_Daten As String
        Public ReadOnly Property LastCanStoreErrors As New List(Of String)

        Public Function Store(ByVal b1 As Boolean) As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
