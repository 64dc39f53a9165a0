''' <summary>
''' Converts between Julian day numbers and Hebrew dates, and builds on that conversion to name
''' holidays and special days, choose the weekly Torah portion, haftara and reading ranges, compute
''' the molad and word the Omer count. Year length comes from IsLeap plus a per-year adjustment from
''' Siman_Year. SetNumDaysMonth turns these into month lengths, and SetJdFirstDayOfYear adds them up
''' into JdFirstDayOfYear, which the two converters fill on first use. Parasha and
''' SpecialHaftaraOrMaftir pick a table row by WeeksNum and a column by the YearSimanString key.
''' Static locals cache the digit string, the last month-length array and parsed resource tables.
''' </summary>
Public Module ModHebDate

    'Date related functions

#Region "Variables"
    ''' <summary>
    ''' Julian day number of 1 Tishrei for each Hebrew year, indexed by the year itself (1..7000),
    ''' with index 0 unused. It stays all zero until SetJdFirstDayOfYear runs. JdToHebDate and
    ''' HebDateToJd test index 1 to decide whether that still has to happen.
    ''' </summary>
    Private JdFirstDayOfYear(7000) As Int32    'Get the first day of year
#End Region

#Region "HebrewDate"

    Private PPP As String = "٠١٢٣٤٥٦٧٨٩"

    ''' <summary>
    ''' Return the digital number of year, not have 1000 and last letter of year (25 from 5725). For Poscek only...Jewish word 'eyen'
    '''   Make from Letters of Year a number, & if positive is 'Ksara' (has 30 days in Heshvan)
    '''   & if negative have 29 days in Kislev and 25  from 12 Months have 126 that can be used for Kiddush Levana
    ''' </summary>
    ''' <param name="Hy">Hebrew  year</param> 
    Private Function Siman_Year(ByVal Hy As Short) As Short
        ' Built on the first call that passes the password check and then kept for the life of the
        ' program. Until then it is Nothing, so the test below fails and the string is assembled.
        Static sModel As String

        ' Years below 1 have no character in the table, which Mid reads from position 1, so they
        ' get the neutral adjustment 0.
        If Hy <= 0 Then
            If ShowMsgBox Then MsgBox("Hy=0")
            Return 0
        End If

        ' Fast path once the table exists: character number Hy is read as one digit and reduced by
        ' one, so a digit d gives d − 1 (for example 2 gives +1). SetNumDaysMonth and
        ' YearDaysCount both use this value.
        If sModel <> Nothing Then
            Return Val(Mid(sModel, Hy, 1)) - 1
        End If

        ' When the check fails, nothing is cached and 0 is returned, so every year gets its base
        ' length of 354 or 384 days and the default month lengths. The next call checks again.
        If Not Password_Is_True Then Return 0
        ' 22 - to 2100
        sModel = "22012210210212012201202120122012210210212021201220122102012210212012201220120122102210212012021201220122102102120212012021201220122102102120212012201220120122102120122012021221020122102120120212012021221021022102120120212012201221021202120120122012201221021021201220120212012201221021021202120120212210201221021201220122012012210221021201201220122012210210212021201202120122012210210212021201220122012012210212012201202122102012210212012021201202122102102210212012021201220122102102210212"
        sModel &= "01220122012210210212012201202120122012210210212021201202122102012210210212021201220122102210212012012201220122102102120212012021201220122102102120212012201220120122102120122012012201220122102120120212012021221021022102120120212012201221021022102120122012201201221021201220120212012201221021021202120120212210201221021021202120122012210221021201201220122012210210212021201202120122012210210212021201202120122012210212012201201220122012210212012012201202122102102210212012021201220122102102210212012201220120122102120122012021201220122102"
        sModel &= "102120212012021221020122102102120212012201221020122102120122012201221021021202120120212012201221021021202120120212012201221021201220120122012201221021201201220120212210210221021201202120122012210210221021201220122012012210212012201201220122012210210212021201202122102012210210212021201220122102012210212012201220122102102120212012021201220122102102120212012021201220122102102120212012201220122102120120122012021221021022102120120212012201221021022102120120212012201221021201220120122012201221021021202120120212210201221021021202120122012"
        sModel &= "21020122102120122012201201221021202120120212012201221021021202120120212012201221021021202120122012201201221021201220120212210210221021201202120122012210210221021201202120122012210212012201201220122012210210212012201202122102012210210212021201202122102012210212012201220120122102120212012012201220122102102120212012021201220122102102120212012201220120122102120122012021221021022102120120212012201221021022102120120212012201221021021202120122012201221021021201220120212210201221021021202120"
        sModel &= "120212210201221021201220122012012210212021201201220122012210210212021201202120122012210210212021201220122012012210212012201201220122102210212012021201220122102102210212012021201220122102102120212012201220122102102120122012021221020122102102120212012021221020122102120120212012201221021202120120122012201221021021202120120212012201221021021202120120212012201221021201220120122012210221021201202120122012210210221021201202120122012210210212021201220122012012210212012201202122102012210210212"
        sModel &= "02120120212210201221021201202120122012210210221021201220122012210210212021201202120122012210210212021201202120122012210212012201201220122102210212012012201220122102102210212012021201220122102102120212012201220120122102120122012012201220122102102120212012021221020122102120120212012201221021022102120122012201221021021202120120212012201221021021202120120212012201221021021202120122012210221021201201220122012210210221021201202120122012210210212021201220120122012210212012201201220122012210210212021201202122102012210212012021201220122102"
        sModel &= "102210212012201220120122102120212012021201220122102102120212012021201220122102102120212012201221022102102120122012201221021022102120120212012201221021021202120120212012201221021201220120122012201221021021201220120212210201221021201202120120212210210221021201220122012012210212021201201220122012210210212021201202120122012210210212021201220122102012210212012201220122102102210212012021201220122102102120212012021201220122102102120212012201220122102102120122012021221020122102120120212012021"
        sModel &= "22102102210212012201220120122102120212012012201220122102102120212012021201220122102102120212012201221020122102120122012201201221022102120120212012201221021021202120120212012201221021021202120122012201221021021201220120212210201221021201202120120212210210221021201202120122012210212021201201220122012210210212012201202120122012210210212021201202122102012210212012201220120122102210212012021201220122102102120212012021201220122102102120212012201220120122102120122012021221020122102120120212012021221021022102120120212012201221021022102120"
        sModel &= "1220122012210210212012201202120122012210210212021201202122102012210212012201220120122102210212012012201220122102102120212012021201220122102102120212012201220120122102120122012012201220122102120120212012021221021022102120120212012201221021022102120122012201221021021201220120212012201221021021202120120212210201221021021202120122012210221021201201220122012210210212021201202120122012210210212021201220122012012210212012201201220122012210212012021201202122102102210212012021201220122102102210212"
        sModel &= "0122012201201221021201220120212012201221021021202120120212210201221021021202120122012210221021201201220122012210210212021201202120122012210210212021201202120122012210212012201201220122012210212012012201202122102102210212012021201220122102102210212012201220120122102120122012021201220122102102120212012021221020122102102120212012201221020122102120122012201221021021202120120212012201221021021202120120212012201221021021202120122012201221021201201220120212210210221021201202120122012210210221021201220122012012210212012201201220122012"
        sModel &= "210210212021201202122102012210210212021201220122102012210212012201220120122102120212012021201220122102102120212012021201220122102102120212012201220122102120120122012021221021022102120120212012201221021022102120120212012201221021201220120122012201221021021201220120212210201221021021202120122012210201221021201220122012012210212021201202120122012210210212021201202120122012210210212021201220122012012210212012201202122102102210212012021201220122102102210212012021201220122102120122012012201"
        sModel &= "22012210210212012201202122102012210210212021201202122102012210212012201220120122102120212012012201220122102102120212012021201220122102102120212012201220120122102120122012021221021022102120120212012201221021022102120120212012201221021021202120122012201221021021201220120212210201221021021202120120212210201221021201202120122012210212021201201220122012210210212021201202120122012210210212021201220122012012210212012201201220122102210212012021201220122102102210212012021201220122102102120212012201220120122102120122012021221020122102102120"
        sModel &= "2120120212210201221021201202120122012210212021201201220122012210210212021201202120122012210210212021201202120122012210212012201201220122102210212012012201220122102102210212012021201220122102102120212012201220120122102120122012021221020122102102120212012021221020122102120120212012201221021022102120122012201221021021202120120212012201221021021202120120212012201221021201220120122012210221021201201220122012210210221021201202120122012210210212021201220122012012210212012201201220122012210210"
        sModel &= "2120212012021221020122102120120212012201221021022102120122012201221021021202120120212012201221021021202120120212012201221021021202120122012210221021201201220122012210210221021201202120122012210210212021201202120122012210212012201201220122012210210212021201202122102012210212012021201220122102102210212012201220120122102120212012021201220122102102120212012021201"

        ' Same lookup as the fast path, now that the table is complete.
        Return Val(Mid(sModel, Hy, 1)) - 1

    End Function

