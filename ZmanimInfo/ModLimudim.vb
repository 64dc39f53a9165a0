' Builds the text of daily and weekly study schedules for a Julian day or a Hebrew date: Mishna
' Yomit, Babylonian and Jerusalem Daf Yomi, Tehilim, three Rambam tracks, Tanya, Chumash, and a
' TikunBirurim string of sefirot names. The Mishna, Daf Yomi and Rambam schedules count days from
' a fixed Hebrew start date, wrap that count into the cycle length with Mod, and then walk a table
' of per-chapter or per-book counts until the running total reaches the day. The tables are
' module-level fields filled on first use, from embedded text resources or literal lists, and
' guarded by a Boolean flag or an unset first entry, so later calls reuse them. The weekly
' functions call the daily ones for the first and seventh day of the week and join the two
' results.
Option Strict On

Module ModLimudim

    Dim P As String = "٠١٢٣٤٥٦٧٨٩"

#Region " Mishna Yomit"

    ''' <summary>
    ''' Formats the day's two mishnayot from MishnaYomitStrings into one line and shortens it as far
    ''' as the parts allow. If both mishnayot are in the same chapter, the masechet and chapter are
    ''' written once. If only the masechet matches, it is written once and both chapters are shown.
    ''' Otherwise both masechet names are written in full.
    ''' </summary>
    Public Function DailyMishnaYomit(ByVal JD As Double, ByVal TimeZone As Single) As String
        '--------------------------------------------------------------------------------------------------
        Dim MishnaYomit As MishnaYomitData


        MishnaYomit = MishnaYomitStrings(JD, TimeZone)
        Dim s As String
        s = ""
        If (MishnaYomit.Name1 = MishnaYomit.Name2) Then
            If (MishnaYomit.Pereq1 = MishnaYomit.Pereq2) Then
                s = MishnaYomit.Name1 & " " & MishnaYomit.Pereq1 _
                    & ", " & MishnaYomit.Mishna1 & "-" & MishnaYomit.Mishna2
            Else
                s = MishnaYomit.Name1 & " " & MishnaYomit.Pereq1 _
                & "," & MishnaYomit.Mishna1 & " - " & MishnaYomit.Pereq2 & "," & MishnaYomit.Mishna2
            End If
        Else
            s = MishnaYomit.Name1 & " " & MishnaYomit.Pereq1 _
            & "," & MishnaYomit.Mishna1 & " - " & MishnaYomit.Name2 & " " _
            & MishnaYomit.Pereq2 & "," & MishnaYomit.Mishna2
        End If
        ' ASCII quotes are stripped before the abbreviations below are applied. This order
        ' matters, because the abbreviations insert their own ASCII " and ' characters, and those
        ' must not be removed. The final two replacements only remove the Hebrew gershayim and
        ' geresh characters.
        s = Replace(s, "'", "")
        s = Replace(s, """", "")
        s = Replace(s, "טבול יום", "טבו""י")
        s = Replace(s, "מקוואות", "מקווא'")
        s = Replace(s, "מכשירין", "מכשיר'")
        s = Replace(s, "סנהדרין", "סנה'")
        ' Multi-word names are replaced whole. For example, "בבא בתרא 3,4" becomes ב"ב 3,4.
        s = Replace(s, "בבא בתרא", "ב""ב")
        s = Replace(s, "בבא מציעא", "ב""מ")
        s = Replace(s, "בבא קמא", "ב""ק")
        s = s.Replace("״", "")
        s = s.Replace("׳", "")
        Return s
    End Function

    ''' <param name="שתי_שורות">TRUE: start date in first line, end date in second.
    ''' FALSE: Start date - end date in one line.</param>
    Public Function WeeklyMishnaYomit(ByVal JD As Double, ByVal שתי_שורות As Boolean, ByVal TimeZone As Single) As String
        '--------------------------------------------------------------------------------------------------
        Dim MishnaYomit, MishnaYomit_End As MishnaYomitData
        Dim JD_Beg As Double
        Dim str As String

        ' JD_Beg + 1 and JD_Beg + 7 are the first and seventh days of JD's week. The range runs
        ' from the first mishna of day 1 (Name1/Pereq1/Mishna1) to the second mishna of day 7
        ' (Name2/Pereq2/Mishna2).
        JD_Beg = JD - JdToDay(JD, TimeZone)
        MishnaYomit = MishnaYomitStrings(JD_Beg + 1, TimeZone) ' One Day ahead
        MishnaYomit_End = MishnaYomitStrings(JD_Beg + 7, TimeZone)

        ' The end part is concatenated with no separator before its chapter, so the name gets a
        ' trailing space here. On a single line the end name is set to empty when it matches the
        ' start masechet, so that masechet appears only once. In two-line mode the end name is
        ' always kept.
        If שתי_שורות Then
            MishnaYomit_End.Name2 = MishnaYomit_End.Name2 & " "
        Else
            If MishnaYomit.Name1 = MishnaYomit_End.Name2 Then
                MishnaYomit_End.Name2 = ""
            Else
                MishnaYomit_End.Name2 = MishnaYomit_End.Name2 & " "
            End If
        End If

        str = MishnaYomit.Name1 & " " & MishnaYomit.Pereq1 _
         & "," & MishnaYomit.Mishna1

        If Not שתי_שורות Then
            str &= " - " &
             MishnaYomit_End.Name2 & MishnaYomit_End.Pereq2 & "," & MishnaYomit_End.Mishna2
        Else
            str &= vbCrLf & MishnaYomit_End.Name2 & MishnaYomit_End.Pereq2 & "," & MishnaYomit_End.Mishna2
        End If
        str = Replace(str, "'", "")
        str = Replace(str, """", "")
        str = Replace(str, "טבול יום", "טבו""י")
        str = Replace(str, "מקוואות", "מקווא'")
        str = Replace(str, "מכשירין", "מכשיר'")
        str = Replace(str, "סנהדרין", "סנה'")
        str = Replace(str, "בבא בתרא", "ב""ב")
        str = Replace(str, "בבא מציעא", "ב""מ")
        str = Replace(str, "בבא קמא", "ב""ק")
        str = str.Replace("״", "")
        str = str.Replace("׳", "")
        Return str
    End Function

    ''' <summary>
    ''' The two mishnayot of one day: the first in Name1/Pereq1/Mishna1 and the second in
    ''' Name2/Pereq2/Mishna2. They differ in chapter or masechet only when the pair crosses a
    ''' chapter boundary.
    ''' </summary>
    Structure MishnaYomitData
        Dim Name1 As String
        Dim Name2 As String
        Dim Pereq1 As String
        Dim Pereq2 As String
        Dim Mishna1 As String
        Dim Mishna2 As String
    End Structure


    ''' <summary>
    ''' One chapter row. SumMishnayot is the number of mishnayot in all earlier rows, not counting
    ''' this one. It serves as an exclusive prefix sum for the search in MishnaYomitStrings.
    ''' </summary>
    Structure MishnaData
        Dim Name As String
        Dim Pereq As String
        Dim NumMishnayot As Integer
        Dim SumMishnayot As Integer
    End Structure


    ''' <summary>
    ''' Total of every loaded chapter's NumMishnayot. Half of it is the cycle length in days,
    ''' because two mishnayot are learned per day.
    ''' </summary>
    Private Total_Mishnayot As Short
    Private Count_Masechtot As Short
    Private Count_Perakim As Short
    ''' <summary>
    ''' Chapter table filled from the Mishnayot_Num resource. Only the first Count_Perakim rows are
    ''' used, and row Count_Perakim is left at its default values.
    ''' </summary>
    Private Perakim(600) As MishnaData
    ''' <summary>
    ''' MishnaSum(k) holds the running mishna total at the start of the k-th masechet, with k
    ''' starting at 1.
    ''' </summary>
    Private MishnaSum(80) As Short

    ''' <summary>
    ''' Day d of the cycle covers mishnayot 2d-1 and 2d in the overall order. The function finds the
    ''' chapter holding mishna 2d and converts both positions into chapter-relative numbers. On the
    ''' first call, Perakim(0).Name is still unset, so control jumps to Input_Data to read the table
    ''' and then comes back to Calculate.
    ''' </summary>
    Public Function MishnaYomitStrings(ByVal JD As Double, ByVal TimeZone As Single) As MishnaYomitData
        '-----------------------------------------------------------------------------------------------------
        Dim Num_Days, Day_In_Cycle As Integer
        Dim i As Short
        Dim j As Short
        Dim Count_Current_Mishnayot As Short
        Dim Temp_Lines() As String
        Dim Temp_Text_Array() As String
        Dim ReturnVal As MishnaYomitData
        Dim JD_start As Double
        Dim HD As CSS.Hebrew_Date
        Dim d As Double
        Dim Hours As Single
        Dim hs, hd1, hm1 As Short

        If Perakim(0).Name = "" Then GoTo Input_Data

Calculate:
        ' d is rebuilt from the year, month and day parts that NJDTLD gives for JD, with the other
        ' arguments passed as zero. The day count below therefore comes from those date parts
        ' alone.
        NJDTLD(JD, TimeZone, 0, hs, hm1, hd1, Hours)
        LDTNJD(d, 0, 0, hs, hm1, hd1, 0)

        HD = HebrewDate(5765, 1, 21, 0)
        JD_start = HebDateToJd(HD, 0)

        Num_Days = CInt(d - JD_start)
        ' Total_Mishnayot / 2 is the cycle length in days. A zero or negative remainder is moved
        ' up by one cycle. For example, Num_Days 0 becomes the last day of the previous cycle, not
        ' day 0.
        Day_In_Cycle = CInt(Num_Days Mod (Total_Mishnayot / 2))
        If Day_In_Cycle <= 0 Then _
            Day_In_Cycle = CInt(Day_In_Cycle + Total_Mishnayot / 2)
        ' This finds the first chapter j whose cumulative total through j reaches 2 *
        ' Day_In_Cycle, which is the chapter holding the day's second mishna.
        For j = 0 To CShort(Count_Perakim - 1)
            If (Day_In_Cycle * 2) <= Perakim(j + 1).SumMishnayot Then Exit For
        Next


        ' For a day in the last chapter, the test reads the unfilled row Perakim(Count_Perakim),
        ' whose sum is 0. The loop then ends with j = Count_Perakim, and this line puts j back on
        ' the last chapter.
        If j = Count_Perakim Then j = (CShort(Count_Perakim - 1))

        ' This is the first mishna's position within chapter j. For example, with 10 mishnayot
        ' before chapter j and day 6: 12 - 10 - 1 = 1, so mishnayot 1 and 2 of chapter j. With 11
        ' before chapter j and day 6, the result is 0, which takes the branch below.
        Count_Current_Mishnayot = CShort((Day_In_Cycle * 2) - Perakim(j).SumMishnayot)
        Count_Current_Mishnayot -= 1S

        ' Zero means the day's first mishna is the last one of the previous chapter. j is at least
        ' 1 here, because for j = 0 the value is 2 * Day_In_Cycle - 1, which is never 0.
        If Count_Current_Mishnayot = 0 Then
            ReturnVal.Name1 = Perakim(j - 1).Name.Trim
            ReturnVal.Pereq1 = Perakim(j - 1).Pereq.Trim
            ReturnVal.Mishna1 = StringsFunctions.Gim(CShort(Perakim(j - 1).NumMishnayot)).Replace("׳", "")
        Else
            ReturnVal.Name1 = Perakim(j).Name.Trim
            ReturnVal.Pereq1 = Perakim(j).Pereq.Trim
            ReturnVal.Mishna1 = StringsFunctions.Gim(Count_Current_Mishnayot).Replace("׳", "")
        End If

        ReturnVal.Name2 = Perakim(j).Name.Trim
        ReturnVal.Pereq2 = Perakim(j).Pereq.Trim
        ' The second mishna is always in chapter j, because the search guarantees 2 * Day_In_Cycle
        ' does not pass the end of chapter j.
        ReturnVal.Mishna2 = StringsFunctions.Gim(CShort(Count_Current_Mishnayot + 1)).Replace("׳", "")
        Return ReturnVal

' Each resource line is tab-separated: masechet name, chapter label and mishna count. A line whose
' trimmed text is "<END>" stops the read. The first line must carry a name, because a blank name
' copies the previous row's name through Perakim(i - 1).
Input_Data:

        Total_Mishnayot = 0
        Count_Masechtot = 0
        Dim input As String
        input = My.Resources.resFixedTexts.Mishnayot_Num
        Temp_Lines = Split(input, vbCrLf)
        For i = 0 To CShort(Temp_Lines.Length - 1)
            If Temp_Lines(i).Trim = "<END>" Then Exit For

            input = Temp_Lines(i)

            Temp_Text_Array = Split(input, vbTab)
            ' A blank first column continues the previous masechet. A new name starts a masechet
            ' and records the mishna total reached so far in MishnaSum.
            If Temp_Text_Array(0) = "" Then
                Temp_Text_Array(0) = Perakim(i - 1).Name
            Else
                Count_Masechtot += 1S
                MishnaSum(Count_Masechtot) = Total_Mishnayot
            End If
            Perakim(i).Name = Temp_Text_Array(0)
            Perakim(i).Pereq = Temp_Text_Array(1)
            Perakim(i).NumMishnayot = CInt(Val(Temp_Text_Array(2)))
            Perakim(i).SumMishnayot = Total_Mishnayot
            Total_Mishnayot = CShort(Total_Mishnayot + Perakim(i).NumMishnayot)
        Next i

        ' i is the number of rows read, because the loop leaves it either at the "<END>" line or
        ' one past the last line.
        Count_Perakim = i

        GoTo Calculate
    End Function

#End Region

#Region "Dafyomi"

    ''' <summary>
    ''' Joins seven sefirot names into one string, each after the first prefixed with " ד". In order
    ''' they come from the weekday, the week of the month, the month (with a suffix for its half of
    ''' the year), then the ones, tens, hundreds and thousands digits of the Hebrew year.
    ''' </summary>
    Function TikunBirurim(ByVal MyHebDate As CSS.Hebrew_Date) As String
        '-----------------------------------------------------------------------
        Dim s(6), ss As String
        Dim Is_Hp_Leap As Boolean = True
        Dim Ones, Tens, Hundreds, Thousand As Short
        Dim Hesed(5), Hesed1(9), Hesed2(6) As String
        Dim matce_lastop(12), matce_lastop1(11) As String
        Dim Mochin(3) As String
        Dim Dayofweek As Short
        Dim Tempjd As Double
        Dim WeekOfMonth As Short
        Dim i As Short
        Hesed(0) = "חסד"
        Hesed(1) = "גבורה"
        Hesed(2) = "תפארת"
        Hesed(3) = "נצח"
        Hesed(4) = "הוד"
        Hesed(5) = "יסוד"
        Hesed1(0) = "כתר"
        Hesed1(1) = "חכמה"
        Hesed1(2) = "בינה"
        Hesed1(3) = "חסד"
        Hesed1(4) = "גבורה"
        Hesed1(5) = "תפארת"
        Hesed1(6) = "נצח"
        Hesed1(7) = "הוד"
        Hesed1(8) = "יסוד"
        Hesed1(9) = "מלכות"
        matce_lastop1(0) = "חסד"
        matce_lastop1(1) = "גבורה"
        matce_lastop1(2) = "ת״ת"
        matce_lastop1(3) = "נצח"
        matce_lastop1(4) = "הוד"
        matce_lastop1(5) = "יסוד"
        matce_lastop1(6) = "חסד"
        matce_lastop1(7) = "גבורה"
        matce_lastop1(8) = "תפארת"
        matce_lastop1(9) = "נצח"
        matce_lastop1(10) = "הוד"
        matce_lastop1(11) = "יסוד"
        matce_lastop(0) = "חסד"
        matce_lastop(1) = "גבורה"
        matce_lastop(2) = "ת״ת"
        matce_lastop(3) = "נצח"
        matce_lastop(4) = "הוד"
        matce_lastop(5) = "יסוד"
        matce_lastop(6) = "יסוד"
        matce_lastop(7) = "חסד"
        matce_lastop(8) = "גבורה"
        matce_lastop(9) = "תפארת"
        matce_lastop(10) = "נצח"
        matce_lastop(11) = "הוד"
        matce_lastop(12) = "יסוד"
        Mochin(0) = "חכמה"
        Mochin(1) = "בינה"
        Mochin(2) = "ת״ת"
        Mochin(3) = "מלכות"
        Hesed2(0) = "חסד"
        Hesed2(1) = "גבורה"
        Hesed2(2) = "תפארת"
        Hesed2(3) = "נצח"
        Hesed2(4) = "הוד"
        Hesed2(5) = "יסוד"
        Hesed2(6) = "מלכות"

        ' Splits the year into digits. For example, 5784 gives Thousand 5, Hundreds 7, Tens 8 and
        ' Ones 4. Hesed has six entries, so Thousand must be 5 or less.
        Thousand = CShort(Int(MyHebDate.Year / 1000))
        Hundreds = CShort(Int((MyHebDate.Year - Thousand * 1000) / 100))
        Tens = CShort(Int((MyHebDate.Year - Thousand * 1000 - Hundreds * 100) / 10))
        Ones = CShort(MyHebDate.Year - Thousand * 1000 - Hundreds * 100 - Tens * 10)
        ' A year ending in 0 is read as the tenth year of the previous decade. For 5780, Tens
        ' becomes 7 and Ones becomes 10, so Hesed1(9) and Hesed1(7) are chosen. Tens 0 wraps to 9,
        ' as in 5800, while Hundreds stays as it is.
        If Ones = 0 Then
            Tens = CShort(Tens - 1)
            If Tens = -1 Then Tens = 9
        End If
        Tempjd = HebDateToJd(MyHebDate, 0)

        ' The weekday is used as a 1-based index, so 1 selects Hesed2(0) and 7 selects Hesed2(6).
        Dayofweek = JdToDay(Tempjd, 0)
        s(0) = Hesed2(Dayofweek - 1)

        ' Days 1 and 30 give "כתר". Otherwise, days 2–8 map to Mochin(0), 9–15 to Mochin(1), 16–22
        ' to Mochin(2) and 23–29 to Mochin(3).
        If MyHebDate.Day <> 1 And MyHebDate.Day <> 30 Then
            WeekOfMonth = CShort(Int((MyHebDate.Day - 2) / 7))
            s(1) = Mochin(WeekOfMonth)
        Else
            s(1) = "כתר"
        End If

        Dim Is_Hp_Leap1 As Boolean = IsLeap(MyHebDate.Year)


        ' A common year indexes the 12-entry table, and months 1–6 take the first suffix. Since
        ' Is_Hp_Leap is always True, the ElseIf branch means a leap year, which uses the 13-entry
        ' table with months 1–7 taking the first suffix.
        If Not Is_Hp_Leap1 Then
            s(2) = matce_lastop1(MyHebDate.Month - 1)
            Select Case MyHebDate.Month
                Case 1 To 6
                    s(2) &= " דמ״ה דמ״ה ומ״ה דב״ן"
                Case 7 To 12
                    s(2) &= " דב״ן דמ״ה ודב״ן דב״ן"
            End Select
        ElseIf Is_Hp_Leap1 = Is_Hp_Leap Then
            s(2) = matce_lastop(MyHebDate.Month - 1)
            Select Case MyHebDate.Month
                Case 1 To 7
                    s(2) &= " דמ״ה דמ״ה ומ״ה דב״ן"
                Case 8 To 13
                    s(2) &= " דב״ן דמ״ה ודב״ן דב״ן"
            End Select
        End If

        ' Ones 10 selects Hesed1(9), the last entry, for years ending in 0.
        If Ones = 0 Then Ones = 10

        s(3) = Hesed1(Ones - 1)
        s(4) = Hesed1(Tens)
        s(5) = Hesed1(Hundreds)
        s(6) = Hesed(Thousand)

        ' The result reads "s0 דs1 דs2 …", with ד attached directly to each later name.
        ss = ""
        For i = 0 To 6
            If i > 0 Then ss &= " ד"
            ss = ss & s(i)
        Next

        Return (ss)

    End Function


    Dim Tehilim1B As Boolean

    ''' <summary>
    ''' Tehilim for the day of the Hebrew month in a 30-day cycle. The range table is filled once,
    ''' on the first call. Days 1–28 index the table directly. On day 29, a 30-day month reads
    ''' 140–144 and leaves 145–150 for day 30, while a 29-day month covers 140–150 on day 29 so the
    ''' book is finished. Any other day returns "".
    ''' </summary>
    Public Function Tehilim(ByVal myHebDate As CSS.Hebrew_Date) As String

        If Tehilim1B = False Then
            Tehilim1B = True
            TehilimRangesHeb(0) = "א-ט"
            TehilimRangesHeb(1) = "י-יז"
            TehilimRangesHeb(2) = "יח-כב"
            TehilimRangesHeb(3) = "כג-כח"
            TehilimRangesHeb(4) = "כט-לד"
            TehilimRangesHeb(5) = "לה-לח"
            TehilimRangesHeb(6) = "לט-מג"
            TehilimRangesHeb(7) = "מד-מח"
            TehilimRangesHeb(8) = "מט-נד"
            TehilimRangesHeb(9) = "נה-נט"
            TehilimRangesHeb(10) = "ס-סה"
            TehilimRangesHeb(11) = "סו-סח"
            TehilimRangesHeb(12) = "סט-עא"
            TehilimRangesHeb(13) = "עב-עו"
            TehilimRangesHeb(14) = "עז-עח"
            TehilimRangesHeb(15) = "עט-פב"
            TehilimRangesHeb(16) = "פג-פז"
            TehilimRangesHeb(17) = "פח-פט"
            TehilimRangesHeb(18) = "צ-צו"
            TehilimRangesHeb(19) = "צז-קג"
            TehilimRangesHeb(20) = "קד-קה"
            TehilimRangesHeb(21) = "קו-קז"
            TehilimRangesHeb(22) = "קח-קיב"
            TehilimRangesHeb(23) = "קיג-קיח"
            TehilimRangesHeb(24) = "קיט, אשרי...מצותך מאוד"
            TehilimRangesHeb(25) = "קיט, מה ... לא שכחתי"
            TehilimRangesHeb(26) = "קכ-קלד"
            TehilimRangesHeb(27) = "קלה-קלט"
            TehilimRangesHeb(28) = "קמ-קמד"
            TehilimRangesHeb(29) = "קמה-קנ"
        End If
        Select Case myHebDate.Day
            Case Is < 29 : Return TehilimRangesHeb(myHebDate.Day - 1)
            Case 29
                If HebMonthDaysCount(myHebDate.Year, myHebDate.Month) = 30 Then
                    Return "קמ-קמד"
                Else
                    Return "קמ-קנ"
                End If
            Case 30 : Return "קמה-קנ"
        End Select
        Return ""

    End Function

    ''' <summary>
    ''' Range tables shared by Tehilim and TehilimEnglish. Index k holds the range for day k + 1.
    ''' </summary>
    Private TehilimRangesHeb(29) As String
    Private TehilimRangesEng(29) As String
    Private TehilimEnglish_Loaded As Boolean

    ''' <summary>
    ''' This is the same lookup as Tehilim, with Arabic numerals. Day 29 again depends on whether
    ''' the month has 29 or 30 days.
    ''' </summary>
    Function TehilimEnglish(ByVal myHebDate As CSS.Hebrew_Date) As String

        If TehilimEnglish_Loaded = False Then
            TehilimEnglish_Loaded = True
            TehilimRangesEng(0) = "1-9"
            TehilimRangesEng(1) = "10-17"
            TehilimRangesEng(2) = "18-22"
            TehilimRangesEng(3) = "23-28"
            TehilimRangesEng(4) = "29-34"
            TehilimRangesEng(5) = "35-38"
            TehilimRangesEng(6) = "39-43"
            TehilimRangesEng(7) = "44-48"
            TehilimRangesEng(8) = "49-54"
            TehilimRangesEng(9) = "55-59"
            TehilimRangesEng(10) = "60-65"
            TehilimRangesEng(11) = "66-68"
            TehilimRangesEng(12) = "69-71"
            TehilimRangesEng(13) = "72-76"
            TehilimRangesEng(14) = "77-78"
            TehilimRangesEng(15) = "79-82"
            TehilimRangesEng(16) = "83-87"
            TehilimRangesEng(17) = "88-89"
            TehilimRangesEng(18) = "90-96"
            TehilimRangesEng(19) = "97-103"
            TehilimRangesEng(20) = "104-105"
            TehilimRangesEng(21) = "106-107"
            TehilimRangesEng(22) = "108-112"
            TehilimRangesEng(23) = "113-118"
            TehilimRangesEng(24) = "119 (1-96)"
            TehilimRangesEng(25) = "119 (97-176)"
            TehilimRangesEng(26) = "120-134"
            TehilimRangesEng(27) = "135-139"
            TehilimRangesEng(28) = "140-144"
            TehilimRangesEng(29) = "145-150"
        End If


        Select Case myHebDate.Day
            Case Is < 29 : Return TehilimRangesEng(myHebDate.Day - 1)
            Case 29
                If HebMonthDaysCount(myHebDate.Year, myHebDate.Month) = 30 Then
                    Return "140-144"
                Else
                    Return "140-150"
                End If
            Case 30 : Return "145-150"
        End Select
        Return ""

    End Function


#End Region

    Public Function Chumash(ByVal MyDate As Date, ByVal TP As CSS.PlaceProperties, ByVal Lang As Byte) As String
        '----------------------------------------------------------------------------------------------------
        Dim WeekDay As Short
        Dim JD As Double
        Dim day As Short
        Dim Mon, year As Short
        Dim Hours As Single
        Dim WeekDayS As String = ""
        Dim HD As CSS.Hebrew_Date
        Dim IsHag As String


        JD = DateToJD(MyDate, TP.nTimeZone + TP.nSummer)

        ' The weekday is taken in local time including the summer offset. JD + 7 - WeekDay is day
        ' 7 of that week, and its Hebrew date is used to choose the parasha, so the whole week
        ' uses that day's parasha.
        WeekDay = JdToDay(JD, TP.nSummer + TP.nTimeZone)
        NJDTHD(JD + 7 - WeekDay, TP.nTimeZone, CShort(TP.nSummer), year, Mon, day, Hours)
        IsHag = Hag(year, Mon, day, IsChool(TP))
        If IsHag = "חג" Then JD += 7

        ' Day 1 is labelled "פרשה ראשונה", days 2–6 use WeekDayNameLang, and day 7 is "שביעי".
        Select Case WeekDay
            Case 2 To 6
                WeekDayS = WeekDayNameLang(WeekDay, 1)
            Case 1 : WeekDayS = "פרשה ראשונה"
            Case 7 : WeekDayS = "שביעי"
        End Select

        HD.Day = day
        HD.Hours = 0
        HD.Month = Mon
        HD.Year = year
        Dim ParashaName As String
        Dim place As Short
        ParashaName = Parasha(HD, IsChool(TP))

        ' When "שבת" appears past the second character, the name is cut to the text before it,
        ' also dropping the one character just before it.
        place = CShort(InStr(ParashaName, "שבת"))
        If place > 0 And place > 2 Then ParashaName = Left(ParashaName, place - 2)
        Return "חומש, " & ParashaName & ", " & WeekDayS & " עם פרש^י"

    End Function

    ''' <summary>
    ''' Returns the range of dafim for JD's week, from day 1 to day 7. The masechet is written once
    ''' when both ends fall in the same masechet.
    ''' </summary>
    Public Function WeeklyDafYomi(ByVal JD As Double, ByVal TP As CSS.PlaceProperties) As String
        '-------------------------------------------------------------------------------------
        Dim BegDaf, EndDaf As CSS.StringAndNumber
        Dim WeekDayNum As Integer
        Dim Result As String
        WeekDayNum = JdToDay(JD, TP.nTimeZone + TP.nSummer)
        ' WeekDayNum holds the weekday from 1 to 7. JD + 1 - WeekDayNum is day 1 of the week and
        ' JD + 7 - WeekDayNum is day 7.
        BegDaf = DafYomi(JD + 1 - WeekDayNum, TP, True)
        EndDaf = DafYomi(JD + 7 - WeekDayNum, TP, True)
        If BegDaf.Str = EndDaf.Str Then
            Result = BegDaf.Str & " " & StringsFunctions.Gim(BegDaf.Num) & " - " & StringsFunctions.Gim(EndDaf.Num)
        Else
            Result = BegDaf.Str & " " & StringsFunctions.Gim(BegDaf.Num) & " - " & EndDaf.Str & " " & StringsFunctions.Gim(EndDaf.Num)
        End If

        Return (Result)
    End Function

#Region "Targum Masechet"

    ''' <summary>
    ''' Lookup table built once from the Shas_Names resource. The view is sorted on "Object Name" so
    ''' that Find searches that column.
    ''' </summary>
    Private TargumDatabase As DataTable
    Private TargumDataView As DataView

    ''' <summary>
    ''' Returns the "English" column for a Hebrew masechet name. DataView.Find returns -1 when there
    ''' is no match, and then the name is returned unchanged.
    ''' </summary>
    Friend Function TargumMasechet(ByVal Masechet_Name As String) As String
        Dim RowIndex As Short

        If TargumDatabase Is Nothing Then
            TargumDatabase = ConvertTextToDataTable(My.Resources.resFixedTexts.Shas_Names)
            TargumDataView = TargumDatabase.DefaultView
            TargumDataView.Sort = "Object Name"
        End If

        RowIndex = CShort(TargumDataView.Find(Masechet_Name))
        If RowIndex <> -1 Then
            Return CStr(TargumDataView(RowIndex).Item("English"))
        Else
            Return Masechet_Name
        End If
    End Function


#End Region

    ''' <summary>
    ''' Index 0 holds the title, and its NumberPages holds the number of books, 37. Books 1–37 are
    ''' in study order.
    ''' </summary>
    Private sub_BOOKS(37) As CSS.Book
    Private Sub_is_BOOKS_Filled As Boolean
    Private sub_ShasSum As Integer
    ''' <summary>
    ''' Each masechet starts at daf 2, so a masechet of N pages takes N - 1 days. The day's offset
    ''' in the cycle is found by walking those day counts. The table is filled once, so the short or
    ''' long names chosen by Longly on the first call are kept for every later call.
    ''' </summary>
    Public Function DafYomi(ByVal JD As Double, ByVal Tp As CSS.PlaceProperties, ByVal Longly As Boolean, Optional ByVal TextLanguage As Byte = 1) As CSS.StringAndNumber

        Dim Ret_DafYomi As String
        Dim NapasJD As Double
        Dim days, Daf_Num As Integer
        Dim Delta_day, reminder As Double
        Dim hs, hd1, hm1 As Short
        Dim Hours As Single
        Dim i As Integer
        Dim CurrentJD As Double

        Dim ReturnDafYomi As CSS.StringAndNumber


        ' Dates before this threshold return "לא נהג" with Num left at 0.
        If JD < 2423673.4169 Then
            ReturnDafYomi.Str = "לא נהג"
            Return ReturnDafYomi
        End If

        NJDTLD(JD, Tp.nTimeZone, CShort(Tp.nSummer), hs, hm1, hd1, Hours)
        LDTNJD(CurrentJD, 0, 0, hs, hm1, hd1, 0)

        If Not Sub_is_BOOKS_Filled Then GoTo Input_Data

Calculate:
        ' Book 5 has 22 or 13 pages depending on the date. It is set on every call because the
        ' same table serves both cases, and the cycle length is recomputed right after.
        If JD > 2442587.4167 Then '2543/10/1
            sub_BOOKS(5).NumberPages = 22
        Else
            sub_BOOKS(5).NumberPages = 13
        End If

        sub_ShasSum = 0
        For i = 1 To sub_BOOKS(0).NumberPages
            sub_ShasSum = sub_ShasSum + sub_BOOKS(i).NumberPages - 1
        Next

        ' The same threshold picks the cycle's start date. NapasJD is moved back one day so the
        ' start date itself has Delta_day 1.
        If JD > 2442587.4167 Then '2543/10/1
            NapasJD = HebDateToJd(HebrewDate(5735, 10, 15, 0), 0)
        Else
            NapasJD = HebDateToJd(HebrewDate(5684, 1, 1, 0), 0)
        End If

        NapasJD -= 1

        Delta_day = CurrentJD - NapasJD
        ' The offset is brought into the range 1 to sub_ShasSum, with 0 becoming the last day of
        ' the cycle.
        reminder = Delta_day Mod sub_ShasSum
        If reminder <= 0 Then
            reminder += sub_ShasSum
        End If

        days = 0
        i = 1
        Do

            If days + sub_BOOKS(i).NumberPages - 1 >= reminder Then
                Daf_Num = CInt(reminder - days + 1)
                Ret_DafYomi = sub_BOOKS(i).Name
                'Exception bein Melech
                If Ret_DafYomi = "מעילה" Then
                    ' Inside מעילה, dafim 23–37 are labelled with three other masechet names by
                    ' range, while Daf_Num keeps counting on from מעילה.
                    Select Case Daf_Num
                        Case 23 To 25 : Ret_DafYomi = "קינים"
                        Case 26 To 33 : Ret_DafYomi = "תמיד"
                        Case 34 To 37 : Ret_DafYomi = "מידות"
                    End Select
                End If
                Exit Do
            Else
                days = days + sub_BOOKS(i).NumberPages - 1
            End If

            i += 1
        Loop

        ' TextLanguage 0 translates the name. The default of 1 keeps the Hebrew.
        If TextLanguage = 0 Then
            Ret_DafYomi = TargumMasechet(Ret_DafYomi)
        End If
        ReturnDafYomi.Str = Ret_DafYomi
        ReturnDafYomi.Num = CShort(Daf_Num)
        Return ReturnDafYomi

Input_Data:
        ' The flag is set before filling, and only this first fill applies Longly to books 21–24
        ' and 27.
        Sub_is_BOOKS_Filled = True
        For i = 1 To 37
            sub_BOOKS(i).PageNum1 = False
        Next

        sub_BOOKS(0).Name = "תלמוד בבלי"
        sub_BOOKS(0).NumberPages = 37
        sub_BOOKS(1).Name = "ברכות"
        sub_BOOKS(1).NumberPages = 64
        sub_BOOKS(2).Name = "שבת"
        sub_BOOKS(2).NumberPages = 157
        sub_BOOKS(3).Name = "עירובין"
        sub_BOOKS(3).NumberPages = 105
        sub_BOOKS(4).Name = "פסחים"
        sub_BOOKS(4).NumberPages = 121
        sub_BOOKS(5).Name = "שקלים"
        sub_BOOKS(5).NumberPages = 22
        sub_BOOKS(6).Name = "יומא"
        sub_BOOKS(6).NumberPages = 88
        sub_BOOKS(7).Name = "סוכה"
        sub_BOOKS(7).NumberPages = 56
        sub_BOOKS(8).Name = "ביצה"
        sub_BOOKS(8).NumberPages = 40
        sub_BOOKS(9).Name = "ראש השנה"
        sub_BOOKS(9).NumberPages = 35
        sub_BOOKS(10).Name = "תענית"
        sub_BOOKS(10).NumberPages = 31
        sub_BOOKS(11).Name = "מגילה"
        sub_BOOKS(11).NumberPages = 32
        sub_BOOKS(12).Name = "מועד קטן"
        sub_BOOKS(12).NumberPages = 29
        sub_BOOKS(13).Name = "חגיגה"
        sub_BOOKS(13).NumberPages = 27
        sub_BOOKS(14).Name = "יבמות"
        sub_BOOKS(14).NumberPages = 122
        sub_BOOKS(15).Name = "כתובות"
        sub_BOOKS(15).NumberPages = 112
        sub_BOOKS(16).Name = "נדרים"
        sub_BOOKS(16).NumberPages = 91
        sub_BOOKS(17).Name = "נזיר"
        sub_BOOKS(17).NumberPages = 66
        sub_BOOKS(18).Name = "סוטה"
        sub_BOOKS(18).NumberPages = 49
        sub_BOOKS(19).Name = "גיטין"
        sub_BOOKS(19).NumberPages = 90
        sub_BOOKS(20).Name = "קידושין"
        sub_BOOKS(20).NumberPages = 82
        sub_BOOKS(21).Name = "ב״ק"
        If Longly Then sub_BOOKS(21).Name = "בבא קמא"
        sub_BOOKS(21).NumberPages = 119
        sub_BOOKS(22).Name = "ב״מ"
        If Longly Then sub_BOOKS(22).Name = "בבא מציעא"
        sub_BOOKS(22).NumberPages = 119
        sub_BOOKS(23).Name = "ב״ב"
        If Longly Then sub_BOOKS(23).Name = "בבא בתרא"
        sub_BOOKS(23).NumberPages = 176
        sub_BOOKS(24).Name = "סנה'"
        If Longly Then sub_BOOKS(24).Name = "סנהדרין"
        sub_BOOKS(24).NumberPages = 113
        sub_BOOKS(25).Name = "מכות"
        sub_BOOKS(25).NumberPages = 24
        sub_BOOKS(26).Name = "שבועות"
        sub_BOOKS(26).NumberPages = 49
        sub_BOOKS(27).Name = "ע״ז"
        If Longly Then sub_BOOKS(27).Name = "עבודה זרה"
        sub_BOOKS(27).NumberPages = 76
        sub_BOOKS(28).Name = "הוריות"
        sub_BOOKS(28).NumberPages = 14
        sub_BOOKS(29).Name = "זבחים"
        sub_BOOKS(29).NumberPages = 120
        sub_BOOKS(30).Name = "מנחות"
        sub_BOOKS(30).NumberPages = 110
        sub_BOOKS(31).Name = "חולין"
        sub_BOOKS(31).NumberPages = 142
        sub_BOOKS(32).Name = "בכורות"
        sub_BOOKS(32).NumberPages = 61
        sub_BOOKS(33).Name = "ערכין"
        sub_BOOKS(33).NumberPages = 34
        sub_BOOKS(34).Name = "תמורה"
        sub_BOOKS(34).NumberPages = 34
        sub_BOOKS(35).Name = "כריתות"
        sub_BOOKS(35).NumberPages = 28
        sub_BOOKS(36).Name = "מעילה"
        sub_BOOKS(36).NumberPages = 37
        sub_BOOKS(37).Name = "נידה"
        ' With the table as filled, reminder 1 gives ברכות daf 2, reminder 63 gives daf 64, and
        ' reminder 64 moves to שבת daf 2.
        sub_BOOKS(37).NumberPages = 73 ' without 1/2 due to midrash in 33B

        GoTo Calculate

    End Function

#Region "Jerusalem Talmud"

    Private JerusalmeBooks(39) As CSS.Book
    Private Jerusalem_Books_Filled As Boolean
    Private JeruShasSum As Integer

    ''' <summary>
    ''' Jerusalem Talmud daf for the day, counted from Hebrew date 5740/5/15. Each year skips two
    ''' fixed dates. Unlike the Babylonian count, dafim are numbered from 1. Bool is set when the
    ''' result is the last daf of its masechet.
    ''' </summary>
    Public Function DafYomiJerusalme(ByVal JD As Double, ByVal Tp As CSS.PlaceProperties, Optional ByVal TextLanguage As Byte = 1) As CSS.StringAndNumberAndBoolean
        '--------------------------------------------------------------------------------------------------------------------------------------------------

        Dim JeruDaf As String = ""
        Dim hd1 As Short
        Dim ReturnDafYomiJe As CSS.StringAndNumberAndBoolean
        Dim Hours As Single
        Dim year, mon As Short

        NJDTHD(JD, Tp.nTimeZone, CShort(Tp.nSummer), year, mon, hd1, Hours)
        ' JD is moved back by the Hours value from NJDTHD, as a fraction of a day.
        JD -= Hours / 24.0!

        If Not Jerusalem_Books_Filled Then GoTo Input_Data

Calculate:
        Dim JD_1_of_Cycle_2743 As Double
        Dim Delta_Days As Double
        Dim SkippedDays As Integer
        Dim Y As Integer

        Dim i As Integer
        Dim C, n As Short

        Dim remainder As Integer



        JD_1_of_Cycle_2743 = HebDateToJd(HebrewDate(5740, 5, 15, 0), Tp.nTimeZone + Tp.nSummer)
        ' Adding 1 makes the start date day 1. Zero or below means a date before the start.
        Delta_Days = JD - JD_1_of_Cycle_2743 + 1
        ReturnDafYomiJe.Bool = False
        ReturnDafYomiJe.Str = ""
        ReturnDafYomiJe.Num = 0

        If Delta_Days <= 0 Then
            ReturnDafYomiJe.Str = "לא נהג"
            Return ReturnDafYomiJe
        End If

        Y = (year - 5740)
        ' Two skipped days are counted for each full year after the first, plus one. For example,
        ' 5742 gives Y = 2 and 3 days, before this year's own skips are added below.
        SkippedDays = (Y - 1) * 2 + 1

        ' n is the month used for the second skip date: 11 in a common year and 12 in a leap year.
        ' It is reused as the loop counter further down.
        If Not IsLeap(year) Then
            n = 11
        Else
            n = 12
        End If

        Dim s As String = YearSimanString(year)
        Dim LastSimanLetter As String
        LastSimanLetter = Right(s, 1)
        Dim TishaBeAvDay As Short
        Dim DateCode, TishaBeAvCode As Integer
        If LastSimanLetter = "ז" Then
            TishaBeAvDay = 10
        Else
            TishaBeAvDay = 9
        End If

        ' Dates are coded as month * 100 + day; for example, month 11 day 9 gives 1109.
        ' TishaBeAvCode is the second date with no daf. It is day 9 of month 11, or of month 12 in a
        ' leap year, and day 10 instead when the year's siman string ends in ז.
        TishaBeAvCode = 100 * n + TishaBeAvDay
        ' This date's code in the same month * 100 + day form.
        DateCode = (100 * mon + hd1)
        ' Month 1 day 10 and the TishaBeAvCode date return "-" and get no daf.
        If DateCode = 110 Or DateCode = TishaBeAvCode Then
            ReturnDafYomiJe.Str = "-"
            Return ReturnDafYomiJe
        End If

        ' A date after the first skip date adds one day, and a date after the second adds two, so
        ' skipped dates do not advance the count.
        If DateCode > 110 And DateCode < TishaBeAvCode Then SkippedDays += 1
        If DateCode > TishaBeAvCode Then SkippedDays += 2
        Delta_Days -= SkippedDays
        remainder = CInt(Delta_Days Mod JeruShasSum)
        ' A remainder of 0 is the last daf of the whole cycle, not daf 0.
        If remainder = 0 Then remainder = JeruShasSum

        i = 0
        For n = 1 To 39
            ' C is the daf within the masechet. For example, remainder 1 gives ברכות 1, 68 gives
            ' ברכות 68, and 69 gives פאה 1.
            If i + JerusalmeBooks(n).NumberPages >= remainder Then
                C = CShort(remainder - i)
                JeruDaf = JerusalmeBooks(n).Name
                Exit For
            Else
                i += JerusalmeBooks(n).NumberPages
            End If
        Next n

        If TextLanguage = 0 Then
            JeruDaf = TargumMasechet(JeruDaf)
        End If

        ReturnDafYomiJe.Str = JeruDaf

        ReturnDafYomiJe.Num = C

        If C = JerusalmeBooks(n).NumberPages Then
            ReturnDafYomiJe.Bool = True
        End If
        Return ReturnDafYomiJe

Input_Data:

        Jerusalem_Books_Filled = True
        For n = 1 To 39
            JerusalmeBooks(n).PageNum1 = False
        Next

        ' Book of Jerusalem

        JerusalmeBooks(0).Name = "תלמוד ירושלמי"
        ' NumberPages of entry 0 holds the book count, 39. JeruShasSum is the sum of books 1–39,
        ' and each daf takes one day.
        JerusalmeBooks(0).NumberPages = 39
        JerusalmeBooks(1).Name = "ברכות"
        JerusalmeBooks(1).NumberPages = 68
        JerusalmeBooks(2).Name = "פאה"
        JerusalmeBooks(2).NumberPages = 37
        JerusalmeBooks(3).Name = "דמאי"
        JerusalmeBooks(3).NumberPages = 34
        JerusalmeBooks(4).Name = "כלאים"
        JerusalmeBooks(4).NumberPages = 44
        JerusalmeBooks(5).Name = "שביעית"
        JerusalmeBooks(5).NumberPages = 31
        JerusalmeBooks(6).Name = "תרומות"
        JerusalmeBooks(6).NumberPages = 59
        JerusalmeBooks(7).Name = "מעשרות"
        JerusalmeBooks(7).NumberPages = 26
        JerusalmeBooks(8).Name = "מעשר שני"
        JerusalmeBooks(8).NumberPages = 33
        JerusalmeBooks(9).Name = "חלה"
        JerusalmeBooks(9).NumberPages = 28
        JerusalmeBooks(10).Name = "ערלה"
        JerusalmeBooks(10).NumberPages = 20
        JerusalmeBooks(11).Name = "ביכורים"
        JerusalmeBooks(11).NumberPages = 13
        JerusalmeBooks(12).Name = "שבת"
        JerusalmeBooks(12).NumberPages = 92
        JerusalmeBooks(13).Name = "עירובין"
        JerusalmeBooks(13).NumberPages = 65
        JerusalmeBooks(14).Name = "פסחים"
        JerusalmeBooks(14).NumberPages = 71
        JerusalmeBooks(15).Name = "ביצה"
        JerusalmeBooks(15).NumberPages = 22
        JerusalmeBooks(16).Name = "ראש השנה"
        JerusalmeBooks(16).NumberPages = 22
        JerusalmeBooks(17).Name = "יומא"
        JerusalmeBooks(17).NumberPages = 42
        JerusalmeBooks(18).Name = "סוכה"
        JerusalmeBooks(18).NumberPages = 26
        JerusalmeBooks(19).Name = "תענית"
        JerusalmeBooks(19).NumberPages = 26
        JerusalmeBooks(20).Name = "שקלים"
        JerusalmeBooks(20).NumberPages = 33
        JerusalmeBooks(21).Name = "מגילה"
        JerusalmeBooks(21).NumberPages = 34
        JerusalmeBooks(22).Name = "חגיגה"
        JerusalmeBooks(22).NumberPages = 22
        JerusalmeBooks(23).Name = "מועד קטן"
        JerusalmeBooks(23).NumberPages = 19
        JerusalmeBooks(24).Name = "יבמות"
        JerusalmeBooks(24).NumberPages = 85
        JerusalmeBooks(25).Name = "כתובות"
        JerusalmeBooks(25).NumberPages = 72
        JerusalmeBooks(26).Name = "סוטה"
        JerusalmeBooks(26).NumberPages = 47
        JerusalmeBooks(27).Name = "נדרים"
        JerusalmeBooks(27).NumberPages = 40
        JerusalmeBooks(28).Name = "נזיר"
        JerusalmeBooks(28).NumberPages = 47
        JerusalmeBooks(29).Name = "גיטין"
        JerusalmeBooks(29).NumberPages = 54
        JerusalmeBooks(30).Name = "קידושין"
        JerusalmeBooks(30).NumberPages = 48
        JerusalmeBooks(31).Name = "בבא קמא"
        JerusalmeBooks(31).NumberPages = 44
        JerusalmeBooks(32).Name = "בבא מציעא"
        JerusalmeBooks(32).NumberPages = 37
        JerusalmeBooks(33).Name = "בבא בתרא"
        JerusalmeBooks(33).NumberPages = 34
        JerusalmeBooks(34).Name = "שבועות"
        JerusalmeBooks(34).NumberPages = 44
        JerusalmeBooks(35).Name = "מכות"
        JerusalmeBooks(35).NumberPages = 9
        JerusalmeBooks(36).Name = "סנהדרין"
        JerusalmeBooks(36).NumberPages = 57
        JerusalmeBooks(37).Name = "עבודה זרה"
        JerusalmeBooks(37).NumberPages = 37
        JerusalmeBooks(38).Name = "הוריות"
        JerusalmeBooks(38).NumberPages = 19
        JerusalmeBooks(39).Name = "נדה"
        JerusalmeBooks(39).NumberPages = 13
        JeruShasSum = 0
        For n = 1 To 39
            JeruShasSum = JeruShasSum + JerusalmeBooks(n).NumberPages
        Next
        GoTo Calculate
    End Function

#End Region

    Private Rambam613_Loaded, Rambam3_Loaded, Tanya_Loaded, Rambam1_Loaded As Boolean

    Private array_of_Rambam_3() As String

    ''' <summary>
    ''' The day's line from the Rambam_3_Pereq resource, in a 339-day cycle. The day after Hebrew
    ''' date 5766/11/13 is index 0, and the start day itself wraps to 338.
    ''' </summary>
    Public Function Rambam3pereq(ByVal MyDate As Date, ByVal TP As CSS.PlaceProperties) As String
        '---------------------------------------------------------------------------------------
        Dim JD1 As Double
        Dim JD_of_Rambam1 As Double
        Dim DayIndex As Short

        JD1 = DateToJD(MyDate, TP.nTimeZone + TP.nSummer)
        JD_of_Rambam1 = HebDateToJd(HebrewDate(5766, 11, 13, MyDate.TimeOfDay.TotalHours), TP.nSummer + TP.nTimeZone)


        ' CInt rounds the day difference to whole days. Mod keeps the sign of a negative
        ' difference, so dates before the start are wrapped forward.
        DayIndex = CShort(CInt(JD1 - JD_of_Rambam1 - 1) Mod 339)

        If DayIndex < 0 Then DayIndex += 339S


        If Not Rambam3_Loaded Then
            Rambam3_Loaded = True
            ' Each resource line is one day, so line k is used for index k.
            array_of_Rambam_3 = Split(My.Resources.resFixedTexts.Rambam_3_Pereq, vbCrLf)
        End If

        Return array_of_Rambam_3(DayIndex)

    End Function

    Private array_of_Rambam() As String

    ''' <summary>
    ''' Same 339-day cycle and start date as Rambam3pereq, reading the Rambam_613 resource. Each "^"
    ''' in the line is shown as a double quote.
    ''' </summary>
    Public Function Rambam613(ByVal MyDate As Date, ByVal TP As CSS.PlaceProperties) As String
        Dim JD1 As Double
        Dim JD_of_Rambam1 As Double
        Dim DayIndex As Short


        JD1 = DateToJD(MyDate, TP.nTimeZone + TP.nSummer)
        JD_of_Rambam1 = HebDateToJd(HebrewDate(5766, 11, 13, MyDate.TimeOfDay.TotalHours), TP.nSummer + TP.nTimeZone)

        DayIndex = CShort(CInt(JD1 - JD_of_Rambam1 - 1) Mod 339)
        If DayIndex < 0 Then DayIndex += 339S

        If Not Rambam613_Loaded Then
            Rambam613_Loaded = True
            array_of_Rambam = Split(My.Resources.resFixedTexts.Rambam_613, vbCrLf)
        End If

        Return array_of_Rambam(DayIndex).Replace("^", """")

    End Function

    Private array_of_Rambam1() As String

    ''' <summary>
    ''' The day's line in a 1017-day cycle with the same start date as the other Rambam functions.
    ''' </summary>
    Public Function Rambam1pereq(ByVal MyDate As Date, ByVal TP As CSS.PlaceProperties) As String

        Dim JD1, JD_of_Rambam1 As Double
        Dim DayIndex As Short
        Dim LineIndex As Short
        Dim TitleStart As Short
        Dim SectionTitle As String = ""
        Dim TitleEnd As Short

        JD1 = DateToJD(MyDate, TP.nTimeZone + TP.nSummer)
        JD_of_Rambam1 = HebDateToJd(HebrewDate(5766, 11, 13, MyDate.TimeOfDay.TotalHours), TP.nSummer + TP.nTimeZone)


        DayIndex = CShort(CInt(JD1 - JD_of_Rambam1 - 1) Mod 1017)

        If DayIndex < 0 Then
            DayIndex += 1017S
        End If
        If Not Rambam1_Loaded Then
            Rambam1_Loaded = True
            array_of_Rambam1 = Split(My.Resources.resFixedTexts.Rambam_1_Pereq, vbCrLf)
            ' On load, a line containing "הל' " sets the current section title: the text from that
            ' point up to, but not including, "..". That line must contain "..". Each line without
            ' a title gets the current title prefixed, so lines before the first title get only a
            ' leading space.
            For LineIndex = 0 To 1016
                TitleStart = CShort(InStr(array_of_Rambam1(LineIndex), "הל' "))
                If TitleStart > 0 Then
                    TitleEnd = CShort(InStr(CInt(TitleStart), array_of_Rambam1(LineIndex), ".."))
                    SectionTitle = Mid(array_of_Rambam1(LineIndex), TitleStart, TitleEnd - TitleStart)
                Else
                    array_of_Rambam1(LineIndex) = SectionTitle & " " & array_of_Rambam1(LineIndex)

                End If


            Next
        End If

        Return array_of_Rambam1(DayIndex)


    End Function

#Region "Tanya"

    ''' <summary>
    ''' Tanya tables indexed (month, day). Month starts at 1. Row 0 comes from the first resource
    ''' line.
    ''' </summary>
    Private pshuta(12, 32) As String
    Private meuberet(13, 32) As String

    ''' <summary>
    ''' Looks up the day's Tanya portion in the common-year or leap-year table. Since Hy_is_leap is
    ''' always True, the ElseIf branch means a leap year.
    ''' </summary>
    Function Tanya(ByVal Hy As Short, ByVal Hm As Short, ByVal Hd As Short) As String
        Dim Hy_is_leap As Boolean = True
        Dim TSTR As String = ""
        Dim stemp() As String
        Dim as1, st1 As Short

        If Not Tanya_Loaded Then
            Tanya_Loaded = True
            ' The common-year resource supplies 33 lines of 12 tab-separated columns, with column
            ' k - 1 going to month k. The leap-year resource supplies 32 lines of 13 columns.
            Dim Arr1() As String = Split(My.Resources.resFixedTexts.TanyaPshuta, vbCrLf)
            For as1 = 0 To 32
                stemp = Split(Arr1(as1), vbTab)

                For st1 = 1 To 12
                    pshuta(st1, as1) = stemp(st1 - 1)
                Next
            Next
            Arr1 = Split(My.Resources.resFixedTexts.TanyaMeuberet, vbCrLf)
            For as1 = 0 To 31
                stemp = Split(Arr1(as1), vbTab)
                For st1 = 1 To 13
                    meuberet(st1, as1) = stemp(st1 - 1)
                Next
            Next
        End If

        Dim Hy_is_leap1 As Boolean = IsLeap(Hy)

        If Not Hy_is_leap1 Then
            TSTR = pshuta(Hm, Hd)
            ' In month 2 or 3 when the month has only 29 days, day 29 also appends day 30's
            ' portion so that portion is not skipped.
            If (Hm = 2 Or Hm = 3) And Hd = 29 And HebMonthDaysCount(Hy, Hm) = 29 Then
                TSTR &= pshuta(Hm, 30)
            End If
        ElseIf Hy_is_leap1 = Hy_is_leap Then

            TSTR = meuberet(Hm, Hd)
            If (Hm = 2 Or Hm = 3) And Hd = 29 And HebMonthDaysCount(Hy, Hm) = 29 Then
                TSTR &= meuberet(Hm, 30)
            End If

        End If

        Return TSTR

    End Function

#End Region

End Module
