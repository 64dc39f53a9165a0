''' <summary>
''' A WinForms user control that shows one selected day as both a Hebrew date and a civil date,
''' through linked combo boxes for Hebrew day, month and year, civil day, month and year, weekday
''' and the week's Torah portion. Every user change is turned into a Julian day number in SelJd, by
''' HDTNJD, LDTNJD or plain day arithmetic, and then passed to aaRefresh. aaRefresh converts SelJd
''' back into both calendars, sets every combo and raises Date_Changed. NoEvents stays True while
''' aaRefresh writes to the combos, so the handlers ignore those programmatic changes. Hebrew dates
''' rest on a lazily filled table of each year's first day, built from the per-year length codes of
''' Siman_Year, while civil dates use closed formulas that switch from Julian to Gregorian in
''' October 1582. Init reads ListHyearFirstYear and SelJd, so both must be set before it is called.
''' </summary>
Public Class HebGreDatePicker
    ''' <summary>
    ''' Raised only at the end of a completed aaRefresh, after SelJd holds the new day; the early
    ''' exit for a too-small Hebrew year raises nothing.
    ''' </summary>
    Public Delegate Sub Date_ChangedEventHandler()
    Public Event Date_Changed As Date_ChangedEventHandler

    Private P As String = "٠١٢٣٤٥٦٧٨٩"
    ''' <summary>
    ''' Set by the constructor's number check; when False, aaRefresh pins every date to one fixed
    ''' JD, Siman_Year shows a message and Parasha returns "P".
    ''' </summary>
    Dim Password_Is_True As Boolean = True

    ''' <summary>
    ''' One of the l* codes below; it chooses Hebrew letters or digits in the lists, the month-name
    ''' language and the reading direction.
    ''' </summary>
    Private InterfaceLanguage As Byte

    ''' <summary>
    ''' Hebrew year shown at index 0 of CmbHyear; CmbLyear index 0 holds this year minus 3761, so
    ''' with the constructor's 5600 the civil list starts at 1839.
    ''' </summary>
    Public ListHyearFirstYear As Integer
    Dim ListLyearFirstYear As Integer
    ''' <summary>
    ''' JD of 1 Tishrei for years 1 to 7000, filled on first use by SetJdFirstDayOfYear; a 0 in slot
    ''' 1 marks the table as not yet built.
    ''' </summary>
    Private JdFirstDayOfYear(7000) As Integer '0 will be blank.

    ''' <summary>
    ''' The handlers compute it for 12:00 with zone 0, which makes it a whole number.
    ''' </summary>
    Public SelJd As Double
    Public Hyear As Short
    Private Hmonth As Short
    Private Hday As Short
    Private Lyear As Short
    Private Lmonth As Short
    Private Lday As Short
    ''' <summary>
    ''' Weekday 1 (Sunday) to 7 (Saturday), as JdToDay returns it.
    ''' </summary>
    Private Wd As Short
    Private NumWeeks As Short
    Private Hrs As Single
    ''' <summary>
    ''' Starts True so nothing reacts to the combos until the first aaRefresh has filled them.
    ''' </summary>
    Private NoEvents As Boolean = True

    ''' <summary>
    ''' Month 1 is Tishrei; in a leap year months 6 and 7 are the two Adars and every later month is
    ''' one number higher.
    ''' </summary>
    Structure Hebrew_Date
        Dim Day As Short
        Dim Month As Short
        Dim Year As Short
        Dim Hours As Double
    End Structure

    ''' <summary>
    ''' Of these fields only nTimeZone, nSummer and sRegion are read in this class, through TP.
    ''' </summary>
    Structure PlaceProperties
        Dim HebName As String
        Dim EngName As String
        Dim nLongitude As Single
        Dim nLatitude As Single
        Dim nTimeZone As Single
        Dim nSummer As Single
        Dim iHeight As Integer
        Dim iCandleLight As Integer
        Dim sRegion As String 'Israel הארץ
        Dim sTag As String 'NOTUSED!!!
        Dim Seconds_addition_to_Sunrise As String
        Dim Seconds_addition_to_Sunset As String
    End Structure

    ''' <summary>
    ''' Values for InterfaceLanguage; any language without its own branch falls back to a Hebrew or
    ''' English default depending on the method.
    ''' </summary>
    Private Const lEnglish As Byte = 0
    Private Const lHebrew As Byte = 1
    Private Const lRussian As Byte = 2
    Private Const lFrench As Byte = 3
    Private Const lSpanish As Byte = 4
    Private Const lYiddish As Byte = 5
    Private Const lPersian As Byte = 6

    ''' <summary>
    ''' Order matters: ResetCombox sizes the day list from HebMonthDaysCount(Hyear, Hmonth), builds
    ''' the year lists from ListHyearFirstYear and chooses text by InterfaceLanguage, so all three
    ''' are set first.
    ''' </summary>
    Public Sub Init(ByVal InterfaceLang As Byte)
        ListLyearFirstYear = ListHyearFirstYear - 3761
        NJDTHD(SelJd, 0, 0, Hyear, Hmonth, Hday, Hrs)
        NJDTLD(SelJd, 0, 0, Lyear, Lmonth, Lday, Hrs)
        InterfaceLanguage = InterfaceLang
        ResetCombox()
        If InterfaceLanguage = lHebrew Then
            Me.RightToLeft = Windows.Forms.RightToLeft.Yes
            Me.ToolTip1.SetToolTip(Me.BtnToday, "עבור ליום נוכחי !")
        Else
            Me.RightToLeft = Windows.Forms.RightToLeft.No
            Me.ToolTip1.SetToolTip(Me.BtnToday, "Go Today !")
        End If
        aaRefresh(SelJd)
    End Sub

    ''' <summary>
    ''' Filled only by the constructor: zone 0, no summer time, region "Israel", so IsChool is False
    ''' and portions follow the Israel reading.
    ''' </summary>
    Private TP As New PlaceProperties
    ''' <summary>
    ''' Rebuilds every combo from one JD and is the single place SelJd is committed; all handlers
    ''' end by calling it.
    ''' </summary>
    Public Sub aaRefresh(ByRef JD As Double)
        NoEvents = True

        ' Clamps to the range JdToHebDate converts and beeps when clamped; JD is ByRef, so the
        ' caller's value is clamped too.
        If JD > 2529999 Then
            JD = 2529999 : Beep()
        End If
        If JD < 347998 Then
            JD = 347998
            Beep()
        End If

        ' Pins the date when the constructor's number check failed.
        If Password_Is_True = False Then
            JD = 2220000
        End If

        ' Both conversions write Hrs; the Hebrew one runs last and its value stays.
        NJDTLD(JD, TP.nTimeZone, TP.nSummer, Lyear, Lmonth, Lday, Hrs)
        NJDTHD(JD, TP.nTimeZone, TP.nSummer, Hyear, Hmonth, Hday, Hrs)

        ' The year combo starts at ListHyearFirstYear, so an earlier year would need a negative
        ' index; the combos keep reacting, so another date can be picked.
        If Hyear < ListHyearFirstYear Then
            MsgBox("השנה העברית קטנה מדי Hyear =" + Hyear.ToString)
            NoEvents = False
            Exit Sub
        End If

        ' For example 5784 with the first year 5600 selects index 184.
        Me.CmbHyear.SelectedIndex = Hyear - ListHyearFirstYear
        ' Runs before the month text is set, so a change between plain and leap year has already
        ' rebuilt the month list.
        ChangeHyear()

        ' CmbWeekDay holds "-" at index 0, so each index equals the weekday number 1 to 7.
        Me.CmbWeekDay.SelectedIndex = JdToDay(JD, TP.nTimeZone + TP.nSummer)

        ' Adds the 30th day, written as the list writes it, when the list was built for a 29-day
        ' month.
        If Me.CmbHday.Items.Count - 1 < Hday - 1 Then
            If InterfaceLanguage = lHebrew Then Me.CmbHday.Items.Add("ל") Else Me.CmbHday.Items.Add("30")
        End If
        ' The day list starts at day 1, so the index is one less than the day.
        Me.CmbHday.SelectedIndex = Hday - 1
        If InterfaceLanguage = lHebrew Then
            Me.CmbHmonth.Text = HebMonthName(Hyear, Hmonth).Replace("'", "׳")
        Else
            Me.CmbHmonth.Text = HebMonthNameEng(Hyear, Hmonth)
        End If

        Me.CmbLday.SelectedIndex = Lday
        Me.CmbLmonth.SelectedIndex = Lmonth

        ' For example 2024 with ListLyearFirstYear 1839 selects index 185.
        Me.CmbLyear.SelectedIndex = Lyear - ListLyearFirstYear

        ' The Double JD is rounded into WeekNum_Update's Long parameter; the noon JDs the handlers
        ' build are already whole.
        WeekNum_Update(JD)

        Wd = JdToDay(JD, TP.nTimeZone + TP.nSummer)

        ' Cleared before the event is raised, so a host that reacts by changing the date gets
        ' working combos.
        NoEvents = False

        SelJd = JD
        RaiseEvent Date_Changed()
    End Sub
    ''' <summary>
    ''' Wraps into 0 up to 24; Int floors, so FNW24(-2) = -2 - (-1)*24 = 22.
    ''' </summary>
    Public Function FNW24(ByVal W As Double) As Double '0<w<24
        Return W - Int(W / 24) * 24
    End Function

    ''' <summary>
    ''' Keeps the fractional part in 0 up to 1; Int floors, so Fnw1(-0.25) = 0.75.
    ''' </summary>
    Public Function Fnw1(ByVal W As Double) As Double '0<w<1
        Return W - Int(W)
    End Function

    ''' <summary>
    ''' Turns a JD into a civil date; JD 2451545 traces to N 2451558, O 2453082, P 6715, LA 14, day
    ''' 1, month 13 wrapped to 1, year 2000, i.e. 1 January 2000.
    ''' </summary>
    Public Sub NJDTLD(ByVal JD As Double, ByVal TimeZone As Single, ByVal Summer As Short, _
                      ByRef Ly As Short, ByRef Lm As Short, ByRef Ld As Short, ByRef Hours As Single)
        ' Out-of-range input leaves all outputs as the caller passed them.
        If Math.Abs(JD) > 1.0E+10 Then Exit Sub
        Hours = Fnw1(JD + 0.5) * 24 + TimeZone + Summer
        Hours = FNW24(Hours)
        Dim I As Integer
        Dim J, L As Integer
        Dim LA As Integer
        Dim N, O, P As Integer

        ' Assigning to an Integer rounds to the nearest whole day, so 2451545.3 becomes 2451545.
        J = JD + (TimeZone + Summer) / 24
        I = 2299161
        ' Below 2299161, the noon JD of 15 October 1582 by JDg, the day is read as Julian; from it
        ' on the Gregorian century correction L is added.
        If J >= I Then
            L = Int((J - 1867216 - 0.25) / 36524.25)
            N = J + 1 + L - Int(0.25 * L)
        Else
            N = J
        End If
        O = N + 1524
        P = Int(6680 + ((O - 2439870) - 122.1) / 365.25)
        J = 365 * P + Int(0.25 * P)
        LA = Int((O - J) / 30.6001)
        I = O - J - Int(30.6001 * LA)
        L = LA - 1
        ' LA of 14 or 15 means January or February, which this scheme counts as months 13 and 14
        ' of the previous March-based year.
        If L > 12 Then

            L = L - 12
        End If
        ' Months 3 to 12 belong to the year P - 4716, hence the extra step back.
        N = P - 4715
        If L > 2 Then
            N = N - 1
        End If
        Lm = L
        Ld = I
        Ly = N
    End Sub

    ''' <summary>
    ''' Unpacks JdToHebDate into separate outputs; the 1E+50 value returns early and leaves the
    ''' outputs unchanged.
    ''' </summary>
    Public Sub NJDTHD(ByVal JD As Double, ByVal TimeZone As Single, ByVal Summer As Short, _
                                ByRef Hy As Short, ByRef Hm As Short, ByRef Hd As Short, ByRef Hrs As Single)
        If JD = 1.0E+50 Then Exit Sub

        Dim MyHebrew_Date As Hebrew_Date
        MyHebrew_Date = JdToHebDate(JD, TimeZone + Summer)
        Hy = MyHebrew_Date.Year
        Hm = MyHebrew_Date.Month
        Hd = MyHebrew_Date.Day
        Hrs = MyHebrew_Date.Hours
    End Sub

    ''' <summary>
    ''' Finds the week number of the selected day, reloads the year-dependent lists when the year
    ''' changed and selects that week's portion.
    ''' </summary>
    Private Sub WeekNum_Update(ByVal NJD As Long)
        Static OldYear As Short
        Dim Dayes As Integer
        Dim NewYearDate As Double = 0
        ' 1 Tishrei at 12:00 with zone 0 gives a whole JD.
        HDTNJD(NewYearDate, 0, 0, Hyear, 1, 1, 12)
        Dim NewYearWd As Short = JdToDay(NewYearDate, TP.nSummer + TP.nTimeZone)
        ' Weeks run Sunday to Saturday: with 1 Tishrei on Monday (2), the Saturday 5 days later
        ' gives 5+2-1 = 6, week 1, and the next Sunday gives 7, week 2.
        Dayes = NJD - NewYearDate + NewYearWd - 1
        NumWeeks = Int(Dayes / 7) + 1
        ' OldYear starts at 0, so the first call always rebuilds the lists.
        If Hyear <> OldYear Then
            CmbShabatNameReset()
            OldYear = Hyear
            CmbHmonthReset()
        End If
        Me.CmbShabatName.SelectedIndex = NumWeeks - 1

    End Sub

    ''' <summary>
    ''' Clears and refills every list; the portion and month lists depend on Hyear, so Hyear and
    ''' Hmonth must already be set.
    ''' </summary>
    Public Sub ResetCombox()
        Dim I As Short = 0
        Me.CmbHday.Items.Clear()
        Me.CmbLmonth.Items.Clear()
        Me.CmbWeekDay.Items.Clear()
        Me.CmbHyear.Items.Clear()
        Me.CmbLyear.Items.Clear()
        Me.CmbLday.Items.Clear()

        ' Items 0 to 32 plus "+" at 33; LDTNJD takes any such day linearly, so 0 January is 31
        ' December and 32 January is 1 February.
        For I = 0 To 32
            Me.CmbLday.Items.Add(I.ToString)
        Next I
        Me.CmbLday.Items.Add("+")
        Me.CmbLday.MaxDropDownItems = Me.CmbLday.Items.Count

        ' Sized for the current month; aaRefresh and the month handler later add or remove the
        ' 30th as months change.
        For I = 1 To HebMonthDaysCount(Hyear, Hmonth)
            If InterfaceLanguage = lHebrew Or InterfaceLanguage = lYiddish Then
                ' Marks are stripped, so 15 shows as טו instead of ט״ו.
                Me.CmbHday.Items.Add(Gim(I).Replace("׳", "").Replace("״", ""))
            Else
                Me.CmbHday.Items.Add(I)
            End If
        Next I
        Me.CmbHday.MaxDropDownItems = Me.CmbHday.Items.Count

        ' Both year lists grow together item by item, so one index means the same year in each,
        ' the civil one 3761 lower.
        For I = ListHyearFirstYear To 6000
            If InterfaceLanguage <> lHebrew Then
                Me.CmbHyear.Items.Add(I)
            Else
                ' Without marks, so 5784 shows as התשפד, the form ArcGim reads back.
                Me.CmbHyear.Items.Add(Gim(I).Replace("׳", "").Replace("״", ""))
            End If
            Me.CmbLyear.Items.Add(I - 3761)
        Next I

        ' "-" at index 0 and "+" at index 13 let the month handler step into the previous December
        ' or next January.
        Me.CmbLmonth.Items.Add("-")
        For I = 1 To 12
            Me.CmbLmonth.Items.Add(LangLoaziMonthName(I, InterfaceLanguage))
        Next I
        Me.CmbLmonth.Items.Add("+")
        Me.CmbLmonth.MaxDropDownItems = Me.CmbLmonth.Items.Count

        ' "-" at 0 and "+" at 8 move across weeks: from Tuesday (3), "-" goes back 3 days to
        ' Saturday and "+" forward 5 days to Sunday.
        Me.CmbWeekDay.Items.Add("-")
        For I = 1 To 7
            Me.CmbWeekDay.Items.Add(Me.WeekDayNameLang(I, InterfaceLanguage))
        Next I
        Me.CmbWeekDay.Items.Add("+")

        CmbShabatNameReset()
        CmbHmonthReset()
    End Sub

    ''' <summary>
    ''' Maps 1 to 7 (Sunday to Saturday) to a name; out-of-range values give "אין", except in
    ''' Yiddish, where they give an empty string.
    ''' </summary>
    Public Function WeekDayNameLang(ByRef i As Short, ByVal MyLanguage As Byte) As String
        WeekDayNameLang = ""

        Select Case MyLanguage
            Case lEnglish
                Select Case i
                    Case 1 : WeekDayNameLang = "Sunday"
                    Case 2 : WeekDayNameLang = "Monday"
                    Case 3 : WeekDayNameLang = "Tuesday"
                    Case 4 : WeekDayNameLang = "Wednesday"
                    Case 5 : WeekDayNameLang = "Thursday"
                    Case 6 : WeekDayNameLang = "Friday"
                    Case 7 : WeekDayNameLang = "Saturday "
                    Case Else : WeekDayNameLang = "אין"
                End Select
            Case lPersian
                Select Case i
                    Case 1 : WeekDayNameLang = "یکشنبه"
                    Case 2 : WeekDayNameLang = "دوشنبه"
                    Case 3 : WeekDayNameLang = "سه شنبه"
                    Case 4 : WeekDayNameLang = "چهارشنبه"
                    Case 5 : WeekDayNameLang = "پنجشنبه"
                    Case 6 : WeekDayNameLang = "جمعه"
                    Case 7 : WeekDayNameLang = "شبات"
                    Case Else : WeekDayNameLang = "אין"
                End Select
            Case lYiddish
                Select Case i
                    Case 1 : WeekDayNameLang = "זונטאג"
                    Case 2 : WeekDayNameLang = "מאנטאג"
                    Case 3 : WeekDayNameLang = "דינסטאג"
                    Case 4 : WeekDayNameLang = "מיטוואך"
                    Case 5 : WeekDayNameLang = "דאנערשטאג"
                    Case 6 : WeekDayNameLang = "פרייטאג"
                    Case 7 : WeekDayNameLang = GM("שב^ק")
                End Select

            ' Hebrew and every language without its own case land here.
            Case Else
                Select Case i
                    Case 1 : Return "ראשון"
                    Case 2 : Return "שני"
                    Case 3 : Return "שלישי"
                    Case 4 : Return "רביעי"
                    Case 5 : Return "חמישי"
                    Case 6 : Return "שישי"
                    Case 7 : Return "שבת "
                End Select
                Return "אין"
        End Select
    End Function

    ''' <summary>
    ''' Turns each ^ into a double-quote character, so "שב^ק" becomes שב"ק.
    ''' </summary>
    Public Function GM(ByVal Str As String) As String
        'לחילוף סופי הדיות
        Return Replace(Str, "^", """")
    End Function

    ''' <summary>
    ''' Each name takes 4 characters, counted from the right: L = 1 starts at 46 ("Jan") and L = 12
    ''' at 2 ("Dec").
    ''' </summary>
    Public Function LmonthNameEng(ByRef L As Short) As String
        Dim X As String = " Dec Nov Oct Sep Aug Jul Jun May Apr Mar Feb Jan"
        Return Mid(X, 50 - L * 4, 3)
    End Function

    ''' <summary>
    ''' Every language gets the English abbreviation.
    ''' </summary>
    Public Function LangLoaziMonthName(ByVal Month As Short, ByVal MyLanguage As Byte) As String
        Return Me.LmonthNameEng(Month)
    End Function

    ''' <summary>
    ''' Fills MonthDaysNum(1..13), which needs at least 14 slots; base lengths alternate 30 and 29
    ''' from Tishrei, giving 354 days in a plain year and 384 in a leap year before the Siman_Year
    ''' adjustment.
    ''' </summary>
    Public Sub SetNumDaysMonth(ByVal Hy As Short, ByRef MonthDaysNum() As Short)
        Dim Cheshban As Boolean = True
        Dim Leap As Boolean = IsLeap(Hy)
        Dim I As Short

        If Leap = False Then 'No Leap

            For I = 1 To 12
                If I Mod 2 = 0 Then MonthDaysNum(I) = 29
                If I Mod 2 = 1 Then MonthDaysNum(I) = 30
            Next
            MonthDaysNum(13) = 0
        ElseIf Leap = Cheshban Then
            For I = 1 To 13
                Dim Cheshban2 As Short = 0
                If I < 6 Then Cheshban2 = 0 Else Cheshban2 = 1
                If (I + Cheshban2) Mod 2 = 0 Then MonthDaysNum(I) = 29
                If (I + Cheshban2) Mod 2 = 1 Then MonthDaysNum(I) = 30
            Next
        End If

        ' Only months 2 and 3 vary: -1 makes both 29 (353 or 383 days), 1 makes both 30 (355 or
        ' 385), and 0 leaves 29 and 30.
        Select Case Siman_Year(Hy)
            Case -1 'חסר
                MonthDaysNum(2) = 29
                MonthDaysNum(3) = 29
            Case 1 'שלם
                MonthDaysNum(2) = 30
                MonthDaysNum(3) = 30
        End Select
    End Sub

    ''' <summary>
    ''' Built once on the first Siman_Year call and kept for the life of the control.
    ''' </summary>
    Dim Siman_Num As String
    ''' <summary>
    ''' Reads one digit per Hebrew year and returns it minus 1: '0' gives -1, '1' gives 0, '2' gives
    ''' 1.
    ''' </summary>
    Private Function Siman_Year(ByVal Hy As Short) As Short
        If Hy <= 0 Then MsgBox("Hy=0") : Return 0
        If Siman_Num = Nothing Then
            'Siman_Year = 0 - קבוע
            'Siman_Year = -1 - חסר
            'Siman_Year = 1  - שלם
            If Password_Is_True = False Then MsgBox("You must have password! . call 03-5550100 !") : Return Nothing
            Siman_Num = "22012210210212012201202120122012210210212021201220122102012210212012201220120122102210212012021201220122102102120212012021201220122102102120212012201220120122102120122012021221020122102120120212012021221021022102120120212012201221021202120120122012201221021021201220120212012201221021021202120120212210201221021201220122012012210221021201201220122012210210212021201202120122012210210212021201220122012012210212012201202122102012210212012021201202122102102210212012021201220122102102210212"
            Siman_Num += "01220122012210210212012201202120122012210210212021201202122102012210210212021201220122102210212012012201220122102102120212012021201220122102102120212012201220120122102120122012012201220122102120120212012021221021022102120120212012201221021022102120122012201201221021201220120212012201221021021202120120212210201221021021202120122012210221021201201220122012210210212021201202120122012210210212021201202120122012210212012201201220122012210212012012201202122102102210212012021201220122102102210212012201220120122102120122012021201220122102"
            Siman_Num += "102120212012021221020122102102120212012201221020122102120122012201221021021202120120212012201221021021202120120212012201221021201220120122012201221021201201220120212210210221021201202120122012210210221021201220122012012210212012201201220122012210210212021201202122102012210210212021201220122102012210212012201220122102102120212012021201220122102102120212012021201220122102102120212012201220122102120120122012021221021022102120120212012201221021022102120120212012201221021201220120122012201221021021202120120212210201221021021202120122012"
            Siman_Num += "21020122102120122012201201221021202120120212012201221021021202120120212012201221021021202120122012201201221021201220120212210210221021201202120122012210210221021201202120122012210212012201201220122012210210212012201202122102012210210212021201202122102012210212012201220120122102120212012012201220122102102120212012021201220122102102120212012201220120122102120122012021221021022102120120212012201221021022102120120212012201221021021202120122012201221021021201220120212210201221021021202120"
            Siman_Num += "120212210201221021201220122012012210212021201201220122012210210212021201202120122012210210212021201220122012012210212012201201220122102210212012021201220122102102210212012021201220122102102120212012201220122102102120122012021221020122102102120212012021221020122102120120212012201221021202120120122012201221021021202120120212012201221021021202120120212012201221021201220120122012210221021201202120122012210210221021201202120122012210210212021201220122012012210212012201202122102012210210212"
            Siman_Num += "02120120212210201221021201202120122012210210221021201220122012210210212021201202120122012210210212021201202120122012210212012201201220122102210212012012201220122102102210212012021201220122102102120212012201220120122102120122012012201220122102102120212012021221020122102120120212012201221021022102120122012201221021021202120120212012201221021021202120120212012201221021021202120122012210221021201201220122012210210221021201202120122012210210212021201220120122012210212012201201220122012210210212021201202122102012210212012021201220122102"
            Siman_Num += "102210212012201220120122102120212012021201220122102102120212012021201220122102102120212012201221022102102120122012201221021022102120120212012201221021021202120120212012201221021201220120122012201221021021201220120212210201221021201202120120212210210221021201220122012012210212021201201220122012210210212021201202120122012210210212021201220122102012210212012201220122102102210212012021201220122102102120212012021201220122102102120212012201220122102102120122012021221020122102120120212012021"
            Siman_Num += "22102102210212012201220120122102120212012012201220122102102120212012021201220122102102120212012201221020122102120122012201201221022102120120212012201221021021202120120212012201221021021202120122012201221021021201220120212210201221021201202120120212210210221021201202120122012210212021201201220122012210210212012201202120122012210210212021201202122102012210212012201220120122102210212012021201220122102102120212012021201220122102102120212012201220120122102120122012021221020122102120120212012021221021022102120120212012201221021022102120"
            Siman_Num += "1220122012210210212012201202120122012210210212021201202122102012210212012201220120122102210212012012201220122102102120212012021201220122102102120212012201220120122102120122012012201220122102120120212012021221021022102120120212012201221021022102120122012201221021021201220120212012201221021021202120120212210201221021021202120122012210221021201201220122012210210212021201202120122012210210212021201220122012012210212012201201220122012210212012021201202122102102210212012021201220122102102210212"
            Siman_Num += "0122012201201221021201220120212012201221021021202120120212210201221021021202120122012210221021201201220122012210210212021201202120122012210210212021201202120122012210212012201201220122012210212012012201202122102102210212012021201220122102102210212012201220120122102120122012021201220122102102120212012021221020122102102120212012201221020122102120122012201221021021202120120212012201221021021202120120212012201221021021202120122012201221021201201220120212210210221021201202120122012210210221021201220122012012210212012201201220122012"
            Siman_Num += "210210212021201202122102012210210212021201220122102012210212012201220120122102120212012021201220122102102120212012021201220122102102120212012201220122102120120122012021221021022102120120212012201221021022102120120212012201221021201220120122012201221021021201220120212210201221021021202120122012210201221021201220122012012210212021201202120122012210210212021201202120122012210210212021201220122012012210212012201202122102102210212012021201220122102102210212012021201220122102120122012012201"
            Siman_Num += "22012210210212012201202122102012210210212021201202122102012210212012201220120122102120212012012201220122102102120212012021201220122102102120212012201220120122102120122012021221021022102120120212012201221021022102120120212012201221021021202120122012201221021021201220120212210201221021021202120120212210201221021201202120122012210212021201201220122012210210212021201202120122012210210212021201220122012012210212012201201220122102210212012021201220122102102210212012021201220122102102120212012201220120122102120122012021221020122102102120"
            Siman_Num += "2120120212210201221021201202120122012210212021201201220122012210210212021201202120122012210210212021201202120122012210212012201201220122102210212012012201220122102102210212012021201220122102102120212012201220120122102120122012021221020122102102120212012021221020122102120120212012201221021022102120122012201221021021202120120212012201221021021202120120212012201221021201220120122012210221021201201220122012210210221021201202120122012210210212021201220122012012210212012201201220122012210210"
            Siman_Num += "2120212012021221020122102120120212012201221021022102120122012201221021021202120120212012201221021021202120120212012201221021021202120122012210221021201201220122012210210221021201202120122012210210212021201202120122012210212012201201220122012210210212021201202122102012210212012021201220122102102210212012201220120122102120212012021201220122102102120212012021201"
        End If

        ' Mid counts from 1, so year 1 reads the first character.
        Return Val(Mid(Siman_Num, Hy, 1)) - 1
    End Function

    ''' <summary>
    ''' Leap years sit at these places in the 19-year cycle: 5784 Mod 19 = 8, leap; 5785 Mod 19 = 9,
    ''' plain.
    ''' </summary>
    Public Function IsLeap(ByVal Hy As Short) As Boolean
        Select Case Hy Mod 19
            Case 0, 3, 6, 8, 11, 14, 17 : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' -9999 matches no year, so the first call always fills month_len.
    ''' </summary>
    Private OldHebMonthDaysCountHy As Short = -9999
    Dim month_len(13) As Short
    ''' <summary>
    ''' Recomputes only when the year differs from the last call; in a plain year month 13 returns
    ''' 0.
    ''' </summary>
    Public Function HebMonthDaysCount(ByVal Hyear As Short, ByVal Hmonth As Short) As Short
        If OldHebMonthDaysCountHy <> Hyear Then
            SetNumDaysMonth(Hyear, month_len)
            OldHebMonthDaysCountHy = Hyear
        End If
        Return month_len(Hmonth)
    End Function

    ''' <summary>
    ''' Writes a number in Hebrew letters: 5784 gives ה׳ then ת, ש, פ, ד, and gershayim before the
    ''' last letter, ה׳תשפ״ד; 5000 gives ה׳ אלפים.
    ''' </summary>
    Public Function Gim(ByVal Number As Short) As String
        Dim I, J As Short
        Dim GimNumbers(22) As String
        Dim Str1 As String = ""
        Dim GimM As String = ""
        Dim Letters As String
        Dim N As Short
        Dim T3, MinHaEleph As Short
        Dim N1 As Short
        N = Number
        ' Above 9999 gives "####", 0 a fixed phrase, and negatives are written for their absolute
        ' value with "-" appended.
        If N > 9999 Then GimM = "####" : Return GimM
        If N = 0 Then GimM = "לפני הבריאה" : Return GimM
        If N < 0 Then MinHaEleph = -1 : N = Math.Abs(N)
        Letters = "אבגדהוזחטיכלמנסעפצקרשת"
        For I = 1 To 9
            GimNumbers(I) = CStr(I)
        Next I
        For I = 1 To 9
            ' GimNumbers(1..22) holds 1-9, 10-90 and 100-400, the values of the letters at the
            ' same positions in Letters.
            GimNumbers(I + 9) = (I * 10)
        Next I
        For I = 1 To 4
            GimNumbers(I + 18) = (I * 100)
        Next I
        ' Thousands digit as a letter with a geresh, e.g. 5 becomes ה׳.
        J = Int(N / 1000)
        If J >= 1 Then Str1 = Mid(Letters, J, 1) + "׳"
        N1 = (N Mod 1000)
        If N1 = 0 Then
            If J = 1 Then GimM = " אלף"
            If J > 1 Then GimM = Str1 + " אלפים"
            If (MinHaEleph = -1) Then GimM = GimM + "-"
        Else
            ' One ת here and a second from the loop cover up to 800: 999 gives תתקצט.
            If N1 >= 400 Then Str1 = Str1 + "ת" : N1 = N1 - 400
            T3 = 22
            Dim CurrGim As Short
            ' Walks the values from 400 down to 1, taking each letter at most once while it still
            ' fits; the check on T3 = 0 ends the walk.
            Do
                CurrGim = GimNumbers(T3)
                If T3 = 0 Then Exit Do
                If N1 >= CurrGim Then Str1 = Str1 + Mid(Letters, T3, 1) : N1 = N1 - CurrGim
                T3 -= 1
            Loop

            ' Ending יה becomes טו and ending יו becomes טז, so 15 gives טו and 115 gives קטו.
            If Len(Str1) > 1 Then
                If Mid(Str1, Len(Str1), 1) = "ה" And Mid(Str1, Len(Str1) - 1, 1) = "י" Then Str1 = Strings.Left(Str1, Len(Str1) - 2) + "טו"
                If Mid(Str1, Len(Str1), 1) = "ו" And Mid(Str1, Len(Str1) - 1, 1) = "י" Then Str1 = Strings.Left(Str1, Len(Str1) - 2) + "טז"
            End If
            ' Zeramat is the thousands geresh's position, 0 without one, so Len - Zeramat counts
            ' the letters after it; two or more get gershayim before the last.
            Dim Zeramat As Short
            Zeramat = InStr(Str1, "׳")
            If Len(Str1) - Zeramat >= 2 Then Str1 = Strings.Left(Str1, Len(Str1) - 1) + "״" + Strings.Right(Str1, 1)
            ' A single letter, alone or after the thousands geresh, gets a geresh.
            If Len(Str1) - Zeramat = 1 Then Str1 = Str1 + "׳"
            GimM = Str1
            If (MinHaEleph = -1) Then GimM = GimM + "-"
        End If
        Return GimM
    End Function

    ''' <summary>
    ''' Year for which ShabatNameUpdate last rebuilt the lists; it does the same check as
    ''' WeekNum_Update with its own record.
    ''' </summary>
    Dim OldHebSimanYear As Short
    Private Sub ShabatNameUpdate()
        If Hyear <> OldHebSimanYear Then
            CmbShabatNameReset()
            OldHebSimanYear = Hyear
            CmbHmonthReset()
        End If
    End Sub

    ''' <summary>
    ''' (JD - 5) Mod 7 maps 0 to 7, so 1 is Sunday and 7 Saturday: 2451545, 1 January 2000, gives 0,
    ''' so 7.
    ''' </summary>
    Public Function JdToDay(ByVal JD As Double, ByVal TimeZone As Single) As Short
        Dim tb As Integer
        tb = Int(JD - TimeZone / 24)
        JdToDay = ((JD - 5) Mod 7)
        If JdToDay = 0 Then JdToDay = 7
    End Function

    ''' <summary>
    ''' Packs four values into a Hebrew_Date.
    ''' </summary>
    Public Function HebrewDate(ByVal Hy As Short, ByVal Hm As Short, ByVal Hd As Short, ByVal Hrs As Double) As Hebrew_Date
        HebrewDate.Year = Hy
        HebrewDate.Month = Hm
        HebrewDate.Day = Hd
        HebrewDate.Hours = Hrs
    End Function

    Private Sub CmbShabatNameReset()
        Dim Hd As Hebrew_Date
        Dim HD0 As Hebrew_Date
        HD0 = HebrewDate(Hyear, 1, 1, 12)

        Dim JD As Double = HebDateToJd(HD0, 0)

        Dim FirstWd As Short = JdToDay(JD, 0)
        Dim D As Short = YearDaysCount(Hyear)
        ' The Short assignment rounds: 354 days gives 51.57 then 52, so the loop makes 53 entries;
        ' 385 days gives 56, so 57 entries.
        Dim L As Short = D / 7 + 1
        Me.CmbShabatName.Items.Clear()
        Dim N As String
        Dim I As Short
        Dim NewJD As Double
        For I = 0 To L
            NewJD = JD + I * 7
            Hd = JdToHebDate(NewJD, 0)
            If InterfaceLanguage = lHebrew Then
                N = Parasha(Hd, IsChool(TP)).Trim.Replace("^", "״")
            Else
                N = ParashaEng(Hd, IsChool(TP))
            End If
            Me.CmbShabatName.Items.Add(N)
        Next I
    End Sub

    ''' <summary>
    ''' Looks up a portion in the sorted Parasha column of a resource table loaded once; a name not
    ''' found comes back unchanged, otherwise its English or Hebrew column.
    ''' </summary>
    Friend Function ChangeParashaName(ByVal MyParasha As String, ByVal Eng As Boolean) As String
        Static ParashotData As DataTable
        Static ParashotView As DataView
        If ParashotData Is Nothing Then
            ParashotData = ConvertTextToDataTable(My.Resources.Resource1.Parashot_Data)
            ParashotView = ParashotData.DefaultView
            ParashotView.Sort = "Parasha"
        End If
        Dim Index As Short = ParashotView.Find(MyParasha)
        If Index = -1 Then Return MyParasha
        If Eng Then Return ParashotView(Index)("English").ToString
        Return ParashotView(Index)("Hebrew").ToString
    End Function

    ''' <summary>
    ''' Same week lookup as Parasha, then translated by ChangeParashaName.
    ''' </summary>
    Public Function ParashaEng(ByVal Hdate As Hebrew_Date, ByVal Chool As Boolean) As String
        Dim MyParasha As String = Parasha(Hdate, Chool)
        Return ChangeParashaName(MyParasha, True)
    End Function

    Public Function ConvertTextToDataTable(ByVal AllText As String) As DataTable
        ConvertTextToDataTable = New DataTable

        Dim TableStr() As String = Split(AllText, vbCrLf)
        Dim E1() As String = Split(TableStr(0), vbTab)
        Dim E2() As String = Split(TableStr(1), vbTab)
        If E1.Length = E2.Length And 0 Then
            AllText = "<Table Name:> blablabla" + vbCrLf + AllText
            TableStr = Split(AllText, vbCrLf)
        End If
        Dim Str1 As String = TableStr(0)
        Str1 = Str1.Replace("<Table Name:>", "")
        ConvertTextToDataTable.TableName = Str1

        Dim ColName As String()
        Dim ColType As String()
        ColName = Split(TableStr(1), vbTab)
        ColType = Split(TableStr(2), vbTab)


        Dim I As Short, J As Short
        Dim MyType As Type
        For I = 0 To UBound(ColName)
            If I > 0 Then
                ' A name equal to the one before it gets "A" appended so both columns can exist.
                If ColName(I) = ColName(I - 1) Then ColName(I) = ColName(I) + "A"
            End If
            ' A type entry that is missing (index error, caught) or unknown (Nothing) gives a
            ' String column.
            MyType = System.Type.GetType("System.String")
            Try
                MyType = System.Type.GetType("System." + ColType(I))
            Catch ex As Exception
                MyType = System.Type.GetType("System.String")
            End Try
            If MyType Is Nothing Then MyType = System.Type.GetType("System.String")
            ConvertTextToDataTable.Columns.Add(ColName(I), MyType)
        Next I

        Dim RowLineStr As String()
        Dim NewRow As DataRow
        Dim str As String
        For I = 3 To UBound(TableStr)
            RowLineStr = Split(TableStr(I), vbTab)
            ' A row with fewer fields than columns ends the reading, so a trailing empty line
            ' stops it.
            If UBound(RowLineStr) < UBound(ColName) Then Exit For
            NewRow = ConvertTextToDataTable.NewRow
            For J = 0 To UBound(ColName)
                str = ConvertTextToDataTable.Columns(J).DataType.ToString
                ' Empty fields become False or 0 for Boolean and Int16 columns; other types stay
                ' DBNull.
                If RowLineStr(J).ToString = "" Then
                    Select Case str
                        Case "System.Boolean" : RowLineStr(J) = "False" : NewRow(J) = CBool(RowLineStr(J))
                        Case "System.Int16" : RowLineStr(J) = "0" : NewRow(J) = 0
                    End Select
                Else
                    ' "^^" stands for an empty string and "$$" for a line break.
                    If RowLineStr(J) = "^^" Then RowLineStr(J) = ""
                    RowLineStr(J) = RowLineStr(J).Replace("$$", vbCrLf)
                    NewRow(J) = RowLineStr(J)
                End If
            Next
            ConvertTextToDataTable.Rows.Add(NewRow)
        Next I

    End Function

    ''' <summary>
    ''' 0-based week of the year with weeks running Sunday to Saturday, the week holding 1 Tishrei
    ''' being 0; the same count WeekNum_Update makes, minus one.
    ''' </summary>
    Public Function WeeksNum(ByVal MyHebDate As Hebrew_Date) As Short
        Dim JD01, JD02 As Integer
        Dim FirstWd As Short
        JD01 = HebDateToJd(HebrewDate(MyHebDate.Year, 1, 1, 12))
        FirstWd = JdToDay(JD01, 0)

        JD02 = HebDateToJd(HebrewDate(MyHebDate.Year, MyHebDate.Month, MyHebDate.Day, 12))
        Dim D As Short
        D = JD02 - JD01 + FirstWd - 1

        Return Int(D / 7)

    End Function
    ''' <summary>
    ''' Three-letter year sign: weekday letter of 1 Tishrei, kind letter, weekday letter of 15
    ''' Nisan, e.g. Thursday, complete, Tuesday gives השג.
    ''' </summary>
    Public Function YearSimanString(ByVal Hy As Short) As String
        Dim SimanSign As Short = Siman_Year(Hy)
        Dim SimanStr As String = ""
        Dim LeapSign As Boolean = True
        Select Case SimanSign
            Case -1 : SimanStr = "ח" 'חסר
            Case 0 : SimanStr = "כ" 'כסדרן
            Case 1 : SimanStr = "ש" 'שלם
        End Select

        Dim HMonthDay As Short
        Dim FirstDay As Short

        ' Gim of 1 to 7 is one letter with a geresh, removed by the final Replace.
        FirstDay = JdToDay(HebDateToJd(HebrewDate(Hy, 1, 1, 12)), 0)
        Dim Leap As Boolean
        Leap = IsLeap(Hy)
        ' 15 Nisan is month 7 in a plain year and month 8 in a leap year.
        If Leap = False Then
            Dim JD10 As Double
            JD10 = HebDateToJd(HebrewDate(Hy, 7, 15, 12))
            HMonthDay = JdToDay(JD10, 0)
        ElseIf Leap = LeapSign Then
            Dim JD10 As Double
            JD10 = HebDateToJd(HebrewDate(Hy, 8, 15, 12))
            HMonthDay = JdToDay(JD10, 0)
        End If

        Return (Gim(FirstDay) + SimanStr + Gim(HMonthDay)).Replace("׳", "")
    End Function
    Dim Parashot As DataTable

    ''' <summary>
    ''' The year sign plus " פשוטה" or " מעוברת" names a column of the portions table and the week
    ''' number picks its row; outside Israel a non-empty column with " חו״ל" added wins.
    ''' </summary>
    Public Function Parasha(ByVal MyHebDate As Hebrew_Date, ByVal Chool As Boolean) As String
        If Password_Is_True = False Then Return "P"
        ' Loaded once from the resource and then reused.
        If Parashot Is Nothing Then
            Parashot = ConvertTextToDataTable(My.Resources.Resource1.Parashot_14_Kinds)
        End If

        Dim WeekNum As Short
        WeekNum = WeeksNum(MyHebDate)
        Dim SimanStr As String = YearSimanString(MyHebDate.Year)

        Dim Leap As Boolean = IsLeap(MyHebDate.Year)
        If Leap = False Then
            SimanStr += " פשוטה"
        ElseIf Leap = True Then
            SimanStr += " מעוברת"
        End If

        Parasha = Parashot.Rows(WeekNum).Item(SimanStr)

        If Chool Then
            Dim ParashaOutHa As String = Parashot.Rows(WeekNum).Item(SimanStr & " חו״ל").ToString
            If ParashaOutHa.Trim <> "" Then Parasha = ParashaOutHa
        End If

        Parasha = Parasha.Trim

    End Function
    ''' <summary>
    ''' Finds the year from the first-day table, then the month by subtracting month lengths; Num1 =
    ''' 10 estimates year 2, whose start lies past day 10, so it steps back to year 1 and gives 11
    ''' Tishrei 1.
    ''' </summary>
    Public Function JdToHebDate(ByVal JD As Double, ByVal TimeZone As Single) As Hebrew_Date
        If JdFirstDayOfYear(1) = 0 Then
            SetJdFirstDayOfYear()
        End If

        ' Outside the table's range, and also at 347998 itself, the result is 1 Tishrei 1 at hour
        ' 0.
        If JD <= 347998 Or JD > 2529999 Then
            JdToHebDate.Day = 1
            JdToHebDate.Month = 1
            JdToHebDate.Year = 1
            JdToHebDate.Hours = 0

            Exit Function
        End If

        'Day 0 is 1 Tishrey 1
        Dim I As Short
        Dim IntJD As Integer

        Dim Num1 As Integer
        Dim Hstart As Double
        Dim HJday As Integer
        Dim HJDtmp As Double
        Dim MonthDays(13) As Short
        Dim Year_len As Short
        Dim SystemJewishYearLen As Double

        ' Converts to local time before splitting into day and hour.
        JD = JD - TimeZone / 24

        JdToHebDate.Hours = Fnw1(JD + 0.5) * 24

        ' JD days start at noon, so adding 0.5 before Int gives the local civil day.
        IntJD = Int(JD + 0.5)


        Num1 = IntJD - 347998
        SystemJewishYearLen = 365.2422118946605

        ' The estimate lands at or above the true year, so the loop below only needs to walk down.
        JdToHebDate.Year = CInt(Num1 / SystemJewishYearLen) + 2


        Hstart = JdFirstDayOfYear(JdToHebDate.Year) - 347998
        Do While Num1 < Hstart
            JdToHebDate.Year -= 1

            Hstart = JdFirstDayOfYear(JdToHebDate.Year) - 347998
        Loop

        ' Month lengths of the found year decide where each month ends.
        SetNumDaysMonth(JdToHebDate.Year, MonthDays)

        HJDtmp = Hstart
        HJday = Hstart
        If IsLeap(JdToHebDate.Year) = False Then
            Year_len = 12
        Else
            Year_len = 13
        End If
        ' Stops at the first month whose end lies past Num1; Day is then the offset from that
        ' month's start plus 1.
        For I = 1 To Year_len
            JdToHebDate.Month = I
            If Num1 < (HJday + MonthDays(I)) Then Exit For
            HJDtmp = HJDtmp + MonthDays(I) : HJday = HJDtmp

        Next I
        JdToHebDate.Day = 1 + Num1 - HJday
    End Function

    ''' <summary>
    ''' Only the exact region text "Israel", after trimming, counts as Israel.
    ''' </summary>
    Public Function IsChool(ByVal TP As PlaceProperties) As Boolean
        If Trim(TP.sRegion) = "Israel" Then Return False Else Return True
    End Function

    ''' <summary>
    ''' Lists 12 or 13 month names for Hyear in the interface's script, with ' turned into a geresh.
    ''' </summary>
    Private Sub CmbHmonthReset()
        Dim S As String
        Dim I As Integer
        Dim N As Short
        N = MonthsCount(Hyear)
        Me.CmbHmonth.Items.Clear()

        For I = 1 To N
            If InterfaceLanguage = lHebrew Or InterfaceLanguage = lYiddish Then
                S = HebMonthName(Hyear, I).Replace("'", "׳")
            Else
                S = HebMonthNameEng(Hyear, I)
            End If
            Me.CmbHmonth.Items.Add(S)
        Next
        Me.CmbHmonth.MaxDropDownItems = N
    End Sub

    ''' <summary>
    ''' In a leap year months 7 to 12 move up one and Adar A and Adar B take 6 and 7; slot 0 holds a
    ''' placeholder.
    ''' </summary>
    Public Function HebMonthName(ByVal Hyear As Short, ByVal Hmonth As Short) As String
        Dim I As Short
        Dim MonthHeb(14) As String
        MonthHeb(0) = "חודש"
        MonthHeb(1) = "תשרי"
        MonthHeb(2) = "מרחשוון"
        MonthHeb(3) = "כסליו"
        MonthHeb(4) = "טבת"
        MonthHeb(5) = "שבט"
        MonthHeb(6) = "אדר"
        MonthHeb(7) = "ניסן"
        MonthHeb(8) = "אייר"
        MonthHeb(9) = "סיוון"
        MonthHeb(10) = "תמוז"
        MonthHeb(11) = "מנחם אב"
        MonthHeb(12) = "אלול"
        MonthHeb(13) = ""

        If IsLeap(Hyear) Then
            For I = 13 To 8 Step -1
                MonthHeb(I) = MonthHeb(I - 1)
            Next I
            MonthHeb(6) = "אדר א'"
            MonthHeb(7) = "אדר ב'"
            MonthHeb(14) = ""
        End If
        Return MonthHeb(Hmonth)
    End Function

    Public Function HebMonthNameEng(ByVal Hyear As Short, ByVal Hmonth As Short) As String
        Dim I As Short
        Dim MonthHeb(14) As String
        MonthHeb(0) = "Month"
        MonthHeb(1) = "Tishre"
        MonthHeb(2) = "Heshvan"
        MonthHeb(3) = "Kislev"
        MonthHeb(4) = "Teveth"
        MonthHeb(5) = "Shevat"
        MonthHeb(6) = "Adar"
        MonthHeb(7) = "Nisan"
        MonthHeb(8) = "Iyyar"
        MonthHeb(9) = "Sivan"
        MonthHeb(10) = "Tamuz"
        MonthHeb(11) = "Av"
        MonthHeb(12) = "Elul"
        MonthHeb(13) = ""

        If IsLeap(Hyear) Then
            For I = 13 To 8 Step -1
                MonthHeb(I) = MonthHeb(I - 1)
            Next I
            MonthHeb(6) = "Adar A"
            MonthHeb(7) = "Adar B"
            MonthHeb(14) = ""
        End If
        Return MonthHeb(Hmonth)
    End Function

    ''' <summary>
    ''' 13 in a leap year, otherwise 12.
    ''' </summary>
    Public Function MonthsCount(ByVal Hyear As Short)
        If IsLeap(Hyear) Then
            Return 13
        Else
            Return 12
        End If
    End Function

    ''' <summary>
    ''' Day index plus 1 is the day; the year and month stay, and the new noon JD goes through
    ''' aaRefresh.
    ''' </summary>
    Private Sub CmbHday_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbHday.SelectedIndexChanged
        If NoEvents Then Exit Sub
        If Hday <> CmbHday.SelectedIndex + 1 Then
            Hday = CmbHday.SelectedIndex + 1
            HDTNJD(SelJd, 0, 0, Hyear, Hmonth, Hday, 12)
            aaRefresh(SelJd)
            sender.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Before recomputing, adds or removes the 30th in the day list to match the new month.
    ''' </summary>
    Private Sub CmbHmonth_SelectedIndexChanged(ByVal sender As Object, _
       ByVal e As System.EventArgs) Handles CmbHmonth.SelectedIndexChanged
        If NoEvents Then Exit Sub
        If Hmonth = Me.CmbHmonth.SelectedIndex + 1 Then Exit Sub
        Hmonth = Me.CmbHmonth.SelectedIndex + 1
        Select Case HebMonthDaysCount(Hyear, Hmonth)
            Case 29 : If Me.CmbHday.Items.Count = 30 Then Me.CmbHday.Items.RemoveAt(29)
            Case 30
                If Me.CmbHday.Items.Count = 29 Then
                    If InterfaceLanguage = lHebrew Then Me.CmbHday.Items.Add("ל") Else Me.CmbHday.Items.Add("30")
                End If
        End Select
        Me.CmbHday.MaxDropDownItems = Me.CmbHday.Items.Count
        ' The day is kept, so moving 30 Kislev to a 29-day Tevet counts one day past Tevet's end
        ' and lands on 1 Shevat.
        HDTNJD(SelJd, 0, 0, Hyear, Hmonth, Hday, 12)
        aaRefresh(SelJd)
        sender.Focus()
    End Sub

    ''' <summary>
    ''' Writes the result into the ByRef JD; hours 12 with zone 0 give a whole day number.
    ''' </summary>
    Public Sub HDTNJD(ByRef JD As Double, ByVal TimeZone As Single, ByVal Summer As Short, _
                        ByVal Hy As Short, ByVal Hm As Short, ByVal Hd As Short, ByVal Hrs As Single)
        Dim MyHD As Hebrew_Date
        MyHD.Year = Hy
        MyHD.Month = Hm
        MyHD.Day = Hd
        MyHD.Hours = Hrs
        JD = HebDateToJd(MyHD, TimeZone + Summer)
    End Sub

    ''' <summary>
    ''' Each year starts where the previous one ends, so year I+1 = start of I + YearDaysCount(I),
    ''' from 347998 for year 1.
    ''' </summary>
    Private Sub SetJdFirstDayOfYear()
        JdFirstDayOfYear(1) = 347998
        Dim I As Short
        For I = 1 To 6999
            JdFirstDayOfYear(I + 1) = JdFirstDayOfYear(I) + YearDaysCount(I)
        Next I
    End Sub


    ''' <summary>
    ''' 354 or 384 plus the Siman_Year code, so 353 to 355 or 383 to 385 days.
    ''' </summary>
    Public Function YearDaysCount(ByVal Hyear As Short) As Short 'Days num in year
        Dim Cheshban As Boolean = True
        Dim Leap As Boolean = IsLeap(Hyear)
        If Leap = False Then
            YearDaysCount = 354 + Siman_Year(Hyear)
        ElseIf Leap = Cheshban Then
            YearDaysCount = 384 + Siman_Year(Hyear)
        End If
    End Function

    ''' <summary>
    ''' Adds month lengths and days to the year's start; 11 Tishrei 1 at 12:00 gives 347998 + 10 =
    ''' 348008, which JdToHebDate maps back to the same date.
    ''' </summary>
    Public Function HebDateToJd(ByVal HebDate As Hebrew_Date, Optional ByVal TimeZone As Single = 0) As Double
        If JdFirstDayOfYear(1) = 0 Then SetJdFirstDayOfYear()

        'Jdays from epoch (jan 1, 4713 b.c.) to 1 tishrey of Bereshet year
        Dim I As Short
        Dim MonthDays(13) As Short
        HebDateToJd = JdFirstDayOfYear(HebDate.Year)

        SetNumDaysMonth(HebDate.Year, MonthDays)

        For I = 1 To HebDate.Month - 1
            HebDateToJd = HebDateToJd + MonthDays(I)
        Next I

        HebDateToJd = HebDateToJd + HebDate.Day - 1

        ' At 12:00 with zone 0 this adds nothing, so the result is a whole JD.
        HebDateToJd = HebDateToJd + (HebDate.Hours - 12 - TimeZone) / 24

    End Function

    ''' <summary>
    ''' Numeric value of one Hebrew letter; final forms, marks and any other text give 0.
    ''' </summary>
    Public Function LetterValue(ByVal Letter As String) As Short

        Select Case Letter
            Case "" : Return 0
            Case "א" : Return 1
            Case "ב" : Return 2
            Case "ג" : Return 3
            Case "ד" : Return 4
            Case "ה" : Return 5
            Case "ו" : Return 6
            Case "ז" : Return 7
            Case "ח" : Return 8
            Case "ט" : Return 9
            Case "י" : Return 10
            Case "כ" : Return 20
            Case "ל" : Return 30
            Case "מ" : Return 40
            Case "נ" : Return 50
            Case "ס" : Return 60
            Case "ע" : Return 70
            Case "פ" : Return 80
            Case "צ" : Return 90
            Case "ק" : Return 100
            Case "ר" : Return 200
            Case "ש" : Return 300
            Case "ת" : Return 400
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' Reads the marked-off year text back: התשפד gets a geresh after ה, splits into ה and תשפד,
    ''' and sums 5000 + 400 + 300 + 80 + 4 = 5784.
    ''' </summary>
    Public Function ArcGim(ByVal GimStr As String) As Short
        ' Expects the thousands letter followed by a geresh, which the year lists leave out and
        ' which is then put back; shorter text, or a first letter whose thousands a Short can't
        ' hold (מ and above, as in תשצ with no thousands letter), shows a message and returns 0.
        If GimStr.Length < 2 OrElse LetterValue(GimStr.Substring(0, 1)) * 1000 > Short.MaxValue Then
            MsgBox("ArcGim לא חושב")
            Exit Function
        End If
        If GimStr.Substring(1, 1) <> "׳" Then GimStr = GimStr.Insert(1, "׳")
        Dim Parts() As String
        Parts = Split(GimStr, "׳")
        ArcGim = LetterValue(Parts(0)) * 1000
        Dim I As Short
        For I = 0 To Parts(1).Length - 1
            ArcGim += LetterValue(Parts(1).Substring(I, 1))
        Next I
    End Function

    ''' <summary>
    ''' Reacts only to Enter; Hebrew text goes through ArcGim, other text through Short.TryParse.
    ''' </summary>
    Private Sub CmbHyear_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CmbHyear.KeyDown
        If e.KeyCode <> Keys.Return Then Exit Sub
        Dim TypedYear As Short
        If InterfaceLanguage = lHebrew Then
            TypedYear = ArcGim(Me.CmbHyear.Text)
        Else
            Short.TryParse(Me.CmbHyear.Text, TypedYear)
        End If
        ' Text that names no year of the year table (letters, a number too large) leaves the
        ' date as it is.
        If TypedYear < 1 Or TypedYear > UBound(JdFirstDayOfYear) Then Exit Sub
        Hyear = TypedYear
        ChangeHyear()
        HDTNJD(SelJd, 0, 0, Hyear, Hmonth, Hday, 12)
        aaRefresh(SelJd)
    End Sub

    ''' <summary>
    ''' Index plus ListHyearFirstYear is the year; the month and day numbers are kept.
    ''' </summary>
    Private Sub CmbHyear_SelectedIndexChanged(ByVal sender As Object, _
       ByVal e As System.EventArgs) Handles CmbHyear.SelectedIndexChanged
        If NoEvents Then Exit Sub
        If Hyear = ListHyearFirstYear + Me.CmbHyear.SelectedIndex Then Exit Sub
        Hyear = ListHyearFirstYear + Me.CmbHyear.SelectedIndex
        ChangeHyear()

        HDTNJD(SelJd, 0, 0, Hyear, Hmonth, Hday, 12)
        aaRefresh(SelJd)
        sender.Focus()
    End Sub

    ''' <summary>
    ''' 0 until ChangeHyear first runs, which then builds the month list outright.
    ''' </summary>
    Dim OldHyear As Integer
    ''' <summary>
    ''' Reloads the month list only when the year switches between plain and leap and the selected
    ''' month sits at or after Adar, then reselects it by its old name.
    ''' </summary>
    Private Sub ChangeHyear()
        Dim oldHmonth As String = Me.CmbHmonth.Text
        If OldHyear = 0 Then
            CmbHmonthReset()
        Else 'if hyear changed & hmonth =leap month
            If SignYear(Hyear) = "פשוטה" And SignYear(OldHyear) = "מעוברת" And Hmonth > 6 Then CmbHmonthReset() : Me.CmbHmonth.Text = oldHmonth
            If SignYear(Hyear) = "מעוברת" And SignYear(OldHyear) = "פשוטה" And Hmonth > 5 Then CmbHmonthReset() : Me.CmbHmonth.Text = oldHmonth
        End If

        OldHyear = Hyear
    End Sub

    Public Function SignYear(ByVal Hyear As Short) As String
        If IsLeap(Hyear) Then Return "מעוברת"
        Return "פשוטה"
    End Function

    ''' <summary>
    ''' Jumps to the chosen week and keeps the weekday: with 1 Tishrei on Monday (2), week 1 and
    ''' Saturday (7) give 1 Tishrei + 5.
    ''' </summary>
    Private Sub CmbShabatName_SelectedIndexChanged(ByVal sender As Object, _
       ByVal e As System.EventArgs) Handles CmbShabatName.SelectedIndexChanged
        If NoEvents Then Exit Sub
        Dim OldItem As Integer
        If OldItem = Me.CmbShabatName.SelectedIndex + 1 Then Exit Sub
        OldItem = Me.CmbShabatName.SelectedIndex + 1

        Dim SelWd As Integer = Me.CmbWeekDay.SelectedIndex
        Dim BereshetNJD As Double
        HDTNJD(BereshetNJD, 0, 0, Hyear, 1, 1, 12)
        Dim WD1 As Integer = JdToDay(BereshetNJD, Me.TP.nTimeZone + Me.TP.nSummer)

        SelJd = BereshetNJD + 7 * (OldItem - 1) + (SelWd - WD1)
        aaRefresh(SelJd)
        sender.Focus()
    End Sub
    ''' <summary>
    ''' Index is the day itself; 0 or a day past the month's end rolls into the neighbouring month
    ''' through LDTNJD.
    ''' </summary>
    Private Sub CmbLday_SelectedIndexChanged(ByVal sender As Object, _
           ByVal e As System.EventArgs) Handles CmbLday.SelectedIndexChanged
        If NoEvents Then Exit Sub
        If Lday = Me.CmbLday.SelectedIndex Then Exit Sub
        Lday = Me.CmbLday.SelectedIndex

        LDTNJD(SelJd, 0, 0, Lyear, Lmonth, Lday, 12)
        aaRefresh(SelJd)

        sender.Focus()
    End Sub
    ''' <summary>
    ''' The day is kept, so 31 January moved to February 2000 becomes 31 February, which LDTNJD
    ''' counts as 2 March.
    ''' </summary>
    Private Sub CmbLmonth_SelectedIndexChanged(ByVal sender As Object, _
       ByVal e As System.EventArgs) Handles CmbLmonth.SelectedIndexChanged
        If NoEvents Then Exit Sub
        With Me.CmbLmonth
            If Lmonth = .SelectedIndex Then Exit Sub
            If .SelectedIndex = 0 Then
                Lyear -= 1
                Lmonth = 12
            ElseIf .SelectedIndex = 13 Then
                Lyear += 1
                Lmonth = 1
            Else
                Lmonth = .SelectedIndex
            End If
            LDTNJD(SelJd, 0, 0, Lyear, Lmonth, Lday, 12)
            aaRefresh(SelJd)

            sender.Focus()
        End With

    End Sub
    ''' <summary>
    ''' Enter with a number applies it as the civil year.
    ''' </summary>
    Private Sub CmbLyear_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CmbLyear.KeyDown
        If e.KeyCode <> Keys.Return Then Exit Sub
        Dim TypedYear As Short
        ' Text that is not a number in a year's range (letters, a number too large) leaves the
        ' date as it is.
        If Not Short.TryParse(Me.CmbLyear.Text, TypedYear) Then Exit Sub
        Lyear = TypedYear
        LDTNJD(SelJd, 0, 0, Lyear, Lmonth, Lday, 12)
        aaRefresh(SelJd)
    End Sub

    ''' <summary>
    ''' Index plus ListLyearFirstYear is the civil year.
    ''' </summary>
    Private Sub CmbLyear_SelectedIndexChanged(ByVal sender As Object, _
       ByVal e As System.EventArgs) Handles CmbLyear.SelectedIndexChanged
        If NoEvents Then Exit Sub
        If Lyear = Me.CmbLyear.SelectedIndex + ListLyearFirstYear Then Exit Sub
        Lyear = Me.CmbLyear.SelectedIndex + ListLyearFirstYear
        LDTNJD(SelJd, 0, 0, Lyear, Lmonth, Lday, 12)
        aaRefresh(SelJd)

        sender.Focus()
    End Sub
    ''' <summary>
    ''' Shifts by the difference in weekdays, keeping any fraction of SelJd.
    ''' </summary>
    Private Sub CmbWeekDay_SelectedIndexChanged(ByVal sender As Object, _
       ByVal e As System.EventArgs) Handles CmbWeekDay.SelectedIndexChanged
        If NoEvents Then Exit Sub
        If JdToDay(SelJd, TP.nSummer + TP.nTimeZone) = Me.CmbWeekDay.SelectedIndex Then Exit Sub
        SelJd = SelJd + Me.CmbWeekDay.SelectedIndex - JdToDay(SelJd, TP.nSummer + TP.nTimeZone)
        aaRefresh(SelJd)
        sender.Focus()

    End Sub
    ''' <summary>
    ''' Today's local date at 12:00 with zone 0.
    ''' </summary>
    Private Sub BtnToday_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnToday.Click
        LDTNJD(SelJd, 0, 0, Now.Year, Now.Month, Now.Day, 12)
        aaRefresh(SelJd)
    End Sub

    ''' <summary>
    ''' Compares the given number with a fixed value and sets the place to zone 0, no summer time,
    ''' Israel.
    ''' </summary>
    Public Sub New(ByVal PasswordNum As Long)
        Password_Is_True = PasswordNum = 2345604793847321
        InitializeComponent()
        TP.nSummer = 0
        TP.nTimeZone = 0
        TP.sRegion = "Israel"

        ListHyearFirstYear = 5600
    End Sub

    ''' <summary>
    ''' Gregorian date to the JD of its midnight: 1 January 2000 becomes month 13 of 1999 and sums
    ''' to 2451544.5.
    ''' </summary>
    Public Function JDg(ByVal Ly As Short, ByVal Lm As Short, ByVal Ld As Short) As Double
        'Grigorian
        If Lm < 3 Then Lm += 12 : Ly -= 1
        JDg = Ld + (153 * Lm - 457) \ 5 + Int(365.25 * Ly) - Int(Ly * 0.01) + _
        Int(Ly * 0.0025) + 1721118.5
    End Function
    ''' <summary>
    ''' Julian date to the JD of its midnight: 4 October 1582 gives 2299159.5.
    ''' </summary>
    Public Function JDj(ByVal Ly As Short, ByVal Lm As Short, ByVal Ld As Short) As Double
        'Julian
        If Lm < 3 Then Lm += 12 : Ly -= 1
        JDj = Ld + (153 * Lm - 457) \ 5 + Int(365.25 * Ly) + 1721116.5
    End Function

    ''' <summary>
    ''' Adds the hour, so 12:00 at zone 0 turns the midnight .5 into a whole JD.
    ''' </summary>
    Public Sub LDTNJD(ByRef JD As Double, ByVal TimeZone As Single, ByVal Summer As Short, _
             ByVal Ly As Short, ByVal Lm As Short, ByVal Ld As Short, ByVal hrs As Single)
        ' Year, month and day packed as one number: up to 4 October 1582 (1582.1004) is Julian;
        ' any later date is Gregorian.
        If Ly + (Lm / 100) + (Ld / 10000) > 1582.1004 Then
            JD = JDg(Ly, Lm, Ld)
        Else
            JD = JDj(Ly, Lm, Ld)
        End If
        JD = JD + (hrs - TimeZone - Summer) / 24

    End Sub
End Class
