' Converts between Julian day numbers and civil calendar dates and times, and turns a Julian day
' into display text for a place and a chosen view. LDTNJD and NJDTLD are the core pair. One maps a
' local year, month, day and hour to a UT Julian day through JDg or JDj, and the other reverses
' it. Most other routines go through them, or through JdToDay for the weekday. AutoSummerTime
' builds a 0 or 1 summer-time flag from regional rules on top of those conversions. JdToZman is
' the main entry point: it splits a "View/Topic" string and routes to civil, time, Hebrew-calendar
' or study-schedule formatting, applying the place's zone and summer offset throughout.
Imports System.globalization
Imports System.Math
Public Module ModCivilDate

    Private P As String = ChrW(&H660) & ChrW(&H661) & ChrW(&H662) & ChrW(&H663) & ChrW(&H664) & ChrW(&H665) & ChrW(&H666) & ChrW(&H667) & ChrW(&H668) & ChrW(&H669)

    ''' <summary>
    ''' Returns the UT Julian day of a local Date. The function's own return variable is passed
    ''' ByRef to LDTNJD, which writes the result into it, and the time of day goes in as decimal
    ''' hours. TimeZone is subtracted inside LDTNJD, so a local 12:00 with TimeZone 2 yields the JD
    ''' of 10:00 UT.
    ''' </summary>
    Function DateToJD(ByVal MyDate As Date, ByVal TimeZone As Single) As Double
        Dim MyTime As Double = MyDate.TimeOfDay.TotalHours

        LDTNJD(DateToJD, TimeZone, 0, MyDate.Year, MyDate.Month, MyDate.Day, MyTime + 0.0000000001)

    End Function

    ''' <summary>
    ''' Maps a day between civil month/day and a second scheme of twelve months in the same year. It
    ''' turns the date into a day number within the year, then walks the other scheme's month
    ''' lengths. OldToNew True reads OldMonth and OldDay and writes NewMonth and NewDay; False does
    ''' the reverse. Both schemes total 365 days, or 366 when Lyear is a Gregorian leap year, so a
    ''' valid date maps into the other scheme.
    ''' </summary>
    Public Sub NewLdate(ByVal Lyear As Short, ByRef OldMonth As Short, ByRef OldDay As Short, ByRef NewMonth As Short, ByRef NewDay As Short, ByRef OldToNew As Boolean)
        ' Index 0 of both arrays stays 0; months use indices 1 to 12.
        Dim LmonthSize(12) As Short
        Dim GmonthSize(12) As Short
        Const VarMonth As String = "31 28 31 30 31 30 31 31 30 31 30 31 "
        Const DirectionOfCalculation As Boolean = True
        Dim DaysBefore As Short
        Dim LMonay, GMonay As Short
        Dim X As Short
        Dim Y As Short
        For X = 1 To 12
            ' Each month length sits in a three-character slot of VarMonth, so month X starts at
            ' position X * 3 - 2: month 2 reads "28" from position 4.
            Y = CShort(Val(Mid$(VarMonth, X * 3 - 2, 2)))
            If X = 2 Then
                ' The three tests run in order and the last match wins: 1900 gives 28, 2000 gives
                ' 29, 2024 gives 29.
                If (Lyear Mod 4 = 0) Then Y = 29
                If (Lyear Mod 100 = 0) Then Y = 28
                If (Lyear Mod 400 = 0) Then Y = 29
            End If
            LmonthSize(X) = Y
        Next X
        For X = 1 To 12
            ' Mod binds tighter than +, so odd months get 31 days and even months 30, which sums
            ' to 366 before month 11 is adjusted.
            GmonthSize(X) = 30 + X Mod 2
            ' Month 11 is cut to 30 days in a common year, bringing the total to 365, and kept at
            ' 31 in a Gregorian leap year so the total matches the civil 366.
            If X = 11 Then
                GmonthSize(X) = 30
                If (Lyear Mod 4 = 0) Then GmonthSize(X) = 31
                If (Lyear Mod 100 = 0) Then GmonthSize(X) = 30
                If (Lyear Mod 400 = 0) Then GmonthSize(X) = 31
            End If
        Next X
        DaysBefore = 0
        ' A Boolean tested against Case 0 matches False. So False converts from the second scheme
        ' to civil, and True (DirectionOfCalculation) converts from civil to the second scheme.
        Select Case OldToNew
            Case 0
                LMonay = 0
                ' LMonay becomes the day number in the year. The walk that follows needs it
                ' between 1 and the year's total, or Y + 1 goes past index 12.
                For Y = 1 To NewMonth - 1
                    LMonay = LMonay + GmonthSize(Y)
                Next Y
                LMonay = LMonay + NewDay
                Y = 0
                DaysBefore = 0
                ' DaysBefore holds the running count of days before month Y + 1.
                Do While DaysBefore + LmonthSize(Y + 1) < LMonay
                    Y = Y + 1
                    DaysBefore = DaysBefore + LmonthSize(Y)
                Loop
                OldMonth = Y + 1
                OldDay = LMonay - DaysBefore
            Case DirectionOfCalculation
                GMonay = 0
                ' Example for a common year: civil 1 March gives GMonay = 31 + 28 + 1 = 60. The
                ' walk stops after month 1 (31 days) because 31 + 30 is not below 60, so NewMonth
                ' = 2 and NewDay = 60 - 31 = 29.
                For Y = 1 To OldMonth - 1
                    GMonay = GMonay + LmonthSize(Y)
                Next Y
                GMonay = GMonay + OldDay
                Y = 0
                Do While DaysBefore + GmonthSize(Y + 1) < GMonay
                    Y = Y + 1
                    DaysBefore = DaysBefore + GmonthSize(Y)
                Loop
                NewMonth = Y + 1
                NewDay = GMonay - DaysBefore
        End Select
    End Sub
#Region "Cross Cule Functions"
    ''' <summary>
    ''' Converts a UT Julian day to a local Date on the OLE Automation date scale, whose day 0 is
    ''' midnight at the start of 30 December 1899, JD 2415018.5.
    ''' </summary>
    Function JdToDate(ByVal JD As Double, ByVal TimeZone As Single) As Date
        ' Any error, such as a value FromOADate rejects, lands at L0 and gives 9999-09-09 00:00 as
        ' the result.
        On Error GoTo L0
        Dim mDate As Double
        ' The constants sum to the scale offset: -2500000 + 84982 - 0.5 = -2415018.5. TimeZone in
        ' hours becomes days through the division by 24.
        mDate = JD - 2500000 + 84982 - 0.5 + TimeZone / 24
        JdToDate = Date.FromOADate(mDate)
        Exit Function
L0:
        JdToDate = New Date(9999, 9, 9)
    End Function

#End Region
    Private myCal As Calendar = System.Globalization.CultureInfo.InvariantCulture.Calendar
    ''' <summary>
    ''' Gives the clock time in decimal hours, ignoring milliseconds and the date: 13:30:36 gives 13
    ''' + 0.5 + 0.01 = 13.51.
    ''' </summary>
    Public Function Date_To_Hour(ByVal D As Date) As Single
        Date_To_Hour = D.Hour + D.Minute / 60 + D.Second / 3600
    End Function

    ''' <summary>
    ''' Maps a weekday number from 1 (Sunday) to 7 (Saturday), as JdToDay returns it, to a name.
    ''' Language 0 gives English, and 5 and 6 have their own tables. Every other code, including 1,
    ''' falls to the Hebrew names at the end. Out-of-range numbers give a Hebrew fallback text in
    ''' all tables except language 5, which keeps the empty string set before the Select.
    ''' </summary>
    Public Function WeekDayNameLang(ByRef i As Short, ByVal MyLanguage As Byte) As String
        Dim DayNum As Short
        DayNum = i

        WeekDayNameLang = ""
        Select Case MyLanguage
            Case 0
                Select Case DayNum
                    Case 1
                        WeekDayNameLang = "Sunday"
                    Case 2
                        WeekDayNameLang = "Monday"
                    Case 3
                        WeekDayNameLang = "Tuesday"
                    Case 4
                        WeekDayNameLang = "Wednesday"
                    Case 5
                        WeekDayNameLang = "Thursday"
                    Case 6
                        WeekDayNameLang = "Friday"
                    Case 7
                        WeekDayNameLang = "Saturday "
                    Case Else
                        WeekDayNameLang = "אין"
                End Select
            Case 6
                Select Case DayNum
                    Case 1
                        WeekDayNameLang = "یکشنبه"
                    Case 2
                        WeekDayNameLang = "دوشنبه"
                    Case 3
                        WeekDayNameLang = "سه شنبه"
                    Case 4
                        WeekDayNameLang = "چهارشنبه"
                    Case 5
                        WeekDayNameLang = "پنجشنبه"
                    Case 6
                        WeekDayNameLang = "جمعه"
                    Case 7
                        WeekDayNameLang = "شبات"
                    Case Else
                        WeekDayNameLang = "אין"
                End Select
            Case 5
                Select Case DayNum
                    Case 1
                        WeekDayNameLang = "זונטאג"
                    Case 2
                        WeekDayNameLang = "מאנטאג"
                    Case 3
                        WeekDayNameLang = "דינסטאג"
                    Case 4
                        WeekDayNameLang = "מיטוואך"
                    Case 5
                        WeekDayNameLang = "דאנערשטאג"
                    Case 6
                        WeekDayNameLang = "פרייטאג"
                    Case 7
                        ' GM turns the ^ into a double quote character, so the name can hold a
                        ' quote without doubling it inside the literal.
                        WeekDayNameLang = GM("שב^ק")
                End Select
            Case Else
                Select Case DayNum
                    Case 1
                        WeekDayNameLang = "ראשון"
                    Case 2
                        WeekDayNameLang = "שני"
                    Case 3
                        WeekDayNameLang = "שלישי"
                    Case 4
                        WeekDayNameLang = "רביעי"
                    Case 5
                        WeekDayNameLang = "חמישי"
                    Case 6
                        WeekDayNameLang = "שישי"
                    Case 7
                        WeekDayNameLang = "שבת "
                    Case Else
                        WeekDayNameLang = "אין"
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Returns 1 when JD falls in summer time for TP's region and 0 otherwise; unknown regions get
    ''' 0. Each rule finds its transition instants as UT Julian days. It builds a local
    ''' standard-time moment with LDTNJD, mostly at 2:00, then shifts it to a chosen weekday with
    ''' JdToDay. The locals are Static and keep their values between calls, but each branch assigns
    ''' every value it reads earlier in the same call.
    ''' </summary>
    Function AutoSummerTime(ByVal JD As Double, ByVal TP As CSS.PlaceProperties) As Short
        Static LYear As Short
        Static LMonth As Short
        Static H1JD As Double
        Static JdSummerEnd As Double
        Static JdSummerStart As Double
        Static H2JD As Double
        Static DayOfWeek, LDay As Short
        Static MyHours As Single
        Static Hyear, HMonth, HDay As Short
        ' StandardTP carries only the zone, with summer set to 0, so the weekday tests use
        ' standard local time whatever TP.nSummer holds.
        Dim StandardTP As CSS.PlaceProperties
        StandardTP = New CSS.PlaceProperties
        StandardTP.nTimeZone = TP.nTimeZone
        StandardTP.nSummer = 0
        ' Only LYear from this call is used afterwards, and the Israel branch replaces it with a
        ' year derived from the Hebrew date.
        NJDTLD(JD, TP.nTimeZone, 0, LYear, LMonth, LDay, MyHours)
        Select Case TP.sRegion
            Case "US", "Canada"
                LDTNJD(H1JD, TP.nTimeZone, 0, LYear, 3, 1, 2)

                DayOfWeek = JdToDay(H1JD, StandardTP.nSummer + StandardTP.nTimeZone)
                ' Taking 1 as Sunday, H1JD - DayOfWeek + 1 is the Sunday on or before 1 March.
                ' Adding 14, or 7 when 1 March is itself a Sunday, gives the second Sunday of
                ' March, the start of summer time.
                If DayOfWeek > 1 Then
                    JdSummerStart = H1JD - DayOfWeek + 1 + 14
                Else
                    JdSummerStart = H1JD - DayOfWeek + 1 + 7
                End If

                LDTNJD(H2JD, TP.nTimeZone, 0, LYear, 10, 31, 2)

                DayOfWeek = JdToDay(H2JD, StandardTP.nSummer + StandardTP.nTimeZone)
                ' The Sunday on or before 31 October plus 7 is the first Sunday of November, the end
                ' of summer time.
                JdSummerEnd = H2JD - DayOfWeek + 1 + 7
            Case "Europe"
                ' Going back DayOfWeek - 1 days from 31 March, and below from 31 October, gives
                ' the last Sunday of each month. If 31 March is a Wednesday (4), the start is 28
                ' March.
                LDTNJD(H1JD, TP.nTimeZone, 0, LYear, 3, 31, 2)
                DayOfWeek = JdToDay(H1JD, StandardTP.nSummer + StandardTP.nTimeZone)
                JdSummerStart = H1JD - DayOfWeek + 1

                LDTNJD(H2JD, TP.nTimeZone, 0, LYear, 10, 31, 2)
                DayOfWeek = JdToDay(H2JD, StandardTP.nSummer + StandardTP.nTimeZone)
                JdSummerEnd = H2JD - DayOfWeek + 1
            Case "Cairo"
                LDTNJD(H1JD, TP.nTimeZone, 0, LYear, 4, 30, 2)
                DayOfWeek = JdToDay(H1JD, StandardTP.nSummer + StandardTP.nTimeZone)
                ' Day 6 is Friday, so this is the Friday of 30 April's Sunday-based week. When
                ' that Friday lies after 30 April, a week is taken off, giving the last Friday of
                ' April. If 30 April is a Tuesday (3): 30 - 3 + 6 = 33, that is 3 May, and minus 7
                ' gives 26 April.
                JdSummerStart = H1JD - DayOfWeek + 6
                If DayOfWeek < 6 Then JdSummerStart = JdSummerStart - 7

                Static Ending As Double
                LDTNJD(Ending, TP.nTimeZone, 0, LYear, 9, 30, 2)
                DayOfWeek = JdToDay(Ending, StandardTP.nSummer + StandardTP.nTimeZone)
                ' Thursday is day 5, so the same steps give the last Thursday of September as the
                ' end.
                JdSummerEnd = Ending - DayOfWeek + 5
                If DayOfWeek < 5 Then JdSummerEnd = JdSummerEnd - 7
            Case "Australasia"
                Dim March31JD As Double
                ' The end is the last Sunday of March at 3:00 and the start the last Sunday of
                ' October at 2:00. Because the end comes first in the civil year, summer is the
                ' time outside the open span between them. The branch therefore answers directly
                ' instead of using the shared test at the end.
                LDTNJD(March31JD, TP.nTimeZone, 0, LYear, 3, 31, 3)
                DayOfWeek = JdToDay(March31JD, StandardTP.nSummer + StandardTP.nTimeZone)
                JdSummerEnd = March31JD - DayOfWeek + 1

                LDTNJD(H2JD, TP.nTimeZone, 0, LYear, 10, 31, 2)
                DayOfWeek = JdToDay(H2JD, StandardTP.nSummer + StandardTP.nTimeZone)
                JdSummerStart = H2JD - DayOfWeek + 1

                If JD > JdSummerEnd And JD < JdSummerStart Then
                    AutoSummerTime = 0
                Else
                    AutoSummerTime = 1
                End If
                Exit Function
            Case "Israel"
                NJDTHD(JD, TP.nTimeZone, 0, Hyear, HMonth, HDay, MyHours)
                ' Hyear - 3760 is the civil year that holds the spring of Hebrew year Hyear. 10
                ' Tishrei of Hyear falls in the autumn before that spring, so in this branch
                ' JdSummerEnd comes earlier than JdSummerStart.
                LYear = Hyear - 3760

                Dim April2JD As Double
                LDTNJD(April2JD, TP.nTimeZone, 0, LYear, 4, 2, 2)
                DayOfWeek = JdToDay(April2JD, StandardTP.nSummer + StandardTP.nTimeZone)
                ' The start is the Friday before 2 April: the Friday of its week, moved back a
                ' week when 2 April falls on or before Friday. With 2 April a Sunday (1), 2 - 1 +
                ' 6 - 7 gives 31 March; with it a Saturday (7), 2 - 7 + 6 gives 1 April.
                JdSummerStart = April2JD - DayOfWeek + 6
                If DayOfWeek <= 6 Then JdSummerStart = JdSummerStart - 7


                Dim YomKippurJD As Double
                ' HebrewDate(Hyear, 1, 10, 2) is day 10 of month 1 of the Hebrew year at hour 2.
                ' The end is the Sunday on or before it, which is that day itself when it falls on
                ' a Sunday.
                YomKippurJD = HebDateToJd(HebrewDate(Hyear, 1, 10, 2), TP.nTimeZone)
                DayOfWeek = JdToDay(YomKippurJD, StandardTP.nSummer + StandardTP.nTimeZone)
                JdSummerEnd = YomKippurJD - DayOfWeek + 1
                If DayOfWeek < 1 Then JdSummerEnd = JdSummerEnd - 7

                ' Summer time (1) runs from the start of the Hebrew year up to JdSummerEnd and
                ' again after JdSummerStart. Winter (0) lies between them.
                If JD > JdSummerStart Or JD < JdSummerEnd Then
                    AutoSummerTime = 1
                Else
                    AutoSummerTime = 0
                End If
                Exit Function
            Case Else
                AutoSummerTime = 0
                Exit Function
        End Select
        ' 1 means summer time. In the US, Europe and Cairo branches, the open span between
        ' JdSummerStart and JdSummerEnd is summer.
        AutoSummerTime = Abs(CShort(JD > JdSummerStart And JD < JdSummerEnd))
    End Function

    ''' <summary>
    ''' Converts a UT Julian day to a local civil year, month, day and decimal hour, shifting by
    ''' TimeZone + Summer hours first. The date steps follow the standard Julian-day-to-calendar
    ''' algorithm, applying the Gregorian correction from day number 2299161 on and the Julian
    ''' calendar before it. Inputs whose absolute value exceeds 1e10 return at once and leave the
    ''' ByRef outputs as they were.
    ''' </summary>
    Sub NJDTLD(ByVal JD As Double, ByVal TimeZone As Single, ByVal Summer As Short,
                   ByRef Ly As Short, ByRef Lm As Short, ByRef Ld As Short, ByRef Hours As Single)
        'Gets a gregorian day, month, year and time from a given absolute julian day number
        If Abs(JD) > 10000000000.0# Then Exit Sub
        Hours = Fnw1(JD + 0.5) * 24 + TimeZone + Summer
        Hours = FNW24(Hours)
        Dim Z As Integer
        ' CInt rounds to the nearest whole number. A civil day runs from JD x.5 to (x+1).5, so the
        ' nearest integer to the local JD is that day's number.
        Z = CInt(JD + (TimeZone + Summer) / 24)

        Dim A, alpha, B, C, H, X, DayOfMonth, M, D, Year As Integer
        H = 2299161
        ' 2299161 is the number of the first Gregorian day. alpha counts the century leap days the
        ' Gregorian calendar drops, and A adds them back so the later steps can work in
        ' Julian-calendar terms.
        If (Z >= H) Then
            alpha = CInt(Int((Z - 1867216 - 0.25) / 36524.25))
            A = CInt(Z + 1 + alpha - Int(0.25 * alpha))
        Else
            A = Z
        End If

        B = A + 1524
        ' 365.25 * 6680 = 2439870 exactly, so this equals Int((B - 122.1) / 365.25) with the large
        ' part split off. C is a year count, which D turns back into days.
        C = CInt(Int(6680 + ((B - 2439870) - 122.1) / 365.25))
        D = CInt(365 * C + Int(0.25 * C))
        ' X counts 30.6001-day months from a March-based year, so M = X - 1 runs from 3 to 14, and
        ' 13 and 14 become January and February. For those two months the year is not decreased;
        ' for March to December it is.
        X = CInt(Int((B - D) / 30.6001))
        ' For JD 2451545.0 at zone 0: Z = 2451545, alpha = 15, A = 2451558, B = 2453082, C = 6715,
        ' D = 2452653 and X = 14. That gives day 429 - 428 = 1, M = 13, which becomes 1, and year
        ' 2000.
        DayOfMonth = CInt(B - D - Int(30.6001 * X))
        M = X - 1
        If M > 12 Then M = M - 12
        Year = C - 4715
        If M > 2 Then Year = Year - 1
        Lm = CShort(M)
        Ld = CShort(DayOfMonth)
        Ly = CShort(Year)
    End Sub

    ''' <summary>
    ''' Gives 13 months when IsLeap reports the Hebrew year as leap and 12 otherwise.
    ''' </summary>
    Function GetMonthsInYear(ByVal Hyear As Short)
        If IsLeap(Hyear) = False Then
            GetMonthsInYear = 12
        Else
            GetMonthsInYear = 13
        End If
    End Function

    ''' <summary>
    ''' Formats the local civil date of JD. The date comes from NJDTLD with the given zone and
    ''' summer offset.
    ''' </summary>
    Function Ldate(ByRef JD As Double, ByVal TimeZone As Single, ByVal Summer As Short,
                    ByVal Format As String) As String
        Dim A As String
        Dim B As String
        Dim Ldd As Short
        Dim MonthText As String
        Dim YearText As String
        Dim Lmm As Short
        Dim Lyr As Short
        Dim Lhr As Single
        ' NJDTLD fills year, month and day in that order, into Lyr, Lmm and Ldd.
        NJDTLD(JD, TimeZone, Summer, Lyr, Lmm, Ldd, Lhr)
        A = " DEC NOV OCT SEP AUG JUL JUN MAY APR MAR FEB JAN"
        B = Ldd.ToString
        ' Each abbreviation in A sits in a four-character slot counted from the end, so month Lmm
        ' starts at 50 - 4 * Lmm: 1 reads JAN at 46 and 12 reads DEC at 2.
        MonthText = Mid$(A, 50 - Lmm * 4, 3)
        YearText = Lyr.ToString
        Select Case Format
            Case "dd/mmm/yyyy"
                Ldate = B & "/" & MonthText & "/" & YearText
            Case "dd/mmm"
                Ldate = B & "/" & MonthText
            Case "mmm/dd/yyyy"
                Ldate = MonthText & "/" & B & "/" & YearText
            Case "mmm/dd"
                Ldate = MonthText & "/" & B
            Case Else
                ' Any other Format string gives zero-padded day-month-year with dashes: day 5 of
                ' month 3 becomes "05-03-" followed by the year.
                MonthText = Lmm.ToString
                If Lmm < 10 Then MonthText = "0" & MonthText
                If Ldd < 10 Then B = "0" & B
                Ldate = B & "-" & MonthText & "-" & YearText
        End Select
    End Function

    ''' <summary>
    ''' Gives the Julian day at local midnight (a .5 value) of a Gregorian date. January and
    ''' February count as months 13 and 14 of the previous year, so the leap day falls at the end of
    ''' the counted year. (153 * Lm - 457) \ 5 gives the days before the month in that March-based
    ''' year, and the century terms drop the Gregorian non-leap centuries. For 1 January 2000: 1 +
    ''' 306 + 730134 - 19 + 4 + 1721118.5 = 2451544.5.
    ''' </summary>
    Function JDg(ByVal Ly As Short, ByVal Lm As Short, ByVal Ld As Short) As Double
        If Lm < 3 Then
            Lm = Lm + 12
            Ly = Ly - 1
        End If
        JDg = Ld + (153 * Lm - 457) \ 5 + Int(365.25 * Ly) - Int(Ly * 0.01) + Int(Ly * 0.0025) + 1721118.5#
    End Function

    ''' <summary>
    ''' Does the same computation for the Julian calendar, with no century corrections and base
    ''' 1721116.5. 4 October 1582 gives 4 + 214 + 577825 + 1721116.5 = 2299159.5, one day before
    ''' JDg's result for 15 October 1582.
    ''' </summary>
    Function JDj(ByVal Ly As Short, ByVal Lm As Short, ByVal Ld As Short) As Double
        If Lm < 3 Then
            Lm = Lm + 12
            Ly = Ly - 1
        End If
        JDj = Ld + (153 * Lm - 457) \ 5 + Int(365.25 * Ly) + 1721116.5#
    End Function
    ''' <summary>
    ''' Converts a local civil date and hour to a UT Julian day. The date is packed as year +
    ''' month/100 + day/10000 and compared with the 1582 threshold to choose JDg or JDj: 1582.1015
    ''' for 15 October 1582 goes to JDg, and 1582.1001 goes to JDj. Then hrs minus the zone and
    ''' summer offsets, in days, is added: local 2:00 in zone -5 adds 7/24.
    ''' </summary>
    Sub LDTNJD(ByRef JD As Double, ByVal TimeZone As Single, ByVal Summer As Short,
                     ByVal Ly As Short, ByVal Lm As Short, ByVal Ld As Short, ByVal hrs As Single)

        If Ly + Lm / 100.0# + Ld / 10000.0# > 1582.1003999999998 Then
            JD = JDg(Ly, Lm, Ld)
        Else
            JD = JDj(Ly, Lm, Ld)
        End If
        JD = JD + (hrs - TimeZone - Summer) / 24
    End Sub
    ''' <summary>
    ''' Turns decimal hours into a clock time on a fixed 1 January 2000. Seconds are dropped and
    ''' minutes truncated, so 6.999 gives 6:59. Hours of 24 or more make the Date constructor throw.
    ''' </summary>
    Function HoursToDate(ByVal Hrs As Single) As Date
        HoursToDate = New Date(2000, 1, 1, CInt(Int(Hrs)), CInt(Int(60 * (Hrs - Int(Hrs)))), 0)
    End Function

    

    Function MonthDays(ByRef Ly As Short, ByRef Lm As Short) As Short

        ' reads month and year and returns number of days in month
        Const VMonth As String = "31 28 31 30 31 30 31 31 30 31 30 31 "
        ' Month lengths are two-digit fields every three characters in VMonth, so month Lm starts
        ' at Lm * 3 - 2. February then follows the Gregorian leap rule, checked in the order 4,
        ' 100, 400 so that the last match wins.
        MonthDays = CShort(Val(Mid(VMonth, Lm * 3 - 2, 2)))
        If Lm = 2 Then
            If (Ly Mod 4 = 0) Then MonthDays = 29
            If (Ly Mod 100 = 0) Then MonthDays = 28
            If (Ly Mod 400 = 0) Then MonthDays = 29
        End If

    End Function


    ''' <summary>
    ''' Uses the same slot layout as Ldate in mixed case: 1 gives "Jan" from position 46.
    ''' </summary>
    Function LmonthNameEng(ByRef l As Short) As String
        '     getting monthname in English
        '           INPUT month numeric
        Const Im As String = " Dec Nov Oct Sep Aug Jul Jun May Apr Mar Feb Jan"
        LmonthNameEng = Mid$(Im, 50 - l * 4, 3)
    End Function

    ''' <summary>
    ''' Language 1 gives Hebrew names, 0 gives English, and any other code gives a Hebrew
    ''' placeholder text.
    ''' </summary>
    Function LangLoaziMonthName(ByVal Month As Short, ByVal MyLanguage As Byte) As String
        'חודש
        Select Case MyLanguage
            Case 1
                LangLoaziMonthName = LmonthNameHeb(Month)
            Case 0
                LangLoaziMonthName = LmonthNameEng(Month)
            Case Else
                LangLoaziMonthName = "לא בוצע בנתיים"
        End Select
    End Function

    ''' <summary>
    ''' Numbers outside 1 to 12 return a Hebrew text in place of a month name.
    ''' </summary>
    Function LmonthNameHeb(ByRef i As Short) As String
        Select Case i
            Case 1
                LmonthNameHeb = "ינואר"
            Case 2
                LmonthNameHeb = "פברואר"
            Case 3
                LmonthNameHeb = "מרס"
            Case 4
                LmonthNameHeb = "אפריל"
            Case 5
                LmonthNameHeb = "מאי"
            Case 6
                LmonthNameHeb = "יוני"
            Case 7
                LmonthNameHeb = "יולי"
            Case 8
                LmonthNameHeb = "אוגוסט"
            Case 9
                LmonthNameHeb = "ספטמבר"
            Case 10
                LmonthNameHeb = "אוקטובר"
            Case 11
                LmonthNameHeb = "נובמבר"
            Case 12
                LmonthNameHeb = "דצמבר"
            Case Else
                LmonthNameHeb = "אין כזה חודש"
        End Select
    End Function

    ''' <summary>
    ''' Gives the local clock time of a UT Julian day as HH:mm. The -0.5 moves the day start to
    ''' midnight, and TimeZone / 24 applies the zone. Fnw1's result goes to FromOADate, and only the
    ''' time part is formatted. Any summer offset has to be included in TimeZone.
    ''' </summary>
    Function JdToTime(ByVal x As Double, ByVal TimeZone As Single) As String
        Dim mTime As Date

        mTime = Date.FromOADate(Fnw1(x - 0.5 + TimeZone / 24))

        JdToTime = Format(mTime, "HH:mm")
    End Function
    ''' <summary>
    ''' Works the same way as JdToTime but adds seconds to the output.
    ''' </summary>
    Function JdToLongTime(ByVal x As Double, ByVal TimeZone As Single) As String
        Dim mTime As Date

        mTime = Date.FromOADate(Fnw1(x - 0.5 + TimeZone / 24))

        JdToLongTime = Format(mTime, "HH:mm:ss")
    End Function

    Friend dtDescriptionDictionary As New DataTable

    ''' <summary>
    ''' Turns a UT Julian day into display text for place TP. SelViewOption has the form
    ''' "View/Topic"; without a slash both parts stay empty and the result is "". Some topics return
    ''' at once, while others set LSelVal and leave through EndFunc, so an unmatched view or topic
    ''' yields "". Local dates use TP.nTimeZone plus TP.nSummer.
    ''' </summary>
    Public Function JdToZman(ByVal JD As Double, ByVal TP As CSS.PlaceProperties, ByVal SelViewOption As String,
                              Optional ByVal TextLanguage As Byte = 0, _
                              Optional ByVal SelNusach As String = "אשכנז", Optional ByVal Zioni As Boolean = False) As String
        ' Output is blank unless Password_Is_True is set, and a JD equal to JdNoView also yields
        ' blank.
        If Password_Is_True = False Then Return ""
        Dim S, S2 As String
        Dim MyDate As CSS.Hebrew_Date
        Dim mTimeZone As Single
        Dim mSummer As Short
        Dim SelView, SelViewTopic As String
        Dim LSelVal As String
        SelView = ""
        SelViewTopic = ""
        If SelViewOption.Contains("/") Then
            Dim vals() As String
            vals = Split(SelViewOption, "/")
            SelView = vals(0)
            SelViewTopic = vals(1)
        End If
        If JD = JdNoView Then Return ""
        S2 = ""
        S = ""
        LSelVal = ""
        mTimeZone = TP.nTimeZone
        mSummer = TP.nSummer
        ' Values beyond ±1e50 display as "-".
        If JD >= 1.0E+50 Or JD <= -1.0E+50 Then
            LSelVal = "-"
            GoTo EndFunc
        End If
        Select Case SelView
            ' Looks up Tokatzinski by civil month and day; the topic picks column 1 to 6.
            Case "Tokachinsky"
                Dim Lhr As Single
                Dim Ldd As Short
                Dim Lmmm As Short
                Dim Lyr As Short
                NJDTLD(JD, mTimeZone, mSummer, Lyr, Lmmm, Ldd, Lhr)
                Select Case SelViewTopic
                    Case "Tak_Alot"
                        Return Tokatzinski(Lmmm, Ldd, 1)
                    Case "tak_Sunrise"
                        Return Tokatzinski(Lmmm, Ldd, 2)
                    Case "tak_Sof_KS"
                        Return Tokatzinski(Lmmm, Ldd, 3)
                    Case "tak_Mg"
                        Return Tokatzinski(Lmmm, Ldd, 4)
                    Case "tak_Sunset"
                        Return Tokatzinski(Lmmm, Ldd, 5)
                    Case "tak_Motzae"
                        Return Tokatzinski(Lmmm, Ldd, 6)
                End Select
            Case "Civil"

                Select Case SelViewTopic
                    Case "Fixed Text"
                        Return "0"
                    Case "Day of week"
                        Dim CDay As Short
                        CDay = JdToDay(JD, TP.nSummer + TP.nTimeZone)
                        Return WeekDayNameLang(CDay, TextLanguage)
                    Case "Day of month"
                        Dim Lhr As Single
                        Dim Ldd As Short
                        Dim Lmmm As Short
                        Dim Lyr As Short
                        NJDTLD(JD, mTimeZone, mSummer, Lyr, Lmmm, Ldd, Lhr)
                        Return CStr(Ldd)
                    Case "Month"
                        Dim Lhr As Single
                        Dim Ldd As Short
                        Dim Lmmm As Short
                        Dim Lyr As Short
                        NJDTLD(JD, mTimeZone, mSummer, Lyr, Lmmm, Ldd, Lhr)
                        Return LangLoaziMonthName(Lmmm, TextLanguage)
                    Case "Year"

                        Dim Lhr As Single
                        Dim Ldd As Short
                        Dim Lmmm As Short
                        Dim Lyr As Short
                        NJDTLD(JD, mTimeZone, mSummer, Lyr, Lmmm, Ldd, Lhr)
                        Return CStr(Lyr)
                    Case "Day && Month && Year"
                        Return Ldate(JD, TP.nTimeZone, TP.nSummer, "dd/mmm/yyyy")
                    Case "Day && Month"
                        Return Ldate(JD, TP.nTimeZone, TP.nSummer, "dd/mmm")
                    Case "Month && Day && Year"
                        Return Ldate(JD, TP.nTimeZone, TP.nSummer, "mmm/dd/yyyy")
                    Case "Month && Day"
                        Return Ldate(JD, TP.nTimeZone, TP.nSummer, "mmm/dd")
                    ' JD and both year bounds share the local hour Lhr, so the differences are
                    ' whole days. The output is the days left to 31 December, a tab, then the day
                    ' of the year: on 1 January of a common year, "364" and "1".
                    Case "Days from year start"

                        Dim EndOfYearDays, StartOfYearDays As Double
                        Dim Lhr As Single
                        Dim Ldd As Short
                        Dim Lmmm As Short
                        Dim Lyr As Short
                        NJDTLD(JD, mTimeZone, mSummer, Lyr, Lmmm, Ldd, Lhr)
                        LDTNJD(StartOfYearDays, mTimeZone, mSummer, Lyr, 1, 1, Lhr)
                        LDTNJD(EndOfYearDays, mTimeZone, mSummer, Lyr, 12, 31, Lhr)
                        Return CInt(EndOfYearDays - JD).ToString & vbTab & " " & CInt(JD - StartOfYearDays + 1).ToString
                    ' With FirstFourDayWeek and Sunday as the first day, week 1 is the first
                    ' Sunday-based week with at least four days in the new year. myCal is the
                    ' invariant culture's calendar, so the number does not depend on the machine's
                    ' culture.
                    Case "Weeks numbers"
                        Dim Week As Short
                        Dim D As Date
                        D = JdToDate(JD, TP.nTimeZone + TP.nSummer)
                        Week = myCal.GetWeekOfYear(D, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Sunday)
                        Return Week.ToString
                    ' The "2001" and "2000" topics run the civil date through NewLdate in the True
                    ' direction. Lmmm and Ldd are only read, and the second scheme's month and day
                    ' come back in the last two outputs.
                    Case "2001"
                        Dim Lhr As Single
                        Dim Ldd As Short
                        Dim Lmmm As Short
                        Dim Lyr As Short
                        NJDTLD(JD, mTimeZone, mSummer, Lyr, Lmmm, Ldd, Lhr)
                        Dim Dm, Ds As Short
                        NewLdate(Lyr, Lmmm, Ldd, Dm, Ds, True)
                        Return CStr(Ds)
                    Case 31
                        Dim Lhr As Single
                        Dim Ldd As Short
                        Dim Lmmm As Short
                        Dim Lyr As Short
                        NJDTLD(JD, mTimeZone, mSummer, Lyr, Lmmm, Ldd, Lhr)
                        Dim D As New Date(Lyr, Lmmm, Ldd)
                        Return Format(D, "Short Date")
                    Case "2000"
                        Dim Lhr As Single
                        Dim Ldd As Short
                        Dim Lmmm As Short
                        Dim Lyr As Short
                        NJDTLD(JD, mTimeZone, mSummer, Lyr, Lmmm, Ldd, Lhr)
                        Dim Ln, Lm As Short
                        NewLdate(Lyr, Lmmm, Ldd, Lm, Ln, True)
                        Return LangLoaziMonthName(Lm, TextLanguage)
                    Case 26
                        Dim Lhr As Single
                        Dim Ldd As Short
                        Dim Lmmm As Short
                        Dim Lyr As Short
                        NJDTLD(JD, mTimeZone, mSummer, Lyr, Lmmm, Ldd, Lhr)
                        LSelVal = WeeklyDafYomi(JD, TP)
                    Case 27
                        LSelVal = LdateWeekly(JD, TP)
                    ' The format shows up to four decimals of the day.
                    Case "Julian Day"
                        Return Format(JD, "##########.####")
                End Select
            Case "Time"
                ' MyTime is the local hour of day from JD, and DTime places it on a fixed day only
                ' so it can be rounded and formatted. Salis holds the seconds, which the rounding
                ' topics use.
                Dim MyTime As Double
                MyTime = JD - 0.5 + (mTimeZone + mSummer) / 24.0
                MyTime = Fnw1(MyTime) * 24
                Dim DTime As New Date(2000, 1, 1)
                DTime = DTime.AddHours(MyTime)
                Dim MyFormat As String
                MyFormat = ""
                Dim Salis As Short
                Salis = 0
                Salis = CShort(DTime.Second)
                Dim SalisSTR As String
                SalisSTR = ""
                Select Case SelViewTopic
                    ' A seasonal hour is the span from sunrise to sunset divided by 12, added to
                    ' midnight: 14 hours of daylight gives 1:10:00.
                    Case "Relative Hour"
                        Dim SunriseJD, SunsetJD As Double
                        SunsetJD = CalcBaseTime(JD, TempSunset(IsChool(TP)), TP)
                        SunriseJD = CalcBaseTime(JD, TempSunrise(IsChool(TP)), TP)
                        DTime = New Date(2000, 1, 1)
                        DTime = DTime.AddDays((SunsetJD - SunriseJD) / 12)
                        MyFormat = "H:mm:ss"
                    Case "12h with seconds"
                        MyFormat = "h:mm:ss"
                    ' Next minute rounds up when more than 5 seconds have passed: 6:12:06 shows
                    ' 6:13 and 6:12:05 shows 6:12. Previous minute drops the seconds, and Closest
                    ' minute rounds up above 30 seconds.
                    Case "12h Next minute"
                        If Salis > 5 Then DTime = DTime.AddSeconds(-1 * Salis).AddMinutes(1)
                        MyFormat = "h:mm"
                    Case "12h Previous mintue"
                        DTime = DTime.AddSeconds(-1 * Salis)
                        MyFormat = "h:mm"
                    Case "12h Closest minute"
                        If Salis > 30 Then
                            DTime = DTime.AddSeconds(-1 * Salis).AddMinutes(1)
                        Else
                            DTime = DTime.AddSeconds(-1 * Salis)
                        End If
                        MyFormat = "h:mm"
                    Case "24h with seconds"
                        MyFormat = "H:mm:ss"
                    Case "24h Next minute"
                        If Salis > 5 Then DTime = DTime.AddSeconds(-1 * Salis).AddMinutes(1)
                        MyFormat = "H:mm"
                    Case "24h Previous mintue"
                        DTime = DTime.AddSeconds(-1 * Salis)
                        MyFormat = "H:mm"
                    Case "24h Closest minute"
                        If Salis > 30 Then
                            DTime = DTime.AddSeconds(-1 * Salis).AddMinutes(1)
                        Else
                            DTime = DTime.AddSeconds(-1 * Salis)
                        End If
                        MyFormat = "H:mm"
                    ' The seconds become a quarter-minute mark. 8 to 22 gives ¼, 23 to 37 gives ½
                    ' and 38 to 52 gives ¾. 0 to 7 gives no mark, and 53 to 59 moves to the next
                    ' minute. So 18:05:25 shows 18:05½.
                    Case "24h ¼ ½ ¾", "12h ¼ ½ ¾"
                        DTime = DTime.AddSeconds(-1 * Salis)
                        Select Case Salis
                            Case 0 To 7
                                SalisSTR = ""
                            Case 8 To 22
                                SalisSTR = "¼"
                            Case 23 To 37
                                SalisSTR = "½"
                            Case 38 To 52
                                SalisSTR = "¾"
                            Case 53 To 59
                                SalisSTR = ""
                                DTime = DTime.AddMinutes(1)
                        End Select
                        Select Case SelViewTopic
                            Case "24h ¼ ½ ¾"
                                MyFormat = "H:mm"
                            Case "12h ¼ ½ ¾"
                                MyFormat = "h:mm"
                        End Select
                End Select
                Return Format(DTime, MyFormat) & SalisSTR
            Case "Hebrew"

                Select Case SelViewTopic

                    Case "Kriat Hatora"
                        Dim D As Short
                        D = JdToDay(JD, TP.nSummer + TP.nTimeZone)
                        MyDate = JdToHebDate(JD, TP.nSummer + TP.nTimeZone)

                        Return Kriat_Hatora(MyDate, D, IsChool(TP), TextLanguage)
                    ' Each Kiddush topic shows its text only when the returned date's day of month
                    ' matches the local civil day of JD; otherwise it shows two spaces.
                    Case "Begin Kiddush 3"
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        Dim r As CSS.Date_And_Message
                        r = Begin_Kiddush_3(Hyear, Hmonth, TP, TextLanguage)
                        If JdToDate(JD, TP.nTimeZone + TP.nSummer).Day = r.dDate.Day Then
                            Return r.tText
                        Else
                            Return "  "
                        End If
                    Case "Begin Kiddush 7"
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        Dim r As CSS.Date_And_Message
                        r = Begin_Kiddush_7(Hyear, Hmonth, TP, TextLanguage)
                        If JdToDate(JD, TP.nTimeZone + TP.nSummer).Day = r.dDate.Day Then
                            Return r.tText
                        Else
                            Return "  "
                        End If
                    Case "End Kiddush"
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        Dim r As CSS.Date_And_Message
                        r = End_Kiddush(Hyear, Hmonth, TP, TextLanguage)
                        If JdToDate(JD, TP.nTimeZone + TP.nSummer).Day = r.dDate.Day Then
                            Return r.tText
                        Else
                            Return "  "
                        End If
                    ' The molad appears only on a Saturday between days 23 and 29 of the Hebrew
                    ' month. Then JD + 10 lands in the next month, and that month's molad text is
                    ' shown on one line. Day 25 plus 10 reaches day 5 or day 6 of the next month.
                    Case "Molad"
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Mhyear, Mhmonth, Mhday As Short
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        Dim MD As Short
                        MD = JdToDay(JD, TP.nSummer + TP.nTimeZone)
                        If Hday >= 23 And Hday < 30 And MD = 7 Then
                            NJDTHD(JD + 10, mTimeZone, mSummer, Mhyear, Mhmonth, Mhday, Hs)
                            Return MoladString(Mhyear, Mhmonth, 1).Replace(vbNewLine, " ")
                        Else
                            Return ""
                        End If
                    Case "Days from Hyear start"
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        Dim StartOfYearDays As Double
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        ' The start is the JD of day 1 of month 1 minus one day, so day 1 counts
                        ' as 1. HebDateToJd gets the hour Hs of JD itself, so the difference stays
                        ' near a whole number before CInt.
                        StartOfYearDays = HebDateToJd(HebrewDate(Hyear, 1, 1, Hs), mTimeZone + mSummer)
                        StartOfYearDays -= 1
                        Return CInt(JD - StartOfYearDays).ToString
                    Case "Personal"
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)

                        ' dtPersonal rows are indexed by Hebrew day minus one, and its columns by
                        ' the Hebrew month name. It needs a column for each name HebMonthName can
                        ' return.
                        Return dtPersonal.Rows(Hday - 1)(HebMonthName(Hyear, Hmonth)).ToString
                    Case "Day of month"
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        ' Languages 1 and 5 show the number through Gim; the others use digits.
                        If TextLanguage = 1 Or TextLanguage = 5 Then
                            Return Gim(Hday)
                        Else
                            Return Hday.ToString
                        End If

                    Case "Month"
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        Select Case TextLanguage
                            Case 1, 5
                                ' ASCII apostrophes in the names are replaced with the Hebrew
                                ' geresh sign.
                                Return (HebMonthName(Hyear, Hmonth)).Replace("'", "׳")
                            Case Else
                                Return (HebMonthNameEng(Hyear, Hmonth)).Replace("'", "׳")
                        End Select
                    Case "Year"
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        If TextLanguage = 1 Or TextLanguage = 5 Then
                            Return Gim(Hyear)
                        Else
                            Return Hyear.ToString
                        End If

                    Case "Day && Month"
                        Return HebDate(JD, TP, 1)

                    Case "Day && Month && Year"
                        S2 = HebDate(JD, TP, 0)
                        S2 = S2.Replace("ה׳ת", "ת")
                        Return S2
                    Case "Day of week"
                        Return WeekDayNameLang(JdToDay(JD, TP.nSummer + TP.nTimeZone), TextLanguage)
                    Case "Description", "Description && Parasha"
                        Dim Hyear, Hmonth, Hday, D As Short
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        D = JdToDay(JD, TP.nSummer + TP.nTimeZone)
                        ' Both topics fill MyDate from the Hebrew date of JD. "Description &&
                        ' Parasha" calls JdToZman again: on Saturday (7) for the parasha, and on
                        ' other days for the description, which then goes through
                        ' Translate_Day_Description once more.
                        MyDate.Day = Hday
                        MyDate.Hours = Hs
                        MyDate.Month = Hmonth
                        MyDate.Year = Hyear
                        Select Case SelViewTopic
                            Case "Description"
                                S2 = ""
                                S2 = HebDayName(MyDate, D, IsChool(TP), SelNusach, Zioni)
                                S2 = Translate_Day_Description(S2, TextLanguage)
                                Return S2


                            Case "Description && Parasha"
                                S2 = ""
                                If D = 7 Then
                                    S2 = JdToZman(JD, TP, "Hebrew/" & "Parasha", TextLanguage, SelNusach, Zioni)

                                Else
                                    S2 = JdToZman(JD, TP, "Hebrew/" & "Description", TextLanguage, SelNusach, Zioni)
                                    S2 = Translate_Day_Description(S2, TextLanguage)
                                End If
                                Return S2
                        End Select
                    Case "Parasha"
                        Dim D As Short
                        D = JdToDay(JD, TP.nSummer + TP.nTimeZone)
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        Dim ParashaName As String
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        MyDate.Day = Hday
                        MyDate.Hours = Hs
                        MyDate.Month = Hmonth
                        MyDate.Year = Hyear
                        ParashaName = Parasha(MyDate, IsChool(TP))
                        ' When Nisan_Gartevio is set, the listed Sabbath names get extra text
                        ' through the replacements below.
                        If Nisan_Gartevio Then
                            ParashaName = ParashaName.Replace("ואתחנן", "ואתחנן שבת נחמו")
                            ParashaName = ParashaName.Replace("שובה", "שבת שובה")
                            ParashaName = ParashaName.Replace("חנוכה", "שבת חנוכה")
                            ParashaName = ParashaName.Replace("שירה", "שבת שירה")
                            ParashaName = ParashaName.Replace("שקלים", "שבת שקלים")
                            ParashaName = ParashaName.Replace("זכור", "שבת זכור")
                            ParashaName = ParashaName.Replace("פרה", "שבת פרה")
                            ParashaName = ParashaName.Replace("החודש", "שבת החודש")
                            ParashaName = ParashaName.Replace("הגדול", "שבת הגדול")
                            ParashaName = ParashaName.Replace("חזון", "שבת חזון")
                        End If
                        ' Language 0 replaces the whole result, including those additions, with
                        ' ParashaEng; every other language keeps the Hebrew name.
                        Select Case TextLanguage
                            Case 1
                            Case 0
                                ParashaName = ParashaEng(MyDate, IsChool(TP))
                        End Select
                        Return ParashaName
                    Case "Sefirat Haomer"
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Tmp As Short
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        ' In a leap year, months after 6 are shifted down by one, so the checks
                        ' below use the same month numbers in every year.
                        If IsLeap(Hyear) = True And Hmonth > 6 Then Hmonth = Hmonth - 1
                        ' The count runs from day 16 of month 7 to day 5 of month 9. Month 7 gives
                        ' Hday - 15, month 8 adds the 15 days already counted, and month 9 adds 15
                        ' + 29. So day 16 of month 7 is 1, day 1 of month 8 is 16, and day 5 of
                        ' month 9 is 49.
                        If Hmonth * 100 + Hday >= 716 And Hmonth * 100 + Hday <= 905 Then
                            Select Case Hmonth
                                Case 7

                                    Tmp = Hday - 15
                                Case 8

                                    Tmp = Hday + 15
                                Case 9

                                    Tmp = Hday + 15 + 29
                            End Select
                            LSelVal = SphiratHaomer(Tmp, SelNusach)
                            ' Nusach ספרד, חבד and ספרדי get Sphirot in parentheses, and אשכנז
                            ' gets the count text alone. Any other value leaves through EndFunc
                            ' with the count text.
                            Select Case SelNusach
                                Case "ספרד", "חבד", "ספרדי"
                                    Return LSelVal & " (" & Sphirot(Tmp) & ")"
                                Case "אשכנז"
                                    Return LSelVal
                            End Select
                        Else
                            Return ""
                        End If
                    Case "Haftara Ashkenazim"
                        Dim Hyear, Hmonth, Hday As Short

                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        MyDate.Day = Hday
                        MyDate.Hours = Hs
                        MyDate.Month = Hmonth
                        MyDate.Year = Hyear
                        Dim ParashaName As String
                        ParashaName = Parasha(MyDate, IsChool(TP))
                        Return HaftaraString(MyDate, "אשכנזים", IsChool(TP))
                    Case "Haftara Sepharadim"
                        Dim Hyear, Hmonth, Hday As Short
                        Dim ParashaName As String
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        MyDate.Day = Hday
                        MyDate.Hours = Hs
                        MyDate.Month = Hmonth
                        MyDate.Year = Hyear
                        ParashaName = Parasha(MyDate, IsChool(TP))
                        Return HaftaraString(MyDate, "ספרדים", IsChool(TP))
                    Case 21
                        Return "   "
                    Case 22
                        Return " --- "
                    Case 30
                        'משיב הרוח
                        'עד 15 ניסן בחו"ל
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        ' With months folded as above, days 22 of month 1 to 15 of month 7 give
                        ' the first text. Otherwise the second text appears when the region is
                        ' neither US nor Europe, or when the nusach is not אשכנז, because And
                        ' binds tighter than Or. In any other case the result is blank.
                        If IsLeap(Hyear) = True And Hmonth > 6 Then Hmonth = Hmonth - 1
                        If Hmonth * 100 + Hday >= 122 And Hmonth * 100 + Hday <= 715 Then
                            LSelVal = "משיב הרוח"
                        ElseIf Not Trim(TP.sRegion) = "US" And Not Trim(TP.sRegion) = "Europe" Or Not SelNusach = "אשכנז" Then
                            LSelVal = "מוריד הטל"
                        End If
                    Case "Tachanun"
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        Dim Tachanun As Boolean
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        If IsLeap(Hyear) = True And Hmonth > 6 Then Hmonth = Hmonth - 1
                        Tachanun = True
                        ' After folding, each listed month and day pair clears the flag. For month
                        ' 4 the cut-off depends on whether month 3 had 30 or 29 days, and month 9
                        ' clears days 2 to 5 and 7 to 12. On Saturday a different message replaces
                        ' the weekday one.
                        Select Case Hmonth
                            Case 1
                                Select Case Hday
                                    Case 9, 11, 12, 13, 14, 23, 24, 25, 26, 27, 28, 29
                                        Tachanun = False
                                    Case Else
                                End Select
                            Case 3
                                Select Case Hday
                                    Case 25 To 30
                                        Tachanun = False
                                    Case Else
                                End Select
                            Case 4
                                Select Case (HebMonthDaysCount(Hyear, 3))
                                    Case 30
                                        If Hday <= 2 Then Tachanun = False
                                    Case 29
                                        If Hday <= 3 Then Tachanun = False
                                End Select
                            Case 5
                                If Hday = 15 Then Tachanun = False
                            Case 6
                                If Hday = 14 Or Hday = 15 Then Tachanun = False
                            Case 7
                                Select Case Hday
                                    Case 1 To 14, 22 To 29
                                        Tachanun = False
                                End Select
                            Case 9
                                If Hday > 1 And Hday <= 5 Or Hday >= 7 And Hday <= 12 Then Tachanun = False
                            Case 11
                                If Hday = 15 Or Hday = 9 Then Tachanun = False
                        End Select

                        Dim D As Short
                        D = JdToDay(JD, TP.nSummer + TP.nTimeZone)
                        If Tachanun = False Then
                            If D <> 7 Then
                                Return "אין אומרים תחנון "
                            Else
                                Return "אין אומרים צדקתך"
                            End If
                        Else
                            Return ""
                        End If
                    Case 33
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        Dim Tachanun As Boolean
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)

                        ' Months fold as above. Day 29 of the listed months and the listed days
                        ' clear the flag, and the message names the afternoon prayer except on
                        ' Saturday.
                        If IsLeap(Hyear) = True And Hmonth > 6 Then Hmonth = Hmonth - 1
                        Tachanun = True
                        If Hday = 29 Then
                            Select Case Hmonth
                                Case 2, 4, 5, 6
                                    Tachanun = False
                                Case 8
                                    Tachanun = False
                                Case 9
                                    Tachanun = False
                                Case 10
                                    Tachanun = False
                                Case 11
                                    Tachanun = False
                                Case 12
                                    Tachanun = False
                                Case Else
                            End Select
                        End If
                        Select Case Hmonth
                            Case 1
                                Select Case Hday
                                    Case 9
                                End Select
                            Case 3
                                Select Case Hday
                                    Case 24
                                        Tachanun = False
                                End Select
                            Case 5
                                If Hday = 14 Then Tachanun = False
                            Case 6
                                If Hday = 13 Then Tachanun = False
                            Case 7
                            Case 9
                            Case 11
                                If Hday = 14 Or Hday = 8 Then Tachanun = False
                        End Select
                        Dim D As Short
                        D = JdToDay(JD, TP.nSummer + TP.nTimeZone)


                        If Tachanun = False Then
                            If D <> 7 Then
                                Return "אין אומרים תחנון במנחה"
                            Else
                                Return "אין אומרים צדקתך"
                            End If
                        Else
                            Return ""
                        End If
                    Case 34
                        Dim Hyear, Hmonth, Hday As Short
                        Dim Hs As Single
                        NJDTHD(JD, mTimeZone, mSummer, Hyear, Hmonth, Hday, Hs)
                        ' שאילת_גשמים folds leap-year months itself.
                        If שאילת_גשמים(Hyear, Hmonth, Hday, Hs, IsChool(TP)) = True Then
                            ' The text depends on the nusach; values outside the four listed leave
                            ' through EndFunc with "".
                            Select Case SelNusach
                                Case "אשכנז", "ספרד", "חבד"
                                    Return "ותן טל ומטר"
                                Case "ספרדי"
                                    Return "ברך עלינו"
                            End Select
                        Else
                            Select Case SelNusach
                                Case "אשכנז", "ספרד", "חבד"
                                    Return "ותן ברכה"
                                Case "ספרדי"
                                    Return "ברכנו"
                            End Select
                        End If
                End Select
            Case "Limudim"
                Dim Lyear, Lmonth, Lday As Short
                Dim Lhr As Single

                ' The civil date is computed for every Limudim topic. Daf results "-" and "לא נהג"
                ' are shown as they are. Others get the page number, written through Gim only for
                ' language 1.
                NJDTLD(JD, mTimeZone, mSummer, Lyear, Lmonth, Lday, Lhr)
                Dim LimudDate As New Date(Lyear, Lmonth, Lday)
                Select Case SelViewTopic
                    Case "Mishna Yomit"
                        Return DailyMishnaYomit(JD, TP.nTimeZone + TP.nSummer)
                    Case "Weekly Mishna Yomit"
                        Return WeeklyMishnaYomit(JD, False, TP.nTimeZone + TP.nSummer)
                    Case "Weekly Daf Yomi"
                        Return WeeklyDafYomi(JD, TP)
                    Case "Daf Yomi Bably"
                        Dim Strut As CSS.StringAndNumber
                        Strut = DafYomi(JD, TP, True, TextLanguage)
                        If Strut.Str <> "-" And Strut.Str <> "לא נהג" Then
                            If TextLanguage = 1 Then
                                Return Strut.Str & " " & Gim(Strut.Num)
                            Else
                                Return Strut.Str & " " & Strut.Num.ToString
                            End If
                        Else
                            Return Strut.Str
                        End If
                    Case "Daf Yerushalmi"
                        Dim Strut As CSS.StringAndNumberAndBoolean
                        Strut = DafYomiJerusalme(JD, TP, TextLanguage)
                        If Strut.Str <> "-" And Strut.Str <> "לא נהג" Then
                            If TextLanguage = 1 Then
                                Return Strut.Str & " " & Gim(Strut.Num)
                            Else
                                Return Strut.Str & " " & Strut.Num.ToString
                            End If
                        Else
                            Return Strut.Str
                        End If

                End Select
        End Select
