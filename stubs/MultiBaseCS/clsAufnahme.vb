' Stand-in for the maker's MultiBaseCS survey event (Aufnahme) class (AK/NORNERIO.MultiBaseCS.BaseClasses),
' which is not available: an event in tblAufnahmen with its details in tblAufnahmenDetails.
Imports AK.Standard.Components

Namespace Global.AK.MultiBaseCS.BaseClasses

    Public Class clsAufnahme

        Private ReadOnly _App As clsApplication
        Private _GUID_Aufnahme As String

        Public Sub New(ByVal App As clsApplication, ByVal GUID_Aufnahme As String)
            _App = App
            Details = New clsAufnahmeDetails(App, Me)
            Me.GUID_Aufnahme = GUID_Aufnahme
        End Sub

        ''' <summary>
        ''' Setting it starts the next event: the other values go back to empty.
        ''' </summary>
        Public Property GUID_Aufnahme As String
            Get
                Return _GUID_Aufnahme
            End Get
            Set(ByVal value As String)
                _GUID_Aufnahme = FormatGUID_Std(value)
                ID_Aufnahmetyp = 0
                GUID_Ort = ""
                GUID_Beobachter = ""
                WeitereBeobachter = ""
                Datum = Nothing
                Abschnitt = ""
                Bemerkung = ""
                Lagebeschreibung = ""
                xWGS84 = 0
                yWGS84 = 0
            End Set
        End Property

        Public Property ID_Aufnahmetyp As Integer
        Public Property GUID_Ort As String
        Public Property GUID_Beobachter As String
        Public Property WeitereBeobachter As String
        ''' <summary>
        ''' Nothing until a date is set.
        ''' </summary>
        Public Property Datum As Object
        Public Property Abschnitt As String
        Public Property Bemerkung As String
        Public Property Lagebeschreibung As String
        Public Property xWGS84 As Double
        Public Property yWGS84 As Double
        Public ReadOnly Property Details As clsAufnahmeDetails

        ''' <summary>
        ''' Writes the event, with a new GUID when it has none; an event stored before under the same GUID is replaced.
        ''' </summary>
        Public Function Store() As Boolean
            _GUID_Aufnahme = GuidOderNeu(GUID_Aufnahme)
            ExecuteZiel(_App, "DELETE FROM tblAufnahmen WHERE GUID_Aufnahme = ?", GUID_Aufnahme)
            InsertZiel(_App, "tblAufnahmen", "GUID_Aufnahme", GUID_Aufnahme, "ID_Aufnahmetyp", ID_Aufnahmetyp,
                       "GUID_Ort", GuidWert(GUID_Ort), "GUID_Beobachter", GuidWert(GUID_Beobachter),
                       "WeitereBeobachter", WeitereBeobachter, "Datum", Datum, "Abschnitt", Abschnitt, "Bemerkung", Bemerkung,
                       "Lagebeschreibung", Lagebeschreibung, "xWGS84", xWGS84, "yWGS84", yWGS84)
            Return True
        End Function

    End Class

    ''' <summary>
    ''' The details of the event's current GUID_Aufnahme, written at once.
    ''' </summary>
    Public Class clsAufnahmeDetails

        Private ReadOnly _App As clsApplication
        Private ReadOnly _Aufnahme As clsAufnahme

        Friend Sub New(ByVal App As clsApplication, ByVal Aufnahme As clsAufnahme)
            _App = App
            _Aufnahme = Aufnahme
        End Sub

        ''' <summary>
        ''' Sets the detail ID_UF to the text Wert and the selection ID_Auswahl (0 for none).
        ''' </summary>
        Public Sub Add(ByVal ID_UF As Integer, ByVal Wert As String, ByVal ID_Auswahl As Integer)
            Delete(ID_UF)
            InsertZiel(_App, "tblAufnahmenDetails", "GUID_Aufnahme", _Aufnahme.GUID_Aufnahme, "ID_UF", ID_UF,
                       "Wert", Wert, "ID_Auswahl", ID_Auswahl)
        End Sub

        Public Sub Delete(ByVal ID_UF As Integer)
            ExecuteZiel(_App, "DELETE FROM tblAufnahmenDetails WHERE GUID_Aufnahme = ? AND ID_UF = ?", _Aufnahme.GUID_Aufnahme, ID_UF)
        End Sub

    End Class

End Namespace
