' Stand-in for the maker's MultiBaseCS observer, origin and collection objects
' (AK/NORNERIO.MultiBaseCS.BaseClasses), which are not available: records of the target database.
Namespace Global.AK.MultiBaseCS.BaseClasses

    Public Class clsBeobachter

        Public Sub New(ByVal App As clsApplication, Optional ByVal GUID_Beobachter As String = "")
        End Sub

        Public Property GUID_Beobachter As String
        Public Property Beobachter As String
        Public Property Vorname As String
        Public Property Nachname As String

        Public Function Store(Optional ByVal b1 As Boolean = False, Optional ByVal b2 As Boolean = False) As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

    Public Class clsHerkunft

        Public Sub New(ByVal App As clsApplication, Optional ByVal GUID_Herkunft As String = "")
        End Sub

        Public Property GUID_Herkunft As String
        Public Property Herkunft As String
        Public Property Kontakt As String
        Public Property Erfassungstyp As String
        Public Property Bemerkung As String

        Public Function Store(Optional ByVal b1 As Boolean = False) As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

    Public Class clsSammlung

        Public Sub New(ByVal App As clsApplication)
        End Sub

        Public Property GUID_Sammlung As String
        Public Property Sammlung As String

        Public Function Store(Optional ByVal b1 As Boolean = False) As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

    Public Class clsOrt

        Public Sub New(ByVal App As clsApplication, ByVal GUID_Ort As String, ByVal Load As Boolean)
        End Sub

        Public Property Ortsbezeichnung As String
        Public Property ID_Toleranz As Integer
        Public Property ID_Gewaessertyp As Integer

        Public Sub SetNewOrt(ByVal X As Double, ByVal Y As Double, ByVal EPSG As Integer)
            Throw New NotImplementedException()
        End Sub

        Public Sub Mapping_ID_Ortstyp_Add(ByVal ID_Ortstyp As Integer)
            Throw New NotImplementedException()
        End Sub

        Public Function Store() As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
