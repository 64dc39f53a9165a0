''' <summary>
''' For a date chosen in the embedded Hebrew/Gregorian date picker, the form shows either a table of
''' daily times or the Torah reading for that day, in a grid and as formatted text. The date picker
''' event, the check boxes, the language radio button and the font buttons all funnel into
''' UpdateScreen, which calls ZemanimTable or UpdateKeria depending on rbnZmanim. UpdateKeria fills
''' the grid from the library's reading table and builds the text through Keriah_Text, which turns
''' each reader's range into verse text through PasuqString. Both paths read hgd.SelJd, so the Load
''' handler must set SelJd and call Init before any update. GateToZmanim, MasterLocation and Eng are
''' shared by every update.
''' </summary>
Public Class FrmKriaa
    Private GateToZmanim As ZmanimInfo.Gate = New ZmanimInfo.Gate("יוסף כהן ורחל שרון")
    Private dtLocations As DataTable
    Private MasterLocation As ZmanimInfo.CSS.PlaceProperties
    ''' <summary>
    ''' Set only by RadioButton2; True selects English output (TextLanguage 0 in the times table)
    ''' and is passed as the Eng argument to the reading calls.
    ''' </summary>
    Private Eng As Boolean = False

    ''' <summary>
    ''' Its SelJd, the selected Julian day, is the date source for both ZemanimTable and
    ''' UpdateKeria.
    ''' </summary>
    Private hgd As New HebGreDatePicker.HebGreDatePicker(2345604793847321L)

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        dtLocations = GateToZmanim.GetdtLocations()

        ' The location is filled once here and passed unchanged to Content_Daily_Times on every
        ' refresh of the times table.
        MasterLocation.HebName = "ירושלים"
        MasterLocation.EngName = "Jerusalem"
        MasterLocation.iCandleLight = 40
        ' The longitude is stored as a negative number for this place east of Greenwich; keep the
        ' same sign convention when changing the location.
        MasterLocation.nLongitude = -35.225
        MasterLocation.nLatitude = 31.785
        MasterLocation.nTimeZone = 2
        MasterLocation.iHeight = 800
        MasterLocation.sRegion = "Israel"
    End Sub

    ''' <summary>
    ''' Builds the daily times grid: loads the time definitions for CompName, converts the picker's
    ''' Julian day to a Date, asks the library for the day's rows with the Ashkenaz options, then
    ''' spells out the month name in one cell.
    ''' </summary>
    Private Sub ZemanimTable()
        Dim Parasha As Boolean = False

        Dim dtZmanim, tblTimes As New DataTable
        Dim DruidAshkenaz As Boolean = False

        Dim CompName As String = "כותל"

        dtZmanim = GateToZmanim.ZmanimTable(CompName)
        Dim TextLanguage As Byte = If(Eng, 0, 1)
        Dim CurDate As Date = GateToZmanim.JulDayToDate(hgd.SelJd, 2) ' Date
        tblTimes = GateToZmanim.Content_Daily_Times(CurDate, dtZmanim, MasterLocation, DruidAshkenaz, Parasha, TextLanguage, "אשכנז")
        Dim MonthIndex As Short = 5
        ' Row 5, column 2 is rewritten with full month names, e.g. "12 Mar" becomes "12 March";
        ' May needs no entry. Row 5 must exist, since fewer than six rows makes Rows(5) throw.
        tblTimes.Rows(MonthIndex).Item(2) = tblTimes.Rows(MonthIndex).Item(2).ToString.Replace("Jan", "January")
        tblTimes.Rows(MonthIndex).Item(2) = tblTimes.Rows(MonthIndex).Item(2).ToString.Replace("Feb", "February")
        tblTimes.Rows(MonthIndex).Item(2) = tblTimes.Rows(MonthIndex).Item(2).ToString.Replace("Mar", "March")
        tblTimes.Rows(MonthIndex).Item(2) = tblTimes.Rows(MonthIndex).Item(2).ToString.Replace("Apr", "April")
        tblTimes.Rows(MonthIndex).Item(2) = tblTimes.Rows(MonthIndex).Item(2).ToString.Replace("Jun", "June")
        tblTimes.Rows(MonthIndex).Item(2) = tblTimes.Rows(MonthIndex).Item(2).ToString.Replace("Jul", "July")
        tblTimes.Rows(MonthIndex).Item(2) = tblTimes.Rows(MonthIndex).Item(2).ToString.Replace("Aug", "August")
        tblTimes.Rows(MonthIndex).Item(2) = tblTimes.Rows(MonthIndex).Item(2).ToString.Replace("Sep", "September")
        tblTimes.Rows(MonthIndex).Item(2) = tblTimes.Rows(MonthIndex).Item(2).ToString.Replace("Oct", "October")
        tblTimes.Rows(MonthIndex).Item(2) = tblTimes.Rows(MonthIndex).Item(2).ToString.Replace("Nov", "November")
        tblTimes.Rows(MonthIndex).Item(2) = tblTimes.Rows(MonthIndex).Item(2).ToString.Replace("Dec", "December")

        With DataGridView1
            .DataSource = tblTimes
        End With
    End Sub

    Private Sub chkChool_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkChool.CheckedChanged
        UpdateScreen()
    End Sub
    ''' <summary>
    ''' Single dispatch point for every refresh; Select Case True takes the first checked case, so
    ''' the reading view is shown whenever rbnZmanim is not checked.
    ''' </summary>
    Private Sub UpdateScreen()
        Select Case True
            Case rbnZmanim.Checked
                ZemanimTable()
            Case Else
                UpdateKeria()
        End Select
    End Sub
    ''' <summary>
    ''' Shows the Torah reading: the library table goes into the grid, and the text from Keriah_Text
    ''' goes into RichTextBox1, which is then coloured by position.
    ''' </summary>
    Private Sub UpdateKeria()
        Dim HebDate As ZmanimInfo.CSS.Hebrew_Date
        Dim tblKeriaa As DataTable
        Dim tmpStr, CurParasha, DayString As String

        Dim Chool, Mukafin As Boolean

        Dim CurDate As Date = GateToZmanim.JulDayToDate(hgd.SelJd, 2)

        Dim Index As Short
        ' Formatting is done in RichTextBox1 itself: Mono's RTF writer turns Hebrew letters into
        ' broken escapes, so an Rtf copy from a detached box would spoil the text.
        RichTextBox1.Margin = New Padding(5)

        tblKeriaa = New DataTable
        Chool = chkChool.Checked

        HebDate = GateToZmanim.DateToHebrew_Date(CurDate, 2)
        Mukafin = ChkMukafin.Checked
        ' The third argument is the time zone, passed as 0 here just as UpdateKeria later passes
        ' it to Keriah_Text.
        tblKeriaa = GateToZmanim.Keriah_Pereq_Pasuq(HebDate, Chool, 0, Eng, Mukafin)

        Dim i As Short
        Dim j As Short
        ' Fill-down of blank parasha cells: rows are scanned in order, column 1 then column 3, and
        ' each blank cell takes the last non-blank value seen, e.g. row 0 "Noach", row 1 blank
        ' gives row 1 "Noach". This changes only the grid's copy; Keriah_Text fetches and fills
        ' its own table.
        If CheckBox1.Checked = True AndAlso tblKeriaa.Rows.Count > 0 Then
            tmpStr = tblKeriaa.Rows(0).Item(1).ToString
            For i = 0 To tblKeriaa.Rows.Count - 1
                For j = 1 To 3 Step 2
                    CurParasha = tblKeriaa.Rows(i).Item(j).ToString
                    If CurParasha.Trim = "" Then
                        tblKeriaa.Rows(i).Item(j) = tmpStr
                    Else
                        tmpStr = tblKeriaa.Rows(i).Item(j)
                    End If
                Next
            Next
        End If
        DataGridView1.DataSource = tblKeriaa

        ' DayOfWeek counts Sunday as 0, so adding 1 maps Sunday to 1 and Saturday to 7.
        Select Case CurDate.DayOfWeek + 1
            Case 1
                DayString = "ראשון"
            Case 2
                DayString = "שני"
            Case 3
                DayString = "שלישי"
            Case 4
                DayString = "רביעי"
            Case 5
                DayString = "חמישי"
            Case 6
                DayString = "שישי"
            Case 7
                DayString = "שבת "
            Case Else
                DayString = "אין"
        End Select
        ' Single-character line ends, as a RichTextBox keeps them, so that the positions found in
        ' Text below are the ones that Select takes under Mono too.
        RichTextBox1.Text = Keriah_Text(HebDate, Chool, 0, Eng, Mukafin, DayString).Replace(vbCrLf, vbLf)
        ' A blank reading clears the box and returns early, which also skips the colouring and the
        ' sort-mode step below.
        If (RichTextBox1.Text.Trim = "") Then
            RichTextBox1.Text = ""
            Exit Sub
        End If

        Dim FindSTR As String
        Dim FoundAt As Integer
        ' The nine headings are searched exactly as Keriah_Text writes them, each letter followed
        ' by a space; only the first occurrence of each is coloured.
        For Index = 0 To 8
            FindSTR = ""
            Select Case Index
                Case 0
                    FindSTR = "ר א ש ו ן"
                Case 1
                    FindSTR = "ש נ י"
                Case 2
                    FindSTR = "ש ל י ש י"
                Case 3
                    FindSTR = "ר ב י ע י"
                Case 4
                    FindSTR = "ח מ י ש י"
                Case 5
                    FindSTR = "ש י ש י"
                Case 6
                    FindSTR = "ש ב י ע י"
                Case 7
                    FindSTR = "מ פ ט י ר"
                Case 8
                    FindSTR = "ה פ ט ר ה"
            End Select
            ' InStr is 1-based and returns 0 when the text is absent. Subtracting 1 turns a hit
            ' into the 0-based index of the heading, and anything below 0 means "not found". The
            ' selection starts on the heading itself: one starting on the line end before it makes
            ' Mono throw and leave the heading uncoloured. A missing heading is skipped, so the
            ' maftir and haftara of a day with fewer readers are coloured too.
            FoundAt = InStr(RichTextBox1.Text, FindSTR) - 1
            If FoundAt < 0 Then Continue For
            ' Ten characters covers a five-letter heading together with the spaces after its
            ' letters.
            RichTextBox1.Select(FoundAt, 10)
            RichTextBox1.SelectionColor = Color.Red
        Next

        ' Start and UpTo begin at 0, so the first searches begin at position 1. Each "(" is paired
        ' with the next ")" found after the previous one, which marks the "(chapter,verse) "
        ' labels written by PasuqString.
        Dim Start As Integer
        Dim UpTo As Integer
        Do
            Start = InStr(Start + 1, RichTextBox1.Text, "(")
            UpTo = InStr(UpTo + 1, RichTextBox1.Text, ")")
            If Start <= 0 Or UpTo <= 0 Then Exit Do
            ' Converts the 1-based hits to a 0-based selection covering both brackets, e.g. "(" at
            ' 10 and ")" at 14 gives Select(9, 5).
            RichTextBox1.Select(Start - 1, UpTo - Start + 1)
            RichTextBox1.SelectionColor = Color.Blue
            Try
                ' The label is shrunk to four fifths of the box font, e.g. 15 pt becomes 12 pt; a
                ' font that cannot be created leaves the label at full size.
                RichTextBox1.SelectionFont = New Font(RichTextBox1.Font.Name, RichTextBox1.Font.Size * 4 / 5)
            Catch ex As Exception
            End Try
        Loop
        With RichTextBox1
            .Margin = New Padding(5)

        End With
        ' With sorting disabled, the grid keeps the reading rows in the library's order.
        For Index = 0 To DataGridView1.Columns.Count - 1
            DataGridView1.Columns(Index).SortMode = DataGridViewColumnSortMode.NotSortable
        Next
    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        ' RadioButton2 alone drives the language flag; the screen is rebuilt so both grid and text
        ' switch language.
        Eng = RadioButton2.Checked
        UpdateScreen()
    End Sub

    Private Sub ChkMukafin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkMukafin.CheckedChanged
        UpdateScreen()
    End Sub
    ''' <summary>
    ''' Builds the reading as plain text: a title line from the table name, then for each row its
    ''' spaced-out heading and either the verse text for its range or, for the haftara, the two raw
    ''' reference cells. An empty table returns "".
    ''' </summary>
    Friend Function Keriah_Text(ByVal MyHebDate As ZmanimInfo.CSS.Hebrew_Date, ByVal Chool As Boolean, _
                              ByVal TimeZone As Single, ByVal Eng As Boolean, ByVal Mukafin As Boolean, ByVal WeekDayString As String) As String

        Dim Result As String = ""
        Dim tblKeriaa As New DataTable

        tblKeriaa = GateToZmanim.Keriah_Pereq_Pasuq(MyHebDate, Chool, TimeZone, Eng, Mukafin)
        If tblKeriaa.Rows.Count = 0 Then
            Keriah_Text = ""
            Exit Function
        End If
        Result = tblKeriaa.TableName & vbCrLf
        Dim arrstr() As String
        ' The table name must split on " \ " into at least five parts, otherwise arrstr(4) throws.
        arrstr = Split(tblKeriaa.TableName, " \ ")
        Result = "קריאת התורה ביום " & WeekDayString & " " & arrstr(0)
        If arrstr(1).Trim <> "" Then Result = Result & "\ " & arrstr(1)
        ' Part 2 is left out when it matches part 4 taken as a Like pattern, which for plain text
        ' means when the two are equal.
        If Not arrstr(2) Like arrstr(4) Then Result = Result & "\ " & arrstr(2)
        Result = Result & "\ " & arrstr(3)
        Result = Result & "\ " & arrstr(4)
        Dim ExtraChar As String = ""

        ' Maps the book named in part 3 to a letter used as the book field of the lookup keys; it
        ' stays "" for any other name.
        Select Case arrstr(3)
            Case "ספר בראשית"
                ExtraChar = "א"
            Case "ספר שמות"
                ExtraChar = "ב"
            Case "ספר ויקרא"
                ExtraChar = "ג"
            Case "ספר במדבר"
                ExtraChar = "ד"
            Case "ספר דברים"
                ExtraChar = "ה"
        End Select

        Dim CurParasha As String = tblKeriaa.Rows(0).Item(1).ToString
        Dim PasuqStart, PasuqEnd, Perek1, Perek2, TmpStr2 As String
        Dim i, j, k As Short
        ' Same fill-down as in UpdateKeria, done here on the table this function fetches, so blank
        ' start or end cells inherit the last value seen.
        For i = 0 To tblKeriaa.Rows.Count - 1
            'Loop for Filling parashot
            For j = 1 To 3 Step 2
                TmpStr2 = tblKeriaa.Rows(i).Item(j).ToString
                If TmpStr2.Trim = "" Then
                    tblKeriaa.Rows(i).Item(j) = CurParasha
                Else
                    CurParasha = tblKeriaa.Rows(i).Item(j)
                End If
            Next
            PasuqStart = tblKeriaa.Rows(i).Item(1).ToString
            PasuqEnd = tblKeriaa.Rows(i).Item(2).ToString
            Perek1 = tblKeriaa.Rows(i).Item(3).ToString
            Perek2 = tblKeriaa.Rows(i).Item(4).ToString
            ' A start cell containing a space is cut to its second word; if that word starts with
            ' a digit 1 to 5, the digit picks the book letter and is removed, e.g. "2ל" gives book
            ' "ב" and start "ל". ExtraChar then carries to all later rows.
            If PasuqStart.Contains(" ") And tblKeriaa.Rows(i).Item(0).ToString <> "הפטרה" Then
                ' Taken before the rewrite: when column 3 held the same text as column 1, it
                ' receives the same cut value.
                Dim SeperatePE As Boolean = Perek1 = PasuqStart
                Dim temp() As String
                temp = Split(PasuqStart, " ")
                ' Assumes the text after the first space is not empty; an empty second word makes
                ' Substring throw.
                TmpStr2 = temp(1).Substring(0, 1)
                If Asc(TmpStr2) >= 49 And Asc(TmpStr2) <= 53 Then
                    Select Case Asc(TmpStr2) - 49
                        Case 0
                            ExtraChar = "א"
                        Case 1
                            ExtraChar = "ב"
                        Case 2
                            ExtraChar = "ג"
                        Case 3
                            ExtraChar = "ד"
                        Case 4
                            ExtraChar = "ה"
                    End Select
                    temp(1) = temp(1).Substring(1)
                End If

                PasuqStart = temp(1)
                If SeperatePE Then Perek1 = PasuqStart
            End If

            ' The start key is built from columns 1 and 2 and the end key from columns 3 and 4,
            ' both in the "book\chapter\verse" form of the CPP column that PasuqString searches.
            PasuqStart = ExtraChar & "\" & PasuqStart & "\" & PasuqEnd
            PasuqEnd = ExtraChar & "\" & Perek1 & "\" & Perek2

            TmpStr2 = tblKeriaa.Rows(i).Item(0)
            ' Spaces the heading letter by letter, e.g. "שני" becomes "ש נ י ", the form
            ' UpdateKeria searches for when colouring.
            Dim SpacedStr As String = ""
            For k = 0 To TmpStr2.Length - 1
                SpacedStr = SpacedStr & TmpStr2(k) & " "
            Next
            Result = Result & vbCrLf & SpacedStr & vbCrLf
            If TmpStr2.Contains("הפטרה") Then
                Result += tblKeriaa.Rows(i).Item(1) + " \ " + tblKeriaa.Rows(i).Item(2)
            Else
                Result &= PasuqString(PasuqStart, PasuqEnd)
            End If

        Next
        Return Result
    End Function

    ''' <summary>
    ''' Reads a Unicode text file from a fixed path and reworks it line by line into an array of
    ''' verse strings: sentences are split on ".", then on line breaks, and leading spaces are
    ''' stripped.
    ''' </summary>
    Private Sub btnMamre_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMamre.Click
        Dim str As String
        str = ZmanimInfo.ModFiles.OpenUnicodeTextFile("D:\Temp\בראשית.txt")
        Dim strseg() As String
        strseg = Split(str, ".")

        Dim arr(0) As String
        For i As Short = 0 To strseg.Length - 1
            Dim strseg2() As String

            strseg2 = Split(strseg(i), vbCrLf)
            For j As Short = 0 To strseg2.Length - 1
                Dim tmpstr As String = ""
                Dim tmpstr2 As String = strseg2(j)

                If tmpstr2 <> "" Then
                    While tmpstr2 <> "" AndAlso tmpstr2(0) = " "
                        tmpstr2 = tmpstr2.Substring(1)
                    End While
                End If

                ' Lines holding a {ס} or {פ} marker are not verses; with their spaces removed they
                ' are appended to the previous entry.
                If tmpstr2.Contains("{ס}") Or tmpstr2.Contains("{פ}") Then
                    arr(arr.Length - 2) &= " " & tmpstr2.Replace(" ", "")
                ElseIf tmpstr2.Trim <> "" Then
                    ' Replaces the first comma with "\"; the "-" put at the next space becomes a
                    ' space again below, e.g. "א,ב text" ends as "א\ב text". A comma with no later
                    ' space makes AfterTaamNum 0 and Substring throw.
                    Dim TaamNum As Short = InStr(tmpstr2, ",")
                    If TaamNum > 0 Then
                        tmpstr2 = tmpstr2.Substring(0, TaamNum - 1) & "\" & tmpstr2.Substring(TaamNum)
                        Dim AfterTaamNum As Short
                        AfterTaamNum = InStr(TaamNum, tmpstr2, " ")
                        tmpstr2 = tmpstr2.Substring(0, AfterTaamNum - 1) & "-" & tmpstr2.Substring(AfterTaamNum)
                    End If

                    tmpstr2 = tmpstr2.Replace("--", " ")
                    tmpstr2 = tmpstr2.Replace("-", " ")

                    ' After this step commas become "#" and semicolons become commas.
                    tmpstr2 = tmpstr2.Replace(",", "#")

                    tmpstr2 = tmpstr2.Replace(";", ",")

                    For k As Short = 0 To tmpstr2.Length - 1
                        Dim ch As String = tmpstr2(k)
                        Dim numch As Short = AscW(ch)
                        ' Keeps character codes from &H4E9 up to but not including &H5F2, plus
                        ' space, comma, braces and backslash; the remaining commas are the former
                        ' semicolons.
                        If (numch >= &H4E9 And numch < &H5F2) _
                            Or CInt(numch) = Asc(" ") _
                            Or ch = "," _
                            Or ch = "{" _
                            Or ch = "}" _
                            Or ch = "\" Then
                            tmpstr &= ch
                        End If
                    Next

                    ' Every kept line ends with a sof pasuq, and one pass collapses double spaces.
                    tmpstr &= "׃"

                    tmpstr = tmpstr.Replace("  ", " ")


                    ' The array grows by one and the new line goes into the next-to-last slot, so
                    ' the last slot stays empty.
                    ReDim Preserve arr(arr.Length)
                    arr(arr.Length - 2) = tmpstr
                End If

            Next
        Next

    End Sub

    ''' <summary>
    ''' Returns the verses from key fromCPP through key toCPP, each as "(chapter,verse) text ", or
    ''' "" if either key is missing. Both keys use the "book\chapter\verse" form built in
    ''' Keriah_Text.
    ''' </summary>
    Friend Function PasuqString(ByVal fromCPP As String, ByVal toCPP As String) As String
        ' 1-Chumash Bereshit
        ' 2-Chumash Shemot
        ' 3-Chumash Vayikra
        ' 4-Chumash Bamidbar
        ' 5-Chumash Devarim
        Static ChumashTable As DataTable
        Static ChumashView As DataView
        Dim ChumashArr1, ChumashArr2, StartCPP, EndCPP As Short
        Dim StartStr1, StartStr2 As String
        Dim Result As String

        ' Static, so the embedded text is parsed and filtered only on the first call and reused
        ' afterwards.
        If ChumashTable Is Nothing Then
            ChumashTable = ZmanimInfo.ModFiles.ConvertTextToDataTable(My.Resources.Resource1.chumash4)
            Dim i As Short
            For i = 0 To ChumashTable.Rows.Count - 1
                Dim str As String = ChumashTable.Rows(i).Item("Text").ToString
                Dim newstr As String = ""
                Dim c As String
                Dim CInteger As Short
                Dim j As Short

                For j = 0 To str.Length - 1
                    c = str(j)
                    CInteger = AscW(c)
                    ' Keeps Hebrew letters and sof pasuq, &H5C3 to &H5EA, dropping vowel points
                    ' and cantillation below &H5C3, and keeps space, comma, braces, backslash and
                    ' colon.
                    If (CInteger >= &H5C3 And CInteger <= &H5EA) _
                        Or CInt(CInteger) = Asc(" ") _
                        Or c = "," _
                        Or c = "{" _
                        Or c = "}" _
                        Or c = "\" _
                        Or c = ":" Then
                        newstr = newstr + c

                    End If
                Next
                With ChumashTable.Rows(i)
                    .Item("Text") = newstr
                End With

            Next
            ChumashView = ChumashTable.DefaultView
            ' Sorting the view on CPP is what lets Find look up an exact key; the verse range is
            ' then taken in this sort order.
            ChumashView.Sort = "CPP"
        End If
        fromCPP = fromCPP.Replace(" ", "")
        toCPP = toCPP.Replace(" ", "")
        ' Chapter and verse 15 and 16 are stored as "יה" and "יו", so keys are converted before
        ' lookup, e.g. "א\טו\ג" becomes "א\יה\ג"; spaces are removed first.
        fromCPP = fromCPP.Replace("טז", "יו")
        fromCPP = fromCPP.Replace("טו", "יה")
        toCPP = toCPP.Replace("טז", "יו")
        toCPP = toCPP.Replace("טו", "יה")

        StartCPP = ChumashView.Find(fromCPP)
        EndCPP = ChumashView.Find(toCPP)
        If StartCPP = -1 Or EndCPP = -1 Then Return ""

        StartStr1 = ChumashView.Item(StartCPP)("text")
        StartStr2 = ChumashView.Item(EndCPP)("text")

        Result = ""

        For i As Short = StartCPP To EndCPP
            Dim arrStr() As String
            arrStr = Split(ChumashView.Item(i)("CPP"), "\", -1)
            ' Only rows whose CPP splits into exactly three parts are output; the stored spellings
            ' are turned back to "טו" and "טז" for display.
            If arrStr.Length = 3 Then
                arrStr(1) = arrStr(1).Replace("יו", "טז")
                arrStr(1) = arrStr(1).Replace("יה", "טו")
                arrStr(2) = arrStr(2).Replace("יו", "טז")
                arrStr(2) = arrStr(2).Replace("יה", "טו")
                Dim perek As String = "(" & arrStr(1) & "," & arrStr(2) & ") "
                Dim tmpstr As String
                tmpstr = ChumashView.Item(i)("text")
                tmpstr = tmpstr.Replace("""", "") & " "
                Result = Result & perek
                ' A verse containing {פ} is followed by three extra spaces; quote marks are
                ' stripped from every verse.
                If tmpstr.Contains("{פ}") Then
                    Result = Result & tmpstr & "   "
                Else
                    Result = Result & tmpstr
                End If
            End If

        Next
        Return Result
    End Function


    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        UpdateScreen()
    End Sub

    ''' <summary>
    ''' Julian Day at midnight for a Gregorian date; January and February count as months 13 and 14
    ''' of the previous year. For 2000-01-01: 1 + 306 + 730134 - 19 + 4 + 1721118.5 = 2451544.5.
    ''' </summary>
    Function JDg(ByVal Ly As Short, ByVal Lm As Short, ByVal Ld As Short) As Double
        If Lm < 3 Then
            Lm = Lm + 12
            Ly = Ly - 1
        End If
        JDg = Ld + (153 * Lm - 457) \ 5 + Int(365.25 * Ly) - Int(Ly * 0.01) + Int(Ly * 0.0025) + 1721118.5
    End Function
    ''' <summary>
    ''' Same formula for the Julian calendar, without the century corrections and with offset
    ''' 1721116.5.
    ''' </summary>
    Function JDj(ByVal Ly As Short, ByVal Lm As Short, ByVal Ld As Short) As Double
        If Lm < 3 Then
            Lm = Lm + 12
            Ly = Ly - 1
        End If
        JDj = Ld + (153 * Lm - 457) \ 5 + Int(365.25 * Ly) + 1721116.5
    End Function
    Sub LDTNJD(ByRef JD As Double, ByVal TimeZone As Single, ByVal Summer As Short, ByVal Ly As Short, ByVal Lm As Short, ByVal Ld As Short, ByVal hrs As Single)
        ' The date is packed as year.mmdd, so 1582-10-15 gives 1582.1015, above 1582.1004, and
        ' uses the Gregorian formula.
        If Ly + Lm / 100 + Ld / 10000 > 1582.1004 Then 'october 15 1582
            JD = JDg(Ly, Lm, Ld)
        Else
            JD = JDj(Ly, Lm, Ld)
        End If
        ' Adds local clock time converted to universal time; with hrs 12 and zone 0, 2000-01-01
        ' gives 2451545.0.
        JD += (hrs - TimeZone - Summer) / 24
    End Sub

    Private Sub FrmKriaa_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Me.PnlDate.Controls.Add(hgd)
        AddHandler hgd.Date_Changed, AddressOf UpdateScreen    ' runs when ever the date is changed
        hgd.ListHyearFirstYear = 5600   ' Optional: set the first year in the list

        ' Sets the picker to today at noon; the result is written back into hgd.SelJd through the
        ' ByRef parameter before Init uses it.
        LDTNJD(hgd.SelJd, 0, 0, Now.Year, Now.Month, Now.Day, 12)
        hgd.Init(1)   ' 0-hdate  1-Gdate
        SetDataGridViewHeight()
    End Sub

    Private Sub BtnFont_Click(sender As System.Object, e As System.EventArgs) Handles BtnFont.Click
        With RichTextBox1
            FontDialog1.ShowColor = False
            FontDialog1.Font = .Font
            If FontDialog1.ShowDialog <> System.Windows.Forms.DialogResult.Cancel Then
                .Font = FontDialog1.Font
                UpdateScreen()
            End If
        End With
    End Sub

    Private Sub BtnPlus_Click(sender As System.Object, e As System.EventArgs) Handles BtnPlus.Click
        With RichTextBox1
            ' Sizes change by a factor of 1.2, rounded to whole points and kept between 6 and 60,
            ' e.g. 10 becomes 12 and 12 becomes 10. UpdateScreen rebuilds the text so the coloured
            ' and shrunk labels follow the new font.
            If .Font.Size >= 60 Then Exit Sub
            Try
                .Font = New System.Drawing.Font(.Font.Name, CInt(.Font.Size * 1.2), System.Drawing.FontStyle.Regular)
                UpdateScreen()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End With
    End Sub

    Private Sub BtnMinus_Click(sender As System.Object, e As System.EventArgs) Handles BtnMinus.Click
        With RichTextBox1
            If .Font.Size <= 6 Then Exit Sub
            Try
                .Font = New System.Drawing.Font(.Font.Name, CInt(.Font.Size / 1.2), System.Drawing.FontStyle.Regular)
                UpdateScreen()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End With
    End Sub

    Private Sub rbnZmanim_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbnZmanim.CheckedChanged
        ' Unchecking the other radio button also raises CheckedChanged; only the focused button
        ' acts, so a user click refreshes once.
        If Not rbnZmanim.Focused Then Exit Sub
        UpdateScreen()
        SetDataGridViewHeight()
    End Sub

    Private Sub rbnKeriaa_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbnKeriaa.CheckedChanged
        If Not rbnKeriaa.Focused Then Exit Sub
        UpdateScreen()
        SetDataGridViewHeight()
    End Sub

    Private Sub FrmKriaa_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' Nothing is laid out while minimized; otherwise the text box fills the form except for 20
        ' and 40 pixel margins.
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        With RichTextBox1
            .Width = Me.Width - .Left - 20
            .Height = Me.Height - .Top - 40
        End With
        SetDataGridViewHeight()
    End Sub
    ''' <summary>
    ''' In times mode the grid reaches the bottom of the form; in reading mode it stops 5 pixels
    ''' above RichTextBox1.
    ''' </summary>
    Private Sub SetDataGridViewHeight()
        Select Case True
            Case rbnZmanim.Checked
                DataGridView1.Height = Me.Height - DataGridView1.Top - 40
            Case Else
                DataGridView1.Height = (RichTextBox1.Top - DataGridView1.Top - 5)
        End Select
    End Sub

    Private Sub LinkLabel1_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://www.luach-soft.example")
    End Sub

    Private Sub LinkLabel2_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        System.Diagnostics.Process.Start("mailto:support@luach-soft.example")
    End Sub
End Class
