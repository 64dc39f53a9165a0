Imports KriatHatora

''' <summary>K2 and K3: the reading that FrmKriaa shows for the date picked.</summary>
Public Class TorahReadingTests
    Implements IDisposable

    Private ReadOnly Frm As FrmKriaa

    Public Sub New()
        Unlock()
        Frm = KriatHatora.My.MyProject.Forms.FrmKriaa
        Frm.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Frm.Close()
    End Sub

    ''' <summary>Picks the date in the window's picker and returns the grid's rows as text.</summary>
    Private Function Reading(ByVal Day As Date) As String()
        Dim Picker = Frm.PnlDate.Controls.OfType(Of HebGreDatePicker.HebGreDatePicker)().Single()
        Picker.SelJd = ModCivilDate.DateToJD(Day.AddHours(12), 0)
        Picker.Init(1)
        Return CType(Frm.DataGridView1.DataSource, DataTable).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray).Trim).ToArray
    End Function

    <Fact>
    Public Sub ShabbatShowsSevenReadersMaftirHaftaraAndTheColouredText()
        ' Vayechi 5787, the first reading in the shown window: its headings are red up to the
        ' first missing one, and its first verse reference is blue.
        Reading(#1/2/2027#)
        With Frm.RichTextBox1
            For Each Heading As String In {"ר א ש ו ן", "ש נ י", "ש ל י ש י", "ר ב י ע י", "ח מ י ש י", "ש י ש י", "ש ב י ע י", "מ פ ט י ר", "ה פ ט ר ה"}
                If .Text.IndexOf(Heading) < 0 Then Exit For
                .Select(.Text.IndexOf(Heading), Heading.Length)
                Assert.Equal(Color.Red, .SelectionColor)
            Next
            .Select(.Text.IndexOf("("), .Text.IndexOf(")") - .Text.IndexOf("(") + 1)
            Assert.Equal(Color.Blue, .SelectionColor)
        End With
        ' Shabbat Zachor, Vayikra 5784.
        Dim Rows() As String = Reading(#3/23/2024#)
        Assert.Equal(9, Rows.Length)
        Assert.Equal("ראשון|א|א|א|יג", Rows(0))
        Assert.Equal("שביעי |ה|יא|ה|כו", Rows(6))
        Assert.Equal("מפטיר |דברים 5כה|יז|כה|יט", Rows(7))
        Assert.StartsWith("הפטרה פרשת זכור|שמואל א׳ טו,ב-לד", Rows(8))
        With Frm.RichTextBox1
            Assert.StartsWith("קריאת התורה ביום שבת", .Text)
            Assert.Contains("מ פ ט י ר   " & vbLf & "(כה,יז)  (כה,יח)  (כה,יט)", .Text)
        End With
    End Sub

    <Fact>
    Public Sub WeekdaysHolidaysAndDaysWithoutAReading()
        Assert.Equal({"ראשון|ו|א|ו|ג", "שני|ו|ד|ו|ו", "שלישי|ו|ז|ו|יא"}, Reading(#3/25/2024#))   ' Monday, Tzav
        Dim Pesach() As String = Reading(#4/23/2024#)
        Assert.Equal({"ראשון|יב|כא|יב|כד", "חמישי|יב|מג|יב|נא", "מפטיר|במדבר 4כח|טז|כח|כה"}, {Pesach(0), Pesach(4), Pesach(5)})
        Assert.Empty(Reading(#3/26/2024#))
        Assert.Equal("", Frm.RichTextBox1.Text)
    End Sub

    <Fact>
    Public Sub DiasporaMukafinAndFilledCells()
        ' 22 Nisan: no reading in Israel, the eighth day of Pesach abroad.
        Assert.Empty(Reading(#4/30/2024#))
        Frm.chkChool.Checked = True
        Assert.Equal("ראשון|טו|יט|טו|כג", Reading(#4/30/2024#)(0))
        Frm.chkChool.Checked = False
        ' Purim is read on the 14th, or on the 15th by the walled cities.
        Assert.Equal("ראשון|יז|ח|יז|י", Reading(#3/24/2024#)(0))
        Frm.ChkMukafin.Checked = True
        Assert.Empty(Reading(#3/24/2024#))
        Assert.Equal("ראשון|יז|ח|יז|י", Reading(#3/25/2024#)(0))
        Frm.CheckBox1.Checked = True
        Assert.Equal({"ראשון|יז|ח|יז|י", "שני|יז|יא|יז|יג", "שלישי|יז|יד|יז|טז"}, Reading(#3/25/2024#))
    End Sub
End Class

''' <summary>Z4 and Z9, and the rules of Keriah_Pereq_Pasuq that the reading rests on.</summary>
Public Class ParashaTests
    Public Sub New()
        Unlock()
    End Sub

    Private Shared Function Rows(ByVal Day As Date, ByVal Chool As Boolean) As String()
        Return ModHebDate.Keriah_Pereq_Pasuq(DateToHebrew_Date(Day.AddHours(12), 0), Chool, 0, False, False).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray).Trim).ToArray
    End Function

    <Fact>
    Public Sub SpecialShabbatNamesItsParashaAndReading()
        Dim Zachor As CSS.Hebrew_Date = DateToHebrew_Date(#3/23/2024 12:00:00 PM#, 0)
        Assert.Equal("ויקרא זכור", Parasha(Zachor, False))
        Assert.Equal("Vayikra/Zachor", ParashaEng(Zachor, False))
        Assert.Equal("ויקרא", OnlyOneParasha(Zachor, False, 1))
        Assert.Equal("ספר א' - ויקרא \ ספר ב' - זכור (דברים כה,יז)", Kriat_Hatora(Zachor, 7, False, 1))
        Assert.Equal("Sefer A - Vayikra / Sefer B - Zachor (Devarim 25,17)", Kriat_Hatora(Zachor, 7, False, 0))
        Dim JD As Double = ModCivilDate.DateToJD(#3/23/2024 12:00:00 PM#, 2)
        Assert.Equal("ויקרא זכור", ModCivilDate.JdToZman(JD, Jerusalem, "Hebrew/Parasha", 1))
        Assert.Equal("שמואל א׳ טו,ב-לד", ModCivilDate.JdToZman(JD, Jerusalem, "Hebrew/Haftara Ashkenazim", 1))
        Assert.Equal("שמואל א׳ טו,א-לד", ModCivilDate.JdToZman(JD, Jerusalem, "Hebrew/Haftara Sepharadim", 1))
    End Sub

    <Fact>
    Public Sub ShabbatRoshChodeshAndAPlainShabbatKeepTheirMaftir()
        ' Mishpatim on Rosh Chodesh Adar I 5784: the seventh reads the Rosh Chodesh portion.
        Dim RoshChodesh() As String = Rows(#2/10/2024#, False)
        Assert.Equal({"שישי|כג|כ|כד|יח", "שביעי |ר^ח 4כח|ט|כח|טו", "מפטיר |במדבר 4כח|ט|כח|טו"}, {RoshChodesh(5), RoshChodesh(6), RoshChodesh(7)})
        Assert.StartsWith("הפטרה שבת ר״ח|ישעיהו סו,א-כד", RoshChodesh(8))
        ' Naso in Israel, the day after Shavuot: its own maftir.
        Assert.Equal("מפטיר|ז|פז|ז|פט", Rows(#6/12/2027#, False)(7))
    End Sub

    <Fact>
    Public Sub HolidayShabbatMovesTheFollowingMondayAbroad()
        ' Shavuot's second day falls on Shabbat abroad, so Monday there still reads Naso.
        Assert.StartsWith("ראשון|יד|כב", Rows(#6/12/2027#, True)(0))
        Assert.Equal("ראשון|ח|א|ח|ד", Rows(#6/14/2027#, False)(0))
        Assert.Equal("ראשון|ד|כא|ד|כד", Rows(#6/14/2027#, True)(0))
    End Sub

    <Fact>
    Public Sub SeventhDayOfChanukahAfterAShortKislev()
        Assert.Equal({"ראשון|ז|מח|ז|נ", "שני|ז|נא|ז|נג", "שלישי|ז|נד|ז|נט"}, Rows(#12/14/2023#, False))
    End Sub
End Class
