' Computes a list of solar day times (zmanim) for a place and date, and loads, saves and
' serializes the tables that define them. Each row of a zmanim DataTable holds three BaseTime
' definitions stored as slash-separated strings. CalculateZmanim walks the rows, shifts the date
' for weekday or holiday rows, and hands each row to CalculateZmanFun. CalculateZmanFun parses
' those strings, resolves them to Julian Days through CalcBaseTime, and combines them with fixed
' and relative offsets. Results go into the shared UTtimeArr array at the row's index. Place data
' comes from a locations table or a built-in resource, and visible sunrise and sunset add
' per-azimuth second offsets parsed from a place's text fields.
Imports CSS

Module ModCalculateZmanim

    ''' <summary>
    ''' English type keys. Each one is the first slash-separated field of a serialized BaseTime
    ''' string and the value CalcBaseTime switches on. Changing any text, including the "Mintues"
    ''' spelling, stops saved tables from parsing back to the same type.
    ''' </summary>
    Public Const Av_Dawn As String = "Dawn"
    Public Const Av_Dawn_Relative_Mintues As String = "Dawn as Relative Mintues"
    Public Const Av_Dawn_Fixed_Minutes As String = "Dawn as Fixed Minutes"
    Public Const Av_Dawn_Minutes_as_Degrees As String = "Dawn Minutes as Degrees"

    Public Const Av_Midday As String = "Midday"
    Public Const Av_MeanMidday As String = "Mean Midday"

    Public Const Av_NextMidnight As String = "Next Midnight"
    Public Const Av_LastMidnight As String = "Last Midnight"

    Public Const Av_FixedMinutes_After_Midnight As String = "Fixed Minutes After Midnight"

    Public Const Av_RealSunrise As String = "Real Sunrise"
    Public Const Av_RealSunset As String = "Real Sunset"
    Public Const Av_Sunset As String = "Sunset"
    Public Const Av_Yesterday_Sunset As String = "Yesterday Sunset"
    Public Const Av_Sunrise As String = "Sunrise"
    Public Const Av_Nightfall8٠5º As String = "Nightfall 8.5"

    Public Const Av_Nightfall_Relative_Minutes As String = "Nightfall as Relative Minutes"

    Public Const Av_Nightfall As String = "Nightfall"
    Public Const Av_Nightfall_Fixed_Minutes As String = "Nightfall as Fixed Minutes"
    Public Const Av_Nightfall_Minutes_as_Degrees As String = "Nightfall Minutes as Degrees"

    ''' <summary>
    ''' Display labels paired one-to-one with the Av_ keys by Convert_Eng_Type_To_Heb_Type; they are
    ''' never parsed back into types.
    ''' </summary>
    Public Const Heb_Dawn As String = "עה״ש במעלות"
    Public Const Heb_Dawn_Relative_Mintues As String = "עה״ש בדקות זמניות"
    Public Const Heb_Dawn_Fixed_Minutes As String = "עה״ש בדקות קבועות"
    Public Const Heb_Dawn_Minutes_as_Degrees As String = "עה״ש בדקות מתורגם למעלות"

    Public Const Heb_Midday As String = "חצות היום"
    Public Const Heb_MeanMidday As String = "חצות היום הממוצע"

    Public Const Heb_NextMidnight As String = "חצות הלילה הבא"
    Public Const Heb_LastMidnight As String = "חצות ליל שעבר"

    Public Const Heb_FixedMinutes_After_Midnight As String = "מספר דקות קבוע אחר חצות"

    Public Const Heb_RealSunrise As String = "זריחה נראית"
    Public Const Heb_RealSunset As String = "שקיעה נראית"
    Public Const Heb_Sunset As String = "שקיעה"
    Public Const Heb_Yesterday_Sunset As String = "שקיעת אמש"
    Public Const Heb_Sunrise As String = "זריחה"
    Public Const Heb_Nightfall8٠5º As String = "צה״כ 8.5"

    Public Const Heb_Nightfall_Relative_Minutes As String = "צה״כ בדקות זמניות"

    Public Const Heb_Nightfall As String = "צה״כ במעלות"
    Public Const Heb_Nightfall_Fixed_Minutes As String = "צה״כ בדקות קבועות"
    Public Const Heb_Nightfall_Minutes_as_Degrees As String = "צה״כ בדקות מתורגם למעלות"

    Private P As String = "٠١٢٣٤٥٦٧٨٩"
    ''' <summary>
    ''' Codes stored in a row's Special_Day column. Sunday through Thursday take part in
    ''' CalculateZmanim's day arithmetic as weekday indexes, not just as tags. Zman_None means the
    ''' row is computed for the sheet's own date.
    ''' </summary>
    Public Zman_None As Byte = 0
    Public Zman_Sunday As Byte = 1
    Public Zman_Monday As Byte = 2
    Public Zman_Tuesday As Byte = 3
    Public Zman_Wednesday As Byte = 4
    Public Zman_Thursday As Byte = 5
    Public Zman_Erev_Shabat As Byte = 6
    Public Zman_Shabat As Byte = 7
    Public Zman_Erev_Chag As Byte = 8
    Public Zman_Chag As Byte = 9

    ''' <summary>
    ''' Module-wide state shared with the rest of the program: change flags for the loaded tables,
    ''' their file names and the selected BaseTime. ZmanimTable_Save_Or_Open clears
    ''' ZmanimTableChanged after each successful load or save.
    ''' </summary>
    Public LocationTableChanged As Boolean = False
    Public PersonalTableChanged As Boolean = False
    Public dtPersonal As DataTable
    Public ZmanimFileName As String
    Public ZmanimTableChanged As Boolean
    Public LocationsFileName As String
    Public SelBaseTime As BaseTime
    Public PersonalFileName As String

    ''' <summary>
    ''' Returns one of six tabulated times for Gregorian month Lm, day Ld and column num (1 to 6) as
    ''' text. The first call parses the whole embedded resource into a static month/day/column
    ''' array, and later calls only index it.
    ''' </summary>
    Friend Function Tokatzinski(ByVal Lm As Integer, ByVal Ld As Integer, ByVal num As Integer) As String
        ' Static, so the parsed table and the loaded flag survive between calls; indexes are month
        ' 1–12, day 1–31 and column.
        Static Mat(12, 31, 11) As String
        Static TokatzinskiRead As Boolean
        Dim N As Integer, Explanation As String, St() As String, L As String
        Dim StartJd As Double, i As Integer, Jd As Double
        Dim My_Day As Integer, My_Mo As Integer, My_Year As Integer, My_Time As Single
        Dim nTim(6) As String, JDNum As String

        On Error GoTo 0

        ' The flag is set before parsing, so the resource is read at most once per process.
        If TokatzinskiRead Then GoTo Skip
        TokatzinskiRead = True
        Dim AllText As String = My.Resources.resGeneralData.Tokatzinski
        L = Split(AllText, vbCrLf)(0)
        L = Split(AllText, vbCrLf)(1)
        L = Split(AllText, vbCrLf)(2)
        L = Split(AllText, vbCrLf)(3)
        L = Split(AllText, vbCrLf)(4)
        ' Data row i describes the i-th day from this fixed Hebrew start date. NJDTLD turns that
        ' day into a Gregorian month and day, which become the array keys, so the rows run by
        ' Hebrew date but are looked up by civil date.
        StartJd = HebDateToJd(HebrewDate(5766, 1, 1, 12), 0)

        For i = 1 To 365
            Jd = StartJd + i - 1
            Call NJDTLD(Jd, 0, 0, My_Year, My_Mo, My_Day, My_Time)
            L = Split(AllText, vbCrLf)(4 + i)
            St = Split(L, vbTab)
            JDNum = St(0)
            Explanation = St(1)
            L = St(2)
            L = St(3)
            L = St(4)
            Mat(My_Mo, My_Day, 1) = St(5)
            Mat(My_Mo, My_Day, 2) = St(6)
            Mat(My_Mo, My_Day, 3) = St(7)
            Mat(My_Mo, My_Day, 4) = St(8)
            Mat(My_Mo, My_Day, 5) = St(9)
            ' A field may hold only minutes. A one-character value is padded first. A value with
            ' no colon then borrows the hour last seen in the same column, and nTim lives outside
            ' the loop so that hour carries from one day to the next. Example: "5:58" records hour
            ' "5", then "3" becomes "03" and then "5:03".
            For N = 1 To 6
                Mat(My_Mo, My_Day, N) = St(4 + N)
                If Len(Mat(My_Mo, My_Day, N)) = 1 Then Mat(My_Mo, My_Day, N) = "0" & Mat(My_Mo, My_Day, N)
                Dim Inst As Integer = InStr(Mat(My_Mo, My_Day, N), ":")
                If Inst > 0 Then
                    nTim(N) = Left(Mat(My_Mo, My_Day, N), Inst - 1)
                Else
                    Mat(My_Mo, My_Day, N) = nTim(N) & ":" & Mat(My_Mo, My_Day, N)
                End If
            Next
        Next
        ' Feb 29 is set to fixed times after the loop, overriding whatever the run wrote there, so
        ' leap-day lookups always have a value.
        Mat(2, 29, 1) = "4:37"
        Mat(2, 29, 2) = "6:05"
        Mat(2, 29, 3) = "8:14"
        Mat(2, 29, 4) = "12:21"
        Mat(2, 29, 5) = "5:39"
        Mat(2, 29, 6) = "6:11"
        FileClose(6)