#Region " Leap year / HebMonthDaysCount / SignJdToStr /JdToHebDate / NJDTHD / HebDateToJd / HebrewDate / HebrewYearString "

    ''' <summary>
    ''' Leap years are the seven remainders 0, 3, 6, 8, 11, 14 and 17 of the 19-year cycle. For
    ''' example, 5784 Mod 19 = 8, so 5784 has 13 months. Any other remainder falls through to the
    ''' False return below.
    ''' </summary>
    Public Function IsLeap(ByVal Hy As Short) As Boolean
        'Private function for checking of Leap in hebrew year

        Select Case Hy Mod 19

            Case 0, 3, 6, 8, 11, 14, 17

                Return True

        End Select

        ' Nothing converts to False for a Boolean return, so this is the common-year result.
        Return Nothing

    End Function

    ''' <summary>
    ''' Return days count of Hebrew month 
    ''' </summary>
    Public Function HebMonthDaysCount(ByVal Hyear As Short, ByVal Hmonth As Short) As Short
        ' Caches the month lengths of the last year requested, so repeated calls for the same year
        ' skip SetNumDaysMonth. The value -9999 matches no real year, which forces a fill on the
        ' first call. The cache holds one year at a time and is shared by every caller.
        Static NumDaysHy As Short = -9999   'Number of year
        Static NumDaysMonth(13) As Short

        If NumDaysHy <> Hyear Then
            SetNumDaysMonth(Hyear, NumDaysMonth)        'Set array values of every hy
            NumDaysHy = Hyear
        End If

        ' Index 13 is 0 in a common year. Index 0 is never set by SetNumDaysMonth, so it also
        ' returns 0.
        Return NumDaysMonth(Hmonth)
    End Function

    ''' <summary>
    ''' Set days in month array
    ''' </summary>
    ''' <param name="Hy">Hebrew  year</param>
    ''' <param name="MonthDaysNum">Array to set</param>
    Public Sub SetNumDaysMonth(ByVal Hy As Short, ByRef MonthDaysNum() As Short)
        Dim i As Short

        ' Fills indexes 1..13 of the caller's array, which needs at least 14 elements, with month
        ' lengths counted from Tishrei. A common year alternates 30 and 29 starting with 30. A
        ' leap year does the same for months 1–5 and flips the parity from month 6 on, so months 5
        ' and 6 both have 30 days.
        Select Case IsLeap(Hy)

            Case False
                ' Common year: odd months get 30 days and even months 29, giving 6 × 30 + 6 × 29 =
                ' 354 before the adjustment below.
                For i = 1 To 12 : If i Mod 2 = 0 Then MonthDaysNum(i) = 29
                    If i Mod 2 = 1 Then MonthDaysNum(i) = 30
                Next i
                ' A common year has no thirteenth month, so it reports 0 days for slot 13.
                MonthDaysNum(13) = 0

            Case True
                For i = 1 To 13
                    ' x shifts the parity from month 6 on. Months 1–5 become 30, 29, 30, 29, 30
                    ' and months 6–13 become 30, 29, 30, 29, 30, 29, 30, 29, for a total of 384.
                    Dim x As Short = 0 : If i < 6 Then x = 0 Else x = 1
                    If (i + x) Mod 2 = 0 Then MonthDaysNum(i) = 29
                    If (i + x) Mod 2 = 1 Then MonthDaysNum(i) = 30
                Next i

        End Select

        ' The year's adjustment changes months 2 and 3 together. −1 makes both 29, so the year is
        ' one day shorter; +1 makes both 30, one day longer. Any other value leaves them at 29 and
        ' 30. This keeps the month sum equal to YearDaysCount, which adds the same value to 354 or
        ' 384.
        Select Case Siman_Year(Hy)
            Case -1 : MonthDaysNum(2) = 29 : MonthDaysNum(3) = 29
            Case 1 : MonthDaysNum(2) = 30 : MonthDaysNum(3) = 30
        End Select

    End Sub

    ''' <summary>
    ''' Set first Jd day of Year
    ''' </summary>
    Private Sub SetJdFirstDayOfYear()
        Dim i As Short

        ' Year 1 starts on day 347998, and every later entry is the previous start plus that
        ' year's length; for example, entry 2 = 347998 + YearDaysCount(1). All entries are filled
        ' in one pass and never rebuilt, because index 1 is no longer zero. Siman_Year must
        ' therefore already return its real adjustments when this first runs.
        JdFirstDayOfYear(1) = 347998

        For i = 1 To 6999
            JdFirstDayOfYear(i + 1) = JdFirstDayOfYear(i) + YearDaysCount(i)
        Next i

    End Sub

    ''' <summary>
    ''' Function of calender 
    ''' </summary>
    Public Function YearSimanString(ByVal Hy As Short) As String
        ' Builds a three-part key: the weekday of 1 Tishrei, a letter for the year's adjustment,
        ' then the weekday of 15 Nisan. Parasha and SpecialHaftaraOrMaftir use it, with a
        ' common/leap word added, as a column name, so its characters must match the column
        ' headers of the resource tables exactly.
        Dim s As String, AA, BB As Short

        s = ""
        ' The adjustments −1, 0 and +1 each map to a different letter. Any other value leaves the
        ' middle part empty.
        Select Case Siman_Year(Hy)
            Case -1 : s = "ח"
            Case 0 : s = "כ"
            Case 1 : s = "ש"
        End Select

        ' Weekday of 1 Tishrei, computed from the Julian day of that date at 12:00 in zone 0 so
        ' that the day number is whole.
        AA = JdToDay(HebDateToJd(HebrewDate(Hy, 1, 1, 12), 0), 0)

        ' 15 Nisan is month 7 in a common year and month 8 in a leap year, because the second Adar
        ' takes slot 7 and pushes Nisan one place later.
        Select Case IsLeap(Hy)
            Case False : BB = JdToDay(HebDateToJd(HebrewDate(Hy, 7, 15, 12), 0), 0)
            Case True : BB = JdToDay(HebDateToJd(HebrewDate(Hy, 8, 15, 12), 0), 0)
        End Select

        ' Every geresh character is removed from the joined text, so the key holds only the
        ' letters that the table headers are matched against.
        Return (Gim(AA) & s & Gim(BB)).Replace("׳", "")

    End Function

    ''' <summary>
    '''  Juliun day to Hebrew date
    ''' </summary>
    ''' <returns>Structure Hebrew_Date</returns>
    Public Function JdToHebDate(ByVal JD As Double, ByVal TimeZone As Single) As CSS.Hebrew_Date
        Dim tmp, r As Int32, NumDaysMonth(13), s As Int16, ay, tm As Double, Hme As Int32

        ' Fills the year-start table on first use. Index 1 is zero only before that.
        If JdFirstDayOfYear(1) = Nothing Then SetJdFirstDayOfYear()

        ' A JD at or below 347998 (the table's first entry) or above 2529999 returns the
        ' placeholder date day 1, month 1, year 1, hour 0 instead of raising an error.
        If JD <= 347998 Or JD > 2529999 Then : JdToHebDate.Day = 1 : JdToHebDate.Month = 1 : JdToHebDate.Year = 1 : JdToHebDate.Hours = 0 : Exit Function : End If
        ' TimeZone, in hours, is added before the date is split off, turning UT into local time, so
        ' the day boundary falls at local midnight.
        JD = JD + TimeZone / 24

        ' The +0.5 moves the day boundary from noon, where Julian days turn over, to midnight.
        ' Fnw1 is then applied and the result scaled by 24 to give the Hours field.
        JdToHebDate.Hours = Fnw1(JD + 0.5) * 24

        ' Whole local day number after the zone shift. For example, 2460000.3 becomes
        ' Int(2460000.8) = 2460000, while 2460000.6 becomes Int(2460001.1) = 2460001.
        tmp = Int(JD + 0.5)

        'Calculate the IL date/Truncate the time
        'First estimate is based on average year length.

        r = tmp - 347998 : ay = 365.2422118946605 : JdToHebDate.Year = CInt(r / ay) + 2

        'Find actual year
        tm = JdFirstDayOfYear(JdToHebDate.Year) - 347998

        'Do while JD < JD of 1st day of year [y]
        Do While r < tm

            ' The loop only moves downward, so it relies on the estimate CInt(r / ay) + 2 being at
            ' or above the true year. Example: r = 0 gives an estimate of 2. Year 2 starts
            ' YearDaysCount(1) days in, so the loop steps to year 1, whose offset is 0, and stops.
            JdToHebDate.Year = JdToHebDate.Year - 1 'Decrement the year until JD of 1st day >= JD
            tm = JdFirstDayOfYear(JdToHebDate.Year) - 347998 'Reset actual length

        Loop

        ' Month lengths of the year found. With tm as that year's start offset, r − tm is the
        ' zero-based day within the year.
        SetNumDaysMonth(JdToHebDate.Year, NumDaysMonth)

        ' Hme holds the offset at which the current candidate month begins, starting at the year's
        ' first day.
        Hme = tm

        Dim MaxMonth As Short
        ' In a common year only 12 months are scanned, so slot 13, which has 0 days, is never
        ' chosen.
        If IsLeap(JdToHebDate.Year) = True Then
            MaxMonth = 13
        Else
            MaxMonth = 12
        End If

        'Find month
        For s = 1 To MaxMonth
            JdToHebDate.Month = s
            ' The scan stops at the first month whose end lies beyond r; if none does, Month keeps
            ' MaxMonth. Example: r − tm = 45. Month 1 ends at 30, so Hme becomes 30. Month 2 ends
            ' at 59 > 45, so Month = 2 and Day = 45 − 30 + 1 = 16.
            If r < Hme + NumDaysMonth(s) Then Exit For
            Hme = Hme + NumDaysMonth(s)
        Next s

        'Calculate day
        JdToHebDate.Day = r - Hme + 1


    End Function

    ''' <summary>
    ''' Julian Day to Hebrew date & Time  use for both Zman & calendar
    ''' </summary>
    ''' <param name="JD">The Jd containt  both  day & local time, <paramref name="JD" /></param>
    ''' <param name="TimeZone">An offset for changing time, <paramref name="TimeZone" /></param>
    ''' <param name="Summer">The current Summer (0=no Summer)</param>
    ''' <param name="Hy">The Hebrew year</param>
    ''' <param name="Hm">The Hebrew month</param>
    ''' <param name="Hd">The Hebrew day</param>
    ''' <param name="Hrs">The GM Time of multi day period</param>
    Public Sub NJDTHD(ByVal JD As Double, ByVal TimeZone As Single, ByVal Summer As Short, ByRef Hy As Short, ByRef Hm As Short, ByRef Hd As Short, ByRef Hrs As Single)
        Dim v As CSS.Hebrew_Date

        ' The value 1.0E+50 serves as a "no time" marker. In that case the ByRef outputs are left
        ' exactly as the caller passed them.
        If JD = 1.0E+50 Then Exit Sub

        ' Summer is simply added to TimeZone, so both are taken in hours, and the date boundary
        ' moves by their sum.
        v = JdToHebDate(JD, TimeZone + Summer)

        'Create hebrew time 
        Hy = v.Year
        Hm = v.Month
        Hd = v.Day
        Hrs = v.Hours
    End Sub

    ''' <summary>
    '''  Hebrew Date to Juliund day
    ''' </summary>
    ''' <param name="HebDate">Hebrew Date in type Hebrew_date</param>
    Public Function HebDateToJd(ByVal HebDate As CSS.Hebrew_Date, ByVal TimeZone As Single) As Double
        'Conversion of Hebrew year to Juliun date
        Dim s As Short, NUMD(13) As Short

        If JdFirstDayOfYear(1) = Nothing Then SetJdFirstDayOfYear()

        With HebDate

            ' Starts from the Julian day of 1 Tishrei of .Year. .Year must lie in 1..7000, or the
            ' array index throws.
            HebDateToJd = JdFirstDayOfYear(.Year)
            ' Month lengths for this year, used in the year's own numbering. In a leap year, month
            ' 7 is the second Adar and Nisan is 8.
            SetNumDaysMonth(.Year, NUMD)

            ' Adds the full months before .Month. For .Month = 1 the loop does not run.
            For s = 1 To .Month - 1
                HebDateToJd = HebDateToJd + NUMD(s)
            Next s

            ' Day 1 adds nothing, so 1 Tishrei at 12:00 in zone 0 maps exactly to the table value.
            HebDateToJd = HebDateToJd + .Day - 1

            ' The integer day counts as 12:00 UT, so the hour and zone shift it by a fraction. For
            ' example, Hours 12 with TimeZone 2 gives −2/24, because local noon is 10:00 UT.
            ' JdToHebDate adds TimeZone/24 back, so a round trip in the same zone returns the same
            ' date.
            HebDateToJd = HebDateToJd + (.Hours - 12 - TimeZone) / 24
        End With

    End Function

    ''' <summary>
    ''' Convert from Hebrew date to date
    ''' </summary>
    Public Function HebDateToDate(ByVal HebDate As CSS.Hebrew_Date, ByVal TimeZone As Single) As Date
        ' The same TimeZone is passed to both steps of the conversion through the Julian day.
        Return JdToDate(HebDateToJd(HebDate, TimeZone), TimeZone)

    End Function

    ''' <summary>
    ''' Take only the day number from hebrew date
    ''' </summary>
    Public Function HebDateToDay(ByVal HebDate As CSS.Hebrew_Date, ByVal TimeZone As Single) As Short
        ' Weekday number of the Hebrew date. Callers in this module treat 7 as the day of the
        ' weekly portion, and 2 and 5 as the weekday reading days.
        Return JdToDay(HebDateToJd(HebDate, TimeZone), TimeZone)

    End Function

    ''' <summary>
    ''' Create HebrewDate structure
    ''' </summary>
    ''' <param name="Hy">The Hebrew year</param>
    ''' <param name="Hm">The Hebrew month</param>
    ''' <param name="Hd">The Hebrew day</param>
    ''' <param name="Hrs">The Hebrew hour</param>
    ''' <returns></returns>
    Public Function HebrewDate(ByVal Hy As Short, ByVal Hm As Short, ByVal Hd As Short, ByVal Hrs As Double) As CSS.Hebrew_Date
        ' Fills the structure with no range checks, so an invalid month or day is carried into
        ' later conversions as given.
        With HebrewDate
            .Year = Hy
            .Month = Hm
            .Day = Hd
            .Hours = Hrs
        End With
    End Function

    ''' <summary>
    ''' Formats the Hebrew date of a Julian day, using the place's zone plus its summer offset. The
    ''' text is the day, the month name and, when Mode is 0, the year. Any other Mode omits the
    ''' year.
    ''' </summary>
    Public Function HebDate(ByVal JD As Double, ByVal TP As CSS.PlaceProperties, ByVal Mode As Int16) As String
        'Return Hebrew date string by civil date

        Dim s As String = ""

        Dim Hm As Short, Hd As Short, Hrs As Single, Hy As Short, Month As String, yy As String


        NJDTHD(JD, TP.nTimeZone, TP.nSummer, Hy, Hm, Hd, Hrs)

        Month = HebMonthName(Hy, Hm) : yy = Gim(Hy)

        If Mode = 0 Then : s = Gim(Hd) & " ב" & Month & " " & yy : End If
        If Mode <> 0 Then : s = Gim(Hd) & " ב" & Month : End If

        ' This runs after formatting, so it replaces whatever Mode produced. JdToHebDate's
        ' out-of-range placeholder has year 1, so that case never reaches this text.
        If Hy <= 0 Then s = "לפני הבריאה"

        HebDate = s

    End Function

    ''' <summary>
    ''' Searches the Source column of ModCivilDate.dtDescriptionDictionary row by row. It returns
    ''' the Hebrew column (language 1) or English column (language 0) of the first match. With no
    ''' match, or with any other language code, Str comes back unchanged.
    ''' </summary>
    Friend Function Translate_Day_Description(ByVal Str As String, ByVal SelLanguage As Byte) As String
        Dim v As Short : Translate_Day_Description = Str

        For v = 0 To ModCivilDate.dtDescriptionDictionary.Rows.Count - 1
            With ModCivilDate.dtDescriptionDictionary.Rows(v)
                If .Item("Source") = Str Then
                    Select Case SelLanguage
                        Case 1 : Translate_Day_Description = .Item("Hebrew")
                        Case 0 : Translate_Day_Description = .Item("English")
                    End Select : Exit For
                End If
            End With
        Next

    End Function

    ''' <summary>
    ''' Return the name of parasha in English or in Hebrew
    ''' </summary>
    ''' <param name="MyParasha">The name of parasha</param>
    ''' <param name="Eng">Boolean flag if true change</param>
    Friend Function ChangeParashaName(ByVal MyParasha As String, ByVal Eng As Boolean) As String

        ' Parsed once from the Parashot_Data resource and kept for the life of the program.
        ' Sorting the view on Parasha lets Find look up by that column.
        Static dv As DataView
        Static dt As DataTable

        If dt Is Nothing Then
            dt = ConvertTextToDataTable(My.Resources.resFixedTexts.Parashot_Data)
            dv = dt.DefaultView : dv.Sort = "Parasha"
        End If

        ' Find returns the row's index in the sorted view, or −1. An unknown name is returned as
        ' given rather than causing an error.
        Dim v As Short = dv.Find(MyParasha)

        If v = -1 Then Return MyParasha

        If Eng Then
            Return dv(v).Item("English").ToString
        Else
            Return dv(v).Item("Hebrew").ToString
        End If

    End Function

    ''' <summary>
    ''' Chooses the leap or common word from IsLeap alone. The year's length adjustment plays no
    ''' part.
    ''' </summary>
    Public Function SignYear(ByVal Hyear As Short) As String
        'Private function for checking of Leap in hebrew year

        If IsLeap(Hyear) Then Return "מעוברת"

        Return "פשוטה"

    End Function

    ''' <summary>
    ''' Convert Date To HebDate Str
    ''' </summary>
    ''' <param name="MyDate">The civil date</param>
    ''' <param name="Language">The language type</param>
    Public Function DateToHebDateStr(ByVal MyDate As Date, ByVal Language As Byte) As String

        Dim TempStr As String
        Dim BackHebDate As CSS.Hebrew_Date

        ' The civil date's own day is converted whatever its hour; only Day, Month and Year are
        ' read from the result.
        BackHebDate = DateToHebrew_Date(MyDate, 0)

        ' Language 1 gives the day, the Hebrew month name and the Gim year text with its first two
        ' characters dropped. Every other value gives the day, English month and year as
        ' "day-Month-year" with plain numbers, for example "5-Heshvan-" followed by the year.
        Select Case Language
            Case 1
                TempStr = Gim(BackHebDate.Year)
                DateToHebDateStr = _
                Gim(BackHebDate.Day) & " " & _
                HebMonthName(BackHebDate.Year, BackHebDate.Month) & " " & _
                TempStr.Substring(2, TempStr.Length - 2)
            Case Else
                DateToHebDateStr = _
                BackHebDate.Day & "-" & HebMonthNameEng(BackHebDate.Year, BackHebDate.Month) & "-" & BackHebDate.Year
        End Select

    End Function


    ''' <summary>
    ''' Converts a civil date to a Hebrew date through the Julian day, passing TimeZone to both
    ''' steps.
    ''' </summary>
    Public Function DateToHebrew_Date(ByVal MyDate As Date, ByVal TimeZone As Single) As CSS.Hebrew_Date
        DateToHebrew_Date = JdToHebDate(DateToJD(MyDate, TimeZone), TimeZone)
    End Function


#End Region

#End Region

#Region "Months"

#Region " HebMonthName and HebMonthNameEng / MonthsCount "

    ''' <summary>
    ''' Returns the month name in the year's own numbering. Slot 0 holds a generic word and slots
    ''' 1–12 the common-year months from Tishrei. In a leap year, months 7–12 move up one slot and
    ''' slots 6 and 7 become the two Adars, so 8 is Nisan and 13 is Elul. Month 13 in a common year
    ''' gives an empty string.
    ''' </summary>
    Public Function HebMonthName(ByVal Hyear As Short, ByVal Hmonth As Short) As String
        ' Hebrew month name
        Dim AA(14) As String, i As Short

        AA(0) = "חודש"
        AA(1) = "תשרי"
        AA(2) = "מרחשוון"
        AA(3) = "כסליו"
        AA(4) = "טבת"
        AA(5) = "שבט"
        AA(6) = "אדר"
        AA(7) = "ניסן"
        AA(8) = "אייר"
        AA(9) = "סיוון"
        AA(10) = "תמוז"
        AA(11) = "מנחם אב"
        AA(12) = "אלול"
        AA(13) = ""


        If IsLeap(Hyear) = True Then
            ' Copies from the top down so that no name is overwritten before it has been moved:
            ' slot 13 takes 12 first, and slot 8 takes 7 last.
            For i = 13 To 8 Step -1
                AA(i) = AA(i - 1)
            Next i
            AA(6) = "אדר א'"
            AA(7) = "אדר ב'"
            AA(14) = ""
        End If
        Return AA(Hmonth)
    End Function

    ''' <summary>
    ''' Same layout and leap-year shift as HebMonthName, with transliterated names. The two lists
    ''' must stay aligned slot for slot, because callers pass the same month number to either.
    ''' </summary>
    Public Function HebMonthNameEng(ByVal Hyear As Short, ByVal Hmonth As Short) As String
        ' Hebrew month name
        Dim AA(14) As String, i As Short

        AA(0) = "Month"
        AA(1) = "Tishre"
        AA(2) = "Heshvan"
        AA(3) = "Kislev"
        AA(4) = "Teveth"
        AA(5) = "Shevat"
        AA(6) = "Adar"
        AA(7) = "Nisan"
        AA(8) = "Iyyar"
        AA(9) = "Sivan"
        AA(10) = "Tamuz"
        AA(11) = "Av"
        AA(12) = "Elul"
        AA(13) = ""


        If IsLeap(Hyear) = True Then
            For i = 13 To 8 Step -1
                AA(i) = AA(i - 1)
            Next i
            AA(6) = "Adar A"
            AA(7) = "Adar B"
            AA(14) = ""
        End If
        Return AA(Hmonth)
    End Function


    ''' <summary>
    ''' Number of months in the year: 13 when IsLeap is True, otherwise 12. JdToHebDate scans the
    ''' same count.
    ''' </summary>
    Public Function MonthsCount(ByVal Hyear As Short)
        'Function return the some of months in Hy
        If IsLeap(Hyear) = True Then
            Return 13
        Else : Return 12
        End If
    End Function


#End Region


    ''' <summary>
    ''' Decides whether the rain request applies on the given date. Dates are compared as Hm × 100 +
    ''' Hd, so 10 Kislev becomes 310. In Israel the window lies between two fixed values. Outside
    ''' Israel it starts at a date derived from TkufatShemuel and ends at 714. Outside the window
    ''' the result stays False.
    ''' </summary>
    Public Function שאילת_גשמים(ByVal Hy As Short, ByVal Hm As Short, ByVal Hd As Short, ByVal Hrs As Single, ByVal Chool As Boolean) As Boolean
        'Return the 'days during we ask for 'rain' in sazon of winter en eart's
        Dim Tkufa As Double, Hdate As CSS.Hebrew_Date

        ' In a leap year, both Adars fold onto 6 and later months move down one. Nisan is then 7
        ' in either kind of year, and the numeric bounds below apply unchanged.
        If IsLeap(Hy) And Hm > 6 Then Hm = Hm - 1
        'Special Asking rain in Ertz yisrael
        If Chool = False Then
            'We ask droop from 7 Chesvan to 15 Nisan
            If Hm * 100 + Hd >= 207 And Hm * 100 + Hd <= 715 Then שאילת_גשמים = True
        Else
            'If Chool ( wether only as ask by this way
            Tkufa = TkufatShemuel(Hy, 0) + 59
            ' The Julian day 59 days after TkufatShemuel's value is converted to a Hebrew date in
            ' zone +2. Its hour is then tested below.
            Hdate = JdToHebDate(Tkufa, 2)
            ' A tekufa after hour 17 moves the start one day later.
            If Hdate.Hours > 17 Then   'If praper time after local sunset
                ' Adding one whole day keeps the time of day and moves only the date forward.
                Tkufa = Tkufa + 1
                Hdate = JdToHebDate(Tkufa, 2)
            End If

            'we ask rain from 60 days after Tkufa Shemuel
            If Hm * 100 + Hd >= Hdate.Month * 100 + Hdate.Day And Hm * 100 + Hd <= 714 Then שאילת_גשמים = True

        End If
    End Function

#End Region

#Region "Haggot"

    ''' <summary>
    ''' Check if Hag day from Nusach
    ''' </summary>
    Friend Function Hag(ByVal Hy As Short, ByVal Hm As Short, ByVal Hd As Short, ByVal Chool As Boolean) As String

        ' Default for any date not matched below. The result is one of three category strings
        ' (ordinary, festival, intermediate day), not a holiday name.
        Hag = "חול"

        ' Matches on the month name instead of its number, so Nisan and Sivan are found correctly
        ' in leap years without folding.
        Select Case HebMonthName(Hy, Hm)
            Case "תשרי"
                Select Case Hd
                    Case 1 : Hag = "חג"
                    Case 2 : Hag = "חג"
                    ' Empty cases keep the default set above.
                    Case 3, 4, 5, 6, 7, 8
                    Case 9 : Hag = "חול"
                    Case 10 : Hag = "חג"
                    Case 11, 12, 13
                    Case 14 : Hag = "חול"
                    Case 15 : Hag = "חג"
                    Case 16
                        ' The sixteenth counts as a full festival day only when Chool is True;
                        ' otherwise it is an intermediate day.
                        If Chool Then Hag = "חג" Else Hag = "חוה^מ"
                    Case 17, 18, 19, 20, 21 : Hag = "חוה^מ"
                    Case 22 : Hag = "חג"
                    Case 23
                        ' 23 Tishrei is a festival only when Chool is True; otherwise it keeps the
                        ' default.
                        If Chool Then Hag = "חג"
                End Select

            Case "ניסן"
                Select Case Hd

                    Case 14 : Hag = "חול"
                    Case 15 : Hag = "חג"
                    Case 16
                        If Chool Then Hag = "חג" Else Hag = "חוה^מ"
                    Case 17, 18, 19, 20 : Hag = "חוה^מ"
                    Case 21 : Hag = "חג"
                    Case 22 : If Chool Then Hag = "חג"

                    Case Else

                End Select

            Case "סיוון"
                Select Case Hd
                    ' 6 Sivan is always a festival, 7 Sivan only when Chool is True, and 5 Sivan
                    ' stays ordinary.
                    Case 6 : Hag = "חג"
                    Case 5 : Hag = "חול"
                    Case 7 : If Chool Then Hag = "חג"
                    Case Else

                End Select

            Case "אלול"
                Select Case Hd

                    Case 29 : Hag = "חול"

                End Select
        End Select

    End Function

    ''' <summary>
    ''' Returns the name of a festival day or of the Tisha B'Av fast, or a fixed "none" word when
    ''' the date has neither. A failed password check returns "-". Unlike Hag, it works on folded
    ''' month numbers: Tishrei is 1, Nisan 7, Sivan 9 and Av 11 in every year.
    ''' </summary>
    Public Function HagNameByDate(ByVal MyHebDate As CSS.Hebrew_Date, ByVal Chool As Boolean) As String

        HagNameByDate = "אין"

        If Not Password_Is_True Then Return "-"

        ' The weekday is taken before the fold, while the month still follows the year's numbering.
        Dim Wd As Short = HebDateToDay(MyHebDate, 0)
        ' MyHebDate is passed ByVal, so folding its month here does not touch the caller's value.
        If IsLeap(MyHebDate.Year) And MyHebDate.Month > 6 Then MyHebDate.Month -= 1

        Select Case MyHebDate.Month
            Case 1
                If MyHebDate.Day = 1 Then HagNameByDate = "א׳ דר״ה"
                If MyHebDate.Day = 2 Then HagNameByDate = "ב׳ דר״ה"
                If MyHebDate.Day = 10 Then HagNameByDate = "יום כיפור"
                If MyHebDate.Day = 15 Then HagNameByDate = "א׳ דסוכות"
                If MyHebDate.Day = 16 And Chool Then HagNameByDate = "ב׳ דסוכות"
                If Chool Then
                    ' When Chool is True, the two closing days get separate names. Otherwise day
                    ' 22 carries the second name alone.
                    If MyHebDate.Day = 22 Then HagNameByDate = "שמ״ע"
                    If MyHebDate.Day = 23 Then HagNameByDate = "שמ״ת"
                Else
                    If MyHebDate.Day = 22 Then HagNameByDate = "שמ״ת"
                End If
            Case 7
                If MyHebDate.Day = 15 Then HagNameByDate = "א׳ דפסח"
                If MyHebDate.Day = 16 And Chool Then HagNameByDate = "ב׳ דפסח"
                If MyHebDate.Day = 21 Then HagNameByDate = "ז׳ דפסח"
                If MyHebDate.Day = 22 And Chool Then HagNameByDate = "ח׳ דפסח"
            Case 9
                If MyHebDate.Day = 6 Then HagNameByDate = "א׳ דשבועות"
                If MyHebDate.Day = 7 And Chool Then HagNameByDate = "ב׳ דשבועות"
            Case 11
                ' The fast is reported on the ninth unless that day is weekday 7. In that case it
                ' is reported on the tenth, when the tenth is weekday 1.
                If MyHebDate.Day = 9 And Not Wd = 7 Then HagNameByDate = "צום תשעה באב"
                If MyHebDate.Day = 10 And Wd = 1 Then HagNameByDate = "צום תשעה באב"
        End Select


    End Function


#End Region

#Region "Torah"

    ''' <summary>
    ''' Return table of printing or web calendar in English or Hebrew language
    ''' </summary>
    ''' <param name="MyHebDate">The hebrew date</param>
    ''' <param name="Chool">Boolean flag</param>
    ''' <param name="TimeZone">single value about time zone above UTC</param>
    ''' <param name="Eng">Boolean flag if true return in English else in Hebrew language</param>
    ''' <param name="Mukafin">If True in special days come before (sundy before Shchina for Poqua and Shushan Purim for Purim on sudnay)</param>
    ''' <returns></returns>
    Friend Function Keriah_Pereq_Pasuq(ByVal MyHebDate As CSS.Hebrew_Date, ByVal Chool As Boolean, ByVal TimeZone As Single, ByVal Eng As Boolean, ByVal Mukafin As Boolean) As DataTable
        'Return the  'pereq' and 'pasuq  of Kriat Hatora of Parasha in Eng Or Hebrew

        Static dv As DataView, dt As DataTable

        ' Same resource and sort as ChangeParashaName, held in a separate static copy for this
        ' function.
        If dt Is Nothing Then
            dt = ConvertTextToDataTable(My.Resources.resFixedTexts.Parashot_Data)
            dv = dt.DefaultView : dv.Sort = "Parasha"
        End If


        Dim SelHd As Short, Ctx As String
        Dim SelHy, SelHm As Short
        Dim Parasha_index As Short = 0, Multiple_readings_parasha As Boolean = False

        ' A new table is built on each call. It has five columns (reader, from chapter, from
        ' verse, to chapter, to verse) and one row per reader, and its name is later set to a
        ' title. The early returns below happen before any row is added, leaving only the columns.
        Keriah_Pereq_Pasuq = New DataTable

        ' Header text made from the date. It becomes the table name when no reading row is found.
        Dim NookudaDate As String = Gim(MyHebDate.Day) & " " & HebMonthName(MyHebDate.Year, MyHebDate.Month) & " " & Gim(MyHebDate.Year)

        Dim Parasha As String = "", i As Short
        Dim Ts As Short, DayOfWeek As Short, Multiple As Boolean = False


        ' The weekday decides the path. Weekday 7 reads the weekly portion with seven readers.
        ' Other days read only for festivals, special days, or the weekday reading of the coming
        ' portion.
        DayOfWeek = HebDateToDay(MyHebDate, TimeZone)
        ' HebDayName gives the special-day name, in its default nusach, that the weekday path
        ' switches on.
        Ctx = HebDayName(MyHebDate, DayOfWeek, Chool) : With Keriah_Pereq_Pasuq

            .TableName = NookudaDate

            .Columns.Add("הקורא") : .Columns.Add("מפרק") : .Columns.Add("מפסוק") : .Columns.Add("עד פרק") : .Columns.Add("עד פסוק")

            Select Case DayOfWeek
                Case 7
                    ' Qualified with the module name because the local variable Parasha would
                    ' otherwise hide the Parasha function.
                    Parasha = ModHebDate.Parasha(MyHebDate, Chool)
                    ' Special-Shabbat suffixes are removed so the name matches the plain portion
                    ' row. The special maftir and haftara are handled separately below.
                    Parasha = Parasha.Replace(" שקלים", "")
                    Parasha = Parasha.Replace(" זכור", "")
                    Parasha = Parasha.Replace(" פרה", "")
                    Parasha = Parasha.Replace(" החודש", "")

                    ' Seven readers. A name with no row returns the table with no rows.
                    Parasha_index = 7 : Ts = dv.Find(Parasha) : If Ts = -1 Then Return Keriah_Pereq_Pasuq

                    For i = 1 To Parasha_index

                        ' Reader labels come from the weekday names, with the seventh one replaced
                        ' by the word for "seventh".
                        .Rows.Add() : .Rows(i - 1).Item("הקורא") = WeekDayNameLang(i, 1).Replace("שבת", "שביעי")

                        ' Columns are named by reader number plus Fc, Fp, Tc and Tp; for example,
                        ' reader 3 uses 3Fc, 3Fp, 3Tc and 3Tp.
                        .Rows(i - 1).Item("מפרק") = dv(Ts).Item(i & "Fc")
                        .Rows(i - 1).Item("מפסוק") = dv(Ts).Item(i & "Fp")
                        .Rows(i - 1).Item("עד פרק") = dv(Ts).Item(i & "Tc")
                        .Rows(i - 1).Item("עד פסוק") = dv(Ts).Item(i & "Tp")

                    Next

                    ' Add Mafter

                    .Rows.Add() : .Rows(Parasha_index).Item("הקורא") = "מפטיר"

                    ' On the intermediate Sabbath of Sukkot, the maftir comes from the 4th-reader
                    ' columns of that day's weekday intermediate row. The outside-Israel variant
                    ' is used when Chool is True.
                    If Parasha = "שבת חוה״מ סוכות" Then

                        Dim Parasha_Sukot_Name As String = ""

                        Select Case MyHebDate.Day
                            Case 16 : Parasha_Sukot_Name = "א׳ דחוה״מ סוכות"
                            Case 17 : Parasha_Sukot_Name = "ב׳ דחוה״מ סוכות"
                            Case 18 : Parasha_Sukot_Name = "ג׳ דחוה״מ סוכות"
                            Case 19 : Parasha_Sukot_Name = "ד׳ דחוה״מ סוכות"
                            Case 20 : Parasha_Sukot_Name = "ה׳ דחוה״מ סוכות"
                        End Select

                        If Chool Then Parasha_Sukot_Name = Parasha_Sukot_Name & " בחו״ל"

                        Dim SukotMedina As Short = dv.Find(Parasha_Sukot_Name)

                        .Rows(Parasha_index).Item("מפרק") = dv(SukotMedina).Item("4Fc")
                        .Rows(Parasha_index).Item("מפסוק") = dv(SukotMedina).Item("4Fp")
                        .Rows(Parasha_index).Item("עד פרק") = dv(SukotMedina).Item("4Tc")
                        .Rows(Parasha_index).Item("עד פסוק") = dv(SukotMedina).Item("4Tp")

                    Else

                        ' The ordinary maftir comes from the portion row's Maf columns.
                        .Rows(Parasha_index).Item("מפרק") = dv(Ts).Item("MafFc")
                        .Rows(Parasha_index).Item("מפסוק") = dv(Ts).Item("MafFp")
                        .Rows(Parasha_index).Item("עד פרק") = dv(Ts).Item("MafTc")
                        .Rows(Parasha_index).Item("עד פסוק") = dv(Ts).Item("MafTp")

                    End If


                    ' The haftara row is placed directly after the maftir row.
                    .Rows.Add() : .Rows(Parasha_index + 1).Item("הקורא") = "הפטרה"

                    Dim SpecialH As String, Hf As Short

                    ' A special haftara name for the week replaces the portion row and labels the
                    ' reader, if the data table has that name. If it does not, the portion row is
                    ' used and the label stays plain.
                    SpecialH = SpecialHaftaraOrMaftir(MyHebDate, Chool, "הפטרה")
                    If SpecialH <> "" Then
                        Hf = dv.Find(SpecialH)
                        If Hf = -1 Then
                            Hf = Ts
                        Else
                            .Rows(Parasha_index + 1).Item("הקורא") = "הפטרה " & SpecialH
                        End If

                    Else
                        Hf = Ts

                    End If


                    ' These four cells hold the Ashkenazi haftara and its verse and the Sephardi
                    ' haftara and its verse, not a from/to range.
                    .Rows(Parasha_index + 1).Item("מפרק") = dv(Hf).Item("Haftara Ashknaz")
                    .Rows(Parasha_index + 1).Item("מפסוק") = dv(Hf).Item("Pasuq Ashknaz")
                    .Rows(Parasha_index + 1).Item("עד פרק") = dv(Hf).Item("Haftara Sepharad")
                    .Rows(Parasha_index + 1).Item("עד פסוק") = dv(Hf).Item("Pasuq Sepharad")


                    'Change Maftir for special week
                    Dim SpecialMaftir As String, new_m As Short = -1

                    ' A special maftir applies only when its row exists. The label first gets the
                    ' special name, then is cut back to the bare word when that row has its own
                    ' maftir range, which replaces the ordinary one.
                    SpecialMaftir = SpecialHaftaraOrMaftir(MyHebDate, Chool, "מפטיר")
                    If SpecialMaftir <> "" Then new_m = dv.Find(SpecialMaftir)

                    If new_m >= 0 Then 'Maftir

                        .Rows(Parasha_index).Item("הקורא") = "מפטיר " & SpecialMaftir

                        If dv(new_m).Item("MafFc").ToString <> "" Then
                            .Rows(Parasha_index).Item("הקורא") = "מפטיר "

                            .Rows(Parasha_index).Item("מפרק") = dv(new_m).Item("MafFc")
                            .Rows(Parasha_index).Item("מפסוק") = dv(new_m).Item("MafFp")
                            .Rows(Parasha_index).Item("עד פרק") = dv(new_m).Item("MafTc")
                            .Rows(Parasha_index).Item("עד פסוק") = dv(new_m).Item("MafTp")

                            ' On a Sabbath that falls on the 1st or 30th, reader 6's range is
                            ' stretched to reader 7's end, and reader 7 gets a fixed range written
                            ' as literal text.
                            If DayOfWeek = 7 And (MyHebDate.Day = 1 Or MyHebDate.Day = 30) Then
                                .Rows(5).Item("עד פרק") = .Rows(6).Item("עד פרק")
                                .Rows(5).Item("עד פסוק") = .Rows(6).Item("עד פסוק")
                                .Rows(6).Item("מפרק") = "ר^ח 4כח"
                                .Rows(6).Item("מפסוק") = "ט"
                                .Rows(6).Item("עד פרק") = "כח"
                                .Rows(6).Item("עד פסוק") = "טו"
                            End If
                        End If

                    End If


                Case Else

                    ' A festival day, as judged by Hag, reads its own row, named by HebDayName.
                    ' Yom Kippur gets six readers and other festivals five, and maftir and haftara
                    ' rows are added later.
                    If Hag(MyHebDate.Year, MyHebDate.Month, MyHebDate.Day, Chool) = "חג" Then
                        'If today is Hag
                        Parasha = Ctx : Multiple_readings_parasha = True
                        If Ctx = "יום כיפור" Then : Parasha_index = 6 : Else : Parasha_index = 5 : End If
                    Else
                        Multiple_readings_parasha = False

                        ' Non-festival special days are mapped to a row name and a reader count.
                        ' Parasha_index stays 0 when nothing matches, which sends weekdays 2 and 5
                        ' to the coming portion's reading below.
                        Select Case Ctx

                            Case "פורים"

                                ' Mukafin chooses which of the two Purim days reads the Purim row.
                                ' On the other day the name is cleared.
                                If Mukafin = False Then
                                    Parasha = "פורים" : Parasha_index = 3
                                Else
                                    Parasha = ""
                                End If

                            Case "שושן פורים"
                                If Mukafin Then
                                    Parasha = "פורים" : Parasha_index = 3
                                Else
                                    Parasha = ""
                                End If

                            ' The fast and its postponed form read the same row, and that row also
                            ' supplies maftir and haftara.
                            Case "צום תשעה באב", "צום תשעה באב נדחה"
                                Parasha = "צום תשעה באב" : Parasha_index = 3 : Multiple_readings_parasha = True
                            Case "א׳ דר״ח", "ב׳ דר״ח", "ר״ח"
                                Parasha = "ר״ח" : Parasha_index = 4
                            ' All public fast days share one row with three readers.
                            Case "צום גדליה", "צום גדליה נדחה", "צום העשירי", "תענית אסתר מוקדם", "תענית אסתר", "צום י״ז בתמוז", "צום י״ז בתמוז נדחה"
                                Parasha = "תענית ציבור" : Parasha_index = 3
                            Case "הושענא רבא"
                                Parasha = "הושענא רבא" : If Chool Then Parasha = Parasha & " בחו״ל"
                                Parasha_index = 4
                            Case "חוה״מ סוכות" 'Here only chol
                                Parasha_index = 4
                                Select Case MyHebDate.Day
                                    Case 16 : Parasha = "א׳ דחוה״מ סוכות"
                                    Case 17 : Parasha = "ב׳ דחוה״מ סוכות"
                                    Case 18 : Parasha = "ג׳ דחוה״מ סוכות"
                                    Case 19 : Parasha = "ד׳ דחוה״מ סוכות"
                                    Case 20 : Parasha = "ה׳ דחוה״מ סוכות"

                                End Select : If Chool Then Parasha = Parasha & " בחו״ל"

                            ' The first four days of Hanukkah and its last day use their
                            ' HebDayName text directly as the row name.
                            Case "א׳ דחנוכה", "ב׳ דחנוכה", "ג׳ דחנוכה", "ד׳ דחנוכה", "זאת חנוכה"
                                Parasha_index = 3 : Parasha = Ctx
                            Case "ה׳ דחנוכה ערב ר״ח"
                                Parasha_index = 3 : Parasha = "ה׳ דחנוכה"
                            ' The sixth day of Hanukkah gets four readers whether or not
                            ' HebDayName marked it as a new-month day.
                            Case "ו׳ דחנוכה", "ו׳ דחנוכה ר״ח"
                                Parasha_index = 4 : Parasha = "ו׳ דחנוכה"
                            Case "ז׳ דחנוכה ר״ח", "ז׳ דחנוכה"
                                ' The 1st of the month is a new-month day, so it gets four readers
                                ' and the new-month row. Otherwise the seventh day has three.
                                If MyHebDate.Day = 1 Then
                                    Parasha_index = 4 : Parasha = "ז׳ דחנוכה ר״ח"
                                Else
                                    Parasha_index = 3 : Parasha = Ctx
                                End If
                            Case "חוה״מ פסח"
                                Parasha_index = 4
                                ' The order of the readings for days 17–19 depends on the year's
                                ' key. The character at index 2 of YearSimanString, which comes
                                ' from 15 Nisan's weekday when the first two parts are one letter
                                ' each, is compared against ChrW(1492) to choose between two
                                ' orders.
                                Dim HebP As String = YearSimanString(MyHebDate.Year)
                                Select Case HebP(2)
                                    Case ChrW(1492)

                                        Select Case MyHebDate.Day
                                            Case 16 : Parasha = "תורא"
                                            Case 17 : Parasha = "פסל"
                                            Case 18 : Parasha = "קדש"
                                            Case 19 : Parasha = "בכספא"
                                            Case 20 : Parasha = "במדברא"
                                        End Select
                                    Case Else

                                        Select Case MyHebDate.Day
                                            Case 16 : Parasha = "תורא"
                                            Case 17 : Parasha = "קדש"
                                            Case 18 : Parasha = "בכספא"
                                            Case 19 : Parasha = "פסל"
                                            Case 20 : Parasha = "במדברא"
                                        End Select


                                End Select

                        End Select

                        ' Weekdays 2 and 5 with no special reading read the start of the coming
                        ' Sabbath's portion. They use three readers and the H-prefixed columns.
                        If Parasha_index = 0 And (DayOfWeek = 2 Or DayOfWeek = 5) Then


                            Multiple = True : Parasha_index = 3

                            Dim AHdate As CSS.Hebrew_Date, BJd, ShabbatJd As Double

                            Dim SelDateHg As String

                            AHdate = MyHebDate : BJd = HebDateToJd(AHdate, TimeZone)

                            ' Days to the coming weekday 7: weekday 2 adds 5 and weekday 5 adds 2.
                            ShabbatJd = BJd + (7) - DayOfWeek

                            Dim j As Short

                            ' If that Sabbath is a festival or intermediate day, the next Sabbath
                            ' is tried, up to two weeks ahead. If a checked Sabbath falls on 12
                            ' Tishrei or later in month 1, the reading is fixed as Zot HaBerakha.
                            For j = 1 To 2
                                NJDTHD(ShabbatJd, TimeZone, 0, SelHy, SelHm, SelHd, Nothing)
                                If SelHm = 1 And SelHd >= 12 Then
                                    ' Skips the portion lookup and goes straight to the row search
                                    ' with the fixed name.
                                    Parasha = "זאת הברכה" : GoTo Complet_Torah
                                End If
                                SelDateHg = Hag(SelHy, SelHm, SelHd, Chool)
                                If SelDateHg = "חג" Or SelDateHg = "חוה^מ" Then
                                    ShabbatJd = ShabbatJd + 7
                                Else : Exit For
                                End If
                            Next j

                            ' ShabbatJd was built from HebDateToJd at the date's own hour, so
                            ' converting back in the same zone lands on that Sabbath's date.
                            AHdate = JdToHebDate(ShabbatJd, TimeZone)

                            ' Portion name without special-Shabbat suffixes, left in Hebrew
                            ' because TextLang is 1.
                            Parasha = ParashaNoAddition(AHdate, Chool, 1)

                            ' Festival names returned for the end-of-cycle weeks are mapped to the
                            ' last portion row, so the weekday before them still finds a reading.
                            Parasha = Parasha.Replace("שמ״ת בשבת", "זאת הברכה") : Parasha = Parasha.Replace("שמ״ת", "זאת הברכה")
                            Parasha = Parasha.Replace("שמ״ע בשבת", "זאת הברכה") : Parasha = Parasha.Replace("שמ״ע", "זאת הברכה")

                        End If
                    End If

