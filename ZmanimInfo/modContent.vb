' Builds display-ready DataTables from the calendar and astronomy routines of the other modules: a
' civil month of zmanim, the moladot of a Hebrew year, the features of a Hebrew year, the sun's
' position at one moment, and the zmanim of one day. The two zmanim tables follow the same
' sequence: CalculateZmanim runs for a day's Julian day, and the formatting code then reads
' UTtimeArr by the same row index as dtZmanim, so that array and dtZmanim's rows must stay
' aligned. Rows whose ZmanDisplay is false get no column or line, and rows flagged SpecialLoaction
' are formatted for a place looked up in dtLocations. The summer-time flag comes from
' AutoSummerTime when AutoSummer is 2, and otherwise AutoSummer itself is used as the flag.
#Region " Imports "

Imports ZmanimInfo.ModCivilDate
Imports ZmanimInfo.ModAstroFunction
Imports ZmanimInfo.ModHebDate
Imports ZmanimInfo.modFriendVariables
Imports ZmanimInfo.modPublics
Imports ZmanimInfo.ModCalculateZmanim
Imports ZmanimInfo.modMathematics


#End Region


Module modContent



    Private P As String = "٠١٢٣٤٥٦٧٨٩"

    ''' <summary>
    ''' Adds column 0 for the day of the month and one column per displayed zman, then names the
    ''' zman columns in the same order from index 1. DataLineCaption fills cells in this same order.
    ''' </summary>
    Private Sub SetColumnsTable(ByRef DT As DataTable, ByVal dtZmanim As DataTable)
        Dim iTimeDisplay As Int16 = 0
        Dim row As Byte
        Dim col As Object
        Dim ZmanSignal1, ZmanSignal2, ZmanSignal3 As String
        Dim ColName As String
        With DT
            ' Column 0 is added before the empty check, so a dtZmanim with no rows still yields a
            ' table with only the day column.
            .Columns.Add()
            If dtZmanim.Rows.Count = 0 Then Exit Sub
            For row = 0 To dtZmanim.Rows.Count - 1
                If dtZmanim.Rows(row).Item("ZmanDisplay") Then
                    iTimeDisplay += 1
                    ' The first pass only counts and adds columns; names are given in a second
                    ' pass because the columns must already exist for the indexed assignment
                    ' below.
                    .Columns.Add()

                End If
            Next row
            ' col starts at 0 so that the first displayed zman names column 1, leaving column 0 to
            ' the day number.
            col = 0
            For row = 0 To dtZmanim.Rows.Count - 1
                If dtZmanim.Rows(row).Item("ZmanDisplay") Then
                    col = col + 1
                    ZmanSignal1 = ""
                    ZmanSignal2 = ""
                    ZmanSignal3 = ""
                    ' The three parts are passed in the order 3, 2, 1, while the header below
                    ' stacks them as 1, 2, 3 on separate lines.
                    LongTo3Advance(dtZmanim.Rows(row).Item("ZmanName"), ZmanSignal3, ZmanSignal2, ZmanSignal1)
                    ' Each ASCII apostrophe in the parts is replaced by the Hebrew geresh
                    ' character before the parts become a column name.
                    ZmanSignal1 = ZmanSignal1.Replace("'", "׳")
                    ZmanSignal2 = ZmanSignal2.Replace("'", "׳")
                    ZmanSignal3 = ZmanSignal3.Replace("'", "׳")
                    ColName = Trim(ZmanSignal1) & vbCrLf & Trim(ZmanSignal2) & vbCrLf & Trim(ZmanSignal3)
                    ' DataTable column names must be unique, so two displayed zmanim whose
                    ' three-line headers come out identical make this assignment throw.
                    .Columns(col).ColumnName = ColName
                End If
            Next row
        End With
    End Sub
    Public Function Content_GregorianMonthTable(ByVal NJD As Double, _
                                           ByVal TP As CSS.PlaceProperties, _
                                           ByVal TextLanguage As Byte, _
                                           ByVal dtZmanim As DataTable, _
                                           ByVal dtLocations As DataTable) As DataTable

        Dim s As String = ""
        Dim col As Int16 = 0
        Dim dt As DateTime
        Dim DT_Onah As DataTable
        Dim tt As Single
        Dim row, Year, Month, Day, iDay, jDay As Int16
        Dim JD As Double
        Dim daysInMonth As Int16
        Dim WeekDayName As String
        Dim z As Long
        Dim SelNusach As String
        SelNusach = ""
        DT_Onah = New DataTable
        ' Converts NJD to the local civil year, month and day; only these three values are used to
        ' choose the month.
        NJDTLD(NJD, TP.nTimeZone, TP.nSummer, Year, Month, Day, tt)
        dt = New DateTime(Year, Month, Day)
        dt = dt.AddHours(tt)
        z = dt.Ticks
        With DT_Onah
            ' Language 1 gets a Hebrew title; every other language gets the English one. The title
            ' is finished at the last day, when the clock name is appended.
            If TextLanguage <> 1 Then
                .TableName = LangLoaziMonthName(Month, TextLanguage) & " " & Year.ToString & " "
                .TableName = DT_Onah.TableName & " by " & dtZmanim.TableName & " for " & TP.EngName
            Else
                .TableName = "חודש " & LangLoaziMonthName(Month, TextLanguage) & " " & Year.ToString & " "
                .TableName = DT_Onah.TableName & "ע""פ לוח " & dtZmanim.TableName & " ל" & TP.HebName & " לפי "
            End If
            SetColumnsTable(DT_Onah, dtZmanim)
            ' Exactly 31 rows are always added, so in shorter months the trailing rows stay empty;
            ' for example, February of a common year leaves rows 28 to 30 blank.
            For iDay = 0 To 30 : .Rows.Add() : Next iDay
            ' Languages 1 and 5 get the Hebrew day header, but sSummerClockName gives Hebrew only
            ' for language 1, so language 5 pairs a Hebrew header with English clock names.
            If TextLanguage = 1 Or TextLanguage = 5 Then
                .Columns(0).ColumnName = "יום" & vbCrLf & "בחודש" & vbCrLf
            Else
                .Columns(0).ColumnName = "Month" & vbCrLf & "Day" & vbCrLf
            End If


            'Day in Loazi Month
            daysInMonth = MonthDays(Year, Month)

            For iDay = 1 To daysInMonth
                .Rows(iDay - 1).Item(0) = iDay
            Next iDay
            For jDay = 1 To daysInMonth
                ' Local noon keeps the Julian day inside the civil date. The conversion uses the
                ' summer flag left by the previous day, or the caller's value on day 1, before the
                ' flag is recomputed below.
                LDTNJD(JD, TP.nTimeZone, TP.nSummer, Year, Month, jDay, 12)
                If AutoSummer = 2 Then
                    TP.nSummer = AutoSummerTime(JD, TP)
                Else
                    TP.nSummer = AutoSummer
                End If
                ' The clock name of day 1 is compared only with that of the last day. A month that
                ' changes clocks shows both names joined by " && ", such as "Winter Time && Summer
                ' Time"; a change and a change back within one month shows a single name.
                If jDay = 1 Then
                    s = sSummerClockName(TP.nSummer, TextLanguage)
                End If
                If jDay = daysInMonth Then
                    If s <> sSummerClockName(TP.nSummer, TextLanguage) Then
                        s = s & " && " & sSummerClockName(TP.nSummer, TextLanguage)
                    End If
                    .TableName = .TableName & " " & s
                End If
                ' Must come before DataLineCaption, which formats the times it reads from
                ' UTtimeArr for this day.
                Call CalculateZmanim(JD, dtZmanim, TP, dtLocations, -1)
                ' The nusach is fixed to Ashkenaz for every day of the month table.
                SelNusach = "אשכנז"
                ' jDay is both the day of the month and the 1-based line number; DataLineCaption
                ' writes row jDay - 1.
                DataLineCaption(jDay, dtZmanim, TP, DT_Onah, TextLanguage, SelNusach, dtLocations)
            Next jDay
        End With
        Return DT_Onah
    End Function


    Private Sub DataLineCaption(ByVal LineNum As Int16, _
                            ByVal dtZmanim As DataTable, _
                            ByVal SP As CSS.PlaceProperties, _
                            ByVal DT As DataTable, _
                            ByVal TextLanguage As Byte, _
                            ByVal SelNusach As String, _
                            ByVal dtLocations As DataTable)
        Dim s As String
        Dim TP As CSS.PlaceProperties
        Dim ZmanColNumber As Byte = 0
        Dim row As Byte
        TP = SP
        If dtZmanim.Rows.Count = 0 Then Exit Sub
        For row = 0 To dtZmanim.Rows.Count - 1
            With dtZmanim.Rows(row)
                ' A row flagged SpecialLoaction uses the place found by its Hebrew name and
                ' region; every other row falls back to the caller's place SP.
                If CBool(.Item("SpecialLoaction")) Then
                    TP = NameToLocationProperties(CStr(dtZmanim.Rows(row).Item("sHebName")), dtZmanim.Rows(row).Item("sRegion").ToString, False, dtLocations)
                Else
                    TP = SP
                End If
                ' The summer flag is worked out per row from that zman's own time, so two zmanim
                ' on a clock-change day can use different flags.
                If AutoSummer = 2 Then
                    TP.nSummer = AutoSummerTime(UTtimeArr(row), TP)
                Else
                    TP.nSummer = AutoSummer
                End If
                If CBool(.Item("ZmanDisplay")) Then
                    ' The counter advances only on displayed rows, in the same order
                    ' SetColumnsTable used, so each text lands under its own zman header.
                    ZmanColNumber = ZmanColNumber + 1
                    Dim Details As String = .Item("Details").ToString
                    ' The Zioni option is read from the free-text Details field as the exact
                    ' substring "Zioni: True".
                    Dim ZioniChumas As Boolean = Details.Contains("Zioni: True")
                    s = JdToZman(UTtimeArr(row), TP, CStr(.Item("ViewOption")), TextLanguage, SelNusach, ZioniChumas)
                    DT.Rows(LineNum - 1).Item(ZmanColNumber) = s
                End If
            End With
        Next row
    End Sub
    ''' <summary>
    ''' Flag 0 gives winter time and 1 gives summer time; any other value returns an empty string.
    ''' Language 1 gives Hebrew names and every other language gives English.
    ''' </summary>
    Public Function sSummerClockName(ByVal i As Byte, ByVal TextLanguage As Byte) As String
        Dim s As String = ""
        If TextLanguage <> 1 Then
            If i = 0 Then s = "Winter Time"
            If i = 1 Then s = "Summer Time"
        Else
            If i = 0 Then s = "שעון חורף"
            If i = 1 Then s = "שעון קיץ"
        End If
        Return s
    End Function


    Public Function Content_Moladot(ByVal NJD As Double, ByVal TP As CSS.PlaceProperties, ByVal TextLanguage As Byte) As DataTable

        Dim sMonth As String = ""
        Dim weekDayName As String
        Dim HelekMol, Minutes, Chalakim, ClockHour As Int32
        Dim HT As Double
        Dim Period As String
        Dim Luah As DataTable
        Dim HebDay As Int16
        Dim HebMonth As Int16
        Dim HoursMol As Int32
        Dim dDay As Int32
        Dim Year As Int16
        Dim tt As Single
        Dim k As Int32
        Dim t As Int16

        ' Only the Hebrew year is used from this conversion; the month and day are ignored.
        NJDTHD(NJD, TP.nTimeZone, TP.nSummer, Year, HebMonth, HebDay, tt)
        Luah = New DataTable

        With Luah
            If TextLanguage <> 1 Then
                Luah.TableName = " Moladot Year - " & CStr(Year)
                .Columns.Add(" ")
                .Columns.Add(" Month")
                .Columns.Add(" D/N")
                .Columns.Add(" Week day")
                .Columns.Add(" Hours")
                .Columns.Add(" Mintues")
                .Columns.Add(" Chalakim")
            Else
                Luah.TableName = " מולדות שנת " & Gim(Year)
                .Columns.Add(" ")
                .Columns.Add(" חודש")
                .Columns.Add(" עונה")
                .Columns.Add(" יום")
                .Columns.Add(" שעה")
                .Columns.Add(" דקות")
                .Columns.Add(" חלקים")
            End If
            ' Thirteen rows are always created; in a common year the 13th row stays empty because
            ' only 12 months are filled.
            For k = 0 To 12 : .Rows.Add() : Next k
            t = 12
            If IsLeap(Year) Then
                t = 13
            End If
            For k = 1 To t
                ' Returns, for month k of Year, the weekday dDay, the hour HoursMol and the part
                ' HelekMol that the lines below split and convert.
                MoladLuah(Year, k, dDay, HoursMol, HelekMol, HT)
                ' HelekMol is split at 18 chalakim to a minute. For example, HelekMol 100 gives 5
                ' minutes and 10 chalakim.
                Minutes = Int(HelekMol / 18)
                Chalakim = HelekMol - (Minutes * 18)

                ' HoursMol counts hours from 18:00 of the evening before. HoursMol 3 gives clock
                ' hour 21, HoursMol 10 gives 4, and HoursMol 6 gives 24 rather than 0.
                If HoursMol <= 6 Then
                    ClockHour = HoursMol + 18
                Else
                    ClockHour = HoursMol - 6
                End If

                If TextLanguage <> 1 Then
                    ' HoursMol 12 is clock hour 06:00, so from then on the molad is marked as
                    ' daytime and before it as night.
                    If HoursMol >= 12 Then
                        Period = "Day"
                    Else
                        Period = "Night"
                    End If
                    weekDayName = WeekDayNameLang(Int(dDay), TextLanguage)
                    sMonth = HebMonthNameEng(Year, k)
                Else
                    If HoursMol >= 12 Then
                        Period = "יום"
                    Else
                        Period = "ליל"
                    End If
                    weekDayName = WeekDayNameLang(Int(dDay), 1)
                    sMonth = HebMonthName(Year, k)
                End If
                ' Shortens two long Hebrew month names; English names never match these strings,
                ' so only the Hebrew table is affected.
                If sMonth = "מרחשוון" Then sMonth = "חשוון"
                If sMonth = "מנחם אב" Then sMonth = "אב"


                ' Column 0 holds the month's ordinal k within the year, not a calendar day.
                .Rows(k - 1).Item(0) = k
                .Rows(k - 1).Item(1) = sMonth
                .Rows(k - 1).Item(2) = Period
                ' The weekday is recomputed here with TextLanguage. In the Hebrew branch that is
                ' the same as language 1.
                .Rows(k - 1).Item(3) = WeekDayNameLang(Int(dDay), TextLanguage)
                .Rows(k - 1).Item(4) = ClockHour
                .Rows(k - 1).Item(5) = Minutes
                .Rows(k - 1).Item(6) = Chalakim

            Next k

        End With
        Return Luah
    End Function

    Public Function Content_YearData(ByVal NJD As Double, ByVal TP As CSS.PlaceProperties) As DataTable
        Dim JD, LastDayJD As Double
        Dim CycleYearText, CycleText, MazlotSignal, ShmitaSignal As String
        Dim SolarCycleYear, Month, Day As Int16
        Dim LastWeekDay As Integer
        Dim Kviah_Yomim As Int16
        Dim Year As Int16
        Dim tt As Single
        Dim DT As New DataTable
        Dim a As Integer  'Sabbatical
        Dim HebYear As String
        Dim CycleYear As Int16     'Year After Nineteen
        Dim FirstWeekDay As Integer

        NJDTHD(NJD, TP.nTimeZone, TP.nSummer, Year, Month, Day, tt)
        ' JD is day 1 of month 1. LastDayJD is day 29 of the last month, 13 in a leap year and 12
        ' otherwise.
        JD = HebDateToJd(HebrewDate(Year, 1, 1, tt), TP.nTimeZone + TP.nSummer)
        If IsLeap(Year) Then
            LastDayJD = HebDateToJd(HebrewDate(Year, 13, 29, tt), TP.nTimeZone + TP.nSummer)
        Else
            LastDayJD = HebDateToJd(HebrewDate(Year, 12, 29, tt), TP.nTimeZone + TP.nSummer)
        End If

        HebYear = YearSimanString(Year)
        ' Position in the 19-year cycle, with remainder 0 mapped to 19. For year 5776, 5776 Mod 19
        ' is 0, so it is year 19, and Int(5775 / 19) + 1 gives cycle 304.
        CycleYear = Year Mod 19
        If CycleYear = 0 Then
            CycleYear = 19
        End If

        CycleYearText = "שנה " & Gim(CycleYear)
        CycleText = CycleYearText & " במחזור " & Gim(CShort(Int((Year - 1) / 19) + 1))

        Kviah_Yomim = CShort(NJD - JD + 1)
        ' The weekdays of the first and last day feed the Shabbat count below.
        FirstWeekDay = JdToDay(JD, TP.nTimeZone + TP.nSummer)
        LastWeekDay = JdToDay(LastDayJD, TP.nTimeZone + TP.nSummer)
        MazlotSignal = " יום"

        If Kviah_Yomim < 11 Then MazlotSignal = " ימים"

        ' Remainder 0 marks the Shmita year itself. For example, 5782 Mod 7 is 0, while 5776 Mod 7
        ' is 1, giving year 1 of the cycle.
        a = Year Mod 7
        If a = 0 Then
            ShmitaSignal = "שנת השמיטה"
        Else
            ShmitaSignal = "שנה " & Gim(a) & " לשמיטה"
        End If
        ' Position in the 28-year cycle, with 0 mapped to 28. For example, 5776 Mod 28 is 8.
        SolarCycleYear = Year Mod 28
        If SolarCycleYear = 0 Then SolarCycleYear = 28
        Dim Shabatot_Year As Int16
        ' When JdToDay steps one weekday per day, adding FirstWeekDay and subtracting LastWeekDay
        ' trims the span to whole weeks, so the division by 7 counts weeks. Assigning the Double
        ' quotient to Int16 rounds it.
        Shabatot_Year = (LastDayJD - JD + FirstWeekDay - LastWeekDay) / 7
        With DT
            Dim s As Int16
            .TableName = "  "
            .Columns.Add("תכונות השנה")
            ' Eleven fixed rows are created, one per feature, filled in the order below in the
            ' table's single column.
            For s = 0 To 10 : .Rows.Add() : Next s
            .Rows(0).Item(0) = " שנת " & Gim(Year) & " " & SignYear(Year) & " "
            .Rows(1).Item(0) = " " & Year & " שנים מבריאת העולם "
            .Rows(2).Item(0) = " " & CycleText & " "
            .Rows(3).Item(0) = " סימנה - " & HebYear & " "
            ' The day count includes both ends: LastDayJD - JD + 1.
            .Rows(4).Item(0) = " מספר ימיה - " & Str(LastDayJD - JD + 1) & " "
            .Rows(5).Item(0) = " השנה " & ShmitaSignal & " "
            .Rows(6).Item(0) = " השנה ה-" & Str(SolarCycleYear) & Replace(" במחזור כ^ח שנים", "^", Chr(34))
            .Rows(7).Item(0) = " מספר שבתותיה -" & Str(Shabatot_Year)
            ' Each of these rows subtracts a fixed offset from Year, with no check, so a small
            ' enough Year gives zero or a negative count.
            .Rows(8).Item(0) = " שנים מהחורבן הראשון -" & Gim(Year - 3339)
            .Rows(9).Item(0) = " שנים מהחורבן השני -" & Gim(Year - 3829)
            .Rows(10).Item(0) = " מנין השטרות -" & Gim(Year - 3449)

        End With
        Return DT
    End Function

    Public Function Content_Astronomy(ByVal JD As Double, ByVal TP As CSS.PlaceProperties) As DataTable
        Dim DT As New DataTable
        Dim SunLongitude As Double
        Dim SunLon, SunRa As Single
        Dim SunHa As Double
        Dim SunAz, SunAlt As Single
        Dim SunDec As Double
        Dim Ob As Double
        Dim Year, Month, Day As Integer
        Dim tt As Single
        Dim HebDateStr As String
        Dim ft As Integer
        Dim Shaa As Int16
        Dim EphJd As Double
        Dim iRow As Integer

        ' The summer flag is set before NJDTHD and Ldate below, which both take TP.nSummer.
        If AutoSummer = 2 Then
            TP.nSummer = AutoSummerTime(JD, TP)
        Else
            TP.nSummer = AutoSummer
        End If


        With DT
            .Columns.Add(" ")
            .Columns.Add("Astronomical Details")
            .Columns.Add("Numbers")
            .Columns.Add("נתונים אסטרונומיים")
            For iRow = 0 To 12 : .Rows.Add() : Next iRow
            ' DeltaT is in seconds, so dividing by 86400 turns it into days. For example, a DeltaT
            ' of 69 seconds adds about 0.0008 day.
            EphJd = (JD + DeltaT(JD) / 86400)
            SunLongitude = SunLong(EphJd)
            SunLon = SunLongitude
            Ob = Obliquity(JD)
            ' ArcTangent returns only the principal value, so the next two lines restore the
            ' quadrant of the longitude. For example, a longitude of 120 gives a negative
            ' arctangent near -62, and adding 180 brings it to about 118.
            SunRa = ArcTangent(Tangent(SunLongitude) * Cosine(Ob))
            If SunLongitude > 90 And SunLongitude < 270 Then SunRa = SunRa + 180
            ' Longitudes between 270 and 360 give a negative principal value, and adding 360 makes
            ' it positive. The trig helpers work in degrees, as the comparisons with 90 and 270
            ' show.
            If SunLongitude > 270 And SunLongitude < 360 Then SunRa = SunRa + 360
            ' The hour angle is Sidereal(JD) minus right ascension minus nLongitude, in degrees.
            ' It is not wrapped into 0 to 360, so the displayed value can be negative or above
            ' 360.
            SunHa = Sidereal(JD) - SunRa - TP.nLongitude
            ' The declination follows from sin(dec) = sin(obliquity) × sin(longitude).
            SunDec = ArcSine(Sine(Ob) * Sine(SunLongitude))
            SunAz = Azimuth(SunHa, SunDec, TP.nLatitude)
            SunAlt = Altitude(SunHa, SunDec, TP.nLatitude)
            NJDTHD(JD, TP.nTimeZone, TP.nSummer, Year, Month, Day, tt)
            HebDateStr = Gim(CShort(Day)) & " " & HebMonthName(CShort(Year), CShort(Month)) & " " & Gim(CShort(Year))
            .TableName = "נתונים אסטרונומיים של השמש ל" & TP.HebName
            ' ft shifts the data into columns 1 to 3 (English label, value, Hebrew label), leaving
            ' column 0 for the row numbers set at the end. Shaa offsets every row and is 0 here.
            ft = 1
            Shaa = 0
            .Rows(0 + Shaa).Item(0 + ft) = Ldate(JD, TP.nTimeZone, TP.nSummer, "")
            .Rows(0 + Shaa).Item(1 + ft) = JdToZman(JD, TP, 0, 0, "אשכנז", False) & " "
            .Rows(0 + Shaa).Item(2 + ft) = Gim(CShort(Day)) & " " & HebMonthName(CShort(Year), CShort(Month)) & " " & Gim(CShort(Year)) & " "
            .Rows(1 + Shaa).Item(0 + ft) = " Time Difference"
            ' Only the time-zone offset is shown; the summer flag is not added to it.
            .Rows(1 + Shaa).Item(1 + ft) = CStr(TP.nTimeZone) & " Hours "
            .Rows(1 + Shaa).Item(2 + ft) = " הפרש מגריניץ "
            .Rows(2 + Shaa).Item(0 + ft) = " Longitude Degree"
            .Rows(2 + Shaa).Item(1 + ft) = Format(TP.nLongitude, "####.###") & " "
            .Rows(2 + Shaa).Item(2 + ft) = " מעלת האורך "
            .Rows(3 + Shaa).Item(0 + ft) = " Latitude Degree"
            .Rows(3 + Shaa).Item(1 + ft) = Format(TP.nLatitude, "####.###") & " "
            .Rows(3 + Shaa).Item(2 + ft) = " מעלת הרוחב "
            .Rows(4 + Shaa).Item(0 + ft) = " Julian Day"
            .Rows(4 + Shaa).Item(1 + ft) = Format(JD, "#########.###") & " "
            .Rows(4 + Shaa).Item(2 + ft) = " יום יוליאני "
            .Rows(5 + Shaa).Item(0 + ft) = " Delta T"
            ' DeltaT is rounded to whole seconds by CLng for display, while the ephemeris day
            ' below keeps the unrounded value.
            .Rows(5 + Shaa).Item(1 + ft) = CStr(CLng(DeltaT(JD))) & " Seconds "
            .Rows(5 + Shaa).Item(2 + ft) = " Delta T"
            .Rows(6 + Shaa).Item(0 + ft) = " Ephemeris Julian Day"
            .Rows(6 + Shaa).Item(1 + ft) = Format(JD + DeltaT(JD) / 86400, "#########.###") & " "
            .Rows(6 + Shaa).Item(2 + ft) = "יום יוליאני אפימרי"
            .Rows(7 + Shaa).Item(0 + ft) = " Apparent Sun Longitude"
            .Rows(7 + Shaa).Item(1 + ft) = Format(SunLon, "###.###") & " "
            .Rows(7 + Shaa).Item(2 + ft) = " אורך השמש "
            .Rows(8 + Shaa).Item(0 + ft) = " Appar. Right Ascension"
            .Rows(8 + Shaa).Item(1 + ft) = Format(SunRa, "###.###") & " "
            .Rows(8 + Shaa).Item(2 + ft) = " עלייה ישרה "
            .Rows(9 + Shaa).Item(0 + ft) = " Appar. Declination0"
            .Rows(9 + Shaa).Item(1 + ft) = Format(SunDec, "###.###") & " "
            .Rows(9 + Shaa).Item(2 + ft) = " נטייה "
            .Rows(10 + Shaa).Item(0 + ft) = " Hours Angle"
            .Rows(10 + Shaa).Item(1 + ft) = Format(SunHa, "###.###") & " "
            .Rows(10 + Shaa).Item(2 + ft) = " זווית השעה "
            .Rows(11 + Shaa).Item(0 + ft) = " Sun Azimuth"
            .Rows(11 + Shaa).Item(1 + ft) = Format(SunAz, "###.###") & " "
            .Rows(11 + Shaa).Item(2 + ft) = " אזימוט "
            .Rows(12 + Shaa).Item(0 + ft) = " Sun Altitude"
            .Rows(12 + Shaa).Item(1 + ft) = Format(SunAlt, "###.###") & " "
            .Rows(12 + Shaa).Item(2 + ft) = " רום השמש "
            ' Writes row numbers as two digits, "00" to "12".
            For iRow = 0 To 12
                .Rows(iRow).Item(0) = Format(iRow, "00")
            Next iRow
        End With
        Return DT
    End Function

    ''' <summary>
    ''' Lists the zmanim of one civil day: one row per displayed zman row of dtZmanim, column 0 its
    ''' number, column 1 its name and column 2 its text as DataLineCaption computes it. Parasha adds
    ''' the week's parasha as a last row. DruidAshkenaz is taken and not used.
    ''' </summary>
    Public Function Content_Daily_Times(ByVal MyDate As Date, _
                                        ByVal dtZmanim As DataTable, _
                                        ByVal TP As CSS.PlaceProperties, _
                                        ByVal DruidAshkenaz As Boolean, _
                                        ByVal Parasha As Boolean, _
                                        ByVal TextLanguage As Byte, _
                                        ByVal SelNusach As String) As DataTable
        Dim DT As New DataTable
        Dim JD As Double
        Dim SP As CSS.PlaceProperties
        ' The places are parsed again from the embedded resource text on every call.
        Dim dtLocations As DataTable = ConvertTextToDataTable(My.Resources.resGeneralData.WorldPlc)
        ' Local noon, as in Content_GregorianMonthTable, keeps JD inside the civil date.
        LDTNJD(JD, TP.nTimeZone, TP.nSummer, MyDate.Year, MyDate.Month, MyDate.Day, 12)
        If AutoSummer = 2 Then
            TP.nSummer = AutoSummerTime(JD, TP)
        Else
            TP.nSummer = AutoSummer
        End If
        ' Fills the times for the whole of dtZmanim once; the loop below then reads UTtimeArr by
        ' the same row index.
        Call CalculateZmanim(JD, dtZmanim, TP, dtLocations, -1)
        With DT
            .TableName = dtZmanim.TableName & " " & If(TextLanguage = 1, TP.HebName, TP.EngName)
            .Columns.Add(" ")
            .Columns.Add(If(TextLanguage = 1, "זמן", "Zman"))
            .Columns.Add(If(TextLanguage = 1, "שעה", "Time"))
            For row As Integer = 0 To dtZmanim.Rows.Count - 1
                With dtZmanim.Rows(row)
                    If CBool(.Item("ZmanDisplay")) Then
                        ' The place and its summer time for this row, as DataLineCaption takes them.
                        If CBool(.Item("SpecialLoaction")) Then
                            SP = NameToLocationProperties(CStr(.Item("sHebName")), .Item("sRegion").ToString, False, dtLocations)
                        Else
                            SP = TP
                        End If
                        If AutoSummer = 2 Then
                            SP.nSummer = AutoSummerTime(UTtimeArr(row), SP)
                        Else
                            SP.nSummer = AutoSummer
                        End If
                        ' The running number comes from the rows already added, so it counts only
                        ' displayed zmanim; for example, a second displayed zman is "02" even if
                        ' hidden rows come before it.
                        DT.Rows.Add(Format(DT.Rows.Count + 1, "00"), .Item("ZmanName"), _
                                    JdToZman(UTtimeArr(row), SP, CStr(.Item("ViewOption")), TextLanguage, SelNusach, .Item("Details").ToString.Contains("Zioni: True")))
                    End If
                End With
            Next row
            If Parasha Then
                ' The parasha is taken at the noon JD for the caller's place, not at any zman's
                ' time or special place.
                .Rows.Add(Format(.Rows.Count + 1, "00"), If(TextLanguage = 1, "פרשת השבוע", "Parasha"), _
                          JdToZman(JD, TP, "Hebrew/Parasha", TextLanguage, SelNusach))
            End If
        End With
        Return DT
    End Function

End Module
