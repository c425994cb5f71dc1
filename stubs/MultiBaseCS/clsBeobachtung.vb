' Stand-in for the maker's MultiBaseCS single-observation classes (AK/NORNERIO.MultiBaseCS.BaseClasses),
' which are not available. clsImport.Import uses them; the window does not reach it. They store
' through the code of their bulk counterparts (clsMultiImport_Beobachtung, modZiel.WriteDetail).
Imports System.Reflection
Imports AK.Standard.Components

Namespace Global.AK.MultiBaseCS.BaseClasses

    ''' <summary>
    ''' One observation, stored at once by Store. The program reuses one object for all rows and
    ''' sets GUID_Daten for each: that starts a new observation.
    ''' </summary>
    Public Class clsBeobachtung
        Inherits clsMultiImport_Beobachtung

        Public Sub New(ByVal App As clsApplication, ByVal GUID_Daten As String)
            MyBase.New(App, GUID_Daten)
        End Sub

        ''' <summary>
        ''' Setting it gives every value that of a new observation with this GUID_Daten.
        ''' </summary>
        Public Shadows Property GUID_Daten As String
            Get
                Return MyBase.GUID_Daten
            End Get
            Set(ByVal value As String)
                Dim qNeu As New clsMultiImport_Beobachtung(_App, value)
                For Each qFeld As FieldInfo In GetType(clsMultiImport_Beobachtung).GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                    qFeld.SetValue(Me, qFeld.GetValue(qNeu))
                Next
                LastCanStoreErrors.Clear()
            End Set
        End Property

        Public Property Ortsbezeichnung As String
            Get
                Return _Ortsbezeichnung
            End Get
            Set(ByVal value As String)
                _Ortsbezeichnung = value
            End Set
        End Property

        Public ReadOnly Property LastCanStoreErrors As New List(Of String)

        Public Sub Set_Negativnachweis(ByVal ID_Kategorie As Integer, ByVal ID_Art_Negativnachweis As Integer)
            SetNegativnachweis(ID_Kategorie, ID_Art_Negativnachweis)
        End Sub

        Public Sub Add_DummyArt(ByVal ID_Kategorie As Integer, ByVal Name As String)
            SetDummyArt(ID_Kategorie, Name)
        End Sub

        Public Sub Add_WeitereBeobachter(ByVal Name As String)
            Zusatz.WeitereBeobachter = Anhaengen(Zusatz.WeitereBeobachter, Name, ", ")
        End Sub

        Public Sub Set_GUID_Ort(ByVal GUID_Ort As String, ByVal Flag_Basisort As Boolean)
            SetGUID_Ort(GUID_Ort, Flag_Basisort)
        End Sub

        Public Overloads Sub Add_Bemerkung(ByVal Text As String)
            Add_Bemerkung(Text, "")
        End Sub

        ''' <summary>
        ''' Writes the observation with the number after the target's highest ID_Daten.
        ''' </summary>
        Public Function Store(ByVal b1 As Boolean) As Boolean
            ID_Daten = CInt(NZ(_App.NetObjects.Access.DMax(_App.Database.OLEDBConnection, "ID_Daten", "tblDaten", "", 0, _App.Database.OLEDBTransaction, True), 0)) + 1
            Write()
            Return True
        End Function

    End Class

    Public Class clsDetail

        Private ReadOnly _App As clsApplication

        ''' <summary>
        ''' The category is not needed to store the detail.
        ''' </summary>
        Public Sub New(ByVal App As clsApplication, ByVal ID_Kategorie As Integer)
            _App = App
        End Sub

        Public Property ID_UF As Integer
        Public Property UserItem As String
        Public Property Wert As String
        Public Property GUID_Daten As String
        Public ReadOnly Property LastCanStoreErrors As New List(Of String)

        Public Function Store(ByVal b1 As Boolean) As Boolean
            WriteDetail(_App, GUID_Daten, ID_UF, UserItem, Wert)
            Return True
        End Function

    End Class

End Namespace
