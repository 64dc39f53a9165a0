' Converts numbers and text between display forms: digits in the character set held in T, Hebrew
' letter numerals and back, UTF-16 hex groups, and single-byte Hebrew text to Unicode. It also
' splits a space-separated line into up to three fields, takes the last segment of a path, turns
' an h:m:s string into a fraction of a day, and derives a digit number from a user name. The
' functions keep no state of their own; only ArcGim reads the shared ShowMsgBox flag. Gim and
' ArcGim are inverses for ordinary values, and ArcGim relies on LetterValue to score each letter.
Option Explicit On

Module StringsFunctions

  ''' <summary>
  ''' Zero-based list of seven language names; a language's position in this array is its index.
  ''' </summary>
  Public sLanguage() As String = {"English", _
                                  "Hebrew", _
                                  "Russian", _
                                  "French", _
                                  "Spanish", _
                                  "Yiddish", _
                                  "Persian"}

  Public Function ParsiNumbers(ByVal I As Short) As String
    Dim J As Short
    Dim Iwork As String
    Dim Jwork As String
    Dim T As String = "٠١٢٣٤٥٦٧٨٩"

    '---------------------------------------------------------------------------
    Iwork = ""
    Jwork = ""
    ParsiNumbers = ""
    Iwork = Trim(Str(I))
    For J = 1 To Len(Iwork)
      Jwork = Mid(Iwork, J, 1)
      ParsiNumbers = ParsiNumbers & Mid(T, CInt(Val(Jwork) + 1), 1)
    Next J

  End Function

  ''' <summary>
  ''' Builds a decimal number from a user name. The name is doubled until it has at least 20
  ''' characters and then cut to 16. Each character's code plus the StrOfHash entry at the same
  ''' position, taken Mod 10, gives one digit. CLng drops leading zeros, so the result can have
  ''' fewer than 16 digits, and 16 digits always fit in a Long.
  ''' </summary>
  Friend Function User_Name_String_To_Number(ByVal Username As String) As Long
    Dim RegName As String
    Dim RegSerial As Short
    Dim StrOfHash(20) As Byte
    Dim I As Short

    RegSerial = 0
    '----do We have So small name??
    If Len(Username) = 0 Then
      Username = "24242454356345*"
    End If
    ' Example: a 3-character name grows to 6, 12, then 24 characters, and only the first 16 are
    ' kept.
    Do Until Len(Username) >= 20
      Username = Username & Username
    Loop
    Username = Mid(Username, 1, 16)
    '---------------------------------
    RegName = ""
    StrOfHash(0) = 0
    StrOfHash(1) = 2
    StrOfHash(2) = 1
    StrOfHash(3) = 4
    StrOfHash(4) = 6
    StrOfHash(5) = 5
    StrOfHash(6) = 7
    StrOfHash(7) = 9
    StrOfHash(8) = 6
    StrOfHash(9) = 8
    StrOfHash(10) = 0
    StrOfHash(11) = 2
    StrOfHash(12) = 1
    StrOfHash(13) = 4
    StrOfHash(14) = 6
    StrOfHash(15) = 5
    StrOfHash(16) = 7
    StrOfHash(17) = 9
    StrOfHash(18) = 6
    StrOfHash(19) = 8
    StrOfHash(20) = 2

    ' Positions 1 to 16 use StrOfHash entries 1 to 16 only.
    For I = 1 To Len(Username)
      RegSerial = Asc(Mid(Username, I, 1))
      Try

      Catch ex As Exception
        Dim E As Exception
        E = ex
      End Try
      ' Example: code 65 at position 1 with table entry 2 gives (65+2) Mod 10 = 7, which is
      ' appended as the character '7'; 48 is the code of '0'.
      RegName = RegName & Chr(48 + (RegSerial + StrOfHash(I)) Mod 10)
    Next I
    User_Name_String_To_Number = CLng(RegName)

  End Function

  ''' <summary>
  ''' Returns the text after the last backslash. A name with no backslash comes back whole, and one
  ''' ending in a backslash gives an empty string. Example: for 'C:\a\b.txt' the backslashes are at
  ''' 3 and 5, so K ends at 6 and the result is 'b.txt'.
  ''' </summary>
  Public Function LastDirectory(ByVal FileName As String) As String
    Dim K As Short
    Dim K1 As Short
    '---------------------------------------------------------------------------
    K = 1
    K1 = 1
    Do
      K1 = InStr(K, FileName, "\")
      If K1 = 0 Then Exit Do
      K = K1 + 1
    Loop
    LastDirectory = Mid(FileName, K)

  End Function

  ''' <summary>
  ''' Reads H as consecutive 4-hex-digit code units, and the loop bound ignores a shorter trailing
  ''' group. Example: '05D00041' yields the code 0x05D0 and then 0x0041.
  ''' </summary>
  Public Function HexToUnicode(ByRef H As String) As String
    Dim IH As Short
    Dim IW As String
    Dim J As Short

    '---------------------------------------------------------------------------
    HexToUnicode = ""
    For J = 0 To Len(H) - 4 Step 4
      IW = "&H" & Mid(H, J + 1, 4)
      IH = CShort(Val(IW))

      ' Folds 1524 and 94 to 34 and folds 1523 to 39. This reverses the quote mappings that
      ' AnsiToUnicode applies.
      If IH = 1524 Then IH = 34
      If IH = 1523 Then IH = 39
      If IH = 94 Then IH = 34
      HexToUnicode = HexToUnicode & ChrW(IH)
    Next J

  End Function

  ''' <summary>
  ''' Writes each character's UTF-16 code in upper-case hex, padded on the left with spaces rather
  ''' than zeros to width 4. For example, 'A' becomes '  41'.
  ''' </summary>
  Public Function UnicodeToHex(ByRef t As String) As String
    Dim U As String
    Dim Uc As String
    Dim J As Short
    '-------------------------
    UnicodeToHex = ""
    For J = 1 To Len(t)
      Uc = Mid(t, J, 1)
      U = Hex(AscW(Uc))
      U = Space(4 - Len(U)) & U
      UnicodeToHex = UnicodeToHex & U
    Next J

  End Function

  ''' <summary>
  ''' Splits the line with LongTo3, and if the remainder c1 still holds spaces, splits that
  ''' remainder again and regroups the words. With 3 or fewer words, a, b and c get words 1, 2 and
  ''' 3. With 4 words, a gets words 1 and 2, b gets word 3 and c gets word 4. With 5 or more words,
  ''' for example 'u p x y z', a gets 'u p', b gets 'x y' and c gets everything from word 5 on
  ''' ('z').
  ''' </summary>
  Public Sub LongTo3Advance(ByVal LongString As String, _
                            ByRef c As String, _
                            ByRef b As String, _
                            ByRef a As String)
    Dim b1 As String
    Dim c1 As String
    Dim C2 As String
    Dim b2 As String
    Dim a1 As String
    Dim a2 As String

    ' LongTo3 leaves an output untouched when its field is absent, so these start empty to make
    ' missing fields come back blank.
    b1 = ""
    c1 = ""
    a1 = ""
    b2 = ""
    C2 = ""
    a2 = ""
    '-----------------------------
    Call LongTo3(LongString, c1, b1, a1)
    If InStr(c1, " ") > 0 Then
      '-- url with/without password and/or port---------
      Call LongTo3(c1, a2, C2, b2)
    Else
      a2 = ""
      C2 = ""
      b2 = ""
    End If
    If b2 = "" Then
      '-- No password and no port ----
      a = a1
      b = b1
      c = c1
      Exit Sub
    End If
    '-- have password but no port -------------
    If C2 = "" Then
      a = a1 & " " & b1
      b = c1
      c = b2
      Exit Sub
    End If
    '-- have password and port ----------------
    If a2 = "" Then
      a = a1 & " " & b1
      b = b2
      c = C2

      Exit Sub
    End If
    a = a1 & " " & b1
    b = b2 & " " & C2
    c = a2

  End Sub
  ''' <summary>
  ''' Returns the first word in a, the second in b and everything after the second space in c.
  ''' Outputs that are not reached keep the caller's values. Because LongString is ByRef, the caller
  ''' also gets it back trimmed with runs of spaces collapsed. Example: 'x  y z w' gives a 'x', b
  ''' 'y' and c 'z w'.
  ''' </summary>
  Public Sub LongTo3(ByRef LongString As String, _
                     ByRef c As String, _
                     ByRef b As String, _
                     ByRef a As String)
    Dim J As Short
    Dim J1 As Short
    Dim J2 As Short
    '--------------------------------
    LongString = Trim(LongString)
    ' Each pass halves every run of spaces, so eleven passes reduce any run of up to 2048 spaces
    ' to one. Tabs are not touched.
    For J = 0 To 10
      LongString = Replace(LongString, "  ", " ")
    Next J
    '-------------------------
    If LongString = "" Then Exit Sub
    '--looking for space separator---
    J1 = InStr(1, LongString, " ")
    If J1 = 0 Then
      a = LongString
      Exit Sub
    End If
    a = Mid(LongString, 1, J1 - 1)
    J2 = J1
    J2 = InStr(J2 + 1, LongString, " ")
    If J2 = 0 Then
      b = Mid(LongString, J1 + 1, Len(LongString) - J1)
      Exit Sub
    End If
    b = Mid(LongString, J1 + 1, J2 - J1 - 1)
    c = Mid(LongString, J2 + 1, Len(LongString) - J2)

  End Sub

  ''' <summary>
  ''' Reverses Gim for values written as one thousands letter, the mark ׳, then more letters. The
  ''' letter before the mark is worth LetterValue times 1000, and each letter after it adds its
  ''' value. Example: 'ב׳קג' gives 2000 + 100 + 3 = 2103. Only the second character is checked for
  ''' the mark.
  ''' </summary>
  Public Function ArcGim(ByVal GimStr As String) As Short
    Dim K As Short
    Dim i1 As String()

    If GimStr.Substring(1, 1) <> "׳" Then
      ' Without the mark the function returns its default 0, and the message box appears only when
      ' ShowMsgBox is set.
      If ShowMsgBox Then MsgBox("ArcGim לא חושב")
    Else
      i1 = Split(GimStr, "׳")
      ArcGim = CShort(LetterValue(i1(0)) * 1000)
      For K = 0 To i1(1).Length - 1
        ArcGim = ArcGim + LetterValue(i1(1).Substring(K, 1))
      Next K
    End If
  End Function

  ''' <summary>
  ''' Maps one letter to its numeral value: 1-9, tens 10-90, hundreds 100-400. Final forms,
  ''' punctuation and longer strings fall to Case Else and count 0, so a ״ inside an ArcGim number
  ''' adds nothing.
  ''' </summary>
  Function LetterValue(ByVal Letter As String) As Short
    Select Case Letter
      Case ""
        LetterValue = 0
      Case "א"
        LetterValue = 1
      Case "ב"
        LetterValue = 2
      Case "ג"
        LetterValue = 3
      Case "ד"
        LetterValue = 4
      Case "ה"
        LetterValue = 5
      Case "ו"
        LetterValue = 6
      Case "ז"
        LetterValue = 7
      Case "ח"
        LetterValue = 8
      Case "ט"
        LetterValue = 9
      Case "י"
        LetterValue = 10
      Case "כ"
        LetterValue = 20
      Case "ל"
        LetterValue = 30
      Case "מ"
        LetterValue = 40
      Case "נ"
        LetterValue = 50
      Case "ס"
        LetterValue = 60
      Case "ע"
        LetterValue = 70
      Case "פ"
        LetterValue = 80
      Case "צ"
        LetterValue = 90
      Case "ק"
        LetterValue = 100
      Case "ר"
        LetterValue = 200
      Case "ש"
        LetterValue = 300
      Case "ת"
        LetterValue = 400

      Case Else
        LetterValue = 0
    End Select
  End Function

  ''' <summary>
  ''' Expands each octal digit from Oct into three bits. The length is therefore a multiple of 3 and
  ''' can start with up to two zeros. For example, 5 gives '101', and 9 (octal '11') gives '001001'.
  ''' </summary>
  Public Function Binary(ByVal Num As Short) As String
    Dim OctNum As String
    Dim Octdigit As String
    Dim I As Short

    OctNum = Oct(Num)
    Binary = ""
    For I = 0 To OctNum.Length - 1
      Octdigit = OctNum.Substring(I, 1)
      Select Case Octdigit
        Case "0"
          Binary = Binary & "000"
        Case "1"
          Binary = Binary & "001"
        Case "2"
          Binary = Binary & "010"
        Case "3"
          Binary = Binary & "011"
        Case "4"
          Binary = Binary & "100"
        Case "5"
          Binary = Binary & "101"
        Case "6"
          Binary = Binary & "110"
        Case "7"
          Binary = Binary & "111"
      End Select
    Next I
  End Function

  ''' <summary>
  ''' Writes a number as Hebrew letter numerals. Thousands become a letter plus ׳, and the rest is
  ''' filled greedily from the largest letter value down. Then 15 and 16 are respelled and the ״ or
  ''' ׳ mark is added. Values above 9999 give '####', and 0 gives a fixed phrase. Negative numbers
  ''' are formatted by their absolute value and get '-' appended.
  ''' </summary>
  Public Function Gim(ByVal Number As Short) As String
    Dim I As Short
    Dim GimNumbers(22) As String
    Dim GimNumStr As String
    Dim NumStr As String
    Dim Letters As String
    Dim iL1 As Short
    Dim GN As Short
    Dim iGim As Short
    Dim Tav As Short
    Dim GimN As Short
    Dim GimRest As Short

    GimNumStr = ""
    NumStr = ""
    GimN = Number
    If GimN > 9999 Then
      NumStr = "####"
    ElseIf GimN = 0 Then
      NumStr = "לפני הבריאה"
    Else
      If GimN < 0 Then
        iGim = -1
        GimN = Math.Abs(GimN)
      End If
      Letters = "אבגדהוזחטיכלמנסעפצקרשת"

      For I = 1 To 9 '   -- create the letter values
        GimNumbers(I) = CStr(I)
      Next I
      For I = 1 To 9
        GimNumbers(I + 9) = CStr(I * 10)
      Next I
      For I = 1 To 4
        GimNumbers(I + 18) = CStr(I * 100)
      Next I

      Tav = CShort(Int(GimN / 1000))
      If Tav >= 1 Then GimNumStr = Mid(Letters, Tav, 1) & "׳" ' -- alfim
      GimRest = CShort(GimN Mod 1000)

      ' Exact thousands give a fixed word (after the thousands letter when above 1000) and skip
      ' the mark placement.
      If GimRest = 0 Then
        If Tav = 1 Then NumStr = " אלף"
        If Tav > 1 Then NumStr = GimNumStr & " אלפים"
        If iGim = -1 Then NumStr = NumStr & "-"
      Else
        ' Taking one ת here lets the loop take a second one, so 800 to 999 use two ת. The loop
        ' alone uses each value at most once.
        If GimRest >= 400 Then
          GimNumStr = GimNumStr & "ת"
          GimRest = CShort(GimRest - 400)
        End If
        ' Walks the values from 400 (index 22) down to 1, and appends each letter whose value
        ' still fits.
        iL1 = 22
        Do
          GN = CShort(GimNumbers(iL1))
          If iL1 = 0 Then Exit Do
          If GimRest >= GN Then
            GimNumStr = GimNumStr & Mid(Letters, iL1, 1)
            GimRest = GimRest - GN
          End If
          iL1 -= 1
        Loop
        ' The greedy walk spells 15 and 16 as י plus ה or ו, and these endings are rewritten as ט
        ' plus ו or ז.
        If Len(GimNumStr) > 1 Then
          If Mid(GimNumStr, Len(GimNumStr), 1) = "ה" And _
                Mid(GimNumStr, Len(GimNumStr) - 1, 1) = "י" Then
            GimNumStr = Left(GimNumStr, Len(GimNumStr) - 2) & "טו"
          End If
          If Mid(GimNumStr, Len(GimNumStr), 1) = "ו" And _
                Mid(GimNumStr, Len(GimNumStr) - 1, 1) = "י" Then
            GimNumStr = Left(GimNumStr, Len(GimNumStr) - 2) & "טז"
          End If
        End If
        ' Tav is reused as the position of ׳, or 0 if there is none, so Len - Tav counts the
        ' letters after the thousands mark. Two or more letters get ״ before the last one, and
        ' exactly one gets a trailing ׳. Example: 1234 builds 'א׳רלד', Tav is 2 with 3 letters
        ' after, giving 'א׳רל״ד'.
        Tav = CShort(InStr(GimNumStr, "׳"))
        If Len(GimNumStr) - Tav >= 2 Then _
            GimNumStr = Left(GimNumStr, Len(GimNumStr) - 1) & "״" & Right(GimNumStr, 1)
        If Len(GimNumStr) - Tav = 1 Then GimNumStr = GimNumStr & "׳"
        NumStr = GimNumStr
        If iGim = -1 Then NumStr = NumStr & "-"
      End If
    End If
    Gim = NumStr

  End Function

  Public Function TimeString_To_Hours(ByVal MyTimeString As String) As Single
    Dim MyTimeArray() As String
    Dim I As Short

    MyTimeArray = Split(MyTimeString, ":")

    TimeString_To_Hours = 0

    For I = 0 To UBound(MyTimeArray)
      TimeString_To_Hours = CSng(TimeString_To_Hours + Val(MyTimeArray(I)) / 24 / Math.Pow(60, I))
    Next

  End Function

  ''' <summary>
  ''' Characters with codes below 256 are re-read with Asc in the system code page. Codes 224-250
  ''' shift by 1264, so 224 becomes 1488 and 250 becomes 1514. The quote, caret and colon codes
  ''' become fixed codes, and higher characters pass through unchanged.
  ''' </summary>
  Public Function AnsiToUnicode(ByRef a As String) As String
    Dim Kode As Short
    Dim Aw As String
    Dim J As Short
    '---------------------------------------------------------------------------
    AnsiToUnicode = ""
    For J = 1 To Len(a)
      Aw = Mid(a, J, 1)
      Kode = AscW(Aw)
      If Kode < 256 Then
        Kode = Asc(Aw)
        Select Case Kode
          Case 224 To 250
            Kode = CShort(Kode + 1264)
          Case 39
            Kode = 1523
          Case 34, 94
            Kode = 1524
          Case 58
            Kode = 1475
        End Select
      End If
      AnsiToUnicode = AnsiToUnicode & ChrW(Kode)
    Next J

  End Function

End Module