' Target of the jump above. Every path, including the jump, looks up the chosen name here.
Complet_Torah:
                    ' A name with no row ends the function, returning the table with no rows.
                    Ts = dv.Find(Parasha)

                    If Ts = -1 Then Return Keriah_Pereq_Pasuq


                    ' Weekday readings use the H columns (for example, reader 2 uses H2Fc through
                    ' H2Tp), turned into strings so that DBNull cells show as empty text.
                    If Multiple Then

                        For i = 1 To Parasha_index

                            .Rows.Add() : .Rows(i - 1).Item("הקורא") = WeekDayNameLang(i, 1)
                            .Rows(i - 1).Item("מפרק") = dv(Ts).Item("H" & i & "Fc").ToString
                            .Rows(i - 1).Item("מפסוק") = dv(Ts).Item("H" & i & "Fp").ToString
                            .Rows(i - 1).Item("עד פרק") = dv(Ts).Item("H" & i & "Tc").ToString
                            .Rows(i - 1).Item("עד פסוק") = dv(Ts).Item("H" & i & "Tp").ToString

                        Next

                    Else


                        ' Festival and special-day rows use the same numbered columns as the
                        ' Sabbath path.
                        For i = 1 To Parasha_index

                            .Rows.Add() : .Rows(i - 1).Item("הקורא") = WeekDayNameLang(i, 1).Replace("שבת", "שביעי")
                            .Rows(i - 1).Item("מפרק") = dv(Ts).Item(i & "Fc")
                            .Rows(i - 1).Item("מפסוק") = dv(Ts).Item(i & "Fp")
                            .Rows(i - 1).Item("עד פרק") = dv(Ts).Item(i & "Tc")
                            .Rows(i - 1).Item("עד פסוק") = dv(Ts).Item(i & "Tp")

                        Next

                        ' Only festivals and the Tisha B'Av fast set this flag. They add maftir
                        ' and haftara rows taken from the same row.
                        If Multiple_readings_parasha Then

                            .Rows.Add() : .Rows(Parasha_index).Item("הקורא") = "מפטיר"
                            .Rows(Parasha_index).Item("מפרק") = dv(Ts).Item("MafFc")
                            .Rows(Parasha_index).Item("מפסוק") = dv(Ts).Item("MafFp")
                            .Rows(Parasha_index).Item("עד פרק") = dv(Ts).Item("MafTc")
                            .Rows(Parasha_index).Item("עד פסוק") = dv(Ts).Item("MafTp")

                            .Rows.Add() : .Rows(Parasha_index + 1).Item("הקורא") = "הפטרה"
                            .Rows(Parasha_index + 1).Item("מפרק") = dv(Ts).Item("Haftara Ashknaz")
                            .Rows(Parasha_index + 1).Item("מפסוק") = dv(Ts).Item("Pasuq Ashknaz")
                            .Rows(Parasha_index + 1).Item("עד פרק") = dv(Ts).Item("Haftara Sepharad")
                            .Rows(Parasha_index + 1).Item("עד פסוק") = dv(Ts).Item("Pasuq Sepharad")

                        End If
                    End If
            End Select

        End With

        ' Book names in order. The row's Book column must hold 1–5, because it indexes this array
        ' after one is subtracted.
        Dim SeferNames() As String = {"בראשית", "שמות", "ויקרא", "במדבר", "דברים"}
        Dim SeferIndex As Short = 0

        With Keriah_Pereq_Pasuq

            If Ts >= 0 Then
                Dim HebPar As String, ReadingTitle As String

                ' The title uses the row's own reading title when it has one. Otherwise it is
                ' built from the translated portion name, with the weekday-reading suffix when
                ' Multiple is True.
                HebPar = ChangeParashaName(Parasha, Eng)
                SeferIndex = Val(dv(Ts).Item("Book").ToString)
                ReadingTitle = dv(Ts).Item("קריאה").ToString.Trim
                If ReadingTitle = "" Then
                    If Multiple Then ReadingTitle = HebPar & " לשני וחמישי" Else ReadingTitle = "פרשת " & HebPar
                End If


                ' The final table name joins the date, day name, reading title, book and portion
                ' name, separated by backslashes.
                .TableName = "" : .TableName &= NookudaDate & " \ " : .TableName &= Ctx & " \ "
                .TableName &= ReadingTitle & " \ " : .TableName &= "ספר " & SeferNames(SeferIndex - 1) & " \ "
                .TableName &= HebPar

            Else
                .TableName = NookudaDate
            End If
        End With


    End Function


    ''' <summary>
    ''' Base length 354 or 384 plus Siman_Year's adjustment. With the −1 and +1 cases that
    ''' SetNumDaysMonth handles, a common year has 353–355 days and a leap year 383–385; for
    ''' example, a leap year with +1 has 385. Both functions apply the same value, so month sums and
    ''' year lengths agree.
    ''' </summary>
    Public Function YearDaysCount(ByVal Hyear As Short) As Short
        'Return Year days count
        Select Case IsLeap(Hyear)
            Case False
                Return 354 + Siman_Year(Hyear)
            Case True
                Return 384 + Siman_Year(Hyear)
        End Select
    End Function

