''' <summary>Z7: civil dates, Julian days and summer time.</summary>
Public Class CivilDateTests
    Public Sub New()
        Unlock()
    End Sub

    <Fact>
    Public Sub JulianDayBothWays()
        ' JD 2451545.0 is 1 January 2000, 12:00 UT, 14:00 in Jerusalem.
        Assert.Equal(2451545.0, DateToJD(#1/1/2000 2:00:00 PM#, 2), 6)
        Assert.Equal(#1/1/2000 2:00:00 PM#, JdToDate(2451545.0, 2))
        ' Before 15 October 1582 dates are Julian: 4 October 1582 was the day before it, and
        ' 1 January 1000 (Julian) is JD 2086307.5.
        Assert.Equal(2299160.5, DateToJD(#10/15/1582#, 0), 6)
        Assert.Equal(2299159.5, DateToJD(#10/4/1582#, 0), 6)
        Dim y, m, d As Short, h As Single
        NJDTLD(2086307.5 + 0.25, 0, 0, y, m, d, h)
        Assert.Equal({1000S, 1S, 1S}, {y, m, d})
        Assert.Equal(6.0F, h, 3)
    End Sub

    <Fact>
    Public Sub LdateFormats()
        Dim jd As Double = DateToJD(#3/5/2024 12:00:00 PM#, 2)
        Assert.Equal("5/MAR/2024", Ldate(jd, 2, 0, "dd/mmm/yyyy"))
        Assert.Equal("5/MAR", Ldate(jd, 2, 0, "dd/mmm"))
        Assert.Equal("MAR/5/2024", Ldate(jd, 2, 0, "mmm/dd/yyyy"))
        Assert.Equal("MAR/5", Ldate(jd, 2, 0, "mmm/dd"))
        Assert.Equal("05-03-2024", Ldate(jd, 2, 0, ""))
        Assert.Equal("31-12-1999", Ldate(DateToJD(#12/31/1999 11:00:00 PM#, 2), 2, 0, ""))
        Assert.Equal("JAN/1/2000", Ldate(DateToJD(#12/31/1999 11:30:00 PM#, 2), 2, 1, "mmm/dd/yyyy"))
    End Sub

    <Fact>
    Public Sub NewLdateMapsTheDayOfTheYearBothWays()
        ' In the 31/30-day layout day 60 is 29 "February"; 2000 is leap, 1900 and 2001 are not.
        Dim m, d As Short
        NewLdate(2001, 3, 1, m, d, True)
        Assert.Equal({2S, 29S}, {m, d})
        NewLdate(2000, 2, 29, m, d, True)
        Assert.Equal({2S, 29S}, {m, d})
        NewLdate(1900, 12, 31, m, d, True)
        Assert.Equal({12S, 30S}, {m, d})
        NewLdate(2024, 12, 31, m, d, True)
        Assert.Equal({12S, 30S}, {m, d})
        NewLdate(2001, m, d, 2, 29, False)
        Assert.Equal({3S, 1S}, {m, d})
        NewLdate(2000, m, d, 2, 29, False)
        Assert.Equal({2S, 29S}, {m, d})
    End Sub

    Private Function Summer(ByVal Place As Short, ByVal LocalNoon As Date) As Short
        Dim p As CSS.PlaceProperties = PlaceDataByNumber(Place)
        Return AutoSummerTime(DateToJD(LocalNoon, p.nTimeZone), p)
    End Function

    <Fact>
    Public Sub SummerTimeChangesInIsraelEuropeAndTheUS()
        ' Israel 2011 (the 2005 law): Friday 1 April to Sunday 2 October, before Yom Kippur.
        Assert.Equal({0S, 1S, 1S, 0S}, {Summer(0, #3/31/2011 12:00:00 PM#), Summer(0, #4/1/2011 12:00:00 PM#), Summer(0, #10/1/2011 12:00:00 PM#), Summer(0, #10/3/2011 12:00:00 PM#)})
        ' London 2024: 31 March to 27 October.
        Assert.Equal({0S, 1S, 1S, 0S}, {Summer(17, #3/30/2024 12:00:00 PM#), Summer(17, #3/31/2024 12:00:00 PM#), Summer(17, #10/26/2024 12:00:00 PM#), Summer(17, #10/28/2024 12:00:00 PM#)})
        ' New York 2024: 10 March to 3 November.
        Assert.Equal({0S, 1S, 1S, 0S}, {Summer(20, #3/9/2024 12:00:00 PM#), Summer(20, #3/10/2024 12:00:00 PM#), Summer(20, #11/2/2024 12:00:00 PM#), Summer(20, #11/4/2024 12:00:00 PM#)})
        ' Places with no rule never have summer time.
        Assert.Equal(0S, Summer(14, #7/1/2024 12:00:00 PM#))
    End Sub
End Class
