''' <summary>Z8 and Z9: JdToZman's time formats and Hebrew topics.</summary>
Public Class JdToZmanTests
    Public Sub New()
        Unlock()
    End Sub

    ''' <summary>
    ''' Moment is Jerusalem local time, converted with zone 2. TextLanguage 1 gives Hebrew text and
    ''' 0 gives English.
    ''' </summary>
    Private Function Zman(ByVal Moment As Date, ByVal ViewOption As String, Optional ByVal TextLanguage As Byte = 1) As String
        Return ModCivilDate.JdToZman(ModCivilDate.DateToJD(Moment, 2), Jerusalem, ViewOption, TextLanguage)
    End Function

    <Fact>
    Public Sub TimeFormatsRoundTheSeconds()
        ' The time is 22:20:40.5. The half second makes each rounding rule visible: closest and
        ' next both give 22:21, previous gives 22:20, and the seconds format shows 40.
        Dim t As Date = #3/20/2024 10:20:40 PM#.AddMilliseconds(500)
        Assert.Equal("22:20:40", Zman(t, "Time/24h with seconds"))
        Assert.Equal("22:21", Zman(t, "Time/24h Closest minute"))
        Assert.Equal("22:21", Zman(t, "Time/24h Next minute"))
        Assert.Equal("22:20", Zman(t, "Time/24h Previous mintue"))
        Assert.Equal("10:20:40", Zman(t, "Time/12h with seconds"))
        Assert.Equal("10:20", Zman(t, "Time/12h Previous mintue"))
        ' 40.5 s is 0.675 of a minute, which is nearest to the ¾ mark.
        Assert.Equal("22:20¾", Zman(t, "Time/24h ¼ ½ ¾"))
        ' Thirty-five seconds earlier is 22:20:05.5, where the closest and the next minute both
        ' give 10:20.
        Assert.Equal("10:20", Zman(t.AddSeconds(-35), "Time/12h Closest minute"))
        Assert.Equal("10:20", Zman(t.AddSeconds(-35), "Time/12h Next minute"))
    End Sub

    <Fact>
    Public Sub CivilTopicsNameTheDate()
        Dim t As Date = #3/20/2024 12:00:00 PM#
        Assert.Equal("20/MAR/2024", Zman(t, "Civil/Day && Month && Year", 0))
        Assert.Equal("Mar", Zman(t, "Civil/Month", 0))
        Assert.Equal("2024", Zman(t, "Civil/Year"))
    End Sub

    <Fact>
    Public Sub KiddushLevanaShowsOnItsDayOnly()
        ' The molad of Adar II 5784 was Sunday 10 March 2024, 10:13 in Jerusalem.
        Assert.Equal("תחילת קידוש לבנה (3 ימים) 10:13", Zman(#3/13/2024 12:00:00 PM#, "Hebrew/Begin Kiddush 3"))
        ' 17 March is seven days after the molad of 10 March, so the 7-day topic shows on that
        ' day.
        Assert.Equal("Kiddush Levana begins (7 days) 10:13", Zman(#3/17/2024 12:00:00 PM#, "Hebrew/Begin Kiddush 7", 0))
        Assert.Equal("סוף זמן קידוש לבנה 04:35", Zman(#3/25/2024 12:00:00 PM#, "Hebrew/End Kiddush"))
        ' On a day that is not the topic's day, the result is two spaces, not an empty string.
        Assert.Equal("  ", Zman(#3/14/2024 12:00:00 PM#, "Hebrew/Begin Kiddush 3"))
    End Sub
End Class