#Region "Hebrew Day's Names"

    ''' <summary>
    ''' Return the name of the Hebrew day (holiday, fast or special day)
    ''' </summary>
    ''' <param name="Hdate">The hebrew date</param>
    ''' <param name="Wd">The day of week</param>
    ''' <param name="Chool">True = Chool, False = Erets</param>
    ''' <param name="SelNusach">The nusach</param>
    ''' <param name="Zioni">If true add the days of the state</param>
    Public Function HebDayName(ByVal Hdate As CSS.Hebrew_Date, ByVal Wd As Short, ByVal Chool As Boolean, Optional ByVal SelNusach As String = "אשכנז", Optional ByVal Zioni As Boolean = False) As String
        ' Builds the special-day text in steps. First comes a default new-month text from the day
        ' number, then a month-specific override matched by name. Last, for the Sephardi nusach on
        ' weekdays 2 and 5, a Shovavim marker is appended. Later steps replace earlier text,
        ' except in Tammuz and Av, where the fast names are appended. An empty result means an
        ' ordinary day.
        Dim MonthDays, Diff As Short
        Dim DayStr As String = ""
        Dim Words() As String
        Dim ParashaStr, Shovavim As String

        ' Day 29 is marked as new-month eve, even in a 29-day month. Day 30 is the first new-month
        ' day. Day 1 is the second day when the previous month had 30 days, and the only day
        ' otherwise. Weekday 7 replaces both new-month forms with the Sabbath form.
        Select Case Hdate.Day
            Case 29
                DayStr = "ערב ר״ח"
            Case 30
                DayStr = "א׳ דר״ח"
                If Wd = 7 Then DayStr = "שבת ר״ח"
            Case 1
                ' For Tishrei, Month − 1 is 0, a slot SetNumDaysMonth never fills, so the count is
                ' 0 and the single-day form is chosen. The Tishrei case below replaces it on day 1
                ' anyway.
                MonthDays = HebMonthDaysCount(Hdate.Year, Hdate.Month - 1)
                If MonthDays = 30 Then DayStr = "ב׳ דר״ח" Else DayStr = "ר״ח"
                If Wd = 7 Then DayStr = "שבת ר״ח"
        End Select

        ' Apostrophes are stripped so the leap-year Adar names compare as plain letters. Several
        ' cases below also accept spelling variants.
        Dim MonthName As String = Replace(HebMonthName(Hdate.Year, Hdate.Month), "'", "")

        Select Case MonthName
            Case "תשרי"
                Select Case Hdate.Day
                    Case 1
                        If Wd = 7 Then DayStr = "א׳ דר״ה בשבת" Else DayStr = "א׳ דר״ה"
                    Case 2 : DayStr = "ב׳ דר״ה"
                    ' The fast of the 3rd is dropped when the 3rd is weekday 7, and it appears on
                    ' the 4th when the 4th is weekday 1.
                    Case 3
                        If Wd = 7 Then DayStr = "" Else DayStr = "צום גדליה"
                    Case 4
                        If Wd = 1 Then DayStr = "צום גדליה נדחה" Else DayStr = ""
                    Case 9 : DayStr = "ערב יום כיפור"
                    Case 10 : DayStr = "יום כיפור"
                    Case 14 : DayStr = "ערב סוכות"
                    Case 15
                        If Wd = 7 Then DayStr = "א׳ דסוכות בשבת" Else DayStr = "א׳ דסוכות"
                    ' Days 16–20: the 16th is a festival day when Chool is True. Otherwise these
                    ' are intermediate days, with a separate Sabbath name on weekday 7.
                    Case 16 To 20
                        If Hdate.Day = 16 And Chool Then
                            DayStr = "ב׳ דסוכות"
                        ElseIf Wd = 7 Then
                            DayStr = "שבת חוה״מ סוכות"
                        Else
                            DayStr = "חוה״מ סוכות"
                        End If
                    Case 21 : DayStr = "הושענא רבא"
                    Case 22
                        If Chool Then DayStr = "שמ״ע" Else DayStr = "שמ״ת"
                    Case 23
                        If Chool Then DayStr = "שמ״ת" Else DayStr = "אסרו חג"
                End Select

            Case "מרחשוון", "חשוון"
                ' Ashkenazi only. The day lists give the dates on which each of the three weekday
                ' fasts may fall for the given weekday.
                If SelNusach = "אשכנז" Then
                    Select Case Wd
                        Case 2
                            Select Case Hdate.Day
                                Case 5, 6, 8, 10 : DayStr = "תענית שני קמא"
                                Case 12, 13, 15, 17 : DayStr = "תענית שני בתרא"
                            End Select
                        Case 5
                            Select Case Hdate.Day
                                Case 8, 9, 11, 13 : DayStr = "תענית חמישי"
                            End Select
                    End Select
                End If

                Select Case Hdate.Day
                    Case 61
                        If SelNusach = "ספרדי" Then DayStr = "בערב אומרים ברך עלינו" Else DayStr = "בערב אומרים ותן טל ומטר"
                    ' 7 Heshvan is marked only when Chool is False.
                    Case 7
                        If Not Chool Then DayStr = "שאילת גשמים בא״י"
                End Select

            Case "כסליו", "כסלו"
                Select Case Hdate.Day
                    Case 19
                        If SelNusach = "חבד" Then DayStr = "חג הגאולה"
                    ' Hanukkah days are counted from 25 Kislev as day 1, so the 28th is day 4, the
                    ' 29th day 5 and the 30th day 6.
                    Case 25 To 28 : DayStr = Gim(Hdate.Day - 24) & " דחנוכה"
                    Case 29 : DayStr = Gim(Hdate.Day - 24) & " דחנוכה ערב ר״ח"
                    Case 30 : DayStr = Gim(Hdate.Day - 24) & " דחנוכה ר״ח"
                End Select

            Case "טבת"
                ' Hanukkah's count in Tevet depends on Kislev's length, since Diff is 1 for 30
                ' days and 0 for 29. With 30 days, 1 Tevet is day 1 + 1 + 5 = 7 and 2 Tevet is the
                ' last day. With 29 days, 1 Tevet is day 6 and 3 Tevet is the last day.
                MonthDays = HebMonthDaysCount(Hdate.Year, 3)
                Diff = MonthDays - 29
                Select Case Hdate.Day
                    Case 1 : DayStr = Gim(Hdate.Day + Diff + 5) & " דחנוכה ר״ח"
                    Case 2
                        If MonthDays = 30 Then DayStr = "זאת חנוכה" Else DayStr = "ז׳ דחנוכה"
                    Case 3
                        If MonthDays = 30 Then DayStr = "" Else DayStr = "זאת חנוכה"
                    Case 10 : DayStr = "צום העשירי"
                End Select

            Case "שבט"
                Select Case Hdate.Day
                    Case 15 : DayStr = "ראש השנה לאילנות"
                End Select

            ' Matches the first Adar of a leap year, with its apostrophe removed.
            Case "אדר א"
                Select Case Hdate.Day
                    Case 14 : DayStr = "פורים קטן"
                    Case 15 : DayStr = "שושן פורים קטן"
                End Select

            ' Common-year Adar and the leap year's second Adar share these rules.
            Case "אדר", "אדר ב"
                Select Case Hdate.Day
                    Case 11
                        ' The fast of the 13th is moved to the 11th when the 11th is weekday 5,
                        ' because the 13th then falls on weekday 7, where it is suppressed.
                        If Wd = 5 Then DayStr = "תענית אסתר מוקדם"
                    Case 13
                        If Wd <> 7 Then DayStr = "תענית אסתר"
                    Case 14 : DayStr = "פורים"
                    Case 15 : DayStr = "שושן פורים"
                End Select

            Case "ניסן"
                Select Case Hdate.Day
                    Case 1
                        ' The extra Nisan texts appear only while the Nisan_Gartevio flag is set.
                        If Nisan_Gartevio Then DayStr = "ר״ח, ברכת האילנות, פרשת הנשיאים יום א׳" Else DayStr = "ר״ח"
                    Case 2 To 11
                        If Nisan_Gartevio Then DayStr = "פרשת הנשיאים יום " & Gim(Hdate.Day)
                    Case 12
                        If Wd = 5 Then
                            If Nisan_Gartevio Then DayStr = "פרשת הנשיאים יום י״ב, בערב ביעור חמץ"
                        Else
                            If Nisan_Gartevio Then DayStr = "פרשת הנשיאים יום י״ב"
                        End If
                    Case 13
                        If Nisan_Gartevio Then
                            If Wd <> 6 Then DayStr = "בערב בדיקת חמץ"
                        End If
                    Case 14
                        If Wd = 7 Then DayStr = "ערב פסח שחל בשבת" Else DayStr = "ערב פסח"
                    Case 15
                        If Wd = 7 Then DayStr = "א׳ דפסח בשבת" Else DayStr = "א׳ דפסח"
                        If Nisan_Gartevio Then DayStr &= ", במוסף אומרים מוריד הטל, בערב אומרים ברכנו"
                    Case 16 To 20
                        If Hdate.Day = 16 And Chool Then
                            DayStr = "ב׳ דפסח"
                        ElseIf Wd = 7 Then
                            DayStr = "שבת חוה״מ פסח"
                        Else
                            DayStr = "חוה״מ פסח"
                        End If
                    Case 21 : DayStr = "ז׳ דפסח"
                    Case 22
                        If Chool Then DayStr = "ח׳ דפסח" Else DayStr = "אסרו חג"
                    Case 26
                        ' A Friday 27 Nisan moves to Thursday the 26th, a Sunday one to Monday the
                        ' 28th.
                        If Zioni AndAlso Wd = 5 Then DayStr = "יום השואה והגבורה"
                    Case 27
                        If Zioni Then
                            If Not (Wd = 6) And Not (Wd = 1) Then DayStr = "יום השואה והגבורה"
                        End If
                    Case 28
                        If Zioni AndAlso Wd = 2 Then DayStr = "יום השואה והגבורה"
                End Select

            Case "אייר"
                ' Each date and weekday pair names one day of the pair. For example, 5 Iyar on
                ' weekday 2 gives the postponed remembrance day, and 6 Iyar on weekday 3 gives
                ' Independence Day.
                If Zioni Then
                    Select Case Hdate.Day
                        Case 2
                            If Wd = 4 Then DayStr = "יום הזכרון מוקדם"
                        Case 3
                            Select Case Wd
                                Case 4 : DayStr = "יום הזכרון מוקדם"
                                Case 5 : DayStr = "יום העצמאות מוקדם"
                            End Select
                        Case 4
                            Select Case Wd
                                Case 2, 3, 4 : DayStr = "יום הזכרון"
                                Case 5 : DayStr = "יום העצמאות מוקדם"
                            End Select
                        Case 5
                            Select Case Wd
                                Case 2 : DayStr = "יום הזכרון מאוחר"
                                Case 4 : DayStr = "יום העצמאות"
                            End Select
                        Case 6
                            If Wd = 3 Then DayStr = "יום העצמאות"
                        Case 28 : DayStr = "יום שחרור ירושלים"
                    End Select
                End If

                ' These run after the flag-dependent block, so these two dates are marked
                ' regardless of Zioni.
                Select Case Hdate.Day
                    Case 14 : DayStr = "פסח שני"
                    Case 18 : DayStr = "ל״ג בעומר"
                End Select

            Case "סיוון", "סיון"
                Select Case Hdate.Day
                    Case 5 : DayStr = "ערב שבועות"
                    Case 6 : DayStr = "א׳ דשבועות"
                    Case 7
                        If Chool Then DayStr = "ב׳ דשבועות" Else DayStr = "אסרו חג"
                End Select

            Case "תמוז"
                ' From the 17th, the flag adds a period prefix, and the fast name is appended to
                ' it instead of replacing it.
                If Hdate.Day >= 17 And Nisan_Gartevio Then DayStr = "בין המצרים "
                Select Case Hdate.Day
                    Case 17
                        ' The fast is suppressed on weekday 7 and appears on the 18th when that
                        ' day is weekday 1.
                        If Wd <> 7 Then DayStr &= "צום י״ז בתמוז"
                    Case 18
                        If Wd = 1 Then DayStr &= "צום י״ז בתמוז נדחה"
                End Select

            Case "אב", "מנחם אב"
                ' Same rule as Tammuz: a period prefix from the 9th when the flag is set, and the
                ' fast moves to the 10th when the 10th is weekday 1.
                If Hdate.Day >= 9 And Nisan_Gartevio Then DayStr = "בין המצרים "
                Select Case Hdate.Day
                    Case 8
                        If Wd <> 7 Then DayStr &= "ערב תשעה באב"
                    Case 9
                        If Wd <> 7 Then DayStr &= "צום תשעה באב"
                    Case 10
                        If Wd = 1 Then DayStr &= "צום תשעה באב נדחה"
                    ' The 15th replaces any prefix instead of appending to it.
                    Case 15 : DayStr = "ט״ו באב"
                End Select

            Case "אלול"
                Select Case Hdate.Day
                    ' Sephardi selichot start on 2 Elul unless that is weekday 7, and then on the
                    ' 3rd when it is weekday 1. For other nusachs the start is the weekday-1 date
                    ' between the 21st and 26th.
                    Case 2
                        If Not (Wd = 7) And SelNusach = "ספרדי" Then DayStr = "התחלת סליחות לספרדים"
                    Case 3
                        If Wd = 1 And SelNusach = "ספרדי" Then DayStr = "התחלת סליחות לספרדים"
                    Case 21 To 26
                        If Wd = 1 And Not (SelNusach = "ספרדי") Then DayStr = "א׳ דסליחות"
                    Case 29 : DayStr = "ערב ראש השנה"
                End Select
        End Select

        ' Sephardi marker on weekdays 2 and 5 for weeks whose portion begins with one of six
        ' listed names. The portion is looked up for the same date, so WeeksNum decides which week
        ' it belongs to.
        If SelNusach = "ספרדי" And (Wd = 2 Or Wd = 5) Then
            ParashaStr = Parasha(Hdate, Chool)
            ' Splitting on spaces lets a combined or suffixed portion name still match on its
            ' first word.
            Words = Split(ParashaStr, " ")
            Shovavim = ""
            Select Case Words(0)
                Case "שמות", "וארא", "בא", "בשלח", "יתרו", "משפטים"
                    Shovavim = "שובבי״ם"
            End Select
            If Shovavim <> "" Then
                If DayStr <> "" Then DayStr = DayStr & ", " & Shovavim Else DayStr = Shovavim
            End If
        End If

        Return DayStr

    End Function

    ''' <summary>
    ''' Return the week number of the Hebrew year
    ''' </summary>
    Public Function WeeksNum(ByVal MyHebDate As CSS.Hebrew_Date) As Short
        'Return the week number from the first day of the Hebrew year
        Dim tIshra, tToDay As Int32, tDays, tIshraDay As Short

        ' A new week starts on weekday 1. The days since 1 Tishrei are offset by that day's
        ' weekday. Example: with 1 Tishrei on weekday 2, 6 Tishrei gives 5 + 2 − 1 = 6, which is
        ' week 0, and 7 Tishrei gives 7, which is week 1. The result is the row index used by
        ' Parasha and SpecialHaftaraOrMaftir.
        tIshra = HebDateToJd(HebrewDate(MyHebDate.Year, 1, 1, 12), 0)
        tIshraDay = JdToDay(tIshra, 0)
        ' Both Julian days are taken at 12:00 in zone 0, so they are whole numbers and their
        ' difference is an exact day count.
        tToDay = HebDateToJd(HebrewDate(MyHebDate.Year, MyHebDate.Month, MyHebDate.Day, 12), 0) : tDays = tToDay - tIshra + tIshraDay - 1
        Return Int(tDays / 7)

    End Function

    ''' <summary>
    ''' Returns the haftara reference for a Sabbath or festival in the chosen custom. It returns an
    ''' empty string on other days, for unknown customs and on lookup errors, and fixed text when
    ''' the password check fails. On Sabbaths the row is found by the special haftara name first,
    ''' then by portion name. On other days it is found by HagNameByDate.
    ''' </summary>
    Friend Function HaftaraString(ByVal MyHebDate As CSS.Hebrew_Date, ByVal SelMinhag As String, ByVal Chool As Boolean) As String

        If Not Password_Is_True Then Return "Haft"

        Static dt As DataTable
        Static dv As DataView

        If dt Is Nothing Then
            dt = ConvertTextToDataTable(My.Resources.resFixedTexts.Parashot_Data)
            dv = dt.DefaultView : dv.Sort = "Parasha"
        End If

        Dim v As Short, Hg As String
        Dim DayOfWeek As Short
        DayOfWeek = HebDateToDay(MyHebDate, 0)

        Select Case DayOfWeek

            Case 7
                Dim Parasha As String

                Parasha = ModHebDate.Parasha(MyHebDate, Chool)

                Dim SpecialPeriod As String

                SpecialPeriod = SpecialHaftaraOrMaftir(MyHebDate, Chool, "הפטרה")

                ' Collapses a double space in the special name so it matches the row key.
                SpecialPeriod = SpecialPeriod.Replace("  ", " ")
                If SpecialPeriod <> "" Then
                    v = dv.Find(SpecialPeriod)
                    ' Falls back to the portion row when the special name has no row.
                    If v = -1 Then v = dv.Find(Parasha)
                Else
                    v = dv.Find(Parasha)
                End If


            Case Else
                'Find Hebrew day wether Hag, Rosh Chogs or two in Shem Haashem :-)
                Hg = HagNameByDate(MyHebDate, Chool)
                ' On weekdays only the festivals and fast named by HagNameByDate have a haftara.
                ' The "none" word ends the function with an empty string.
                If Hg <> "אין" Then
                    v = dv.Find(Hg)
                Else : Return ""
                End If

        End Select

        ' A name with no row leaves v at −1. Reading dv(−1) then throws, and the Catch turns that
        ' into an empty result.
        Try
            Select Case SelMinhag
                Case "אשכנזים"

                    Return Trim(dv(v).Item("Haftara Ashknaz").ToString)

                Case "ספרדים", "תימנים"

                    ' An "=" in the Sephardi or Chabad column means the Ashkenazi haftara applies.
                    If Trim(dv(v).Item("Haftara Sepharad").ToString) = "=" Then
                        Return Trim(dv(v).Item("Haftara Ashknaz").ToString)
                    Else
                        Return Trim(dv(v).Item("Haftara Sepharad").ToString)
                    End If

                Case "חבדים"

                    If Trim(dv(v).Item("Haftara Chabad").ToString) = "=" Then
                        Return Trim(dv(v).Item("Haftara Ashknaz").ToString)
                    Else
                        Return Trim(dv(v).Item("Haftara Chabad").ToString)
                    End If

                Case Else
                    Return ""
            End Select

        Catch ex As Exception
            If ShowMsgBox Then MsgBox("Function HaftaraByHagOrShabatName" & vbNewLine & ex.Message)
            Return ""
        End Try


    End Function

    ''' <summary>
    ''' Finds the weekly portion name in the Parashot_14_Kinds table. The row is WeeksNum of the
    ''' date, and the column is the YearSimanString key plus a common/leap word. When Chool is True,
    ''' a column with an extra outside-Israel suffix overrides it if that cell is not blank. Names
    ''' may carry special-Shabbat suffixes, which callers strip as needed. A failed password check
    ''' returns fixed text.
    ''' </summary>
    Public Function Parasha(ByVal MyHebDate As CSS.Hebrew_Date, ByVal Chool As Boolean) As String


        'Return the the current Sedra in a Hebrew week
        Static dt As DataTable

        ' Used only as the Case value that matches a leap year in the Select below.
        Dim Arbah_Ospin As Boolean = True

        If Not Password_Is_True Then Return "P"

        ' Parsed once and shared by all calls to this function. SpecialHaftaraOrMaftir keeps its
        ' own copy of the same resource.
        If dt Is Nothing Then dt = ConvertTextToDataTable(My.Resources.resFixedTexts.Parashot_14_Kinds)

        Dim The_num_of_the_week As Short, HebP As String

        The_num_of_the_week = WeeksNum(MyHebDate)


        HebP = YearSimanString(MyHebDate.Year)
        Select Case IsLeap(MyHebDate.Year)
            Case False : HebP = HebP & " פשוטה"
            Case Arbah_Ospin : HebP = HebP & " מעוברת"
        End Select
        ' Every row that WeeksNum can reach must have a value in each year-kind column, because
        ' the cell is assigned straight to the String result.
        Parasha = dt.Rows(The_num_of_the_week).Item(HebP)


        ' In a case of 2 Parshiot population one in Eretz Yisrael and one in Chool
        If Chool Then
            ' ToString turns a DBNull cell into an empty string, so an empty outside-Israel cell
            ' keeps the main column's name.
            Dim S As String = dt.Rows(The_num_of_the_week).Item(HebP & " חו״ל").ToString
            If S.Trim <> "" Then Parasha = S
        End If

        Parasha = Parasha.Trim

    End Function

    ''' <summary>
    ''' Return the name of Parasha in English with the special Shabat addition
    ''' </summary>
    Public Function ParashaEng(ByVal Hdate As CSS.Hebrew_Date, ByVal Chool As Boolean) As String
        ' Builds the English portion name from the plain Hebrew name, with a slash tag for the
        ' week's special maftir. Kriat_Hatora later searches for these tags to add a second book.
        Dim SpecialMaftir As String
        Dim Pa As String = ParashaNoAddition(Hdate, Chool, 1)

        SpecialMaftir = SpecialHaftaraOrMaftir(Hdate, Chool, "מפטיר")
        Pa = ChangeParashaName(Pa, True)

        Select Case SpecialMaftir
            Case "פרשת שקלים" : Pa = Pa & "/Shekalim"
            Case "פרשת זכור" : Pa = Pa & "/Zachor"
            Case "פרשת פרה" : Pa = Pa & "/Parah"
            Case "פרשת החודש" : Pa = Pa & "/Hachodesh"
            Case "שבת הגדול" : Pa = Pa & "/Hagadol"
            Case "שובה" : Pa = Pa & "/Shuvah"
        End Select

        Return Pa

    End Function


    ''' <summary>
    ''' Some weeks in every yearhave different name of parasha in every year element and even in out bound (chool )
    ''' in case of Haftara important to impove to a clear readings in shabat
    ''' </summary>
    ''' <param name="MyHebDate">Date for test if Shabat, return the Haftara Name</param>
    ''' <param name="Chool">True= Chool haftara, False=Erets Haftara</param>
    ''' <param name="HaftaraOrMaftir">The column kind, "הפטרה" or "מפטיר"</param>
    ''' <remarks>The function activate with similar function of Parasha()</remarks>
    Friend Function SpecialHaftaraOrMaftir(ByVal MyHebDate As CSS.Hebrew_Date, ByVal Chool As Boolean, ByVal HaftaraOrMaftir As String) As String

        'Return the the current Sedra in a Hebrew week
        Dim Arbah_Ospin As Boolean = True
        ' Uses the same row and column key as Parasha, with the word given in HaftaraOrMaftir
        ' appended to the column name, so that argument must match a column suffix in the table. A
        ' blank cell gives an empty result, which callers read as having no special reading.
        Dim The_num_of_the_week As Short, HebP As String

        Static dt As DataTable

        If dt Is Nothing Then dt = ConvertTextToDataTable(My.Resources.resFixedTexts.Parashot_14_Kinds)

        The_num_of_the_week = WeeksNum(MyHebDate)

        HebP = YearSimanString(MyHebDate.Year)
        Select Case IsLeap(MyHebDate.Year)

            Case False
                HebP = HebP & " פשוטה"

            Case Arbah_Ospin
                HebP = HebP & " מעוברת"

        End Select


        ' Unlike Parasha, no outside-Israel column is consulted, so Chool has no effect here.
        SpecialHaftaraOrMaftir = dt.Rows(The_num_of_the_week).Item(HebP & " " & HaftaraOrMaftir).ToString.Trim


    End Function

#End Region

    ''' <summary>
    ''' Return the name of Parasha in reading Keriat Hatora (by Minhag Ashknaz in Hebrew or English language)
    ''' </summary>
    Public Function Kriat_Hatora(ByVal Hdate As CSS.Hebrew_Date, ByVal Wd As Short, ByVal Chool As Boolean, Optional ByVal TextLang As Byte = 1) As String


        Dim NextDayJd As Double, UTC As Single
        Dim HebDay As String, ChangeLang As Boolean
        Dim SelHy, SelHm, SelHd As Short


        ' Picks the reading text by the day name from HebDayName. New months, festivals, fasts,
        ' Hanukkah and Purim get fixed references. Other days get the Sabbath portion or, on
        ' weekdays 2 and 5, the coming portion. TextLang 0 selects English; any other value
        ' selects Hebrew.
        HebDay = HebDayName(Hdate, Wd, Chool) : ChangeLang = (TextLang = 0)

        ' HerfKri starts as a placeholder. Later it holds either the label of an added book on the
        ' Sabbath or the Hag category on weekdays.
        Dim HerfKri As String = "xxxx", ctx As String = ""

        Select Case HebDay

            Case "א׳ דר״ח", "ב׳ דר״ח", "ר״ח"
                If ChangeLang Then
                    ctx = "Tzav Et Bnei Israel"
                    ctx = ctx & " (Bamidbar 28,1)"
                Else

                    ctx = "צו את בני ישראל"
                    ctx = ctx & " (במדבר כח,א)"
                End If


            Case "א׳ דר״ה בשבת", "א׳ דר״ה"
                If ChangeLang Then
                    ctx = "Sefer A - Vayiera"
                    ctx = ctx & " (Bereshit 21,1)"
                    ctx = ctx & vbNewLine & "Sefer B - Bachodesh Hashevee"
                    ctx = ctx & " (Bamidbar 29,1)"
                Else
                    ctx = "ספר א' - וה' פקד את שרה"
                    ctx = ctx & " (בראשית כא,א)"
                    ctx = ctx & vbNewLine & "ספר ב' - ובחודש השביעי"
                    ctx = ctx & " (במדבר כט,א)"
                End If
            Case "ב׳ דר״ה"
                If ChangeLang Then
                    ctx = "Sefer A - Vayiera"
                    ctx = ctx & " (Bereshit 22,1)"
                    ctx = ctx & vbNewLine & "Sefer B - Bachodesh Hashevee"
                    ctx = ctx & " (Bamidbar 29,1)"
                Else
                    ctx = "ספר א' - ויהי אחר הדברים"
                    ctx = ctx & " (בראשית כב,א)"
                    ctx = ctx & vbNewLine & "ספר ב' - ובחודש השביעי"
                    ctx = ctx & " (במדבר כט,א)"
                End If

            Case "צום גדליה", "צום גדליה נדחה", "צום העשירי", "תענית אסתר מוקדם", "תענית אסתר", "צום י״ז בתמוז", "צום י״ז בתמוז נדחה"

                If ChangeLang Then
                    ctx = "Vayechal Moshe"
                    ctx = ctx & " (Shemot 32,11)"
                    ctx = ctx & vbNewLine & "Pesol Lecha"
                    ctx = ctx & " (Shemot 34,1)"

                Else
                    ctx = "ויחל משה"
                    ctx = ctx & " (שמות לב,יא)"
                    ctx = ctx & vbNewLine & "פסל לך"
                    ctx = ctx & " (שמות לד,א)"

                End If

            Case "יום כיפור"

                If ChangeLang Then
                    ctx = "Sefer A - Achare Mot"
                    ctx = ctx & " (Vayikra 16,1)"
                    ctx = ctx & vbNewLine & "Sefer B - Beasor Lachodesh"
                    ctx = ctx & " (Bamidbar 29,7)"

                Else
                    ctx = "ספר א' - אחרי מות"
                    ctx = ctx & " (ויקרא טז,א)"
                    ctx = ctx & vbNewLine & "ספר ב' - ובעשור לחודש"
                    ctx = ctx & " (במדבר כט,ז)"

                End If

            Case "א׳ דסוכות", "ב׳ דסוכות", "א׳ דסוכות בשבת"

                If ChangeLang Then
                    ctx = "Sefer A - Shor Oh Kesev"
                    ctx = ctx & " (Vayikra 22,26)"
                    ctx = ctx & vbNewLine & "Sefer B - Bachamisha Asar"
                    ctx = ctx & " (Bamidbar 29,12)"
                Else
                    ctx = "ספר א' - שור או כשב"
                    ctx = ctx & " (ויקרא כב,כו)"
                    ctx = ctx & vbNewLine & "ספר ב' - ובחמשה עשר"
                    ctx = ctx & " (במדבר כט,יב)"
                End If

            Case "שבת חוה״מ סוכות"

                If ChangeLang Then
                    ctx = "Sefer A - Re'eh Ata "
                    ctx = ctx & " (Shemot 33,12)"

                Else
                    ctx = "ספר א' - ראה אתה אומר"
                    ctx = ctx & " (שמות לג,יב)"

                End If
                ' On the intermediate Sabbath, the second book depends on the day: the 17th to
                ' 20th each add their own passage, and the 16th adds none.
                Select Case Hdate.Day
                    Case 17
                        If ChangeLang Then
                            ctx = ctx & vbNewLine & "Sefer B - Bayom Hashelishi"
                            ctx = ctx & " (Bamidbar 29,20)"
                        Else
                            ctx = ctx & vbNewLine & "ספר ב' - וביום השלישי"
                            ctx = ctx & " (במדבר כט,כ)"

                        End If

                    Case 18
                        If ChangeLang Then
                            ctx = ctx & vbNewLine & "Sefer B - Bayom Hareviee"
                            ctx = ctx & " (Bmidbar 29,23)"
                        Else
                            ctx = ctx & vbNewLine & "ספר ב' - וביום הרביעי"
                            ctx = ctx & " (במדבר כט,כג)"
                        End If
                    Case 19
                        If ChangeLang Then
                            ctx = ctx & vbNewLine & "Sefer B - Bayom Hachamishi"
                            ctx = ctx & " (Bamidbar 29,26)"
                        Else
                            ctx = ctx & vbNewLine & "ספר ב' - וביום החמישי"
                            ctx = ctx & " (במדבר כט,כו)"
                        End If

                    Case 20
                        If ChangeLang Then
                            ctx = ctx & vbNewLine & "Sefer B - Bayom Hashishi"
                            ctx = ctx & " (Bamidbar 29,29)"
                        Else
                            ctx = ctx & vbNewLine & "ספר ב' - וביום השישי"
                            ctx = ctx & " (במדבר כט,כט)"
                        End If


                End Select

            Case "חוה״מ סוכות"

                ' Outside Israel the 16th is a festival, so each intermediate reading moves one
                ' day later: the 17th reads what the 16th reads in Israel, and so on.
                If Not Chool Then

                    Select Case Hdate.Day
                        Case 16
                            If ChangeLang Then
                                ctx = "Bayom Hasheni"
                                ctx = ctx & " (Bamidbar 29,17)"
                            Else
                                ctx = "וביום השני"
                                ctx = ctx & " (במדבר כט,יז)"
                            End If
                        Case 17
                            If ChangeLang Then

                                ctx = "Bayom Hashelishi"
                                ctx = ctx & " (Bamidbar 29,20)"
                            Else
                                ctx = "וביום השלישי"
                                ctx = ctx & " (במדבר כט,כ)"
                            End If
                        Case 18
                            If ChangeLang Then
                                ctx = "Bayom Hareviee"
                                ctx = ctx & " (Bmidbar 29,23)"
                            Else
                                ctx = "וביום הרביעי"
                                ctx = ctx & " (במדבר כט,כג)"
                            End If
                        Case 19
                            If ChangeLang Then
                                ctx = "Bayom Hachamishi"
                                ctx = ctx & " (Bamidbar 29,26)"
                            Else
                                ctx = "וביום החמישי"
                                ctx = ctx & " (במדבר כט,כו)"
                            End If
                        Case 20
                            If ChangeLang Then
                                ctx = "Bayom Hashishi"
                                ctx = ctx & " (Bamidbar 29,29)"
                            Else
                                ctx = "וביום השישי"
                                ctx = ctx & " (במדבר כט,כט)"
                            End If
                    End Select
                Else
                    'Chol Sukot
                    Select Case Hdate.Day


                        Case 17
                            If ChangeLang Then
                                ctx = "Bayom Hasheni"
                                ctx = ctx & " (Bamidbar 29,17)"
                            Else
                                ctx = "וביום השני"
                                ctx = ctx & " (במדבר כט,יז)"
                            End If
                        Case 18
                            If ChangeLang Then
                                ctx = ctx & "Bayom Hashelishi"
                                ctx = ctx & " (Bamidbar 29,20)"
                            Else
                                ctx = "וביום השלישי"
                                ctx = ctx & " (במדבר כט,כ)"
                            End If
                        Case 19
                            If ChangeLang Then
                                ctx = "Bayom Hareviee"
                                ctx = ctx & " (Bmidbar 29,23)"
                            Else
                                ctx = "וביום הרביעי"
                                ctx = ctx & " (במדבר כט,כג)"
                            End If
                        Case 20
                            If ChangeLang Then
                                ctx = "Bayom Hachamishi"
                                ctx = ctx & " (Bamidbar 29,26)"
                            Else
                                ctx = "וביום החמישי"
                                ctx = ctx & " (במדבר כט,כו)"
                            End If
                    End Select
                End If


            Case "הושענא רבא"

                ' Outside Israel this day reads the passage given for the 19th in Israel,
                ' following the same one-day shift.
                If Not Chool Then

                    If ChangeLang Then
                        ctx = "Bayom Hasheviee"
                        ctx = ctx & " (Bamidbar 29,32)"
                    Else
                        ctx = "וביום השביעי"
                        ctx = ctx & " (במדבר כט,לב)"
                    End If
                Else

                    If ChangeLang Then
                        ctx = "Bayom Hachamishi"
                        ctx = ctx & " (Bamidbar 29,26)"
                    Else
                        ctx = "וביום החמישי"
                        ctx = ctx & " (במדבר כט,כו)"
                    End If

                End If

            Case "שמ״ע"

                If ChangeLang Then
                    ctx = "Sefer A - Aser Teaser"
                    ctx = ctx & " (Devarim 14,22)"
                    ctx = ctx & vbNewLine & "Maftir - Bayom Hashemini"
                    ctx = ctx & " (Bamidbar 29,35)"
                Else
                    ctx = "ספר א' - עשר תעשר"
                    ctx = ctx & " (דברים יד,כב)"
                    ctx = ctx & vbNewLine & "מפטיר - ביום השמיני"
                    ctx = ctx & " (במדבר כט,לה)"
                End If
            Case "שמ״ת"
                If ChangeLang Then

                    ctx = "Sefer A - Zot Haberacha"
                    ctx = ctx & " (Devarim 33,1)"
                    ctx = ctx & vbNewLine & "Sefer B - Bereshit"
                    ctx = ctx & " (Bereshit 1,1)"
                    ctx = ctx & vbNewLine & "Sefer C - Bayom Hashemini"
                    ctx = ctx & " (Bamidbar 29,35)"
                Else
                    ctx = "ספר א' - וזאת הברכה"
                    ctx = ctx & " (דברים לג,א)"
                    ctx = ctx & vbNewLine & "ספר ב' - בראשית ברא"
                    ctx = ctx & " (בראשית א,א)"
                    ctx = ctx & vbNewLine & "ספר ג' - ביום השמיני"
                    ctx = ctx & " (במדבר כט,לה)"
                End If
            Case "א׳ דחנוכה"
                If ChangeLang Then

                    ctx = "Vayehi Beyom Kalot Meshe"
                    ctx = ctx & " (Bamidbar 7,1)"
                Else
                    ctx = "ויהי ביום כלות משה"
                    ctx = ctx & " (במדבר ז,א)"
                End If
                ' ChanukaKriaa adds the portion on weekday 7 and the new-month reading on the 30th
                ' or 1st around the day's passage.
                ctx = ChanukaKriaa(ctx, Wd, Hdate, Chool, ChangeLang)

            Case "ב׳ דחנוכה"

                If ChangeLang Then

                    ctx = "Bayom Hasheni"
                    ctx = ctx & " (Bamidbar 7,18)"

                Else
                    ctx = "ביום השני"
                    ctx = ctx & " (במדבר ז,יח)"

                End If
                ctx = ChanukaKriaa(ctx, Wd, Hdate, Chool, ChangeLang)

            Case "ג׳ דחנוכה"

                If ChangeLang Then
                    ctx = "Bayom Hasheleshi"
                    ctx = ctx & " ( Bamodbar 7,24)"

                Else
                    ctx = "ביום השלישי"
                    ctx = ctx & " (במדבר ז,כד)"

                End If
                ctx = ChanukaKriaa(ctx, Wd, Hdate, Chool, ChangeLang)

            Case "ד׳ דחנוכה"

                If ChangeLang Then
                    ctx = "Bayom Hareviee"
                    ctx = ctx & " (Bamidbar 7,30)"

                Else
                    ctx = "ביום הרביעי"
                    ctx = ctx & " (במדבר ז,ל)"


                End If
                ctx = ChanukaKriaa(ctx, Wd, Hdate, Chool, ChangeLang)


            Case "ה׳ דחנוכה ערב ר״ח"

                If ChangeLang Then
                    ctx = "Bayom Hachamishi"
                    ctx = ctx & " (Bamidbar 7,36)"

                Else
                    ctx = "ביום החמישי"
                    ctx = ctx & " (במדבר ז,לו)"


                End If
                ctx = ChanukaKriaa(ctx, Wd, Hdate, Chool, ChangeLang)


            Case "ו׳ דחנוכה ר״ח"
                If ChangeLang Then
                    ctx = "Bayom Hashishi"
                    ctx = ctx & " (Bamidbar 7,42)"

                Else
                    ctx = "ביום השישי"
                    ctx = ctx & " (במדבר ז,מב)"


                End If
                ctx = ChanukaKriaa(ctx, Wd, Hdate, Chool, ChangeLang)


            Case "ז׳ דחנוכה", "ז׳ דחנוכה ר״ח"

                If ChangeLang Then
                    ctx = "Bayom Hasheviee"
                    ctx = ctx & " (Bamidbar 7,48)"

                Else
                    ctx = "ביום השביעי"
                    ctx = ctx & " (במדבר ז,מח)"

                End If
                ctx = ChanukaKriaa(ctx, Wd, Hdate, Chool, ChangeLang)


            Case "זאת חנוכה"
                If ChangeLang Then
                    ctx = "Bayom Hashemini"
                    ctx = ctx & " (Bamidbar 7,54)"

                Else
                    ctx = "ביום השמיני"
                    ctx = ctx & " (במדבר ז,נד)"


                End If
                ctx = ChanukaKriaa(ctx, Wd, Hdate, Chool, ChangeLang)

            Case "פורים"
                If ChangeLang Then
                    ctx = "Vayavo Amalek"
                    ctx = ctx & " (Shemot 17,8)"

                Else
                    ctx = "ויבוא עמלק"
                    ctx = ctx & " (שמות יז,ח)"


                End If


            ' Shushan Purim gets no text, so ctx stays empty.
            Case "שושן פורים"


            Case "א׳ דפסח בשבת", "א׳ דפסח"


                If ChangeLang Then
                    ctx = "Sefer A - Mishchu Vekechu"
                    ctx = ctx & " (Shemot 12,21)"
                    ctx = ctx & vbNewLine & "Sefer B - Bachodesh Harishon"
                    ctx = ctx & " (Bamidbar 28,16)"
                Else
                    ctx = "ספר א' - משכו וקחו"
                    ctx = ctx & " (שמות יב,כא)"
                    ctx = ctx & vbNewLine & "ספר ב' - ובחודש הראשון"
                    ctx = ctx & " (במדבר כח,טז)"

                End If


            Case "ב׳ דפסח"

                If ChangeLang Then
                    ctx = "Sefer A - Shor oh Kesev"
                    ctx = ctx & " (Vayikra 22,26)"
                    ctx = ctx & vbNewLine & "Sefer B - Bachodesh Harishon"
                    ctx = ctx & " (Bamidbar 28,16)"
                Else
                    ctx = "ספר א' - שור או כשב"
                    ctx = ctx & " (ויקרא כב,כו)"
                    ctx = ctx & vbNewLine & "ספר ב' - ובחודש הראשון"
                    ctx = ctx & " (במדבר כח,טז)"

                End If


            Case "שבת חוה״מ פסח"
                If ChangeLang Then
                    ctx = "Sefer A - Re'eh Ata Omer"
                    ctx = ctx & " (Shemot 33,12)"
                    ctx = ctx & vbNewLine & "Sefer B - Vehikravtem"
                    ctx = ctx & " (Bamidbar 28,19)"
                Else
                    ctx = "ספר א' - ראה אתה אומר"
                    ctx = ctx & " (שמות לג,יב)"
                    ctx = ctx & vbNewLine & "ספר ב' - והקרבתם"
                    ctx = ctx & " (במדבר כח,יט)"

                End If

            Case "חוה״מ פסח"

                Select Case Hdate.Day
                    Case 16


                        If ChangeLang Then
                            ctx = "Sefer A - Shor oh Kesev"
                            ctx = ctx & " (Vayikra 22,26)"

                        Else
                            ctx = "ספר א' - שור או כשב"
                            ctx = ctx & " (ויקרא כב,כו)"

                        End If


                    Case 17

                        If ChangeLang Then
                            ctx = "Sefer A - Kadesh li Kol Bechor"
                            ctx = ctx & " (Shemot 13,1)"

                        Else
                            ctx = "ספר א' - קדש לי כל בכור"
                            ctx = ctx & " (שמות יג,א)"

                        End If


                    Case 18

                        ' On weekday 1 the 18th takes the passage that otherwise belongs to the
                        ' 17th. Otherwise it reads the next passage.
                        If Wd = 1 Then

                            If ChangeLang Then
                                ctx = "Sefer A - Kadesh li kol bechor"
                                ctx = ctx & " (Shemot 13,1)"

                            Else
                                ctx = "ספר א' - קדש לי כל בכור"
                                ctx = ctx & " (שמות יג,א)"

                            End If

                        Else

                            If ChangeLang Then
                                ctx = "Sefer A - Im kesef"
                                ctx = ctx & " (Shemot 22,24)"

                            Else
                                ctx = "ספר א' - אם כסף"
                                ctx = ctx & " (שמות כב,כד)"

                            End If


                        End If

                    Case 19

                        ' On weekday 2 the 19th reads the passage the 18th reads in other years.
                        ' Otherwise it reads the third passage.
                        If Wd = 2 Then


                            If ChangeLang Then
                                ctx = "Sefer A - Im kesef"
                                ctx = ctx & " (Shemot 22,24)"

                            Else
                                ctx = "ספר א' - אם כסף"
                                ctx = ctx & " (שמות כב,כד)"

                            End If

                        Else

                            If ChangeLang Then
                                ctx = "Sefer A - Pesol Lecha"
                                ctx = ctx & " (Shemot 34,1)"

                            Else
                                ctx = "ספר א' - פסל לך"
                                ctx = ctx & " (שמות לד,א)"

                            End If


                        End If

                    Case 20

                        If ChangeLang Then
                            ctx = "Sefer A - Bemidbar Sinay"
                            ctx = ctx & " (Bamidbar 9,1)"

                        Else
                            ctx = "ספר א' - במדבר סיני"
                            ctx = ctx & " (במדבר ט,א)"

                        End If


                End Select


                ' Every intermediate Passover day ends with the same second-book passage.
                If ChangeLang Then
                    ctx = ctx & vbNewLine & "Sefer B - Vehikravtem"
                    ctx = ctx & " (Bamidbar 28,19)"
                Else
                    ctx = ctx & vbNewLine & "ספר ב' - והקרבתם"
                    ctx = ctx & " (במדבר כח,יט)"

                End If

            Case "ז׳ דפסח בשבת", "ז׳ דפסח"

                If ChangeLang Then
                    ctx = "Sefer A - Vayehi beshalach"
                    ctx = ctx & " (Shemot 13,17)"
                    ctx = ctx & vbNewLine & "Sefer B - Vehikravtem"
                    ctx = ctx & " (Bamidbar 28,19)"
                Else
                    ctx = "ספר א' - ויהי בשלח"
                    ctx = ctx & " (שמות יג,יז)"
                    ctx = ctx & vbNewLine & "ספר ב' - והקרבתם"
                    ctx = ctx & " (במדבר כח,יט)"
                End If


            Case "ח׳ דפסח"

                ' The passage depends on whether the day is weekday 7, and the second book is the
                ' same in both cases. The second day of Shavuot below follows the same rule.
                If Wd <> 7 Then

                    If ChangeLang Then
                        ctx = "Sefer A - Kol Habechor"
                        ctx = ctx & " (Devarim 15,19)"

                    Else
                        ctx = "ספר א' - כל הבכור"
                        ctx = ctx & " (דברים טו,יט)"

                    End If


                Else

                    If ChangeLang Then
                        ctx = "Sefer A - Aser Te'aser"
                        ctx = ctx & " (Devarim 14,22)"

                    Else
                        ctx = "ספר א' - עשר תעשר"
                        ctx = ctx & " (דברים יד,כב)"

                    End If

                End If

                If ChangeLang Then
                    ctx = ctx & vbNewLine & "Sefer B - Vehikravtem"
                    ctx = ctx & " (Bamidbar 28,19)"
                Else
                    ctx = ctx & vbNewLine & "ספר ב' - והקרבתם"
                    ctx = ctx & " (במדבר כח,יט)"
                End If

            Case "א׳ דשבועות"


                If ChangeLang Then
                    ctx = "Sefer A - Bachodesh hashelishi"
                    ctx = ctx & " (Shemot 19,1)"
                    ctx = ctx & vbNewLine & "Sefer B - Beyom Habikurim"
                    ctx = ctx & " (Bamidbar 28,26)"
                Else
                    ctx = "ספר א' - בחודש השלישי"
                    ctx = ctx & " (שמות יט,א)"

                    ctx = ctx & vbNewLine & "ספר ב' - וביום הבכורים"
                    ctx = ctx & " (במדבר כח,כו)"

                End If


            Case "ב׳ דשבועות"


                If Wd <> 7 Then

                    If ChangeLang Then
                        ctx = "Sefer A - Kol Habechor"
                        ctx = ctx & " (Devarim 15,19)"

                    Else
                        ctx = "ספר א' - כל הבכור"
                        ctx = ctx & " (דברים טו,יט)"

                    End If


                Else

                    If ChangeLang Then
                        ctx = "Sefer A - Aser Te'aser"
                        ctx = ctx & " (Devarim 14,22)"

                    Else
                        ctx = "ספר א' - עשר תעשר"
                        ctx = ctx & " (דברים יד,כב)"

                    End If

                End If

                If ChangeLang Then
                    ctx = ctx & vbNewLine & "Sefer B - Beyom Habikurim"
                    ctx = ctx & " (Bamidbar 28,26)"

                Else
                    ctx = ctx & vbNewLine & "ספר ב' - וביום הבכורים"
                    ctx = ctx & " (במדבר כח,כו)"

                End If
            Case "צום תשעה באב", "צום תשעה באב נדחה"

                If ChangeLang Then
                    ctx = "Ki tolid banim"
                    ctx = ctx & " (Devarim 4,25)"
                Else
                    ctx = "כי תוליד בנים"
                    ctx = ctx & " (דברים ד,כה)"
                End If

            Case Else

                ' On ordinary days, weekday 7 reads the portion, weekdays 2 and 5 read the coming
                ' portion, and all other days get no text.
                Select Case Wd
                    Case 7
                        'Shabat  
                        If ChangeLang Then
                            ctx = ParashaEng(Hdate, Chool)
                        Else
                            ctx = Parasha(Hdate, Chool)
                        End If
                        ' A Sabbath on the 1st or 30th gains a second book for the new month.
                        If Hdate.Day = 1 Or Hdate.Day = 30 Then
                            If ChangeLang Then
                                ctx = "Sefer A - " & ctx
                                ctx = ctx & vbNewLine & "Sefer B - Bershe Chodsheichem"
                            Else
                                ctx = "ספר א' - " & ctx
                                ctx = ctx & vbNewLine & "ספר ב' - ובראשי חדשיכם"
                            End If


                        End If


                        ' Label for the special-Shabbat book: "B", or "C" when the new-month book
                        ' has already taken "B".
                        If ChangeLang Then
                            HerfKri = "Sefer B -"
                            If ctx.Contains("Sefer B") Then HerfKri = HerfKri.Replace("B", "C")
                        Else
                            HerfKri = "ספר ב' - "
                            If ctx.Contains("ספר ב") Then HerfKri = HerfKri.Replace("ב", "ג")
                        End If

                        If ChangeLang Then


                            ' Each slash tag in the English portion name is removed and turned
                            ' into an extra book line, with the portion text prefixed as book A.
                            If ctx.Contains("/Shekalim") Then
                                ctx = ctx.Replace("/Shekalim", "")
                                ctx = "Sefer A - " & ctx
                                ctx = ctx & vbNewLine & HerfKri & " Shekalim"
                                ctx = ctx & " (Shemot 30,11)"


                            End If
                            If ctx.Contains("/Zachor") Then
                                ctx = ctx.Replace("/Zachor", "")
                                ctx = "Sefer A - " & ctx
                                ctx = ctx & vbNewLine & HerfKri & " Zachor"
                                ctx = ctx & " (Devarim 25,17)"

                            End If
                            If ctx.Contains("/Parah") Then
                                ctx = ctx.Replace("/Parah", "")
                                ctx = "Sefer A - " & ctx
                                ctx = ctx & vbNewLine & HerfKri & " Parah"
                                ctx = ctx & " (Bamidbar 19,1)"
                            End If
                            If ctx.Contains("/Hachodesh") Then
                                ctx = ctx.Replace("/Hachodesh", "")
                                ctx = "Sefer A - " & ctx
                                ctx = ctx & vbNewLine & HerfKri & " Hachodesh"
                                ctx = ctx & " (Shemot 12,1)"
                            End If

                        Else
                            ' The Hebrew name carries the special name as a trailing word.
                            ' Contains tests for the bare word, and Replace removes it together
                            ' with its leading space.
                            If ctx.Contains("שקלים") Then
                                ctx = ctx.Replace(" שקלים", "")
                                ctx = "ספר א' - " & ctx
                                ctx = ctx & vbNewLine & HerfKri & "שקלים"
                                ctx = ctx & " (שמות ל,יא)"
                            End If
                            If ctx.Contains("זכור") Then
                                ctx = ctx.Replace(" זכור", "")
                                ctx = "ספר א' - " & ctx
                                ctx = ctx & vbNewLine & HerfKri & "זכור"
                                ctx = ctx & " (דברים כה,יז)"
                            End If
                            If ctx.Contains("פרה") Then
                                ctx = ctx.Replace(" פרה", "")
                                ctx = "ספר א' - " & ctx
                                ctx = ctx & vbNewLine & HerfKri & "פרה"
                                ctx = ctx & " (במדבר יט,א)"
                            End If
                            If ctx.Contains("החודש") Then
                                ctx = ctx.Replace(" החודש", "")
                                ctx = "ספר א' - " & ctx
                                ctx = ctx & vbNewLine & HerfKri & "החודש"
                                ctx = ctx & " (שמות יב,א)"
                            End If

                        End If


                    Case Else

                        ' Weekdays 2 and 5: the coming Sabbath is found by adding 7 − Wd days. If
                        ' that Sabbath is a festival or intermediate day, the date itself moves
                        ' one week ahead, so WeeksNum selects the next week's row. Only one week
                        ' is skipped here.
                        If Wd = 2 Or Wd = 5 Then
                            Dim j As Double
                            UTC = 0
                            j = HebDateToJd(Hdate, UTC) + 7 - Wd
                            ' Zone 0 is used in both directions, so the converted date is the
                            ' Sabbath's own date.
                            NJDTHD(j, UTC, 0, SelHy, SelHm, SelHd, Nothing)
                            HerfKri = Hag(SelHy, SelHm, SelHd, Chool)
                            If HerfKri = "חג" Or HerfKri = "חוה^מ" Then
                                NextDayJd = HebDateToJd(Hdate, UTC)
                                NextDayJd = NextDayJd + 7
                                Hdate = JdToHebDate(NextDayJd, UTC)
                            End If
                            If ChangeLang Then
                                ' The festival names for the end-of-cycle weeks are mapped to the
                                ' last portion, in both languages.
                                ctx = OnlyOneParasha(Hdate, Chool, TextLang) & " To Sheni"
                                ctx = ctx.Replace("שמ״ת בשבת", "Zot Habracha")
                                ctx = ctx.Replace("Simchat Tora", "Zot Habracha")
                                ctx = ctx.Replace("שמ״ע בשבת", "Zot Habracha")
                                ctx = ctx.Replace("Shemini Atzeret", "Zot Habracha")
                            Else
                                ctx = OnlyOneParasha(Hdate, Chool, TextLang) & " עד שני"
                                ctx = ctx.Replace("שמ״ת בשבת", "זאת הברכה")
                                ctx = ctx.Replace("שמ״ת", "זאת הברכה")
                                ctx = ctx.Replace("שמ״ע בשבת", "זאת הברכה")
                                ctx = ctx.Replace("שמ״ע", "זאת הברכה")
                            End If
                        Else
                            ctx = ""
                        End If
                End Select
        End Select


        ' Lines are joined with a slash in English and a backslash in Hebrew before the text is
        ' passed to GM.
        If ChangeLang Then
            ctx = ctx.Replace(vbNewLine, " / ")
        Else
            ctx = ctx.Replace(vbNewLine, " \ ")
        End If

        Return GM(ctx)


    End Function

    Private Function ParashaPereqToEnglish(ByVal str As String) As String


        Dim B, C As Short

        B = str.IndexOf("(")

        C = str.IndexOf(")")

        Return ""

    End Function

    ''' <summary>
    ''' Reduces the portion to a single name. Special suffixes are removed, and combined portions
    ''' keep only their first part, with abbreviated pairs spelled out as their first name. TextLang
    ''' 1 then gives Hebrew and 0 English through ChangeParashaName; any other value leaves the name
    ''' as it is.
    ''' </summary>
    Public Function OnlyOneParasha(ByVal Hdate As CSS.Hebrew_Date, ByVal Chool As Boolean, ByVal TextLang As Byte) As String
        'Return the parasha name
        Dim Pa As String = ""

        Pa = Parasha(Hdate, Chool)

        Pa = Pa.Replace(" זכור", "") : Pa = Pa.Replace(" שקלים", "") : Pa = Pa.Replace(" פרה", "") : Pa = Pa.Replace(" החודש", "")
        Pa = Pa.Replace(" הגדול", "") : Pa = Pa.Replace("בה״ב", "בהר") : Pa = Pa.Replace("ויקהל פקודי", "ויקהל") : Pa = Pa.Replace("חוקת בלק", "חוקת")
        Pa = Pa.Replace("מטות מסעי", "מטות") : Pa = Pa.Replace("נצבים וילך", "נצבים") : Pa = Pa.Replace("תז״מ", "תזריע") : Pa = Pa.Replace("אח״ק", "אח״מ")
        Pa = Pa.Replace(" שובה", "")

        Select Case TextLang


            Case 1
                Pa = ChangeParashaName(Pa, False)
            Case 0
                Pa = ChangeParashaName(Pa, True)

        End Select : Return Pa

    End Function
    ''' <summary>
    ''' Removes only the special-Shabbat suffixes and keeps combined portions. TextLang 0 translates
    ''' to English and drops a "/Shuvah" tag, while TextLang 1 leaves the Hebrew untouched.
    ''' </summary>
    Public Function ParashaNoAddition(ByVal Hdate As CSS.Hebrew_Date, ByVal Chool As Boolean, ByVal TextLang As Byte) As String
        'Return the parasha name
        Dim Pa As String = ""

        Pa = Parasha(Hdate, Chool)

        Pa = Pa.Replace(" זכור", "") : Pa = Pa.Replace(" שקלים", "") : Pa = Pa.Replace(" פרה", "") : Pa = Pa.Replace(" החודש", "")
        Pa = Pa.Replace(" הגדול", "") : Pa = Pa.Replace(" שובה", "")
        Select Case TextLang


            Case 1 'Hebrew
            Case 0 'English
                Pa = ChangeParashaName(Pa, True)
                Pa = Pa.Replace("/Shuvah", "")

        End Select : Return Pa

    End Function

    ''' <summary>
    ''' Builds the full reading text around a Hanukkah passage. On weekday 7 the portion becomes
    ''' book A and the passage book B. On the 30th or 1st the new-month reading is added, giving
    ''' three books on weekday 7 and two otherwise, with the passage last. Hebrew text is built
    ''' first and replaced when EngState is True.
    ''' </summary>
    Private Function ChanukaKriaa(ByVal CholKriaa As String, ByVal Wd As Short, ByVal Hdate As CSS.Hebrew_Date, ByVal Chool As Boolean, ByVal EngState As Boolean) As String

        With Hdate

            Dim Ctx = CholKriaa
            If Wd = 7 Then
                ' The Hanukkah suffix is removed from the portion name so that only the portion
                ' remains.
                Ctx = "ספר א' - " & Parasha(Hdate, Chool).Replace(" חנוכה", "")
                Ctx = Ctx & vbNewLine & "ספר ב' - " & CholKriaa

                If EngState Then
                    Ctx = "Sefer A - " & ParashaEng(Hdate, Chool)
                    Ctx = Ctx & vbNewLine & "Sefer B - " & CholKriaa
                End If

            End If


            ' The new-month case runs after the Sabbath case and overwrites its text.
            If .Day = 30 Or .Day = 1 Then


                If Wd = 7 Then

                    If EngState Then
                        Ctx = "Sefer A - " & ParashaEng(Hdate, Chool)
                        Ctx = Ctx & vbNewLine & "Sefer B - Tzav Et Bne Israel"
                        Ctx = Ctx & "(Bamidbar 28,1)"
                        Ctx = Ctx & vbNewLine & "Sefer C - " & CholKriaa
                    Else
                        Ctx = "ספר א' - " & Parasha(Hdate, Chool).Replace(" חנוכה", "")
                        Ctx = Ctx & vbNewLine & "ספר ב' - צו את בני ישראל"
                        Ctx = Ctx & "(במדבר כח,א)"

                        Ctx = Ctx & vbNewLine & "ספר ג' - " & CholKriaa
                    End If


                Else

                    If EngState Then
                        Ctx = "Sefer A - Tzav Et Bne Israel"
                        Ctx = Ctx & "(Bamidbar 28,1)"
                        Ctx = Ctx & vbNewLine & "Sefer B - " & CholKriaa
                    Else
                        Ctx = "ספר א' - צו את בני ישראל"
                        Ctx = Ctx & "(במדבר כח,א)"
                        Ctx = Ctx & vbNewLine & "ספר ב' - " & CholKriaa
                    End If


                End If

            End If

            Return Ctx
        End With

    End Function

