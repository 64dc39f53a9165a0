''' <summary>Z5: the molad and the Omer count.</summary>
Public Class MoladOmerTests
    Public Sub New()
        Unlock()
    End Sub

    <Fact>
    Public Sub MoladOfAdarII5784()
        ' Sunday 10 March 2024, 10:13 and 6 parts (Jerusalem).
        Assert.Equal("מולד  אדר ב'" & vbNewLine & "יום ראשון 10:13  6 חלק'", MoladString(5784, 7, 1))
        Assert.Equal(#3/10/2024 10:13:20 AM#, JdToDate(MoladCivilTime(5784, 7), 2))
    End Sub

    <Fact>
    Public Sub MoladAfterSixInTheEveningBelongsToTheNextDay()
        ' Adar 5785: Thursday 27 February 2025, 19:02 and 0 parts, which is the night of Friday,
        ' one hour after 18:00 in the count of hours.
        Dim y As Short = 5785, m As Short = 6, d, h, p As Short, days As Double
        MoladLuah(y, m, d, h, p, days)
        Assert.Equal({6S, 1S, 36S}, {d, h, p})
        Assert.Equal("מולד  אדר" & vbNewLine & "ליל שישי 19:02  0 חלק'", MoladString(5785, 6, 1))
        ' Heshvan 5784: Saturday 14 October 2023, 18:33 and 1 part, the night of Sunday.
        Assert.Equal("מולד  מרחשוון" & vbNewLine & "ליל ראשון 18:33  1 חלק'", MoladString(5784, 2, 1))
    End Sub

    <Fact>
    Public Sub HornAngleIsTheOneAtSunsetWhateverTheHour()
        ' 20 March 2024 in Jerusalem, asked at 10:00 UT and at sunset, 15:50 UT.
        Dim Horn = Function(UT As Date) As Object
                       Dim Names(99) As String, Shown(99) As Boolean
                       For i As Integer = 0 To 99 : Shown(i) = True : Next
                       Dim Rows As DataTable = modKiddush.DataCurrentMoonAndSunData(DateToJD(UT, 0), Jerusalem, Names, Shown, 0)
                       Return Rows.Select("Content = 'Moon - Horn Angle'")(0)("Num2")
                   End Function
        Assert.Equal(Horn(#3/20/2024 3:50:00 PM#), Horn(#3/20/2024 10:00:00 AM#))
    End Sub

    <Fact>
    Public Sub OmerDay13()
        Assert.Equal("היום שלשה עשר יום שהם שבוע אחד וששה ימים בעומר", SphiratHaomer(13, "אשכנז"))
        Assert.Equal("יסוד שבגבורה", Sphirot(13))
    End Sub

    <Fact>
    Public Sub OmerCountByNusachAndWeeks()
        Assert.Equal("היום יום אחד לעומר", SphiratHaomer(1, "ספרד"))
        Assert.Equal("היום שבעה ימים שהם שבוע אחד בעומר", SphiratHaomer(7, "אשכנז"))
        Assert.Equal("היום עשרה ימים לעומר שהם שבוע אחד ושלשה ימים", SphiratHaomer(10, "ספרדי").Trim())
        Assert.Equal("היום עשרים יום שהם שני שבועות וששה ימים בעומר", SphiratHaomer(20, "אשכנז"))
        Assert.Equal("", SphiratHaomer(50, "אשכנז"))
        ' The 49th day is malchut within malchut.
        Assert.Equal("מלכות שבמלכות", Sphirot(49))
        Assert.Equal("", Sphirot(0))
    End Sub
End Class
