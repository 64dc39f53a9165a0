''' <summary>Z2: the Hebrew calendar.</summary>
Public Class HebrewCalendarTests
    Public Sub New()
        Unlock()
    End Sub

    <Fact>
    Public Sub KnownDatesConvertBothWays()
        ' 1 Tishrei 5785 is Thursday 3 October 2024.
        Dim d As CSS.Hebrew_Date = DateToHebrew_Date(#10/3/2024 12:00:00 PM#, 0)
        Assert.Equal({5785S, 1S, 1S}, {d.Year, d.Month, d.Day})
        Assert.Equal(#10/3/2024#, HebDateToDate(HebrewDate(5785, 1, 1, 12), 0).Date)
        Assert.Equal(5S, HebDateToDay(HebrewDate(5785, 1, 1, 12), 0))
        Dim y, m, dd As Short, h As Single
        NJDTHD(HebDateToJd(HebrewDate(5784, 8, 15, 12), 0), 0, 0, y, m, dd, h)
        Assert.Equal({5784S, 8S, 15S}, {y, m, dd})
        ' A civil date at midnight is its own Hebrew day, not the day before.
        Assert.Equal("ו׳ טבת תשפ״ז", DateToHebDateStr(#12/16/2026#, 1))
    End Sub

    <Fact>
    Public Sub LeapYearHasThirteenMonthsAndNisanIsTheEighth()
        ' 15 Nisan 5784, a leap year, is 23 April 2024; 5785 is a common year of 355 days.
        Assert.True(IsLeap(5784))
        Assert.False(IsLeap(5785))
        Assert.Equal(383S, YearDaysCount(5784))
        Assert.Equal(355S, YearDaysCount(5785))
        Assert.Equal(#4/23/2024#, HebDateToDate(HebrewDate(5784, 8, 15, 12), 0).Date)
        Assert.Equal(30S, HebMonthDaysCount(5784, 6))
    End Sub

    <Fact>
    Public Sub YearKindIsItsSign()
        ' 5784 begins on Shabbat, is deficient and has Pesach on Tuesday; 5785 begins on Thursday,
        ' is complete and has Pesach on Sunday.
        Assert.Equal("זחג", YearSimanString(5784))
        Assert.Equal("מעוברת", SignYear(5784))
        Assert.Equal("השא", YearSimanString(5785))
        Assert.Equal("פשוטה", SignYear(5785))
    End Sub
End Class
