''' <summary>Z6: the sun and the places.</summary>
Public Class AstroTests
    Public Sub New()
        Unlock()
    End Sub

    Private Shared Sub Near(ByVal Expected As Date, ByVal UT As Double, ByVal Seconds As Double)
        Assert.InRange((JdToDate(UT, 0) - Expected).TotalSeconds, -Seconds, Seconds)
    End Sub

    <Fact>
    Public Sub SunriseTransitAndSunsetInJerusalem()
        ' 20 March 2024 at sea level: sunrise 03:42:32, midday 09:46:39, sunset 15:50:47 UT.
        Dim rise, transit, setting As Double
        RisingTransitSetting(DateToJD(#3/20/2024 12:00:00 PM#, 2), Jerusalem, setting, rise, transit, "Sun", -0.833)
        Near(#3/20/2024 3:42:32 AM#, rise, 60)
        Near(#3/20/2024 9:46:39 AM#, transit, 60)
        Near(#3/20/2024 3:50:47 PM#, setting, 60)
    End Sub

    <Fact>
    Public Sub TheMidnightSunNeverSets()
        ' At 80° north on 21 June the sun stays up: rising and setting are the no-event marker
        ' 1E+89 (JdToZman shows "-"), and the transit is still found.
        Dim north As CSS.PlaceProperties = PlaceDataByNumber(17)
        north.nLatitude = 80
        Dim rise, transit, setting As Double
        RisingTransitSetting(DateToJD(#6/21/2024 12:00:00 PM#, 0), north, setting, rise, transit, "Sun", -0.833)
        Assert.Equal({1.0E+89, 1.0E+89}, {rise, setting})
        Near(#6/21/2024 12:02:13 PM#, transit, 60)
    End Sub

    <Fact>
    Public Sub VisibleSunsetAddsTheSecondsOfTheSunsetAzimuth()
        ' 60 seconds for every half degree of the western sky, none for the east.
        Dim place As CSS.PlaceProperties = Jerusalem
        place.Seconds_addition_to_Sunset = String.Join(" ", Enumerable.Range(360, 360).Select(Function(a) (a / 2).ToString & "=60"))
        Dim JD As Double = DateToJD(#3/20/2024 12:00:00 PM#, 2)
        Dim rise, transit, setting As Double
        RisingTransitSetting(JD, place, setting, rise, transit, "Sun", -0.783)
        Assert.Equal(60, (ModCalculateZmanim.Real_Sunrise_or_sunset(place, JD, Av_Sunset) - setting) * 86400, 3)
    End Sub

    <Fact>
    Public Sub SunPositionAtMiddayAndMidnight()
        ' At the transit above the sun stands at 58.33° (declination +0.11°) due south; at
        ' midnight it is 58° below the horizon, where no refraction or parallax is added.
        Dim s As CSS.StarData
        Dim noon As Double = DateToJD(#3/20/2024 9:46:39 AM#, 0)
        SunData(noon + DeltaT(noon) / 86400, Jerusalem, s)
        Assert.InRange(s.Declination, 0.08, 0.14)
        Assert.InRange(s.Altitude, 58.3, 58.37)
        Assert.InRange(s.Azimuth, 179.5, 180.5)
        s = New CSS.StarData
        SunData(DateToJD(#3/19/2024 10:00:00 PM#, 0), Jerusalem, s)
        Assert.InRange(s.Altitude, -58.25, -58.05)
        Assert.Equal(0.0, s.Refraction)
        Assert.Equal(s.GeoAltitude, s.Altitude)
    End Sub

    <Fact>
    Public Sub PlacesByNumberAndFromText()
        ' Longitudes are counted positive west: Jerusalem 35.225° E, New York about 74° W.
        Assert.Equal({31.785F, -35.225F, 2.0F}, {Jerusalem.nLatitude, Jerusalem.nLongitude, Jerusalem.nTimeZone})
        Assert.Equal("Israel", Jerusalem.sRegion)
        Dim ny As CSS.PlaceProperties = PlaceDataByNumber(20)
        Assert.Equal({73.949F, -5.0F}, {ny.nLongitude, ny.nTimeZone})
        Assert.Equal("US", ny.sRegion)
        Assert.Equal("New Place", PlaceDataByNumber(26).EngName)
        Dim p As CSS.PlaceProperties = Str_To_PlaceData(Join({"Safed", "צפת", "30", "900", "32.963", "-35.492", "2", "0", "0", "Israel"}, vbTab))
        Assert.Equal({"Safed", "צפת", "Israel"}, {p.EngName, p.HebName, p.sRegion})
        Assert.Equal({32.963F, -35.492F, 2.0F}, {p.nLatitude, p.nLongitude, p.nTimeZone})
        Assert.Equal(900, p.iHeight)
        Assert.Equal("Jerusalem", Str_To_PlaceData("").EngName)
    End Sub
End Class