EndFunc:

        JdToZman = LSelVal
    End Function

    ''' <summary>
    ''' Gives the civil span from Sunday to Saturday of JD's week, using Hebrew month names. Di
    ''' takes 1 and 7, so JD + Di - WeekDayNum lands on day 1 and day 7 of the week. These go into
    ''' l(0) and l(1) because Int(1/6) = 0 and Int(7/6) = 1.
    ''' </summary>
    Function LdateWeekly(ByVal JD As Double, ByVal TP As CSS.PlaceProperties) As String

        Dim l(1) As String
        Dim Lhr As Single
        Dim Di As Integer
        Dim WeekDayNum As Integer
        Dim Ldd As Short
        Dim Lmmm As Short
        Dim Lyr As Short
        WeekDayNum = JdToDay(JD, TP.nSummer + TP.nTimeZone)
        For Di = 1 To 7 Step 6
            ' No summer offset is applied.
            NJDTLD(JD + Di - WeekDayNum, TP.nTimeZone, 0, Lyr, Lmmm, Ldd, Lhr)
            l(Int(Di / 6)) = LmonthNameHeb(Lmmm) & " " & Trim(Str(Ldd))
        Next Di
        Dim X() As String
        Dim Y() As String
        ' Each entry is "month day", and splitting on the space relies on one-word month names. A
        ' week inside one month shows the Saturday day, a dash, then the Sunday day and month,
        ' e.g. "9 - 3" and the name. A week that crosses months shows "30 month1 - 5 month2" style
        ' text, Sunday first.
        X = Split(l(0), " ")
        Y = Split(l(1), " ")

        Dim Ret As String
        If X(0) = Y(0) Then
            Ret = Y(1) & " - " & X(1) & " " & X(0)
        Else
            Ret = X(1) & " " & X(0) & " - " & Y(1) & " " & Y(0)
        End If
        Return Ret
    End Function

    Function GG(ByVal Str As String) As String
        Return Str
    End Function

    ''' <summary>
    ''' Every ^ becomes a double quote; text without ^ comes back unchanged.
    ''' </summary>
    Function GM(ByVal Str As String) As String
        Return Replace(Str, "^", ControlChars.Quote)
    End Function

    ''' <summary>
    ''' Day boundaries fall at local midnight of TimeZone, so any summer offset has to be part of
    ''' TimeZone.
    ''' </summary>
    Function JdToDay(ByVal JD As Double, ByVal TimeZone As Single) As Short
        'Gets absolute julian day number and returns day of week number

        Dim Z As Integer
        ' Z is the day number of the local date: 0.5 moves the day boundary from noon to midnight
        ' and TimeZone turns UT into local time.
        Z = Int(JD + 0.5 + TimeZone / 24)
        ' 1 is Sunday and 7 is Saturday. JD 2451545.0 (1 January 2000 12:00 UT, a Saturday) gives
        ' 2451540 Mod 7 = 0, which is stored as 7.
        JdToDay = (Z - 5) Mod 7
        If JdToDay = 0 Then JdToDay = 7
    End Function

    ''' <summary>
    ''' IsChool is False only when the trimmed region is exactly "Israel"; the Torah reading,
    ''' parasha, haftara and seasonal-hour calls receive it.
    ''' </summary>
    Public Function IsChool(ByVal TP As CSS.PlaceProperties) As Boolean
        If Trim(TP.sRegion) = "Israel" Then IsChool = False Else IsChool = True
    End Function
End Module