#End Region

#Region "Sphirat Haomer"

    ''' <summary>
    '''  Return the Julian day of the molad of the month
    ''' </summary>
    ''' <param name="Hy">The Hebrewyear</param>
    ''' <param name="Hm">The Hebrew month</param>
    Public Function MoladCivilTime(ByRef Hy As Short, ByRef Hm As Short) As Double


        ' Counts months from the first month of year 1, multiplies by the mean month length and
        ' adds a fixed base Julian day, giving a Julian day with a fraction. Hy and Hm are ByRef
        ' but are not changed.
        Dim ASyc, Amli, CycleYear As Short, JtMol As Int32, Aj, JdMol As Double


        '1/1/1 D2 19:12:36
        Aj = 347997.38287037 : ASyc = Int((Hy - 1) / 19)

        ' Amli is the number of complete years already passed in the current 19-year cycle; for
        ' example, Hy 20 gives ASyc 1 and Amli 0.
        Amli = (Hy - 1) - ASyc * 19 : JtMol = 0

        ' Months in those years: 12 each, plus one for each leap position. IsLeap works on the
        ' cycle position because it tests only the remainder modulo 19.
        For CycleYear = 1 To Amli
            JtMol = JtMol + 12
            If IsLeap(CycleYear) = True Then JtMol = JtMol + 1
        Next CycleYear

        ' 235 months per full cycle (12 × 19 + 7), then Hm − 1 months into the current year in
        ' that year's own numbering. Example: Hy 1 with Hm 1 counts 0 months and returns the base
        ' value.
        JtMol = ASyc * 235 + JtMol + Hm - 1

        JdMol = 29.53059413580247 : MoladCivilTime = Aj + JtMol * JdMol

    End Function

    ''' <summary>
    ''' Computes the molad's weekday, hour and parts from the same month count as MoladCivilTime and
    ''' returns them through ByRef parameters. DaysF1 receives the raw day count with the fixed
    ''' offsets added. Parts are counted at 1080 per hour, and overflow is carried into the hour and
    ''' the day.
    ''' </summary>
    Public Sub MoladLuah(ByRef Hy As Short, ByRef Hm As Short, ByRef DayMol As Short, ByRef HoursMol As Short, ByRef HelekMol As Short, ByRef DaysF1 As Double)
        ' Calculate day and time of Molad of Hebrew month
        Dim ASyc, Amli, CycleYear As Short, JtMol As Integer, JdMol As Double, TP As CSS.PlaceProperties, hoor As Double

        ' ASyc is the number of complete 19-year cycles, counted the same way as in
        ' MoladCivilTime.
        ASyc = Int((Hy - 1) / 19)
        'Calculate year in the cycle
        'Calculate Months of this year
        Amli = (Hy - 1) - ASyc * 19
        'Calculate the day count of Molad
        JtMol = 0
        For CycleYear = 1 To Amli

            JtMol = JtMol + 12
            If IsLeap(CycleYear) Then JtMol = JtMol + 1
        Next CycleYear

        JtMol = ASyc * 235 + JtMol + Hm - 1 'Calculate day of molad
        JdMol = 29.53059413580247 'OneLuahMonth measures

        'Calculate total of time of molad
        DaysF1 = JtMol * JdMol + 0.20833333333333334 + 0.00787037037037037  '5 homesh,Time changing


        ' The weekday is computed for zone +2 with no summer offset. Only these two fields of TP
        ' are used.
        TP.nTimeZone = 2 : TP.nSummer = 0 'No Summer

        DayMol = JdToDay(DaysF1 + (1.41666666) - 2, TP.nSummer + TP.nTimeZone)
        hoor = Fnw1(DaysF1) : HoursMol = Int(hoor * 24)

        ' Parts are the leftover fraction of an hour times 1080, rounded when stored in a Short.
        ' For example, hoor = 0.51 gives 12 hours and 0.24 hours left, which is 259.2 and is
        ' stored as 259 parts.
        HelekMol = (hoor - HoursMol / 24) * 24 * 1080

        ' Rounding can produce 1080 parts, so they are carried into the hour. Then 24 hours carry
        ' into the next day, and weekday 8 wraps round to 1.
        If HelekMol = 1080 Then : HelekMol = 0 : HoursMol = HoursMol + 1 : End If
        If HoursMol = 24 Then : HoursMol = 0 : DayMol = DayMol + 1 : End If
        If DayMol = 8 Then DayMol = 1

    End Sub

    ''' <summary>
    ''' Returns the attribute pair for Omer day Num (1–49). The day's place in its week and the week
    ''' number both index the same seven-name list. Example: Num 10 gives week Int(9 / 7) + 1 = 2
    ''' and place 10 Mod 7 = 3, so name 3 is paired with name 2. Zero (tested as Nothing) and values
    ''' above 49 give an empty string.
    ''' </summary>
    Public Function Sphirot(ByVal Num As Short) As String
        Dim S(7) As String, W, v As Short

        If Num = Nothing Or Num > 49 Then : Sphirot = "" : Exit Function : End If
        S(0) = "" : S(1) = "חסד" : S(2) = "גבורה" : S(3) = "תפארת" : S(4) = "נצח" : S(5) = "הוד" : S(6) = "יסוד" : S(7) = "מלכות"
        W = Int((Num - 1) / 7) + 1
        v = Num Mod 7 : If v = 0 Then v = 7

        Sphirot = S(v) & " שב" & S(W)

    End Function


    ''' <summary>
    ''' Return the String of Sfirot Aomer 
    ''' </summary>
    ''' <param name="Num">The day</param>
    ''' <param name="נוסח">The nusach ("ספרד", "אשכנז", "חבד", "ספרדי")</param>
    Public Function SphiratHaomer(ByVal Num As Short, ByVal נוסח As String) As String
        'Return the count of Omerr in Sazon of Pesach and later 
        Dim OmerText As String = "", A, B, C, Dh, q As String, W, DayInWeek, Mochlatz As Short, v As Short

        ' Zero, which is what Num = Nothing tests for, and values above 49 return an empty string.
        If Num = Nothing Or Num > 49 Then Return OmerText

        Dim BetuyimRav() As String = {"", "שבוע אחד", "שני שבועות", "שלשה שבועות", "ארבעה שבועות", "חמשה שבועות", "ששה שבועות", "שבעה שבועות"}
        Dim BetuyimDayYahid() As String = {"", "יום אחד", "שני ימים", "שלשה ימים", "ארבעה ימים", "חמשה ימים", "ששה ימים", "שבעה ימים", "שמנה ימים", "תשעה ימים", "עשרה ימים", "אחד עשר יום", "שנים עשר יום", "שלשה עשר יום", "ארבעה עשר יום", "חמשה עשר יום", "ששה עשר יום", "שבעה עשר יום", "שמונה עשר יום", "תשעה עשר יום"}
        Dim TensWords() As String = {"", "עשר", "עשרים", "שלושים", "ארבעים"}
        Dim UnitsWords() As String = {"", "אחד", "שנים", "שלושה", "ארבעה", "חמשה", "ששה", "שבעה", "שמונה", "תשעה"}

        A = "" : B = "" : C = ""

        Dh = " "

        ' W is the number of whole weeks and DayInWeek the leftover days; for example, 23 gives 3
        ' weeks and 2 days.
        W = Int(Num / 7) : DayInWeek = Num Mod 7
        A = "היום "
        ' Below 20 each count has a ready-made phrase. From 20 on the phrase is built from a tens
        ' word, an optional unit word prefixed with "and", and the word for day; for example, 23
        ' becomes twenty, and-three, day.
        If Num < 20 Then
            A = A & BetuyimDayYahid(Num)
        Else
            A = A & Dh & TensWords(Int(Num / 10)) : Mochlatz = Num Mod 10
            If Mochlatz > 0 Then A = A & Dh & "ו" & UnitsWords(Mochlatz)

            A = A & Dh & "יום"
        End If

        ' From day 7 on, the weeks clause is added, and the leftover days are joined with "and"
        ' only when there are any. For 14 only the two-weeks phrase appears.
        If Num > 6 Then
            B = "שהם" & Dh : C = BetuyimRav(W) & Dh
            If DayInWeek > 0 Then C = C & "ו" & BetuyimDayYahid(DayInWeek) & Dh
        End If

        ' The nusach sets the word order and the preposition before the Omer word. Any other
        ' nusach leaves the text empty.
        Select Case נוסח

            Case "ספרד", "חבד"
                OmerText = A & Dh & B & C & Dh & "לעומר"
            Case "אשכנז"
                OmerText = A & Dh & B & C & Dh & "בעומר"
            Case "ספרדי"
                OmerText = A & Dh & "לעומר" & Dh & B & Dh & C
        End Select

        ' The pieces carry their own spaces as well as the separator, so triple spaces and then
        ' double spaces are collapsed.
        OmerText = OmerText.Replace("   ", " ") : OmerText = OmerText.Replace("  ", " ")
        SphiratHaomer = OmerText
    End Function

    ''' <summary>
    ''' Formats a month's molad as text: the month name, the weekday (preceded by a day/night word
    ''' in languages 1 and 5), a clock time in hours and minutes, and the leftover parts.
    ''' </summary>
    Public Function MoladString(ByVal Hy As Short, ByVal Hm As Short, ByVal MyLanguage As Byte) As String

        'Return the molad time string of the month

        Dim HoursMol, HelekMol As Short, DayMolChodesh, A, B, ClockHour As Short

        Dim Hays As Double, Vd As String

        ' 1080 parts per hour are 18 per minute, so A is whole minutes and B the leftover parts;
        ' for example, 400 parts give 22 minutes and 4 parts.
        Call MoladLuah(Hy, Hm, DayMolChodesh, HoursMol, HelekMol, Hays) : A = Int(HelekMol / 18) : B = HelekMol - A * 18

        ' The molad hour is shifted by six to give a clock hour: hours 0–6 become 18–24 and later
        ' hours drop by six, so 3 becomes 21 and 13 becomes 7.
        If HoursMol <= 6 Then ClockHour = HoursMol + 18 Else ClockHour = HoursMol - 6
        ' The day or night word is chosen from the unshifted hour: 12 or more gives the day word,
        ' and anything below gives the night word.
        If HoursMol >= 12 Then Vd = "יום" Else Vd = "ליל"


        Dim TellMol As String = "מולד  " & HebMonthName(Hy, Hm) & vbNewLine

        Select Case MyLanguage
            Case 1, 5
                TellMol = TellMol & Vd & " " & WeekDayNameLang(DayMolChodesh, MyLanguage)
            Case Else
                TellMol = TellMol & WeekDayNameLang(DayMolChodesh, MyLanguage) & vbNewLine
        End Select

        ' Only the time part is formatted, so the base date does not matter. A clock hour of 24
        ' rolls into the next day and is shown as 0.
        Dim MolTime As New DateTime(2000, 1, 1)
        MolTime = MolTime.AddHours(ClockHour)
        MolTime = MolTime.AddMinutes(A)
        TellMol = TellMol & Format(MolTime, " H:mm")


        TellMol = TellMol & "  " & B & " חלק'"


        Return TellMol

    End Function
#End Region

End Module
