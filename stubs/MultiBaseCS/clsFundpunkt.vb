' Stand-in for the maker's coordinate helper (NetObjects.Fundpunkt), which is not available: turns
' projected or geographic coordinates into WGS84 (X = longitude, Y = latitude) with ProjNET.
Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations

Namespace Global.AK.MultiBaseCS.BaseClasses

    Public Class clsFundpunkt

        Private Const DHDN As String = "GEOGCS[""DHDN"",DATUM[""Deutsches_Hauptdreiecksnetz"",SPHEROID[""Bessel 1841"",6377397.155,299.1528128],TOWGS84[598.1,73.7,418.2,0.202,0.045,-2.455,6.7]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]]"
        Private Const Pulkovo As String = "GEOGCS[""Pulkovo 1942(83)"",DATUM[""Pulkovo_1942_83"",SPHEROID[""Krassowsky 1940"",6378245,298.3],TOWGS84[24,-123,-94,0.02,-0.25,-0.13,1.1]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]]"
        Private Const ETRS89 As String = "GEOGCS[""ETRS89"",DATUM[""European_Terrestrial_Reference_System_1989"",SPHEROID[""GRS 1980"",6378137,298.257222101],TOWGS84[0,0,0,0,0,0,0]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]]"

        Private ReadOnly _Transformationen As New Dictionary(Of Integer, ICoordinateTransformation)

        Public ReadOnly Property HasCoordinates As Boolean
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        ''' <summary>
        ''' EPSG 0 means X/Y are WGS84 already. 325833 and 3325833 are ETRS89 / UTM 33 with the zone
        ''' put in front of the easting. X = 0 and Y = 0, or a code not listed in GetWKT, give no
        ''' coordinates.
        ''' </summary>
        Public Sub SetNewFundpunkt(ByVal X As Double, ByVal Y As Double, ByVal EPSG As Integer)
            _HasCoordinates = False
            _X = 0
            _Y = 0
            If X = 0 And Y = 0 Then Exit Sub

            If EPSG = 325833 Or EPSG = 3325833 Then
                X = X Mod 1000000
                EPSG = 25833
            End If
            If EPSG = 0 Or EPSG = 4326 Then
                _X = X
                _Y = Y
                _HasCoordinates = True
                Exit Sub
            End If

            If Not _Transformationen.ContainsKey(EPSG) Then
                Dim sWKT As String = GetWKT(EPSG)
                If sWKT = "" Then Exit Sub
                _Transformationen.Add(EPSG, New CoordinateTransformationFactory().CreateFromCoordinateSystems(New CoordinateSystemFactory().CreateFromWkt(sWKT), GeographicCoordinateSystem.WGS84))
            End If

            Dim aPunkt As Double() = _Transformationen(EPSG).MathTransform.Transform(New Double() {X, Y})
            _X = aPunkt(0)
            _Y = aPunkt(1)
            _HasCoordinates = True
        End Sub

        Private Shared Function GetWKT(ByVal EPSG As Integer) As String
            Select Case EPSG
                Case 4314 : Return DHDN
                Case 4178 : Return Pulkovo
                Case 4258 : Return ETRS89
                Case 31466 To 31469 : Return TransverseMercator(DHDN, (EPSG - 31464) * 3, "1", (EPSG - 31464) * 1000000 + 500000)
                Case 2397 To 2399 : Return TransverseMercator(Pulkovo, (EPSG - 2394) * 3, "1", (EPSG - 2394) * 1000000 + 500000)
                Case 25831 To 25833 : Return TransverseMercator(ETRS89, (EPSG - 25800) * 6 - 183, "0.9996", 500000)
                Case 3034
                    Return "PROJCS[""ETRS89 / LCC Europe""," & ETRS89 & ",PROJECTION[""Lambert_Conformal_Conic_2SP""],PARAMETER[""latitude_of_origin"",52],PARAMETER[""central_meridian"",10],PARAMETER[""standard_parallel_1"",35],PARAMETER[""standard_parallel_2"",65],PARAMETER[""false_easting"",4000000],PARAMETER[""false_northing"",2800000],UNIT[""metre"",1]]"
                Case 3035
                    Return "PROJCS[""ETRS89 / LAEA Europe""," & ETRS89 & ",PROJECTION[""Lambert_Azimuthal_Equal_Area""],PARAMETER[""latitude_of_origin"",52],PARAMETER[""central_meridian"",10],PARAMETER[""false_easting"",4321000],PARAMETER[""false_northing"",3210000],UNIT[""metre"",1]]"
                Case 3068
                    Return "PROJCS[""DHDN / Soldner Berlin""," & DHDN & ",PROJECTION[""Cassini_Soldner""],PARAMETER[""latitude_of_origin"",52.4186482777778],PARAMETER[""central_meridian"",13.6272036666667],PARAMETER[""false_easting"",40000],PARAMETER[""false_northing"",10000],UNIT[""metre"",1]]"
            End Select
            Return ""
        End Function

        Private Shared Function TransverseMercator(ByVal Geogcs As String, ByVal Meridian As Integer, ByVal Scale As String, ByVal FalseEasting As Integer) As String
            Return "PROJCS[""Transverse Mercator""," & Geogcs & ",PROJECTION[""Transverse_Mercator""],PARAMETER[""latitude_of_origin"",0],PARAMETER[""central_meridian""," & Meridian & "],PARAMETER[""scale_factor""," & Scale & "],PARAMETER[""false_easting""," & FalseEasting & "],PARAMETER[""false_northing"",0],UNIT[""metre"",1]]"
        End Function

    End Class

End Namespace
