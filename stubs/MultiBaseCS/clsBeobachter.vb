' Stand-in for the maker's MultiBaseCS observer, origin, collection and place objects
' (AK/NORNERIO.MultiBaseCS.BaseClasses), which are not available: records of the target database.
' Store inserts the record, with a new GUID when none was given.
Imports AK.Standard.Components

Namespace Global.AK.MultiBaseCS.BaseClasses

    Public Class clsBeobachter

        Private ReadOnly _App As clsApplication

        Public Sub New(ByVal App As clsApplication, Optional ByVal GUID_Beobachter As String = "")
            _App = App
            Me.GUID_Beobachter = GUID_Beobachter
        End Sub

        Public Property GUID_Beobachter As String
        Public Property Beobachter As String
        Public Property Vorname As String
        Public Property Nachname As String

        Public Function Store(Optional ByVal b1 As Boolean = False, Optional ByVal b2 As Boolean = False) As Boolean
            GUID_Beobachter = GuidOderNeu(GUID_Beobachter)
            InsertZiel(_App, "tblBeobachter", "GUID_Beobachter", GUID_Beobachter, "Beobachter", Beobachter, "Vorname", Vorname, "Nachname", Nachname)
            Return True
        End Function

    End Class

    Public Class clsHerkunft

        Private ReadOnly _App As clsApplication

        Public Sub New(ByVal App As clsApplication, Optional ByVal GUID_Herkunft As String = "")
            _App = App
            Me.GUID_Herkunft = GUID_Herkunft
        End Sub

        Public Property GUID_Herkunft As String
        Public Property Herkunft As String
        Public Property Kontakt As String
        Public Property Erfassungstyp As String
        Public Property Bemerkung As String

        Public Function Store(Optional ByVal b1 As Boolean = False) As Boolean
            GUID_Herkunft = GuidOderNeu(GUID_Herkunft)
            InsertZiel(_App, "tblHerkunft", "GUID_Herkunft", GUID_Herkunft, "Herkunft", Herkunft, "Kontakt", Kontakt,
                       "Erfassungstyp", Erfassungstyp, "Bemerkung", Bemerkung)
            Return True
        End Function

    End Class

    Public Class clsSammlung

        Private ReadOnly _App As clsApplication

        Public Sub New(ByVal App As clsApplication)
            _App = App
        End Sub

        Public Property GUID_Sammlung As String = ""
        Public Property Sammlung As String

        Public Function Store(Optional ByVal b1 As Boolean = False) As Boolean
            GUID_Sammlung = GuidOderNeu(GUID_Sammlung)
            InsertZiel(_App, "tblSammlung", "GUID_Sammlung", GUID_Sammlung, "Sammlung", Sammlung)
            Return True
        End Function

    End Class

    ''' <summary>
    ''' A place (tblOrte) with its point in tblGeometrie.
    ''' </summary>
    Public Class clsOrt

        Private ReadOnly _App As clsApplication
        Private ReadOnly _GUID_Ort As String
        Private _ID_Ortstyp As Integer
        Private _HasCoordinates As Boolean
        Private _xWGS84 As Double
        Private _yWGS84 As Double

        ''' <summary>
        ''' The program always passes Load = False (a new place), so nothing is loaded.
        ''' </summary>
        Public Sub New(ByVal App As clsApplication, ByVal GUID_Ort As String, ByVal Load As Boolean)
            _App = App
            _GUID_Ort = FormatGUID_Std(GUID_Ort)
        End Sub

        Public Property Ortsbezeichnung As String
        Public Property ID_Toleranz As Integer
        Public Property ID_Gewaessertyp As Integer

        Public Sub SetNewOrt(ByVal X As Double, ByVal Y As Double, ByVal EPSG As Integer)
            With _App.NetObjects.Fundpunkt
                .SetNewFundpunkt(X, Y, EPSG)
                _HasCoordinates = .HasCoordinates
                _xWGS84 = .X
                _yWGS84 = .Y
            End With
        End Sub

        Public Sub Mapping_ID_Ortstyp_Add(ByVal ID_Ortstyp As Integer)
            _ID_Ortstyp = ID_Ortstyp
        End Sub

        Public Function Store() As Boolean
            InsertZiel(_App, "tblOrte", "GUID_Ort", _GUID_Ort, "Ortsbezeichnung", Ortsbezeichnung, "ID_Ortstyp", _ID_Ortstyp,
                       "ID_Toleranz", ID_Toleranz, "ID_Gewaessertyp", ID_Gewaessertyp)
            If _HasCoordinates Then
                InsertZiel(_App, "tblGeometrie", "GUID_Ort", _GUID_Ort, "xWGS84", _xWGS84, "yWGS84", _yWGS84)
            End If
            Return True
        End Function

    End Class

End Namespace
