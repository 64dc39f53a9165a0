''' <summary>Z9: JdToZman's description, Tachanun, Omer and rain-and-dew topics.</summary>
Public Class HebrewTopicsTests
    Public Sub New()
        Unlock()
    End Sub

    Private ReadOnly NewYork As CSS.PlaceProperties = PlaceDataByNumber(20)

    Private Function Zman(ByVal Noon As Date, ByVal Topic As String, Optional ByVal Nusach As String = "אשכנז") As String
        Return ModCivilDate.JdToZman(ModCivilDate.DateToJD(Noon, 2), Jerusalem, "Hebrew/" & Topic, 1, Nusach)
    End Function

    Private Function ZmanNY(ByVal Noon As Date, ByVal Topic As String, Optional ByVal Nusach As String = "אשכנז") As String
        Return ModCivilDate.JdToZman(ModCivilDate.DateToJD(Noon, -5), NewYork, "Hebrew/" & Topic, 1, Nusach)
    End Function

    <Fact>
    Public Sub DescriptionFollowsThePlace()
        ' Friday 18 October 2024 is 16 Tishrei.
        Assert.Equal("חוה״מ סוכות", Zman(#10/18/2024 12:00:00 PM#, "Description"))
        Assert.Equal("ב׳ דסוכות", ZmanNY(#10/18/2024 12:00:00 PM#, "Description"))
        Assert.Equal("", Zman(#11/3/2024 12:00:00 PM#, "Description"))
    End Sub

    <Fact>
    Public Sub TachanunIsLeftOutOnItsDays()
        ' The eighth day of Chanukah was 2 Tevet 5785 (2 January 2025) and 3 Tevet 5784
        ' (15 December 2023); 12 Tishrei 5785 is 14 October 2024; 9 Av 5772 was Shabbat.
        Assert.Equal("אין אומרים תחנון", Zman(#1/2/2025 12:00:00 PM#, "Tachanun").Trim())
        Assert.Equal("", Zman(#1/3/2025 12:00:00 PM#, "Tachanun"))
        Assert.Equal("אין אומרים תחנון", Zman(#12/15/2023 12:00:00 PM#, "Tachanun").Trim())
        Assert.Equal("אין אומרים תחנון", Zman(#10/14/2024 12:00:00 PM#, "Tachanun").Trim())
        Assert.Equal("אין אומרים צדקתך", Zman(#7/28/2012 12:00:00 PM#, "Tachanun"))
        Assert.Equal("", Zman(#11/4/2024 12:00:00 PM#, "Tachanun"))
    End Sub

    <Fact>
    Public Sub SefiratHaomerCountsFrom16Nisan()
        ' Lag BaOmer 5784 was Sunday 26 May 2024; 15 Nisan 5784 was 23 April.
        Assert.Equal("היום יום אחד לעומר (חסד שבחסד)", Zman(#4/24/2024 12:00:00 PM#, "Sefirat Haomer", "ספרד"))
        Assert.Equal(SphiratHaomer(33, "אשכנז"), Zman(#5/26/2024 12:00:00 PM#, "Sefirat Haomer"))
        Assert.Equal(SphiratHaomer(49, "אשכנז"), Zman(#6/11/2024 12:00:00 PM#, "Sefirat Haomer"))
        Assert.Equal("", Zman(#4/23/2024 12:00:00 PM#, "Sefirat Haomer"))
        Assert.Equal("", Zman(#6/12/2024 12:00:00 PM#, "Sefirat Haomer"))
    End Sub

    <Fact>
    Public Sub WindAndDewBySeasonAndPlace()
        ' Wind and rain from Shemini Atzeret (22 Tishrei, 24 October 2024) to the first day of
        ' Pesach (15 Nisan, 13 April 2025); Ashkenazim abroad say no dew in summer.
        Assert.Equal("מוריד הטל", Zman(#10/23/2024 12:00:00 PM#, "30"))
        Assert.Equal("משיב הרוח", Zman(#10/25/2024 12:00:00 PM#, "30"))
        Assert.Equal("משיב הרוח", Zman(#4/12/2025 12:00:00 PM#, "30"))
        Assert.Equal("מוריד הטל", Zman(#4/14/2025 12:00:00 PM#, "30"))
        Assert.Equal("", ZmanNY(#7/1/2024 12:00:00 PM#, "30"))
        Assert.Equal("מוריד הטל", ZmanNY(#7/1/2024 12:00:00 PM#, "30", "ספרדי"))
    End Sub

    <Fact>
    Public Sub DewAndRainBlessingByNusach()
        ' 7 Heshvan 5785 was 8 November 2024; 16 Nisan 5784 (a leap year) was 24 April 2024.
        Assert.Equal("ותן ברכה", Zman(#11/7/2024 12:00:00 PM#, "34"))
        Assert.Equal("ותן טל ומטר", Zman(#11/8/2024 12:00:00 PM#, "34"))
        Assert.Equal("ברך עלינו", Zman(#11/8/2024 12:00:00 PM#, "34", "ספרדי"))
        Assert.Equal("ברכנו", Zman(#4/24/2024 12:00:00 PM#, "34", "ספרדי"))
        Assert.Equal("ותן ברכה", Zman(#4/24/2024 12:00:00 PM#, "34"))
        Assert.Equal("ותן ברכה", ZmanNY(#12/4/2024 12:00:00 PM#, "34"))
        Assert.Equal("ותן טל ומטר", ZmanNY(#12/5/2024 12:00:00 PM#, "34"))
    End Sub
End Class
