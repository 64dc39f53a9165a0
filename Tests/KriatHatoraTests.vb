Imports KriatHatora

''' <summary>K1, K4, K5 and Z1: the program's window as My.Application makes it, and its Gate.</summary>
Public Class KriatHatoraTests
    Implements IDisposable

    Private ReadOnly Frm As FrmKriaa

    Public Sub New()
        Unlock()
        ' This is the My.Forms default instance, the one the application itself uses. Show raises
        ' Load before any test reads its controls.
        Frm = KriatHatora.My.MyProject.Forms.FrmKriaa
        Frm.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the shown form disposes it, so the next test's access to My.Forms.FrmKriaa
        ' builds a new window.
        Frm.Close()
    End Sub

    Private ReadOnly Property Picker As HebGreDatePicker.HebGreDatePicker
        Get
            ' Single throws unless PnlDate holds exactly one picker, so these tests also pin down
            ' that layout.
            Return Frm.PnlDate.Controls.OfType(Of HebGreDatePicker.HebGreDatePicker)().Single()
        End Get
    End Property

    <Fact>
    Public Sub StartsOnTodayInTheReadingViewWithTheSettings()
        ' The picker's SelJd for a civil day is noon UT of that day, taken with zone 0.
        Assert.Equal(ModCivilDate.DateToJD(Today.AddHours(12), 0), Picker.SelJd, 6)
        Assert.True(Frm.rbnKeriaa.Checked)
        Assert.Equal(KriatHatora.My.MySettings.Default.MyFont, Frm.RichTextBox1.Font)
        Assert.Equal(KriatHatora.My.MySettings.Default.MySize, Frm.ClientSize)
        Assert.Equal(KriatHatora.My.MySettings.Default.Chool, Frm.chkChool.Checked)
        ' Another civil day, picked in the picker's own combo.
        Dim Day As Integer = If(Today.Day = 1, 2, 1)
        ' SelectedIndex n picks day n of the month, so index 0 is not a day. Day is chosen so that
        ' it is never today's day.
        Picker.CmbLday.SelectedIndex = Day
        Assert.Equal(ModCivilDate.DateToJD(New Date(Today.Year, Today.Month, Day, 12, 0, 0), 0), Picker.SelJd, 6)
    End Sub

    <Fact>
    Public Sub FontButtonsScaleTheTextAndStopAtTheirBounds()
        ' Each click moves the size by two points (10 to 12 and back). At 60 Plus does nothing,
        ' and at 6 Minus does nothing.
        Frm.RichTextBox1.Font = New Font(Frm.RichTextBox1.Font.Name, 10)
        Frm.BtnPlus.PerformClick()
        Assert.Equal(12.0F, Frm.RichTextBox1.Font.Size)
        Frm.BtnMinus.PerformClick()
        Assert.Equal(10.0F, Frm.RichTextBox1.Font.Size)
        Frm.RichTextBox1.Font = New Font(Frm.RichTextBox1.Font.Name, 60)
        Frm.BtnPlus.PerformClick()
        Assert.Equal(60.0F, Frm.RichTextBox1.Font.Size)
        Frm.RichTextBox1.Font = New Font(Frm.RichTextBox1.Font.Name, 6)
        Frm.BtnMinus.PerformClick()
        Assert.Equal(6.0F, Frm.RichTextBox1.Font.Size)
    End Sub

    <Fact>
    Public Sub DailyTimesViewShowsTheKotelTableForThePickedDate()
        ' The grid is read only after SelJd is set and Init(1) runs, which leaves it holding the
        ' table for 20 March. Row 5 holds the date and row 7 the sunrise name.
        Frm.rbnZmanim.Checked = True
        Picker.SelJd = ModCivilDate.DateToJD(#3/20/2024 12:00:00 PM#, 0)
        Picker.Init(1)
        Dim Times As DataTable = CType(Frm.DataGridView1.DataSource, DataTable)
        Assert.Equal("20/MAR/2024", Times.Rows(5).Item(2))
        Assert.Equal("הנץ החמה", Times.Rows(7).Item(1))
    End Sub
End Class

Public Class GateTests
    Public Sub New()
        Unlock()
    End Sub

    Private Shared Function Minutes(ByVal Clock As Object) As Integer
        ' Only the first two parts are read, so "05:43" gives 343 and any seconds part is ignored.
        Dim Parts() As String = CStr(Clock).Split(":"c)
        Return CInt(Parts(0)) * 60 + CInt(Parts(1))
    End Function

    <Fact>
    Public Sub DailyTimesForJerusalemMatchTheKnownTimes()
        Dim g As New Gate("test")
        Assert.True(g.GetdtLocations().Rows.Count > 20)
        Dim Times As DataTable = g.Content_Daily_Times(#3/20/2024#, g.ZmanimTable("כותל"), Jerusalem, False, False, 1, "אשכנז")
        Dim Row As New Dictionary(Of String, Object)
        ' Each zman name in column 1 maps to its shown time in column 2. When a name appears
        ' twice, the later row wins.
        For Each r As DataRow In Times.Rows
            Row(CStr(r(1))) = r(2)
        Next
        ' Sea-level sunrise 05:42 and sunset 17:50 in Jerusalem on 20 March 2024 (winter time).
        Assert.InRange(Minutes(Row("הנץ החמה")) - (5 * 60 + 42), 0, 1)
        Assert.InRange(Minutes(Row("שקיעה")) - (17 * 60 + 50), 0, 1)
        Assert.Equal("20/MAR/2024", Times.Rows(5).Item(2))
        Assert.Equal("רביעי", Times.Rows(0).Item(2))
    End Sub

    <Fact>
    Public Sub BaseTimeTextKeepsEveryFieldItWrites()
        Dim Dawn As CSS.BaseTime = ModCalculateZmanim.DefaultBaseTime(False)
        Dawn.Type = Av_Dawn_Fixed_Minutes : Dawn.Num = 72 : Dawn.SetOrRiseAltitude = -1.5 : Dawn.ConsiderLocationAlt = True
        ' The base time is written to text and parsed back. Only the fields checked here must
        ' survive.
        Dim Back As CSS.BaseTime = ModCalculateZmanim.Convert_String_To_BaseTime(ModCalculateZmanim.Convert_BaseTime_To_String(Dawn))
        Assert.Equal({72.0, -1.5}, {Back.Num, Back.SetOrRiseAltitude})
        Assert.True(Back.ConsiderLocationAlt)
    End Sub

    <Fact>
    Public Sub MonthTableHasTheDayColumnAndOneColumnPerZman()
        Dim g As New Gate("test")
        Dim Month As DataTable = modContent.Content_GregorianMonthTable(ModCivilDate.DateToJD(#3/20/2024 12:00:00 PM#, 0), Jerusalem, 1, g.ZmanimTable("כותל"), g.GetdtLocations())
        Dim Day As DataTable = g.Content_Daily_Times(#3/31/2024#, g.ZmanimTable("כותל"), Jerusalem, False, False, 1, "אשכנז")
        ' There is one column for the day number plus one for each row of the daily list.
        Assert.Equal(Day.Rows.Count + 1, Month.Columns.Count)
        ' 31 March, a Sunday: the day, then each zman as the daily list shows it.
        Assert.Equal({"31"}.Concat(Day.Rows.Cast(Of DataRow).Select(Function(r) CStr(r(2)))), Month.Rows(30).ItemArray.Select(Function(c) CStr(c)))
    End Sub

    <Fact>
    Public Sub MoladYearAndSunTablesFillTheirRows()
        Dim JD As Double = ModCivilDate.DateToJD(#3/20/2024 12:00:00 PM#, 0)
        ' 5784 is a leap year, so there are 13 month rows and Adar II is the seventh, at row 6.
        Dim Moladot As DataTable = modContent.Content_Moladot(JD, Jerusalem, 1)
        ' The molad of Adar II 5784: Sunday 10:13 and 6 chalakim.
        Assert.Equal({"7", "אדר ב'", "יום", "ראשון", "10", "13", "6"}, Moladot.Rows(6).ItemArray.Select(Function(c) CStr(c)))
        Assert.Equal(13, Moladot.Rows.Count)
        ' Row 4 of the year data gives the day count of 5784, 383 in a leap year.
        Assert.Equal(" מספר ימיה -  383 ", modContent.Content_YearData(JD, Jerusalem).Rows(4).Item(0))
        Dim Sun As DataTable = modContent.Content_Astronomy(JD, Jerusalem)
        Assert.Equal({"12", " Sun Altitude"}, {CStr(Sun.Rows(12).Item(0)), CStr(Sun.Rows(12).Item(1))})
    End Sub
End Class
