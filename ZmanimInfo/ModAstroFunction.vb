''' <summary>
''' Supplies the astronomical arithmetic behind the zmanim calculations: a fixed-interval seasonal
''' reckoning, built-in places and a tab-separated place parser, ΔT estimation, and the Sun's
''' position and its rising, transit and setting times. Angles are handled in degrees and times as
''' Julian day numbers. Longitudes are stored positive west, so hour angles are formed as sidereal
''' time minus right ascension minus longitude. SunLong and Obliquity feed SunRightAscension and
''' SunDeclination. RisingTransitSetting samples those on three consecutive days and interpolates,
''' while SunData combines them with Sidereal, parallax and refraction. DeltaT, Sidereal and SunLong
''' keep Static state across calls, and 1E+89 serves as a "no event" marker that DeltaT and SunData
''' treat as out of range.
''' </summary>
Public Module ModAstroFunction
    ''' <summary>
    ''' rad is the number of degrees in one radian (180 divided by pi).
    ''' </summary>
    Private Const PI = 3.14159265358979, PI2 = 6.28318530717958, rad = 57.29577951308238
    Private Const MonthdaysNum As Double = 29.53059413580247
    Private P As String = "٠١٢٣٤٥٦٧٨٩"


    'Tkufat Shemuel as described by the Talmud
    Friend Function TkufatShemuel(Hy As Short, Num As Short) As Double

        Dim D, T1, T2, T3, T(0 To 3), T4 As Double

        D = 365.25  '365 days 6 hours
        ' A quarter of the 365.25-day year, 91.3125 days, is the step between successive seasons.
        T1 = D / 4.0 '91d 07h 30m (91.3125)
        T2 = 348167.166666667
        ' T3 steps back two quarters from the fixed base T2 (348167.166666667 - 182.625 =
        ' 347984.541666667), so Num = 2 in year 1 lands exactly on T2.
        T3 = T2 - T1 * 2.0
        ' Each year after the first adds a whole 365.25 days; Hy = 3 adds 730.5.
        T4 = T3 + (Hy - 1) * D
        ' Num counts quarter steps from T4, so for one Hy the results for Num 0 to 3 are 91.3125
        ' days apart, and Num = 4 equals Num = 0 of the next year.
        TkufatShemuel = T4 + Num * T1
    End Function



    'Long and lat. from http://en.wikipedia.org/wiki/List_of_cities_by_latitude


    Public Function Str_To_PlaceData(str As String) As CSS.PlaceProperties
        ' An empty string yields the built-in Jerusalem record rather than an error.
        If str = "" Then Return PlaceDataByNumber(0)
        ' The record is ten tab-separated fields in fixed order: English name, Hebrew name,
        ' candle-light value, height, latitude, longitude, time zone, sunrise and sunset second
        ' additions, and region. A shorter line throws when a missing index is read, and CInt and
        ' CSng parse using the current culture's number format.
        Dim ar() As String = Split(str, vbTab)
        Dim T As New CSS.PlaceProperties
        With T
            .EngName = ar(0)
            .HebName = ar(1)
            .iCandleLight = CInt(ar(2))
            .iHeight = CInt(ar(3))
            .nLatitude = CSng(ar(4))
            .nLongitude = CSng(ar(5))
            .nTimeZone = CSng(ar(6))
            .Seconds_addition_to_Sunrise = ar(7)
            .Seconds_addition_to_Sunset = ar(8)
            .sRegion = ar(9)

        End With
        Return T
    End Function


    ''' <summary>
    ''' Returns one of the built-in places by index; 0 to 25 and 27 are defined. Longitudes are
    ''' positive west and negative east (Jerusalem -35.225, New York 73.949), the convention
    ''' RisingTransitSetting and SunData rely on when forming hour angles.
    ''' </summary>
    Public Function PlaceDataByNumber(N As Short) As CSS.PlaceProperties
        Dim x As New CSS.PlaceProperties
        Select Case N
            Case 0
                x.HebName = "ירושלים" : x.EngName = "Jerusalem" : x.iCandleLight = 40 : x.nLongitude = -35.225 : x.nLatitude = 31.785
                x.nTimeZone = 2 : x.iHeight = 800 : x.sRegion = "Israel"
            Case 1
                x.HebName = "פתח תקוה" : x.EngName = "Petah Tiqwa" : x.iCandleLight = 40
                x.nLongitude = -34.888 : x.nLatitude = 32.09 : x.nTimeZone = 2
                x.sRegion = "Israel"
                x.iHeight = 0

            Case 2
                x.HebName = "אופקים" : x.EngName = "Ofakim" : x.iCandleLight = 30
                x.nLongitude = -34.617 : x.nLatitude = 31.318 : x.nTimeZone = 2
                x.iHeight = 0 : x.sRegion = "Israel"
            Case 3
                x.HebName = "אשדוד" : x.EngName = "Ashdod" : x.iCandleLight = 22
                x.nLongitude = -34.646 : x.nLatitude = 31.799
                x.nTimeZone = 2 : x.iHeight = 0 : x.sRegion = "Israel"
            Case 4
                x.HebName = "ביתר עילית" : x.EngName = "Beytar" : x.iCandleLight = 40
                x.nLongitude = -35.33 : x.nLatitude = 31.64 : x.nTimeZone = 2
                x.iHeight = 800 : x.sRegion = "Israel"
            Case 5
                x.HebName = "בני ברק" : x.EngName = "Bne Brak" : x.iCandleLight = 22
                x.nLongitude = -34.827 : x.nLatitude = 32.086 : x.nTimeZone = 2
                x.iHeight = 0 : x.sRegion = "Israel"
            Case 6
                x.HebName = "חיפה" : x.EngName = "Haifa"
                x.iCandleLight = 30 : x.nLongitude = -34.999 : x.nLatitude = 32.813
                x.nTimeZone = 2
                x.iHeight = 0 : x.sRegion = "Israel"

            Case 7
                x.HebName = "טבריה" : x.EngName = "Tiberias" : x.iCandleLight = 20
                x.nLongitude = -35.533 : x.nLatitude = 32.792 : x.nTimeZone = 2
                x.iHeight = 0 : x.sRegion = "Israel"
            Case 8
                x.HebName = "צפת" : x.EngName = "Safed"
                x.iCandleLight = 30 : x.nLongitude = -35.492 : x.nLatitude = 32.963
                x.nTimeZone = 2
                x.iHeight = 0 : x.sRegion = "Israel"
            Case 9
                x.HebName = "קרית ספר" : x.EngName = "Qiryat Sefer"
                x.iCandleLight = 30
                x.nLongitude = -35.047 : x.nLatitude = 31.93 : x.nTimeZone = 2
                x.iHeight = 0 : x.sRegion = "Israel"
            Case 10
                x.HebName = "אומן" : x.EngName = "Uman'" : x.iCandleLight = 20
                x.nLongitude = -30.234 : x.nLatitude = 48.747 : x.nTimeZone = 2
                x.iHeight = 0 : x.sRegion = "Europe"
            Case 11
                x.HebName = "אמסטרדם" : x.EngName = "Amsterdam" : x.iCandleLight = 20

                x.nLongitude = -4.893 : x.nLatitude = 52.472 : x.nTimeZone = 1
                x.iHeight = 0 : x.sRegion = "Europe"
            Case 12
                x.HebName = "אנטוורפן" : x.EngName = "Antwerp" : x.iCandleLight = 20
                x.nLongitude = -4.417 : x.nLatitude = 51.2 : x.nTimeZone = 1
                x.iHeight = 0 : x.sRegion = "Europe"
            Case 13
                x.HebName = "בואנוס איירס" : x.EngName = "Buenos Aires"
                x.iCandleLight = 20
                x.nLongitude = 58.433 : x.nLatitude = -34.583 : x.nTimeZone = -3
                x.sRegion = ""
                x.iHeight = 0
            Case 14
                x.HebName = "הונג קונג" : x.EngName = "Hong Kong"
                x.iCandleLight = 20
                x.nLongitude = -114.249 : x.nLatitude = 22.25 : x.nTimeZone = 8
                x.iHeight = 0
                x.sRegion = ""
            Case 15
                x.HebName = "טורונטו" : x.EngName = "Toronto" : x.iCandleLight = 20
                x.nLongitude = 79.438 : x.nLatitude = 43.683 : x.nTimeZone = -5
                x.iHeight = 0 : x.sRegion = "Canada"
            Case 16
                x.HebName = "יוהנסבורג" : x.EngName = "Johannesburg"
                x.iCandleLight = 20
                x.nLongitude = -28.188 : x.nLatitude = -26.3 : x.nTimeZone = 2
                x.iHeight = 1655
                x.sRegion = ""
            Case 17
                x.HebName = "לונדון" : x.EngName = "London" : x.iCandleLight = 20
                x.nLongitude = 0.1 : x.nLatitude = 51.52 : x.nTimeZone = 0
                x.iHeight = 0 : x.sRegion = "Europe"
            Case 18
                x.HebName = "מונטריאול" : x.EngName = "Montreal" : x.iCandleLight = 20
                x.nLongitude = 73.623 : x.nLatitude = 45.467 : x.nTimeZone = -5
                x.iHeight = 0 : x.sRegion = "US"
            Case 19
                x.HebName = "מקסיקו סיטי" : x.EngName = "Mexico City"
                x.iCandleLight = 20
                x.nLongitude = 98.95 : x.nLatitude = 19.45 : x.nTimeZone = -6
                x.iHeight = 0
                x.sRegion = ""
            Case 20
                x.HebName = "ניו יורק" : x.EngName = "New York" : x.iCandleLight = 20
                x.nLongitude = 73.949 : x.nLatitude = 40.833 : x.nTimeZone = -5
                x.iHeight = 0 : x.sRegion = "US"
            Case 21
                x.HebName = "סאן פאולו" : x.EngName = "San Paulo"
                x.iCandleLight = 20
                x.nLongitude = 46.667 : x.nLatitude = -23.6 : x.nTimeZone = -3
                x.iHeight = 790
                x.sRegion = ""
            Case 22
                x.HebName = "פריס" : x.EngName = "Paris" : x.iCandleLight = 20
                x.nLongitude = -2.333 : x.nLatitude = 48.833 : x.nTimeZone = 1
                x.iHeight = 0 : x.sRegion = "Europe"
            Case 23
                x.HebName = "ציריך" : x.EngName = "Zurich" : x.iCandleLight = 20
                x.nLongitude = -8.563 : x.nLatitude = 47.367 : x.nTimeZone = 1
                x.iHeight = 0 : x.sRegion = "Europe"
            Case 24
                x.HebName = "שיקאגו" : x.EngName = "Chicago" : x.iCandleLight = 20
                x.nLongitude = 87.634 : x.nLatitude = 41.899 : x.nTimeZone = -6
                x.iHeight = 0 : x.sRegion = "US"
            Case 25
                x.HebName = "באר שבע" : x.EngName = "Beer Sheva"
                x.iCandleLight = 20
                x.nLongitude = -34.794 : x.nLatitude = 31.249 : x.nTimeZone = 2
                x.iHeight = 0 : x.sRegion = "Israel"
            Case 27
                x.HebName = "תל אביב" : x.EngName = "Tel Aviv"
                x.iCandleLight = 22
                x.nLongitude = -34.775 : x.nLatitude = 32.063
                x.nTimeZone = 2
                x.iHeight = 0
                x.sRegion = "Israel"
            ' Reached for 26, for negatives and for anything above 27; it gives a placeholder at
            ' latitude, longitude and time zone 0.
            Case Else
                x.HebName = "מקום חדש" : x.EngName = "New Place"
                x.iCandleLight = 20
                x.nLongitude = 0 : x.nLatitude = 0 : x.nTimeZone = 0
                x.iHeight = 0
                x.sRegion = "Israel"
        End Select
        Return x
    End Function

    ''' <summary>
    ''' Lowers the base horizon angle by 0.0353 times the square root of the height; Jerusalem's 800
    ''' gives 0.0353 × 28.28 ≈ 0.998, so a base of -0.833 becomes about -1.832. Taking the absolute
    ''' value makes a negative height lower it by the same amount as a positive one, and with
    ''' ConsiderHeight false the base angle is returned unchanged.
    ''' </summary>
    Public Function SunAngleOnSettingOrRising(TP As CSS.PlaceProperties, ConsiderHeight As Boolean, BaseAngle As Single) As Single

        If ConsiderHeight Then

            Dim HeightCorrection As Single = 0.0353 * System.Math.Sqrt(System.Math.Abs(TP.iHeight))
            Return BaseAngle - HeightCorrection
        Else
            Return BaseAngle
        End If


    End Function

    ''' <summary>
    ''' Estimates ΔT in seconds from the calendar year of JD. It uses quadratic fits in centuries
    ''' from 2000 outside the table, fixed values for 2008 to 2017, and even-year table entries from
    ''' 1620, with odd years taken as the mean of their neighbours.
    ''' </summary>
    Public Function DeltaT(JD As Double) As Single
        Static DV(2010) As Single
        ' The Static table starts all zero, so a zero at 1620 means it has not been filled yet;
        ' L10 fills it once and jumps back to L20.
        If DV(1620) = Nothing Then GoTo L10
