''' <summary>Z10: JdToZman's learning topics, for Wednesday 20 March 2024.</summary>
Public Class LearningTests
    Public Sub New()
        Unlock()
    End Sub

    ''' <summary>
    ''' Every topic is asked for Jerusalem at local noon on 20 March 2024, zone 2. TextLanguage 1
    ''' gives Hebrew and 0 gives English.
    ''' </summary>
    Private Function Limud(ByVal Topic As String, ByVal TextLanguage As Byte) As String
        Return ModCivilDate.JdToZman(ModCivilDate.DateToJD(#3/20/2024 12:00:00 PM#, 2), Jerusalem, "Limudim/" & Topic, TextLanguage)
    End Function

    <Fact>
    Public Sub DafYomiBablyAndYerushalmi()
        Assert.Equal("בבא מציעא כ״א", Limud("Daf Yomi Bably", 1))
        Assert.Equal("Baba Metzia 21", Limud("Daf Yomi Bably", 0))
        Assert.Equal("עירובין ו׳", Limud("Daf Yerushalmi", 1))
        ' The week from Sunday 17 to Shabbat 23 March.
        Assert.Equal("בבא מציעא י״ח - כ״ד", Limud("Weekly Daf Yomi", 1))
    End Sub

    <Fact>
    Public Sub MishnaYomitDailyAndWeekly()
        Assert.Equal("נדרים ח, ה-ו", Limud("Mishna Yomit", 1))
        Assert.Equal("נדרים ז,ח - ט,ה", Limud("Weekly Mishna Yomit", 1))
    End Sub

    <Fact>
    Public Sub ChumashNamesTheWeeksParashaAndTheDaysPortion()
        ' Chumash takes the civil Date itself, not a Julian day. It names the parasha of the
        ' coming Shabbat and Wednesday's portion, רביעי.
        Assert.Equal("חומש, ויקרא זכור, רביעי עם פרש^י", ModLimudim.Chumash(#3/20/2024 12:00:00 PM#, Jerusalem, 1))
    End Sub
End Class