Skip:
        L = Mat(Lm, Ld, num)
        ' A leading zero is dropped for display, e.g. "07:15" becomes "7:15"; Mid keeps up to ten
        ' characters, enough for any h:mm text.
        If Left(L, 1) = "0" Then L = Mid(L, 2, 10)
        Tokatzinski = L
    End Function

    ''' <summary>
    ''' Returns the visible sunrise or sunset as a JD. The computed event is shifted by a
    ''' per-location number of seconds, which is looked up by the sun's azimuth at that event.
    ''' </summary>
    Public Function Real_Sunrise_or_sunset(ByVal TP As PlaceProperties, ByVal JD As Double, ByVal SunMode As String) As Double
        Dim FinializeJd As Double, SunRiseJd As Double, SetOrRiseAltitude As Single, StarData As StarData
        Dim SunSetJd As Double, FinalResult As Double, SunTransitJd As Double

        ' Visible events always use this fixed altitude, not the place's or the BaseTime's
        ' configured one.
        SetOrRiseAltitude = -0.783

        Call RisingTransitSetting(JD, TP, SunSetJd, SunRiseJd, SunTransitJd, "Sun", SetOrRiseAltitude)
        FinializeJd = If(SunMode = Av_Sunset, SunSetJd, SunRiseJd)
        ' Only the azimuth lookup uses the DeltaT-corrected moment (DeltaT seconds divided by
        ' 86400 to get days); the returned time is built from the uncorrected event below.
        FinializeJd += DeltaT(FinializeJd) / 86400
        Call SunData(FinializeJd, TP, StarData)

        Select Case SunMode
            Case Av_Sunrise
                ' The lookup returns a day fraction, e.g. 60 seconds in the table gives 60/3600/24
                ' ≈ 0.000694 day. A SunMode other than Av_Sunrise or Av_Sunset leaves FinalResult
                ' at 0.
                FinalResult = Real_Sunrise_Diff(TP.Seconds_addition_to_Sunrise, StarData.Azimuth)
            Case Av_Sunset
                FinalResult = Real_sunset_Diff(TP.Seconds_addition_to_Sunset, StarData.Azimuth)
        End Select

        ' An offset of exactly 1e-20 is turned into the 10^50 value instead of a time.
        If FinalResult = 1.0E-20 Then
            Real_Sunrise_or_sunset = 10 ^ 50
            Exit Function
        End If
        Select Case SunMode
            Case Av_Sunrise
                Real_Sunrise_or_sunset = SunRiseJd + FinalResult
            Case Av_Sunset
                Real_Sunrise_or_sunset = SunSetJd + FinalResult
        End Select
    End Function

    ''' <summary>
    ''' Looks up the seconds to add to sunrise for an azimuth in a "key=seconds" list and returns
    ''' them as a fraction of a day. The parsed table is cached in statics and rebuilt only when Str
    ''' differs from the previous call's text.
    ''' </summary>
    Public Function Real_Sunrise_Diff(ByVal Str As String, ByVal Azimuth As Double) As Double

        Static dt As Data.DataTable
        Dim Second As Double, AzimuthKey As String
        Static LastStr As String
        Dim RoundedAzimuth As Double

        If Str Is Nothing Then Return 0
        If Str = "" Then Return 0
        If Str <> LastStr Then dt = Convert_String_Azimuth_a_Diff_to_Dt(Str)

        ' The azimuth is rounded to the nearest half degree to form the column name: 65.3 → 130.6
        ' → 131 → "65.5". CInt rounds halves to even, so 65.25 → 130.5 → 130 → "65". The key comes
        ' from Double.ToString under the current culture, so table keys must be written in the
        ' same form.
        RoundedAzimuth = CInt(Azimuth * 2) / 2 : AzimuthKey = RoundedAzimuth.ToString
        LastStr = Str
        Try
            ' Val reads the stored text, and the Integer assignment rounds it to whole seconds. An
            ' absent key or a Nothing table throws, and the Catch turns that into a zero offset.
            Dim T3 As Integer = Val(dt.Rows(0).Item(AzimuthKey))
            Second = T3
            Return Second / 3600 / 24
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Same lookup as Real_Sunrise_Diff but for sunset offsets, with its own cache. Fractional
    ''' seconds are kept: "12.5" gives 12.5/3600/24 day.
    ''' </summary>
    Public Function Real_sunset_Diff(ByVal Str As String, ByVal Azimuth As Double) As Double

        ' The static initializer runs only on the first call; after that the cache is refreshed by
        ' comparing Str with LastString.
        Static dt As Data.DataTable = Convert_String_Azimuth_a_Diff_to_Dt(Str)
        Static LastString As String
        Dim RoundedAzimuth As Double, AzimuthKey As String

        If Str Is Nothing Then Return 0
        If Str = "" Then Return 0
        If Str <> LastString Then dt = Convert_String_Azimuth_a_Diff_to_Dt(Str)
        RoundedAzimuth = CInt(Azimuth * 2) / 2
        AzimuthKey = RoundedAzimuth.ToString
        LastString = Str
        Try
            Dim T2 As Double = Val(dt.Rows(0).Item(AzimuthKey))
            T2 = T2 / 3600
            Return T2 / 24
        Catch ex As Exception
            Return 0
        End Try


    End Function

    ''' <summary>
    ''' Inverse of Convert_String_Azimuth_a_Diff_to_Dt. It writes each column of row 0 as
    ''' "name=value", separated by spaces: columns "60" and "60.5" holding 30 and 25 give "60=30
    ''' 60.5=25". The table needs at least one row.
    ''' </summary>
    Public Function Convert_Dt_Azimuth_a_Diff_To_String(ByVal dt As Data.DataTable) As String
        Dim I As Short, Str As String = ""

        For I = 0 To dt.Columns.Count - 1
            Str = Str + (dt.Columns.Item(I).ColumnName + "=" + dt.Rows(0).Item(I))
            If I < dt.Columns.Count - 1 Then Str = Str + " "
        Next
        Return Str

    End Function

    ''' <summary>
    ''' Parses a space-separated list of "azimuth=seconds" pairs into a one-row table. The azimuth
    ''' keys become the column names and the cells hold the second counts as text. Empty input
    ''' returns Nothing.
    ''' </summary>
    Public Function Convert_String_Azimuth_a_Diff_to_Dt(ByVal Str As String) As Data.DataTable
        Dim St() As String, I As Short, K() As String

        If Str = "" Or Str Is Nothing = True Then
            Convert_String_Azimuth_a_Diff_to_Dt = Nothing
            Exit Function
        End If
        St = Split(Str)
        Convert_String_Azimuth_a_Diff_to_Dt = New Data.DataTable
        Convert_String_Azimuth_a_Diff_to_Dt.Rows.Add()
        For I = 0 To St.Length - 1
            K = Split(St(I), "=")
            ' Every token becomes a column, even one without "=", whose cell then stays empty. A
            ' repeated azimuth key makes Columns.Add throw a DuplicateNameException.
            Convert_String_Azimuth_a_Diff_to_Dt.Columns.Add(K(0))
            If K.Length = 2 Then Convert_String_Azimuth_a_Diff_to_Dt.Rows(0).Item(K(0)) = K(1)
        Next

    End Function

    ''' <summary>
    ''' Fills UTtimeArr for every row whose ZmanDisplay is True, for sheet date JD. Rows tied to a
    ''' weekday or holiday are computed for that day of the same week. Two consecutive rows with the
    ''' same ZmanName and sHebName are merged into one bound.
    ''' </summary>
    Public Sub CalculateZmanim(ByVal JD As Double, ByRef dtZmanim As Data.DataTable,
                                ByVal MasterPlace As PlaceProperties, ByVal dtLocations As Data.DataTable, Optional ByVal Sel_Zman As Short = -1)
        Dim I As Short, St As Short, En As Short

        If Sel_Zman = -1 Then
            St = 0
            En = dtZmanim.Rows.Count - 1
        Else
            St = Sel_Zman
            En = Sel_Zman
        End If
        For I = 0 To dtZmanim.Rows.Count - 1
            With dtZmanim.Rows(I)
                If .Item("ZmanDisplay") = True Then
                    Dim AddDay, FirstDayChag As Short, Hag As String, SpecialDay As Byte

                    AddDay = 0 : FirstDayChag = -1
                    SpecialDay = .Item("Special_Day")

                    If SpecialDay <> Zman_None Then

                        ' SheetWeekRow is JD's weekday index in the master place's local time; the
                        ' holiday search and the day shifts below are offsets from it.
                        Dim SheetWeekRow As Short = JdToDay(JD, MasterPlace.nTimeZone + MasterPlace.nSummer)

                        ' Scans from the sheet day to the end of the week and stores the offset of
                        ' the first day for which Hag returns the tested marker. FirstDayChag
                        ' stays -1 if there is none.
                        For T As Short = SheetWeekRow To 6
                            Dim HebDate As Hebrew_Date
                            HebDate = JdToHebDate(JD - SheetWeekRow + T, MasterPlace.nTimeZone + MasterPlace.nSummer)
                            Hag = ModHebDate.Hag(HebDate.Year, HebDate.Month, HebDate.Day, IsChool(MasterPlace))
                            If Hag = "חג" Then
                                FirstDayChag = T
                                Exit For
                            End If
                        Next

                        ' AddDay is the distance in days from the sheet date to the target day.
                        ' Example: SheetWeekRow 2 and a Zman_Thursday row (5) give AddDay 3.
                        ' Zman_Erev_Chag is the day before the first holiday day, so FirstDayChag
                        ' 4 with SheetWeekRow 2 gives 1. Target days before the sheet day give a
                        ' negative AddDay.
                        Select Case SpecialDay
                            Case Zman_Sunday
                                AddDay = SpecialDay - SheetWeekRow
                            Case Zman_Monday
                                AddDay = SpecialDay - SheetWeekRow
                            Case Zman_Tuesday
                                AddDay = SpecialDay - SheetWeekRow
                            Case Zman_Wednesday
                                AddDay = SpecialDay - SheetWeekRow
                            Case Zman_Thursday
                                AddDay = SpecialDay - SheetWeekRow
                            Case Zman_Shabat
                                AddDay = 7 - SheetWeekRow
                            Case Zman_Erev_Shabat
                                AddDay = 6 - SheetWeekRow
                            Case Zman_Chag
                                AddDay = FirstDayChag - SheetWeekRow
                            Case Zman_Erev_Chag
                                AddDay = FirstDayChag - SheetWeekRow - 1
                        End Select

                    End If

                    ' With no holiday found this week, holiday rows get the JdNoView marker
                    ' instead of a time. This is the same marker CalculateZmanFun returns when a
                    ' day filter excludes the row.
                    If (SpecialDay = Zman_Chag Or SpecialDay = Zman_Erev_Chag) And FirstDayChag = -1 Then
                        UTtimeArr(I) = JdNoView
                    Else
                        CalculateZman(JD + AddDay, I, dtZmanim, MasterPlace, dtLocations)
                    End If

                    ' When this row and the one before share ZmanName and sHebName, the earlier
                    ' row is recomputed for this row's shifted date, overwriting the value it got
                    ' on its own pass. This row is then clamped against it: a name containing "-"
                    ' keeps the earlier of the two times, any other name keeps the later. Example:
                    ' 0.30 here and 0.28 before, with "-", leaves 0.28 in this row.
                    If (I > 0) Then
                        If .Item("ZmanName") = dtZmanim.Rows(I - 1).Item("ZmanName") And
                            .Item("sHebName").ToString = dtZmanim.Rows(I - 1).Item("sHebName").ToString Then

                            CalculateZman(JD + AddDay, I - 1, dtZmanim, MasterPlace, dtLocations)

                            If .Item("ZmanName").ToString.Contains("-") Then
                                If UTtimeArr(I) > UTtimeArr(I - 1) Then
                                    UTtimeArr(I) = UTtimeArr(I - 1)
                                End If
                            Else
                                If UTtimeArr(I) < UTtimeArr(I - 1) Then
                                    UTtimeArr(I) = UTtimeArr(I - 1)
                                End If
                            End If

                        End If
                    End If
                End If
            End With
        Next

    End Sub

    ''' <summary>
    ''' Builds a row with default settings without adding it to Dt: a displayed zman with no
    ''' offsets, twelve relative hours per day, and the midday default for all three BaseTime
    ''' strings. Any failure, such as a missing column, is swallowed and leaves the remaining
    ''' columns unset.
    ''' </summary>
    Public Function GetDefaultZmanimRow(ByVal Dt As Data.DataTable, ByVal Chool As Boolean) As Data.DataRow
        GetDefaultZmanimRow = Dt.NewRow

        Try
            With GetDefaultZmanimRow
                .Item("ZmanName") = "New Zman"
                .Item("FixedMinutesAddition") = 0
                .Item("RelativeHoursAddition") = 0
                .Item("RelHoursForDay") = 12
                .Item("ViewOption") = "Time/12h Closest minute"
                .Item("ZmanDisplay") = True
                .Item("PlaceHeightCal") = False
                .Item("SpecialLoaction") = False
                .Item("sHebName") = ""
                .Item("Details") = ""
                .Item("Special_Day") = Zman_None
                .Item("Today_Is") = SpDay_EveryDay
                .Item("Tommorow_Is") = SpDay_EveryDay

                Dim Av As BaseTime
                Av = DefaultBaseTime(Chool)
                .Item("BaseTime_Properties") = Convert_BaseTime_To_String(Av)
                .Item("StartTime_Properties") = Convert_BaseTime_To_String(Av)
                .Item("EndTime_Properties") = Convert_BaseTime_To_String(Av)
            End With
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Creates an empty zmanim table with the column layout CalculateZmanFun and the loaders
    ''' expect, plus one default row. Column names, including the "SpecialLoaction" and
    ''' "Tommorow_Is" spellings, must match the names read elsewhere.
    ''' </summary>
    Public Function CreateNewDtZmanim(ByVal Chool As Boolean) As Data.DataTable
        CreateNewDtZmanim = New Data.DataTable

        Try
            With CreateNewDtZmanim
                .TableName = "New Table"
                .Columns.Add("ZmanName", GetType(String))
                .Columns.Add("FixedMinutesAddition", GetType(Single))
                .Columns.Add("RelativeHoursAddition", GetType(Single))

                .Columns.Add("RelHoursForDay", GetType(Short))
                .Columns.Add("ViewOption", GetType(String))
                .Columns.Add("ZmanDisplay", GetType(Boolean))
                .Columns.Add("PlaceHeightCal", GetType(Boolean))
                .Columns.Add("SpecialLoaction", GetType(Boolean))

                .Columns.Add("Today_Is", GetType(Byte))
                .Columns.Add("Tommorow_Is", GetType(Byte))
                .Columns.Add("Details", GetType(String))
                .Columns.Add("Special_Day", GetType(Byte))
                .Columns.Add("sHebName", GetType(String))
                .Columns.Add("sRegion", GetType(String))
                .Columns.Add("BaseTime_Properties", GetType(String))
                .Columns.Add("StartTime_Properties", GetType(String))
                .Columns.Add("EndTime_Properties", GetType(String))
                .Rows.Add(GetDefaultZmanimRow(CreateNewDtZmanim, Chool))
            End With
        Catch ex As Exception
            If ShowMsgBox Then MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Serializes a BaseTime as "Type/Num/Altitude/Flag" and leaves a slot empty where a type does
    ''' not use it, so Convert_String_To_BaseTime can read fixed positions. Examples: "Midday",
    ''' "Sunrise//-0.833/False", "Dawn/-16.1//False", "Dawn as Fixed Minutes/72/-0.833/False".
    ''' </summary>
    Public Function Convert_BaseTime_To_String(ByVal Av As BaseTime) As String

        Select Case Av.Type
            Case Av_Midday, Av_RealSunrise, Av_RealSunset, Av_LastMidnight, Av_NextMidnight, Av_Nightfall8٠5º, Av_MeanMidday
                Return Av.Type
            Case Av_Yesterday_Sunset, Av_Sunrise, Av_Sunset
                Return Av.Type & "//" & Av.SetOrRiseAltitude.ToString & "/" & Av.ConsiderLocationAlt.ToString
            Case Av_Dawn, Av_Nightfall, Av_FixedMinutes_After_Midnight
                Return Av.Type & "/" & Av.Num.ToString & "//" & Av.ConsiderLocationAlt.ToString
            Case Else
                Return Av.Type & "/" & Av.Num.ToString & "/" & Av.SetOrRiseAltitude.ToString & "/" & Av.ConsiderLocationAlt.ToString
        End Select
    End Function
    ''' <summary>
    ''' Same slot layout as Convert_BaseTime_To_String, with the Hebrew label and a Hebrew yes/no
    ''' for the flag. The output is for display only, since the parser expects the English type and
    ''' True/False text.
    ''' </summary>
    Public Function Convert_BaseTime_To_Hebrew_String(ByVal Av As BaseTime) As String
        Dim Heb_type As String
        Heb_type = Convert_Eng_Type_To_Heb_Type(Av.Type)

        Select Case Av.Type
            Case Av_Midday, Av_RealSunrise, Av_RealSunset, Av_LastMidnight, Av_NextMidnight, Av_Nightfall8٠5º, Av_MeanMidday
                Return Heb_type
            Case Av_Yesterday_Sunset, Av_Sunrise, Av_Sunset
                Return Heb_type & "//" & Av.SetOrRiseAltitude.ToString & "/" & HebTrueOrFalse(Av.ConsiderLocationAlt)
            Case Av_Dawn, Av_Nightfall, Av_FixedMinutes_After_Midnight
                Return Heb_type & "/" & Av.Num.ToString & "//" & HebTrueOrFalse(Av.ConsiderLocationAlt)
            Case Else
                Return Heb_type & "/" & Av.Num.ToString & "/" & Av.SetOrRiseAltitude.ToString & "/" & HebTrueOrFalse(Av.ConsiderLocationAlt)
        End Select

    End Function
    Public Function HebTrueOrFalse(ByVal Bool As Boolean) As String
        If Bool = True Then Return "כן"
        Return "לא"
    End Function
    ''' <summary>
    ''' No return type is declared, so it returns Object; an unlisted type yields an empty string.
    ''' </summary>
    Public Function Convert_Eng_Type_To_Heb_Type(ByVal EngType As String)
        Convert_Eng_Type_To_Heb_Type = ""
        Select Case EngType
            Case Av_Yesterday_Sunset : Return Heb_Yesterday_Sunset
            Case Av_LastMidnight : Return Heb_LastMidnight
            Case Av_Dawn : Return Heb_Dawn
            Case Av_Dawn_Relative_Mintues : Return Heb_Dawn_Relative_Mintues
            Case Av_Dawn_Fixed_Minutes : Return Heb_Dawn_Fixed_Minutes
            Case Av_Dawn_Minutes_as_Degrees : Return Heb_Dawn_Minutes_as_Degrees
            Case Av_Sunrise : Return Heb_Sunrise
            Case Av_RealSunrise : Return Heb_RealSunrise
            Case Av_Midday : Return Heb_Midday
            Case Av_MeanMidday : Return Heb_MeanMidday
            Case Av_FixedMinutes_After_Midnight : Return Heb_FixedMinutes_After_Midnight
            Case Av_RealSunset : Return Heb_RealSunset
            Case Av_Sunset : Return Heb_Sunset
            Case Av_Nightfall : Return Heb_Nightfall
            Case Av_Nightfall8٠5º : Return Heb_Nightfall8٠5º
            Case Av_Nightfall_Relative_Minutes : Return Heb_Nightfall_Relative_Minutes
            Case Av_Nightfall_Fixed_Minutes : Return Heb_Nightfall_Fixed_Minutes
            Case Av_Nightfall_Minutes_as_Degrees : Return Heb_Nightfall_Minutes_as_Degrees
            Case Av_NextMidnight : Return Heb_NextMidnight
        End Select
    End Function

    ''' <summary>
    ''' Midday with no offset and no height correction. Only the stored altitude depends on Chool:
    ''' -0.833 when True, -0.783 otherwise.
    ''' </summary>
    Public Function DefaultBaseTime(ByVal Chool As Boolean) As BaseTime
        DefaultBaseTime = Nothing
        DefaultBaseTime.Type = Av_Midday
        DefaultBaseTime.ConsiderLocationAlt = False
        DefaultBaseTime.Num = 0
        If Chool = True Then
            DefaultBaseTime.SetOrRiseAltitude = -0.833
        Else
            DefaultBaseTime.SetOrRiseAltitude = -0.783
        End If
    End Function
    ''' <summary>
    ''' Language 0 returns the stored English string unchanged; any other value parses it and
    ''' rebuilds it with Hebrew labels.
    ''' </summary>
    Public Function Convert_Eng_BaseTime_String_To_Hebrew(ByVal Str As String, ByVal MyInterfaceLanguage As Byte) As String
        If MyInterfaceLanguage = 0 Then Return Str

        Dim Av = Convert_String_To_BaseTime(Str)
        Convert_Eng_BaseTime_String_To_Hebrew = Convert_BaseTime_To_Hebrew_String(Av)

    End Function

    ''' <summary>
    ''' Parses the string written by Convert_BaseTime_To_String. After splitting on "/", slot 1 is
    ''' Num, slot 2 the altitude and slot 3 the flag; an empty slot from "//" keeps the later slots
    ''' aligned. Fields a type does not store keep their DefaultBaseTime(False) values.
    ''' </summary>
    Public Function Convert_String_To_BaseTime(ByVal Str As String) As BaseTime
        Dim Av As BaseTime
        Av = DefaultBaseTime(False)
        ' A string with too few slots, or a flag that is not Boolean text, throws inside the Try.
        ' The exception is ignored and the fields parsed so far are returned. Example:
        ' "Sunrise//-0.833" sets the altitude, reading slot 3 then fails, and ConsiderLocationAlt
        ' stays False.
        Try
            If Str = "" Then Return DefaultBaseTime(False)
            Dim St() As String = Split(Str, "/")
            Av.Type = St(0)
            Select Case Av.Type
                Case Av_Midday, Av_RealSunrise, Av_RealSunset, Av_LastMidnight, Av_NextMidnight, Av_Nightfall8٠5º, Av_MeanMidday
                    Return Av
                Case Av_Yesterday_Sunset, Av_Sunrise, Av_Sunset
                    Av.SetOrRiseAltitude = Val(St(2))
                    Av.ConsiderLocationAlt = St(3)
                Case Av_Dawn, Av_Nightfall
                    Av.Num = Val(St(1))
                    Av.ConsiderLocationAlt = St(3)
                Case Av_FixedMinutes_After_Midnight
                    Av.Num = Val(St(1))
                Case Else
                    Av.Num = Val(St(1))
                    Av.SetOrRiseAltitude = Val(St(2))
                    Av.ConsiderLocationAlt = St(3)
            End Select
        Catch ex As Exception
        End Try

        Return Av

    End Function
    ''' <summary>
    ''' Builds a plain sunrise BaseTime at the standard altitude for Chool (-0.833 when True, -0.783
    ''' otherwise), without height correction. TempSunset below does the same for sunset. Num and JD
    ''' keep their defaults.
    ''' </summary>
    Public Function TempSunrise(ByVal Chool As Boolean) As BaseTime
        If Chool = True Then TempSunrise.SetOrRiseAltitude = -0.833 Else TempSunrise.SetOrRiseAltitude = -0.783
        TempSunrise.Type = Av_Sunrise
        TempSunrise.ConsiderLocationAlt = False
    End Function
    Public Function TempSunset(ByVal Chool As Boolean) As BaseTime
        If Chool = True Then TempSunset.SetOrRiseAltitude = -0.833 Else TempSunset.SetOrRiseAltitude = -0.783
        TempSunset.Type = Av_Sunset
        TempSunset.ConsiderLocationAlt = False
    End Function
    Public Function Temp8_5(ByVal Chool As Boolean) As BaseTime
        If Chool = True Then Temp8_5.Num = -0.833 Else Temp8_5.Num = -0.783
        Temp8_5.Type = Av_Nightfall8٠5º
        Temp8_5.ConsiderLocationAlt = False
    End Function

    ''' <summary>
    ''' Resolves one BaseTime to a Julian Day for date JD at place TP. Most types call
    ''' RisingTransitSetting with an altitude. Composite types copy Av, change the copy's Type and
    ''' recurse, so the copy keeps the same altitude and height flag.
    ''' </summary>
    Public Function CalcBaseTime(ByVal JD As Double, ByVal Av As BaseTime, ByVal TP As PlaceProperties) As Double

        Dim BaseTime1 As Double
        Dim SetOrRiseAltitude As Single, NewAltitude As Single
        Dim ZmanSunrise As Double, ZmanSunset As Double, ZmanTransit As Double
        Dim Degrees As Single, LocationHeight As Single
        ' When the global Special_altitude_Sunrise_Sunset is on, the altitude from the string is
        ' replaced by a per-month value (month 1 reads index 0) for every type below.
        If Special_altitude_Sunrise_Sunset = True Then
            Dim My_Day As Short, My_Mo As Short, My_Year As Short, My_Time As Single
            Call NJDTLD(JD, TP.nTimeZone, TP.nSummer, My_Year, My_Mo, My_Day, My_Time)
            Av.SetOrRiseAltitude = altitudeSunrise_Sunset(My_Mo - 1)
        End If

        Select Case Av.Type
            Case Av_Sunrise, Av_Sunset
                SetOrRiseAltitude = Av.SetOrRiseAltitude
                LocationHeight = TP.iHeight
                If Av.ConsiderLocationAlt = True Then
                    ' Height correction in degrees is sign(h) × 0.0353 × √|h|. For iHeight 100 it
                    ' is 0.353, so -0.833 becomes -1.186. For -400 it is -0.706, so the altitude
                    ' rises to -0.127.
                    NewAltitude = Math.Sign(LocationHeight) * 0.0353 * (Math.Sqrt(Math.Sign(LocationHeight) * LocationHeight))
                    SetOrRiseAltitude = SetOrRiseAltitude - NewAltitude
                End If
                Call RisingTransitSetting(JD, TP, ZmanSunset, ZmanSunrise, ZmanTransit, "Sun", SetOrRiseAltitude)
                If Av.Type = Av_Sunset Then
                    Return ZmanSunset
                Else
                    Return ZmanSunrise
                End If

            Case Av_LastMidnight, Av_NextMidnight
                Call RisingTransitSetting(JD, TP, ZmanSunset, ZmanSunrise, ZmanTransit, "Sun", 0)
                Dim SunTransitJD As Double = ZmanTransit
                Call RisingTransitSetting(JD + 1.0#, TP, ZmanSunset, ZmanSunrise, ZmanTransit, "Sun", 0)
                Dim NextSunTransitJD As Double = ZmanTransit
                ' Midnight comes from two consecutive solar transits T0 and T1. NextMidnight is T0
                ' + 0.5 + (T1 − T0 − 1)/2, the exact midpoint (T0 + T1)/2; LastMidnight mirrors
                ' the same half-interval before T0. Example: T1 − T0 = 1.0004 places them 0.5002
                ' day after and before T0.
                If Av.Type = Av_LastMidnight Then CalcBaseTime = SunTransitJD - 0.5 - ((NextSunTransitJD - SunTransitJD - 1) / 2)
                If Av.Type = Av_NextMidnight Then CalcBaseTime = SunTransitJD + 0.5 + ((NextSunTransitJD - SunTransitJD - 1) / 2)
                Exit Function
            Case Av_FixedMinutes_After_Midnight
                Dim My_Day As Short, My_Mo As Short, My_Year As Short, My_Time As Single
                Call NJDTLD(JD, TP.nTimeZone, TP.nSummer, My_Year, My_Mo, My_Day, My_Time)
                ' Num is minutes after local midnight, converted to hours (Num 30 → 0.5) and
                ' passed to LDTNJD as the time of day on JD's local date. The result is then moved
                ' back by the summer offset, which is recomputed here from AutoSummer, where 2
                ' means it is decided for NewJd.
                Degrees = Av.Num / 60
                Dim NewJd As Double
                Call LDTNJD(NewJd, TP.nTimeZone, TP.nSummer, My_Year, My_Mo, My_Day, Degrees)
                If AutoSummer = 2 Then
                    TP.nSummer = AutoSummerTime(NewJd, TP)
                Else
                    TP.nSummer = AutoSummer
                End If
                Return NewJd - TP.nSummer / 24

            Case Av_Midday
                Call RisingTransitSetting(JD, TP, ZmanSunset, ZmanSunrise, ZmanTransit, "Sun", 0)
                Return ZmanTransit
            Case Av_RealSunrise
                Return Real_Sunrise_or_sunset(TP, JD, Av_Sunrise)
            Case Av_RealSunset
                Return Real_Sunrise_or_sunset(TP, JD, Av_Sunset)
            Case Av_Nightfall8٠5º
                Call RisingTransitSetting(JD, TP, ZmanSunset, ZmanSunrise, ZmanTransit, "Sun", -8.5)
                Return ZmanSunset

            Case Av_Dawn
                ' Dawn and Nightfall use Num directly as the sun's altitude in degrees; the
                ' morning crossing gives dawn and the evening crossing gives nightfall.
                Call RisingTransitSetting(JD, TP, ZmanSunset, ZmanSunrise, ZmanTransit, "Sun", Av.Num)
                Return ZmanSunrise
            Case Av_Nightfall
                Call RisingTransitSetting(JD, TP, ZmanSunset, ZmanSunrise, ZmanTransit, "Sun", Av.Num)
                Return ZmanSunset
            Case Av_MeanMidday
                Dim My_Day As Short, My_Mo As Short, My_Year As Short, My_Time As Single
                Call NJDTLD(JD, 0, 0, My_Year, My_Mo, My_Day, My_Time)
                Dim NewJd As Double
                ' Noon UT on JD's UT date, shifted by longitude at 15 degrees per hour: nLongitude
                ' 35 adds 35/15 = 2.333 hours, or 0.0972 day.
                Call LDTNJD(NewJd, 0, 0, My_Year, My_Mo, My_Day, 12)
                Return NewJd + TP.nLongitude / 15 / 24
            Case Av_Dawn_Relative_Mintues
                Dim Av1 As New BaseTime, Av2 As New BaseTime
                Av1 = Av : Av2 = Av
                Av1.Type = Av_Sunrise
                Av2.Type = Av_Sunset
                BaseTime1 = CalcBaseTime(JD, Av1, TP)
                ZmanSunset = CalcBaseTime(JD, Av2, TP)
                ' One relative hour is (sunset − sunrise)/12, and Num is in relative minutes.
                ' Example: sunrise 0.25 and sunset 0.75 give an hour of 0.5/12 day, and Num 72
                ' puts dawn 72/60 of that, 0.05 day, before sunrise.
                Return BaseTime1 - (ZmanSunset - BaseTime1) / 12 * Av.Num / 60

            Case Av_Nightfall_Relative_Minutes
                Dim Av1 As New BaseTime, Av2 As New BaseTime
                Av1 = Av : Av2 = Av
                Av1.Type = Av_Sunrise
                Av2.Type = Av_Sunset
                BaseTime1 = CalcBaseTime(JD, Av1, TP)
                ZmanSunset = CalcBaseTime(JD, Av2, TP)
                ' Same relative-minute scale as the dawn case, added after sunset instead of
                ' subtracted before sunrise.
                Return ZmanSunset + (ZmanSunset - BaseTime1) / 12 * Av.Num / 60
            Case Av_Yesterday_Sunset
                Dim Av1 As BaseTime
                Av1 = Av
                Av1.Type = Av_Sunset
                ' Sunset of the previous date, with the same altitude settings.
                Return CalcBaseTime(JD - 1, Av1, TP)
            Case Av_Dawn_Fixed_Minutes
                Dim Av1 As BaseTime
                Av1 = Av
                Av1.Type = Av_Sunrise
                ' Num fixed minutes before sunrise, converted to days: Num 72 gives 0.05 day.
                Return CalcBaseTime(JD, Av1, TP) - Av.Num / 60 / 24
            Case Av_Nightfall_Fixed_Minutes
                Dim Av1 As BaseTime
                Av1 = Av
                Av1.Type = Av_Sunset
                Return CalcBaseTime(JD, Av1, TP) + Av.Num / 60 / 24
            Case Av_Dawn_Minutes_as_Degrees, Av_Nightfall_Minutes_as_Degrees
                SetOrRiseAltitude = Av.SetOrRiseAltitude
                If Av.ConsiderLocationAlt = True Then
                    NewAltitude = Math.Sign(TP.iHeight) * 0.0353 * (Math.Sqrt(Math.Sign(TP.iHeight) * TP.iHeight))
                    SetOrRiseAltitude = SetOrRiseAltitude - NewAltitude
                End If
                ' MinuteToDeg turns the minute count into a crossing altitude, working from the
                ' height-corrected horizon altitude. RisingTransitSetting then uses that angle
                ' instead of a stated degree value.
                Degrees = MinuteToDeg(Av.Num, SetOrRiseAltitude, 32)
                Call RisingTransitSetting(JD, TP, ZmanSunset, ZmanSunrise, ZmanTransit, "Sun", Degrees)
                If Av.Type = Av_Dawn_Minutes_as_Degrees Then
                    Return ZmanSunrise
                Else
                    Return ZmanSunset
                End If
        End Select

    End Function

    ''' <summary>
    ''' Looks up a built-in place by ID in the embedded world-places resource; an unknown ID yields
    ''' PlaceDataByNumber(0). nSummer is not filled in here.
    ''' </summary>
    Public Function LocationByID(ByVal ID As Short) As PlaceProperties

        Static drV As DataView
        Dim dt As DataTable
        Dim I As Short

        ' The resource is parsed once and kept in a static DataView; sorting by ID is what lets
        ' Find do a keyed lookup.
        If drV Is Nothing Then
            dt = ConvertTextToDataTable(My.Resources.resGeneralData.WorldPlc)
            drV = dt.DefaultView
            drV.Sort = "ID"
        End If
        I = drV.Find(ID)
        If I = -1 Then LocationByID = PlaceDataByNumber(0) : Exit Function

        LocationByID = New PlaceProperties

        With LocationByID
            .EngName = drV(I).Item("English").ToString
            .HebName = drV(I).Item("Hebrew").ToString
            .iHeight = Val(drV(I).Item("PlaceHeight"))
            .Seconds_addition_to_Sunrise = drV(I).Item("Seconds_addition_to_Sunrise").ToString
            .Seconds_addition_to_Sunset = drV(I).Item("Seconds_addition_to_Sunset").ToString
            .nLatitude = Val(drV(I).Item("Latitude"))
            .nLongitude = Val(drV(I).Item("Longitude"))
            .nTimeZone = Val(drV(I).Item("TimeZone"))
            .sRegion = drV(I).Item("Region")
        End With

    End Function

    ''' <summary>
    ''' Finds a place in dtLocations by trimmed Hebrew name plus exact region and returns the first
    ''' match. The result starts as PlaceDataByNumber(0), so fields not copied from the row keep
    ''' that place's values. No match shows a message and returns place 0. NewPlace True returns
    ''' PlaceDataByNumber(-1) without searching.
    ''' </summary>
    Public Function NameToLocationProperties(ByVal PlaceHebrewName As String, ByVal sRegion As String, ByVal NewPlace As Boolean, ByVal dtLocations As Data.DataTable) As PlaceProperties
        Dim dr As Data.DataRow
        Dim RowIndex As Short, RowHebName As String, LocationsRegion As String

        NameToLocationProperties = PlaceDataByNumber(0)
        If NewPlace = False Then
            For RowIndex = 0 To dtLocations.Rows.Count - 1
                dr = dtLocations.Rows(RowIndex)
                RowHebName = dr.Item("Hebrew")
                LocationsRegion = dr.Item("Region")
                If Trim(PlaceHebrewName) = Trim(RowHebName) And sRegion = LocationsRegion Then
                    NameToLocationProperties.EngName = dr.Item("English").ToString
                    NameToLocationProperties.HebName = dr.Item("Hebrew").ToString
                    NameToLocationProperties.iHeight = Val(dr.Item("PlaceHeight"))
                    NameToLocationProperties.Seconds_addition_to_Sunrise = dr.Item("Seconds_addition_to_Sunrise").ToString
                    NameToLocationProperties.Seconds_addition_to_Sunset = dr.Item("Seconds_addition_to_Sunset").ToString
                    NameToLocationProperties.nLatitude = Val(dr.Item("Latitude"))
                    NameToLocationProperties.nLongitude = Val(dr.Item("Longitude"))
                    NameToLocationProperties.nTimeZone = Val(dr.Item("TimeZone"))
                    NameToLocationProperties.sRegion = dr.Item("Region")

                    Exit Function
                End If
            Next
            If RowIndex = dtLocations.Rows.Count Then
                If ShowMsgBox Then MsgBox(PlaceHebrewName & "  No location match. the select place is Jerusalem")
                NameToLocationProperties = PlaceDataByNumber(0)
                Exit Function
            End If

        Else
            NameToLocationProperties = PlaceDataByNumber(-1)
            Exit Function
        End If


    End Function

    ''' <summary>
    ''' Back-fills columns that older zmanim files lack and writes default values into existing
    ''' rows; columns already present are left untouched.
    ''' </summary>
    Public Sub AddColumnsToTable(ByRef dtZmanim As Data.DataTable)
        AddColumnToTable(dtZmanim, "sHebName", GetType(String), "")
        AddColumnToTable(dtZmanim, "sRegion", GetType(String), "")
        AddColumnToTable(dtZmanim, "Today_Is", GetType(Byte), SpDay_EveryDay)
        AddColumnToTable(dtZmanim, "Tommorow_Is", GetType(Byte), SpDay_EveryDay)
        AddColumnToTable(dtZmanim, "Details", GetType(String), "")
        AddColumnToTable(dtZmanim, "Special_Day", GetType(Byte), Zman_None)
    End Sub
    ''' <summary>
    ''' Input loads Filename into dtZmanim and brings its columns to the current layout. Output
    ''' saves it unless the name matches a reserved bundled table name. Other OpenMode values do
    ''' nothing. Errors are reported only when ShowMsgBox is set and are otherwise swallowed.
    ''' </summary>
    Public Sub ZmanimTable_Save_Or_Open(ByVal Filename As String, ByVal OpenMode As OpenMode, ByRef dtZmanim As DataTable, Optional Check_Preserved_Name As Boolean = True)
        Select Case OpenMode
            Case Microsoft.VisualBasic.OpenMode.Input
                Try
                    ' Clear removes rows but keeps the columns, and the file is loaded into the
                    ' same instance.
                    If dtZmanim IsNot Nothing Then dtZmanim.Clear() Else dtZmanim = New Data.DataTable
                    OpenSimpleDataTable(Filename, dtZmanim)
                    AddColumnsToTable(dtZmanim)
                    ' Drops location and result columns the current layout does not use; each
                    ' removal does nothing if the column is absent.
                    Remove_Column_From_Table(dtZmanim, "CandleLightCal")
                    Remove_Column_From_Table(dtZmanim, "iCandleLight")
                    Remove_Column_From_Table(dtZmanim, "iHeight")
                    Remove_Column_From_Table(dtZmanim, "nLatitude")
                    Remove_Column_From_Table(dtZmanim, "nLongitude")
                    Remove_Column_From_Table(dtZmanim, "nSummer")
                    Remove_Column_From_Table(dtZmanim, "nTimeZone")
                    Remove_Column_From_Table(dtZmanim, "Seconds_addition_to_Sunrise")
                    Remove_Column_From_Table(dtZmanim, "Seconds_addition_to_Sunset")
                    Remove_Column_From_Table(dtZmanim, "sName")
                    Remove_Column_From_Table(dtZmanim, "UTtime")
                    ZmanimTableChanged = False
                Catch ex As Exception
                    If ShowMsgBox Then MsgBox("ZmanimTable_Save_Or_Open" & vbCrLf & ex.Message)
                End Try

            Case Microsoft.VisualBasic.OpenMode.Output
                Try
                    ' Passing Check_Preserved_Name False allows saving under these names.
                    If Check_Preserved_Name AndAlso (Filename.Contains("כסא_רחמים.UniZman") Or Filename.Contains("הרב_טוקצינסקי.UniZman") Or Filename.Contains("Heb_Default.UniZman") Or Filename.Contains("Eng_Default.UniZman") Or Filename.Contains("זמני_הלבנה.UniZman")) Then
                        If ShowMsgBox Then MsgBox(Filename & vbCrLf & "Contains preserved name, Please save with other name!")
                        Exit Sub
                    End If
                    ' Changes are accepted only when the module flag says the table was edited;
                    ' the flag is reset after the save.
                    If ZmanimTableChanged Then dtZmanim.AcceptChanges()
                    SaveSimpleDataTable(Filename, dtZmanim)

                    ZmanimTableChanged = False
                Catch ex As Exception
                    If ShowMsgBox Then MsgBox("ZmanimTable_Save_Or_Open" & vbCrLf & ex.Message)
                End Try

        End Select
    End Sub


    ''' <summary>
    ''' Builds a zmanim table from text. It adds only sHebName and sRegion and drops the same
    ''' columns as the file loader, except UTtime.
    ''' </summary>
    Public Function Zmanim_Table_From_String(ByVal Str As String) As Data.DataTable
        Zmanim_Table_From_String = ConvertTextToDataTable(Str)
        AddColumnToTable(Zmanim_Table_From_String, "sHebName", GetType(String), "")
        AddColumnToTable(Zmanim_Table_From_String, "sRegion", GetType(String), "")
        Remove_Column_From_Table(Zmanim_Table_From_String, "CandleLightCal")
        Remove_Column_From_Table(Zmanim_Table_From_String, "iCandleLight")
        Remove_Column_From_Table(Zmanim_Table_From_String, "iHeight")
        Remove_Column_From_Table(Zmanim_Table_From_String, "nLatitude")
        Remove_Column_From_Table(Zmanim_Table_From_String, "nLongitude")
        Remove_Column_From_Table(Zmanim_Table_From_String, "nSummer")
        Remove_Column_From_Table(Zmanim_Table_From_String, "nTimeZone")
        Remove_Column_From_Table(Zmanim_Table_From_String, "Seconds_addition_to_Sunrise")
        Remove_Column_From_Table(Zmanim_Table_From_String, "Seconds_addition_to_Sunset")
        Remove_Column_From_Table(Zmanim_Table_From_String, "sName")
    End Function

    ''' <summary>
    ''' Adds the column only if no column has that exact name, then writes DefaultValue into every
    ''' existing row, which would otherwise hold DBNull.
    ''' </summary>
    Public Sub AddColumnToTable(ByRef Dt As Data.DataTable, ByVal NewColumnName As String, ByVal NewType As Type, ByVal DefaultValue As Object)
        Dim I As Short, Found As Boolean

        Found = False
        For I = 0 To Dt.Columns.Count - 1
            If NewColumnName = Dt.Columns(I).ColumnName Then Found = True : Exit For
        Next
        If Found = True Then Exit Sub
        Dt.Columns.Add(NewColumnName, NewType)
        For I = 0 To Dt.Rows.Count - 1
            Dt.Rows(I).Item(NewColumnName) = DefaultValue
        Next
    End Sub
    ''' <summary>
    ''' Removes a column by exact name if present and ignores absent names, where
    ''' DataColumnCollection.Remove alone would throw.
    ''' </summary>
    Public Sub Remove_Column_From_Table(ByRef Dt As Data.DataTable, ByVal ColumnName As String)
        Dim I As Short, Found As Boolean

        Found = False
        For I = 0 To Dt.Columns.Count - 1
            If ColumnName = Dt.Columns(I).ColumnName Then
                Found = True : Exit For
            End If
        Next
        If Found = True Then Dt.Columns.Remove(ColumnName)
    End Sub
    ''' <summary>
    ''' Stores the result in UTtimeArr at the row's own index, so the array must be at least as long
    ''' as the table.
    ''' </summary>
    Public Sub CalculateZman(ByVal JD As Double, ByVal RowIndex As Short, ByRef dtZmanim As Data.DataTable,
                             ByVal MasterPlace As PlaceProperties, ByVal dtLocations As Data.DataTable)
        UTtimeArr(RowIndex) = CalculateZmanFun(JD, RowIndex, dtZmanim, MasterPlace, dtLocations)
    End Sub
    ''' <summary>
    ''' Computes one row's time as a Julian Day: the base time, plus FixedMinutesAddition minutes,
    ''' plus RelativeHoursAddition relative hours. A relative hour is the span from the start time
    ''' to the end time divided by RelHoursForDay. Returns JdNoView when the row's today/tomorrow
    ''' filter excludes the date.
    ''' </summary>
    Public Function CalculateZmanFun(ByVal JD As Double, ByVal RowIndex As Short, ByVal dtZmanim As Data.DataTable,
                                     ByVal MasterPlace As PlaceProperties, ByVal dtLocations As Data.DataTable) As Double
        Dim BaseTime As New BaseTime
        Dim Startime As New BaseTime
        Dim FixedMinutes As Single
        Dim EndTime As New BaseTime
        Dim SelectLoction As PlaceProperties

        On Error GoTo Err
        With dtZmanim.Rows(RowIndex)
            ' SpecialLoaction rows are computed at their own place, found by name and region in
            ' dtLocations; all other rows use the master place.
            If .Item("SpecialLoaction") Then
                SelectLoction = NameToLocationProperties(.Item("sHebName"), .Item("sRegion").ToString, False, dtLocations)
            Else
                SelectLoction = MasterPlace
            End If
            If CheckTodayTomorrow(.Item("Today_Is"), .Item("Tommorow_Is"), JdToDate(JD, SelectLoction.nSummer + SelectLoction.nTimeZone), IsChool(SelectLoction), MasterPlace.nTimeZone + MasterPlace.nSummer) = False Then
                Return JdNoView
            End If
            BaseTime = Convert_String_To_BaseTime(.Item("BaseTime_Properties").ToString)
            EndTime = Convert_String_To_BaseTime(.Item("EndTime_Properties").ToString)
            Startime = Convert_String_To_BaseTime(.Item("StartTime_Properties").ToString)
            BaseTime.JD = CalcBaseTime(JD, BaseTime, SelectLoction)
            ' Start and end times are computed only when a relative addition is used.
            If .Item("RelativeHoursAddition") <> 0 Then
                EndTime.JD = CalcBaseTime(JD, EndTime, SelectLoction)
                Startime.JD = CalcBaseTime(JD, Startime, SelectLoction)
            End If
            FixedMinutes = .Item("FixedMinutesAddition")

            ' A zero divisor is replaced by 1, and that change is written back into the row.
            If .Item("RelHoursForDay") = 0 Then .Item("RelHoursForDay") = 1
            CalculateZmanFun = BaseTime.JD + FixedMinutes / 1440
            If .Item("RelativeHoursAddition") <> 0 Then
                ' Example: start sunrise 0.25, end sunset 0.75, RelHoursForDay 12,
                ' RelativeHoursAddition 3 and FixedMinutesAddition 20 give base + 20/1440 + 3 ×
                ' 0.5/12 = base + 0.1389 day, that is 3 h 20 min.
                CalculateZmanFun = CalculateZmanFun + .Item("RelativeHoursAddition") * (EndTime.JD - Startime.JD) / .Item("RelHoursForDay")
            End If
        End With

        Exit Function
' Any error shows a message when ShowMsgBox is set, and the function returns 0, the default
' Double.
Err:
        If ShowMsgBox Then MsgBox(Str(Err.Number) & vbCrLf & Err.Description & vbCrLf & "CalculateZmanFun")
    End Function

End Module