L20:
        ' Values this large are the 1E+89 "no event" marker, not a date, so ΔT is 0 for them.
        If Math.Abs(JD) > 1.0E+20 Then
            DeltaT = 0
        Else
            Static Ye As Short, Mo As Short, Da As Short, Se As Single
            ' Only the year is used; time zone and summer offset are passed as 0.
            NJDTLD(JD, 0, 0, Ye, Mo, Da, Se)
            Static T As Single
            T = (Ye - 2000) / 100
            ' Select Case takes the first matching branch, so 2008 to 2017 are answered by the
            ' fixed cases below rather than by a formula, and years from 2018 on use the second
            ' formula.
            Select Case Ye
                Case Is < 948
                    DeltaT = 2177 + 497 * T + 44.1 * T ^ 2
                ' For 2020, T = 0.2 gives 102 + 20.4 + 1.012 = 123.412, and the term below adds
                ' 0.37 × (2020 - 2100) = -29.6, giving about 93.8 s.
                Case 948 To 1619, Is > 2017
                    DeltaT = 102 + 102 * T + 25.3 * T ^ 2
                    ' Only years after 2017 reach this line, so the correction applies to all of
                    ' them and is zero at 2100.
                    If Ye > 2010 Then DeltaT += 0.37 * (Ye - 2100)
                Case 2008
                    Return 65.62

                Case 2009 To 2011
                    Return 67
                Case 2012 To 2013
                    Return 68

                Case 2014 To 2015
                    Return 69
                Case 2016 To 2017
                    Return 70
                Case 1620 To 2007
                    ' Only even years are stored; 1901 gives (DV(1902) + DV(1900)) / 2 = (-0.1 -
                    ' 2.8) / 2 = -1.45 s.
                    If (Ye Mod 2) = 0 Then
                        DeltaT = DV(Ye)
                    Else
                        DeltaT = (DV(Ye + 1) + DV(Ye - 1)) / 2
                    End If
            End Select
        End If
        Exit Function
