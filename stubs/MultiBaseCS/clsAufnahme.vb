' Stand-in for the maker's MultiBaseCS survey event (Aufnahme) class (AK/NORNERIO.MultiBaseCS.BaseClasses),
' which is not available.
Namespace Global.AK.MultiBaseCS.BaseClasses

    Public Class clsAufnahme

        Public Sub New(ByVal App As clsApplication, ByVal GUID_Aufnahme As String)
        End Sub

        Public Property GUID_Aufnahme As String
        Public Property ID_Aufnahmetyp As Integer
        Public Property GUID_Ort As String
        Public Property GUID_Beobachter As String
        Public Property WeitereBeobachter As String
        Public Property Datum As Date
        Public Property Abschnitt As String
        Public Property Bemerkung As String
        Public Property Lagebeschreibung As String
        Public Property xWGS84 As Double
        Public Property yWGS84 As Double
        Public ReadOnly Property Details As clsAufnahmeDetails

        Public Function Store() As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

    Public Class clsAufnahmeDetails

        Public Sub Add(ByVal ID_UF As Integer, ByVal Wert As String, ByVal ID_Auswahl As Integer)
            Throw New NotImplementedException()
        End Sub

        Public Sub Delete(ByVal ID_UF As Integer)
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
