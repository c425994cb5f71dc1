' Stand-in for the maker's coordinate helper (NetObjects.Fundpunkt), which is not available: turns
' projected or geographic coordinates into WGS84.
Namespace Global.AK.MultiBaseCS.BaseClasses

    Public Class clsFundpunkt

        Public ReadOnly Property HasCoordinates As Boolean
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double

        Public Sub SetNewFundpunkt(ByVal X As Double, ByVal Y As Double, ByVal EPSG As Integer)
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