L10:
        DV(1620) = 121 : DV(1622) = 112 : DV(1624) = 103 : DV(1626) = 95 : DV(1628) = 88 : DV(1630) = 82 : DV(1632) = 77 : DV(1634) = 72
        DV(1636) = 68 : DV(1638) = 63 : DV(1640) = 60 : DV(1642) = 56 : DV(1644) = 53 : DV(1646) = 51 : DV(1648) = 48 : DV(1650) = 46
        DV(1652) = 44 : DV(1654) = 42 : DV(1656) = 40 : DV(1658) = 38 : DV(1660) = 35 : DV(1662) = 33 : DV(1664) = 31 : DV(1666) = 29
        DV(1668) = 26 : DV(1670) = 24 : DV(1672) = 22 : DV(1674) = 20 : DV(1676) = 18 : DV(1678) = 16 : DV(1680) = 14 : DV(1682) = 12
        DV(1684) = 11 : DV(1686) = 10 : DV(1688) = 9 : DV(1690) = 8 : DV(1692) = 7 : DV(1694) = 7 : DV(1696) = 7
        DV(1698) = 7 : DV(1700) = 7 : DV(1702) = 7 : DV(1704) = 8 : DV(1706) = 8 : DV(1708) = 9 : DV(1710) = 9 : DV(1712) = 9
        DV(1714) = 9 : DV(1716) = 9 : DV(1718) = 10 : DV(1720) = 10 : DV(1722) = 10 : DV(1724) = 10 : DV(1726) = 10 : DV(1728) = 10 : DV(1730) = 10
        DV(1732) = 10 : DV(1734) = 11 : DV(1736) = 11 : DV(1738) = 11 : DV(1740) = 11 : DV(1742) = 11 : DV(1744) = 12 : DV(1746) = 12
        DV(1748) = 12 : DV(1750) = 12 : DV(1752) = 13 : DV(1754) = 13 : DV(1756) = 13 : DV(1758) = 14 : DV(1760) = 14 : DV(1762) = 14 : DV(1764) = 14
        DV(1766) = 15 : DV(1768) = 15 : DV(1770) = 15 : DV(1772) = 15 : DV(1774) = 15 : DV(1776) = 16 : DV(1778) = 16 : DV(1780) = 16 : DV(1782) = 16 : DV(1784) = 16 : DV(1786) = 16 : DV(1788) = 16 : DV(1790) = 16
        DV(1792) = 15 : DV(1794) = 15 : DV(1796) = 14 : DV(1798) = 13 : DV(1800) = 13.1 : DV(1802) = 12.5 : DV(1804) = 12.2
        DV(1806) = 12 : DV(1808) = 12 : DV(1810) = 12 : DV(1812) = 12 : DV(1814) = 12 : DV(1816) = 12 : DV(1818) = 11.9 : DV(1820) = 11.6 : DV(1822) = 11 : DV(1824) = 10.2 : DV(1826) = 9.2 : DV(1828) = 8.2
        DV(1830) = 7.1 : DV(1832) = 6.2 : DV(1834) = 5.6 : DV(1836) = 5.4 : DV(1838) = 5.3 : DV(1840) = 5.4 : DV(1842) = 5.6 : DV(1844) = 5.9
        DV(1846) = 6.2 : DV(1848) = 6.5 : DV(1850) = 6.8 : DV(1852) = 7.1 : DV(1854) = 7.3 : DV(1856) = 7.5 : DV(1858) = 7.6
        DV(1860) = 7.7 : DV(1862) = 7.3 : DV(1864) = 6.2 : DV(1866) = 5.2 : DV(1868) = 2.7 : DV(1870) = 1.4 : DV(1872) = -1.2 : DV(1874) = -2.8
        DV(1876) = -3.8 : DV(1878) = -4.8 : DV(1880) = -5.5 : DV(1882) = -5.3 : DV(1884) = -5.6 : DV(1886) = -5.7 : DV(1888) = -5.9
        DV(1890) = -6 : DV(1892) = -6.3 : DV(1894) = -6.5 : DV(1896) = -6.2 : DV(1898) = -4.7 : DV(1900) = -2.8
        DV(1902) = -0.1 : DV(1904) = 2.6 : DV(1906) = 5.3 : DV(1908) = 7.7 : DV(1910) = 10.4 : DV(1912) = 13.3 : DV(1914) = 16 : DV(1916) = 18.2
        DV(1918) = 20.2 : DV(1920) = 21.1 : DV(1922) = 22.4 : DV(1924) = 23.5 : DV(1926) = 23.8 : DV(1928) = 24.3 : DV(1930) = 24
        DV(1932) = 23.9 : DV(1934) = 23.9 : DV(1936) = 23.7 : DV(1938) = 24 : DV(1940) = 24.3 : DV(1942) = 25.3 : DV(1944) = 26.2
        DV(1946) = 27.3 : DV(1948) = 28.2 : DV(1950) = 29.1 : DV(1952) = 30 : DV(1954) = 30.7 : DV(1956) = 31.4 : DV(1958) = 32.2 : DV(1960) = 33.1 : DV(1962) = 34 : DV(1964) = 35
        DV(1966) = 36.5 : DV(1968) = 38.3 : DV(1970) = 40.2 : DV(1972) = 42.2 : DV(1974) = 44.5 : DV(1976) = 46.5 : DV(1978) = 48.5
        DV(1980) = 50.5 : DV(1982) = 52.2 : DV(1984) = 53.8 : DV(1986) = 54.9 : DV(1988) = 55.8 : DV(1990) = 56.9 : DV(1992) = 58.3
        DV(1994) = 60 : DV(1996) = 61.6 : DV(1998) = 63 : DV(2000) = 65 : DV(2002) = 64.3 : DV(2004) = 65.8 : DV(2006) = 67
        DV(2008) = 68 : DV(2010) = 65.8 : GoTo L20
    End Function

    ''' <summary>
    ''' Gives the azimuth in degrees for an hour angle and declination at a latitude. The hour angle
    ''' is first folded into a signed range so its sign tells before transit from after.
    ''' </summary>
    Public Function Azimuth(HourAngle As Double, Declination As Double, PlaceLatitude As Single) As Double
        HourAngle = Fnw360(HourAngle)
        If HourAngle > 180 Then HourAngle -= 360
        ' The arctangent alone fixes the angle only to within 180 degrees; the 1E-50 keeps the
        ' sine term from being exactly zero at latitude 0.
        Dim Az As Single = ArcTangent(Sine(HourAngle) / (Cosine(HourAngle) * Sine(PlaceLatitude + 1.0E-50) - Tangent(Declination) * Cosine(PlaceLatitude)))
        ' Shifting by 180 and then applying the two tests below puts a negative hour angle at or
        ' below 180 and a positive one at or above 180.
        Az += 180
        If HourAngle < 0 And Az > 180 Then Az -= 180
        If HourAngle > 0 And Az < 180 Then Az += 180
        Return Az
    End Function

    ''' <summary>
    ''' Uses sin(alt) = sin(lat) sin(dec) + cos(lat) cos(dec) cos(hour angle); at latitude 31.785
    ''' with declination 0 and hour angle 0 it gives 90 - 31.785 = 58.215 degrees.
    ''' </summary>
    Public Function Altitude(HourAngle As Double, Declination As Double, PlaceLatitude As Single) As Double
        Return ArcSine(Sine(PlaceLatitude) * Sine(Declination) + Cosine(PlaceLatitude) * Cosine(Declination) * Cosine(HourAngle))
    End Function

    ''' <summary>
    ''' Finds the transit, rising and setting of the Sun or Moon for the local day containing UT, as
    ''' UT Julian days written to the ByRef arguments. It converts UT to ET and takes the local
    ''' midnight of that day as the base. It then samples right ascension and declination on the day
    ''' before, the day itself and the day after, and refines the day fractions in two correction
    ''' passes.
    ''' </summary>
    Public Sub RisingTransitSetting(UT As Double, TP As CSS.PlaceProperties, ByRef UTsetting As Double, ByRef UTrising As Double, ByRef UTtransit As Double, Mode As String, RiseSetAltitude As Single)
        ' When this flag is false the sub returns at once, and all three ByRef outputs keep
        ' whatever the caller put in them.
        If Not modFriendVariables.Password_Is_True Then Return
        Dim Dec, Dec1, Dec2, Dec3, Correction, ET, JD0, Alt, H0, LocalHour As Double
        Dim Sec As Single
        Dim StandardAlt As Double
        Dim I, Iter, Da, Mo, Ye As Short
        Dim M(2) As Double
        ' ΔT is in seconds, so dividing by 86400 turns it into a fraction of a day.
        ET = UT + DeltaT(UT) / 86400
        Dim DayFraction As Double
        Dim MaxI As Short
        Dim RA, RA1, RA2, RA3, Theta, Theta0, JD0UT As Double
        ' The Moon's rise/set altitude depends on its parallax, and "Stars" uses the fixed
        ' -0.5667. Any other Mode leaves StandardAlt at 0.
        Select Case Mode
            Case "Sun"
                StandardAlt = RiseSetAltitude
            Case "Moon"
                StandardAlt = 0.7275 * modKiddush.Parallax(ET, TP) - 0.5667
            Case "Stars"
                StandardAlt = -0.5667
        End Select
        ' Converting to a local date and back with zero seconds gives the Julian day of local
        ' midnight; JD0 is taken from ET and JD0UT from UT.
        NJDTLD(ET, TP.nTimeZone, 0, Ye, Mo, Da, Sec)
        LDTNJD(JD0, TP.nTimeZone, 0, Ye, Mo, Da, 0)
        NJDTLD(UT, TP.nTimeZone, 0, Ye, Mo, Da, Sec)
        LDTNJD(JD0UT, TP.nTimeZone, 0, Ye, Mo, Da, 0)
        ' Sidereal time at that midnight anchors all the day fractions below.
        Theta0 = Sidereal(JD0UT)
        Select Case Mode
            Case "Sun"
                RA1 = SunRightAscension(JD0 - 1)
                RA2 = SunRightAscension(JD0)
                RA3 = SunRightAscension(JD0 + 1)
                Dec1 = SunDeclination(JD0 - 1)
                Dec2 = SunDeclination(JD0)
                Dec3 = SunDeclination(JD0 + 1)
            Case "Moon"
                RA1 = modKiddush.MoonRightAscension(JD0 - 1)
                RA2 = modKiddush.MoonRightAscension(JD0)
                RA3 = modKiddush.MoonRightAscension(JD0 + 1)
                Dec1 = modKiddush.MoonDeclination(JD0 - 1)
                Dec2 = modKiddush.MoonDeclination(JD0)
                Dec3 = modKiddush.MoonDeclination(JD0 + 1)
        End Select
        ' H0 is the half-arc in degrees between transit and the StandardAlt crossing; the height
        ' argument 0 means no height correction is added here.
        H0 = HoursAngle(Dec2, TP.nLatitude, StandardAlt, 0)
        ' HoursAngle returns 1E+89 when the body never reaches StandardAlt that day. Setting and
        ' rising then keep that marker, and MaxI = 0 limits the refinement loop to the transit.
        If H0 = 1.0E+89 Then
            UTsetting = H0
            UTrising = H0
            MaxI = 0
        Else
            MaxI = 2
        End If
        ' With longitudes positive west, right ascension plus longitude minus sidereal time, over
        ' 360, gives how far into the day the body crosses the meridian.
        M(0) = Fnw360(RA2 + TP.nLongitude - Theta0) / 360
        ' Rising comes H0 degrees of rotation before transit and setting H0 after; for H0 = 90
        ' they lie a quarter day either side.
        M(1) = M(0) - H0 / 360
        M(2) = M(0) + H0 / 360
        M(0) = X0to1(M(0))
        M(1) = X0to1(M(1))
        M(2) = X0to1(M(2))
        For Iter = 0 To 1
            For I = 0 To MaxI
                ' 360.9856473 degrees is the sidereal rotation per solar day, so this is sidereal
                ' time at fraction M(I) of the day.
                Theta = Fnw360(Theta0 + 360.9856473 * M(I))
                DayFraction = M(I) + DeltaT(UT) / 86400
                ' Yinterpolation works from the three daily samples at the day fraction shifted by
                ' ΔT, giving RA and declination at that moment.
                RA = Yinterpolation(DayFraction, RA1, RA2, RA3)
                Dec = Yinterpolation(DayFraction, Dec1, Dec2, Dec3)
                LocalHour = Theta - TP.nLongitude - RA
                Alt = Altitude(LocalHour, Dec, TP.nLatitude)
                ' The transit is corrected by its remaining hour angle. Rising and setting are
                ' corrected by the altitude error divided by the rate at which altitude changes
                ' with hour angle.
                If I = 0 Then
                    Correction = -LocalHour / 360
                Else
                    Correction = (Alt - StandardAlt) / (360 * Cosine(Dec) * Cosine(TP.nLatitude) * Sine(LocalHour))
                End If
                M(I) = M(I) + Correction
                M(I) = X0to1(M(I))
            Next
        Next
        ' M(0) is always returned; rising and setting are skipped when the 1E+89 marker was set
        ' above.
        UTtransit = JD0UT + M(0)
        If MaxI = 0 Then Return
        UTrising = JD0UT + M(1)
        UTsetting = JD0UT + M(2)
    End Sub

    ''' <summary>
    ''' Returns the hour angle in degrees at which a body of this declination reaches
    ''' HorizonDistance, from cos H = (sin h - sin lat sin dec) / (cos lat cos dec). Height adds
    ''' ±0.0353 × √|height| to the horizon angle, so 800 gives about 0.998. When the cosine falls
    ''' outside -1 to 1 the body never reaches that altitude, and 1E+89 is returned.
    ''' </summary>
    Public Function HoursAngle(Declination As Double, PlaceLatitude As Object, HorizonDistance As Double, Height As Short) As Double
        Dim HeightCorrection As Single
        If Height >= 0 Then
            HeightCorrection = 0.0353 * Math.Sqrt(Height)
        Else
            HeightCorrection = -0.0353 * Math.Sqrt(-Height)
        End If
        Dim Result As Double
        Dim CosH As Single = (Sine(HorizonDistance + HeightCorrection) - Sine(CDbl(PlaceLatitude)) * Sine(Declination)) / (Cosine(Declination) * Cosine(CDbl(PlaceLatitude)))
        If CosH <= 1 And CosH >= -1 Then
            Result = ArcCosine(CosH)
        Else
            Result = 1.0E+89
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Converts Min minutes of time into an angle at 4 minutes per degree, so 72 minutes is 18
    ''' degrees. StartAngle is asin(sin(-d)/cos(lat)), which the last line maps back to d when Min =
    ''' 0, so the minutes shift the result away from d.
    ''' </summary>
    Public Function MinuteToDeg(Min As Single, d As Single, Latitude As Single) As Single
        Dim Angle As Single
        Dim StartAngle As Single = ArcSine(Sine(-d) / Sine(90 - Latitude))
        Angle = Min / 4 + StartAngle
        Return -ArcSine(Sine(Angle) * Sine(90 - Latitude))
    End Function

    ''' <summary>
    ''' Computes mean sidereal time at Greenwich in degrees for a Julian day in UT, as a polynomial
    ''' in days and centuries from 2451545.0, wrapped by Fnw360.
    ''' </summary>
    Public Function Sidereal(UT As Double) As Double
        Static LastUT As Double, LastValue As Double, T As Double
        Dim Result As Double
        ' Repeated calls with the same UT return the stored value; the Static cache is shared by
        ' all callers.
        If LastUT = UT Then
            Result = LastValue
        Else
            T = (UT - 2451545.0) / 36525
            Result = 280.46061837 + 360.98564736629 * (UT - 2451545.0) + 0.000387933 * T ^ 2 - T ^ 3 / 38710000.0
            Result = Fnw360(Result)
            LastUT = UT
            LastValue = Result
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Returns the mean obliquity of the ecliptic in degrees; the coefficients are arcsecond terms
    ''' divided by 3600, e.g. 46.815 / 3600 = 0.0130041666.
    ''' </summary>
    Public Function Obliquity(ET As Double) As Double
        Dim T As Double = (ET - 2451545.0) / 36525
        Return 23.439291111111111 - 0.013004166666666666 * T - 0.0000001638888888888889 * T ^ 2 + 0.0000005036111111111111 * T ^ 3
    End Function

    ''' <summary>
    ''' Computes the Sun's apparent ecliptic longitude in degrees: the mean longitude plus the
    ''' equation of centre from the mean anomaly, followed by a small correction in Omega.
    ''' </summary>
    Public Function SunLong(ET As Double) As Double
        Static LastValue As Double, LastET As Double
        Dim TrueLong, Center As Double
        Dim Apparent, L0, M, Omega, Result As Double
        ' This uses the same one-value Static cache as Sidereal, keyed on ET.
        If LastET = ET Then
            Result = LastValue
        Else
            Dim T As Double
            T = (ET - 2451545.0) / 36525
            L0 = 280.46645 + 36000.76983 * T + 0.0003032 * T * T
            M = 357.5291 + 35999.0503 * T - 0.0001559 * T ^ 2 - 0.00000048 * T ^ 3
            M = Fnw360(M)
            Center = (1.9146 - 0.004817 * T - 0.000014 * T ^ 2) * Sine(M) + (0.019993 - 0.000101 * T) * Sine(2 * M) + 0.00029 * Sine(3 * M)
            TrueLong = L0 + Center
            Omega = 125.04 - 1934.136 * T
            Apparent = TrueLong - 0.00569 - 0.00478 * Sine(Omega)
            Result = Fnw360(Apparent)
            LastValue = Result
            LastET = ET
        End If
        Return Result
    End Function

    ''' <summary>
    ''' Returns the Sun–Earth distance in kilometres: the radius vector in astronomical units, from
    ''' eccentricity and true anomaly, times 149597870.66.
    ''' </summary>
    Public Function SunEarthDistance(ET As Double) As Double
        Dim Center, Ecc, L0, M, LastET, LastValue, R, Result As Double
        If LastET = ET Then
            Result = LastValue
        Else
            Dim T As Double = (ET - 2451545.0) / 36525
            L0 = 280.46645 + 36000.76983 * T + 0.0003032 * T * T
            M = 357.5291 + 35999.0503 * T - 0.0001559 * T ^ 2 - 0.00000048 * T ^ 3
            M = Fnw360(M)
            Center = (1.9146 - 0.004817 * T - 0.000014 * T ^ 2) * Sine(M) + (0.019993 - 0.000101 * T) * Sine(2 * M) + 0.00029 * Sine(3 * M)
            Dim TrueAnomaly As Double = M + Center
            Ecc = 0.016708617 - 0.000042037 * T - 0.0000001236 * T ^ 2
            ' At true anomaly 0 with Ecc ≈ 0.0167 this gives about 0.9833 AU.
            R = 1.000001018 * (1 - Ecc ^ 2) / (1 + Ecc * Cosine(TrueAnomaly))
            Result = R * 149597870.66
            LastValue = Result
            LastET = ET
        End If
        Return Result
    End Function

    ''' <summary>
    ''' The Sun's ecliptic latitude is taken as 0, so only longitude and obliquity matter.
    ''' </summary>
    Public Function SunDeclination(ET As Double) As Double
        Dim Lat, Lon As Double
        Dim Ob As Double = Obliquity(ET)
        Lon = SunLong(ET)
        Lat = 0
        Return Declination(Lon, Lat, Ob)
    End Function

    Public Function SunRightAscension(ET As Double) As Double
        Dim Lat, Lon As Double
        Dim Ob As Double = Obliquity(ET)
        Lon = SunLong(ET)
        Lat = 0
        Return RightAscension(Lon, Lat, Ob)
    End Function

    ''' <summary>
    ''' Converts ecliptic longitude and latitude into right ascension in degrees, expecting Lm
    ''' between 0 and 360.
    ''' </summary>
    Public Function RightAscension(Lm As Double, Bm As Double, Ob As Double) As Double
        Dim RA As Double = ArcTangent((Sine(Lm) * Cosine(Ob) - Tangent(Bm) * Sine(Ob)) / Cosine(Lm))
        ' The arctangent alone returns -90 to 90, so adding 180 or 360 by longitude quadrant moves
        ' RA into the right quadrant; for example, Lm = 120 with Ob 23.44 gives -57.8 + 180 =
        ' 122.2.
        If Lm > 90 And Lm <= 270 Then RA += 180
        If Lm > 270 And Lm < 360 Then RA += 360
        Return RA
    End Function

    ''' <summary>
    ''' For the Sun at longitude 90 with latitude 0 this equals the obliquity.
    ''' </summary>
    Public Function Declination(Lm As Double, Bm As Double, Ob As Double) As Double
        Return ArcSine(Sine(Bm) * Cosine(Ob) + Cosine(Bm) * Sine(Ob) * Sine(Lm))
    End Function

    ''' <summary>
    ''' The formula yields arcminutes, divided by 60 into degrees; at altitude 0 it gives about
    ''' 28.98 arcminutes, or 0.483 degrees.
    ''' </summary>
    Public Function AtmosphericRefraction(StarAltitude As Double) As Single
        Return CSng(1.02 / Tangent(StarAltitude + 10.3 / (StarAltitude + 5.11)) / 60)
    End Function

    ''' <summary>
    ''' Gives the radius in km: 6378.14 at the equator and 6378.14 × 0.9966472 ≈ 6356.76 at the
    ''' poles.
    ''' </summary>
    Public Function EarthRadius(Latitude As Single) As Double
        Return 6378.14 * (0.9983271 + 0.0016764 * Cosine(2 * Latitude) - 0.0000035 * Cosine(4 * Latitude))
    End Function

    ''' <summary>
    ''' Fills Star with the Sun's right ascension, declination, hour angle, geometric and observed
    ''' altitude, and azimuth for an ET Julian day at place TP.
    ''' </summary>
    Public Sub SunData(ET As Double, TP As CSS.PlaceProperties, ByRef Star As CSS.StarData)
        ' The 1E+89 marker is skipped, leaving Star unchanged.
        If Math.Abs(ET) > 1.0E+20 Then Exit Sub
        Dim Se As Single
        Dim Da, Mo, Ye As Short
        NJDTLD(ET, TP.nTimeZone, CShort(TP.nSummer), Ye, Mo, Da, Se)
        Dim SunParallax As Double
        ' Sidereal time needs UT, so ΔT is removed again.
        Dim UT As Double = ET - DeltaT(ET) / 86400
        Star.RightAscension = SunRightAscension(ET)
        Star.Declination = SunDeclination(ET)
        ' With west-positive longitudes, the local hour angle is Greenwich sidereal time minus
        ' right ascension minus longitude.
        Star.HourAngle = Sidereal(UT) - Star.RightAscension - TP.nLongitude
        Star.GeoAltitude = Altitude(Star.HourAngle, Star.Declination, TP.nLatitude)
        ' Horizontal parallax is Earth's equatorial radius over the Sun's distance; the next line
        ' scales it by cos(altitude) and applies it so it lowers the Sun.
        SunParallax = ArcSine(6378.14 / SunEarthDistance(ET))
        Star.Parallax = -ArcSine(Sine(SunParallax) * Cosine(Star.GeoAltitude))
        Star.Refraction = AtmosphericRefraction(Star.GeoAltitude)
        ' Below -0.85 degrees neither correction is applied, so Altitude equals GeoAltitude.
        If Star.GeoAltitude < -0.85 Then
            Star.Parallax = 0
            Star.Refraction = 0
        End If
        Star.Altitude = Star.GeoAltitude + Star.Parallax + Star.Refraction
        Star.Azimuth = Azimuth(Star.HourAngle, Star.Declination, TP.nLatitude)
    End Sub

End Module
