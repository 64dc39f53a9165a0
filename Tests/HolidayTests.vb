''' <summary>Z3: day descriptions, holiday names and the rain request.</summary>
Public Class HolidayTests
    Public Sub New()
        Unlock()
    End Sub

    Private Function DayName(ByVal Hy As Short, ByVal Hm As Short, ByVal Hd As Short, Optional ByVal Chool As Boolean = False) As String
        Dim d As CSS.Hebrew_Date = HebrewDate(Hy, Hm, Hd, 12)
        Return HebDayName(d, HebDateToDay(d, 0), Chool)
    End Function

    <Fact>
    Public Sub DayNamesHolidayFastRoshChodeshAndOrdinaryDay()
        ' 5785: Sukkot began Thursday 17 October 2024; 3 Tishrei was Shabbat, so Tzom Gedaliah fell
        ' on Sunday the 4th; 30 Tishrei (Friday) and 1 Heshvan (Shabbat) were Rosh Chodesh.
        Assert.Equal("א׳ דסוכות", DayName(5785, 1, 15))
        Assert.Equal("", DayName(5785, 1, 3))
        Assert.Equal("צום גדליה נדחה", DayName(5785, 1, 4))
        Assert.Equal("א׳ דר״ח", DayName(5785, 1, 30))
        Assert.Equal("שבת ר״ח", DayName(5785, 2, 1))
        Assert.Equal("", DayName(5785, 2, 2))
        ' Heshvan 5785 had 30 days, so 1 Kislev (2 December 2024) was the second day.
        Assert.Equal("ב׳ דר״ח", DayName(5785, 3, 1))
    End Sub

    <Fact>
    Public Sub DayNamesFollowTheYearAndThePlace()
        ' The eighth day of Chanukah: 2 Tevet 5785 after a 30-day Kislev, 3 Tevet 5784 after a
        ' 29-day one.
        Assert.Equal("זאת חנוכה", DayName(5785, 4, 2))
        Assert.Equal("", DayName(5785, 4, 3))
        Assert.Equal("זאת חנוכה", DayName(5784, 4, 3))
        ' 5784 is leap: Purim Katan on 14 Adar I; 13 Adar II was Shabbat, so the fast was on
        ' Thursday the 11th.
        Assert.Equal("פורים קטן", DayName(5784, 6, 14))
        Assert.Equal("תענית אסתר מוקדם", DayName(5784, 7, 11))
        ' 16 Tishrei is chol hamoed in Israel and the second festival day abroad.
        Assert.Equal("חוה״מ סוכות", DayName(5785, 1, 16))
        Assert.Equal("ב׳ דסוכות", DayName(5785, 1, 16, True))
    End Sub

    <Fact>
    Public Sub HolidayNamesInIsraelAndAbroad()
        Assert.Equal("שמ״ת", HagNameByDate(HebrewDate(5785, 1, 22, 12), False))
        Assert.Equal("שמ״ע", HagNameByDate(HebrewDate(5785, 1, 22, 12), True))
        Assert.Equal("אין", HagNameByDate(HebrewDate(5785, 1, 23, 12), False))
        Assert.Equal("שמ״ת", HagNameByDate(HebrewDate(5785, 1, 23, 12), True))
        ' Nisan is month 8 and Sivan month 10 in the leap year 5784.
        Assert.Equal("אין", HagNameByDate(HebrewDate(5784, 8, 16, 12), False))
        Assert.Equal("ב׳ דפסח", HagNameByDate(HebrewDate(5784, 8, 16, 12), True))
        Assert.Equal("ב׳ דשבועות", HagNameByDate(HebrewDate(5784, 10, 7, 12), True))
    End Sub

    <Fact>
    Public Sub TishaBeAvOnShabbatMovesToSunday()
        ' 9 Av fell on Shabbat in 5772 (28 July 2012) and in the leap year 5779 (10 August 2019);
        ' 9 Av 5784, also leap, was a Tuesday.
        Assert.Equal("אין", HagNameByDate(HebrewDate(5772, 11, 9, 12), False))
        Assert.Equal("צום תשעה באב", HagNameByDate(HebrewDate(5772, 11, 10, 12), False))
        Assert.Equal("אין", HagNameByDate(HebrewDate(5779, 12, 9, 12), False))
        Assert.Equal("צום תשעה באב", HagNameByDate(HebrewDate(5779, 12, 10, 12), False))
        Assert.Equal("צום תשעה באב", HagNameByDate(HebrewDate(5784, 12, 9, 12), False))
    End Sub

    <Fact>
    Public Sub RainIsAskedFrom7HeshvanInIsrael()
        Assert.False(שאילת_גשמים(5785, 2, 6, 12, False))
        Assert.True(שאילת_גשמים(5785, 2, 7, 12, False))
        Assert.True(שאילת_גשמים(5785, 7, 14, 12, False))
        Assert.False(שאילת_גשמים(5785, 7, 16, 12, False))
        ' In a leap year Nisan is month 8.
        Assert.True(שאילת_גשמים(5784, 8, 14, 12, False))
        Assert.False(שאילת_גשמים(5784, 8, 16, 12, False))
    End Sub

    <Fact>
    Public Sub RainIsAskedAbroadFromTheSixtiethDayOfTheTekufa()
        ' Abroad the request begins at Maariv of 4 December, or of 5 December before a civil leap
        ' year: 2024 from Thursday 5 December (4 Kislev 5785), 2023 from Wednesday 6 December
        ' (23 Kislev 5784).
        Assert.False(שאילת_גשמים(5785, 3, 3, 12, True))
        Assert.True(שאילת_גשמים(5785, 3, 4, 12, True))
        Assert.False(שאילת_גשמים(5784, 3, 22, 12, True))
        Assert.True(שאילת_גשמים(5784, 3, 23, 12, True))
        Assert.True(שאילת_גשמים(5785, 7, 14, 12, True))
        Assert.False(שאילת_גשמים(5785, 7, 16, 12, True))
    End Sub
End Class
