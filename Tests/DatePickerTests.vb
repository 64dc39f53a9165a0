''' <summary>P1 to P3: the date picker, made as FrmKriaa makes it.</summary>
Public Class DatePickerTests
    Implements IDisposable

    Private ReadOnly Host As New Form
    Private ReadOnly Picker As New HebGreDatePicker.HebGreDatePicker(2345604793847321L)
    Private Changes As Integer

    Public Sub New()
        Unlock()
        Host.Controls.Add(Picker)
        Host.Show()
        AddHandler Picker.Date_Changed, Sub() Changes += 1
        ' Shabbat 23 March 2024 is 13 Adar II 5784, Parashat Vayikra (Zachor).
        Picker.SelJd = Noon(#3/23/2024#)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Close()
    End Sub

    Private Shared Function Noon(ByVal Day As Date) As Double
        Return ModCivilDate.DateToJD(Day.AddHours(12), 0)
    End Function

    <Fact>
    Public Sub InitShowsTheDateInHebrewAndInEnglish()
        Picker.Init(1)
        Assert.Equal(1, Changes)
        Assert.Equal({"יג", "אדר ב׳", "התשפד", "23", "Mar", "2024", "שבת", "ויקרא זכור"}, {Picker.CmbHday.Text, Picker.CmbHmonth.Text, Picker.CmbHyear.Text, Picker.CmbLday.Text, Picker.CmbLmonth.Text, Picker.CmbLyear.Text, Picker.CmbWeekDay.Text.Trim, Picker.CmbShabatName.Text})
        Picker.Init(0)
        Assert.Equal({"13", "Adar B", "5784", "Saturday", "Vayikra/Zachor"}, {Picker.CmbHday.Text, Picker.CmbHmonth.Text, Picker.CmbHyear.Text, Picker.CmbWeekDay.Text.Trim, Picker.CmbShabatName.Text})
    End Sub

    <Fact>
    Public Sub EachComboMovesTheDate()
        Picker.Init(1)
        Picker.CmbHmonth.SelectedIndex = 7       ' 13 Nisan 5784
        Assert.Equal(Noon(#4/21/2024#), Picker.SelJd, 6)
        Picker.CmbLday.SelectedIndex = 5         ' 5 April 2024
        Assert.Equal(Noon(#4/5/2024#), Picker.SelJd, 6)
        Picker.SelJd = Noon(#12/10/2024#)
        Picker.Init(1)
        Picker.CmbLmonth.SelectedIndex = 13      ' "+": January of the next year
        Assert.Equal(Noon(#1/10/2025#), Picker.SelJd, 6)
        Picker.CmbWeekDay.SelectedIndex = 1      ' Sunday of that week
        Assert.Equal(Noon(#1/5/2025#), Picker.SelJd, 6)
        Assert.Equal(6, Changes)
    End Sub

    ''' <summary>Types Text in a year combo and presses Enter there.</summary>
    Private Shared Sub PressEnter(ByVal Box As ComboBox, ByVal Text As String)
        Box.Text = Text
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Box, {New KeyEventArgs(Keys.Return)})
    End Sub

    <Fact>
    Public Sub YearsTypedWithEnterOrPickedPastTheLastYear()
        Picker.Init(0)
        PressEnter(Picker.CmbHyear, "abc")
        PressEnter(Picker.CmbLyear, "99999")
        Assert.Equal(Noon(#3/23/2024#), Picker.SelJd, 6)
        Picker.Init(1)
        ' The list's own text of 5788, without its geresh.
        PressEnter(Picker.CmbHyear, "התשפח")
        Assert.Equal(5788, Picker.Hyear)
        ' Later years clamp to the last day the year table converts, a Thursday; the combos keep
        ' working.
        Picker.CmbHyear.SelectedIndex = 5990 - 5600
        Assert.Equal(2529999, Picker.SelJd, 6)
        Picker.CmbWeekDay.SelectedIndex = 1
        Assert.Equal(2529995, Picker.SelJd, 6)
    End Sub

    <Fact>
    Public Sub TodayButtonBringsToday()
        Picker.Init(1)
        Picker.BtnToday.PerformClick()
        Assert.Equal(Noon(Today), Picker.SelJd, 6)
    End Sub
End Class
