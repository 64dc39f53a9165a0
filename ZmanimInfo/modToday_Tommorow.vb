' Classifies a date and the day after it into SpDay_* codes and matches them against requested
' codes. SetDayProperties converts the date to a Hebrew date, fills a DayProperties record from
' the month, day, weekday and Hag's marker, and reduces the record to one code. TodayTomorrow runs
' it for both days. CheckTodayTomorrow then compares each result with its requested code through
' CheckDayType.
Option Explicit On

Module modToday_Tommorow
  Private P As String = "٠١٢٣٤٥٦٧٨٩"

  Public Function SetDayProperties(ByVal SelDate As Date, _
                                   ByVal Chool As Boolean, _
                                   ByVal TimeZone As Single) As Byte
    Dim DP As DayProperties
    Dim Hb As CSS.Hebrew_Date

    Dim DayTypeTemp As Byte
    Dim Hag_String As String
    Dim JewDayOfWeek As Byte
    Dim Month As Short
    '-----------------------------------------
    Hb = DateToHebrew_Date(SelDate, TimeZone)
    ' DayOfWeek is 0 for Sunday, so the scale runs from 1 (Sunday) to 7 (Saturday).
    JewDayOfWeek = CByte(SelDate.DayOfWeek + 1)
    Hag_String = Hag(Hb.Year, Hb.Month, Hb.Day, Chool)
    Month = Hb.Month
    ' In a leap year, months from 6 on are moved down by one so the Case numbers below apply. Leap
    ' month 7 is then checked as 6.
    If (IsLeap(Hb.Year)) And (Month >= 6) Then Month = CShort(Month - 1)
    With DP
      .Tzom = False
      Select Case Month
        Case 1 'tishrey
          ' Each fast rule has two checks: the usual date counts unless it is day 7, and a shifted
          ' date counts only on a given weekday. Examples are the 4th on day 1, or the 11th of
          ' Case 6 on day 5.
          If JewDayOfWeek <> 7 And Hb.Day = 3 Then DP.Tzom = True
          If JewDayOfWeek = 1 And Hb.Day = 4 Then DP.Tzom = True
        Case 4 'Teves
          If (Hb.Day = 10) Then DP.Tzom = True
        Case 6 'Adar
          If JewDayOfWeek <> 7 And Hb.Day = 13 Then DP.Tzom = True
          If JewDayOfWeek = 5 And Hb.Day = 11 Then DP.Tzom = True
        Case 10 ' Tamuz
          If JewDayOfWeek <> 7 And Hb.Day = 17 Then DP.Tzom = True
          If JewDayOfWeek = 1 And Hb.Day = 18 Then DP.Tzom = True
        Case 11 'Av
          If JewDayOfWeek <> 7 And Hb.Day = 9 Then DP.Tzom = True
          If JewDayOfWeek = 1 And Hb.Day = 10 Then DP.Tzom = True
      End Select
      .EveryDay = True
      .Shabbath = JewDayOfWeek = 7
      ' YomTov and CholHaMoed are set only when Hag returns exactly these strings.
      .YomTov = Hag_String = "חג"
      .ShabbathOrYomTov = .Shabbath Or .YomTov
      .CholHaMoed = (Hag_String = "חוה^מ") And (Not .Shabbath)
      .YomChol = (Not .ShabbathOrYomTov) And (Not .CholHaMoed)
      .YomCholOrCholHaMoed = .YomChol Or .CholHaMoed
      .YomCholOrTzom = .YomChol Or .Tzom
    End With
    ' The first true case wins. A Tzom day is reported as SpDay_Tzom even though YomChol is also
    ' true, and a YomTov on day 7 is reported as SpDay_Shabbath.
    Select Case True
      Case DP.Tzom : DayTypeTemp = SpDay_Tzom
      Case DP.YomChol : DayTypeTemp = SpDay_Chol
      Case DP.Shabbath : DayTypeTemp = SpDay_Shabbath
      Case DP.YomTov : DayTypeTemp = SpDay_Chag
      Case DP.CholHaMoed : DayTypeTemp = SpDay_CholHamoed
    End Select
    Return DayTypeTemp
  End Function

  Public Structure DayProperties
    Public YomChol As Boolean
    Public YomCholOrTzom As Boolean
    Public CholHaMoed As Boolean
    Public YomCholOrCholHaMoed As Boolean
    Public Shabbath As Boolean
    Public YomTov As Boolean
    Public Tzom As Boolean
    Public ShabbathOrYomTov As Boolean
    Public EveryDay As Boolean
  End Structure

  Private Function TodayTomorrow(ByVal SelDate As Date, _
                                 ByVal Chool As Boolean, _
                                 ByVal TimeZone As Single) _
  As Today_Tomorrow_DayType
    Dim TodayTom As Today_Tomorrow_DayType

    TodayTom.Today = SetDayProperties(SelDate, Chool, TimeZone)
    TodayTom.Tomorrow = SetDayProperties(SelDate.AddDays(1), Chool, TimeZone)
    Return TodayTom

  End Function
  Public Structure Today_Tomorrow_DayType
    Public Today As Byte
    Public Tomorrow As Byte
  End Structure

  Public Function CheckTodayTomorrow(ByVal TabToday As Byte, _
                                     ByVal TabTommorow As Byte, _
                                     ByVal SelDate As Date, _
                                     ByVal Chool As Boolean, _
                                     ByVal TimeZone As Single) As Boolean
    Dim DateProp As Today_Tomorrow_DayType

    ' Returns early when both requested codes are SpDay_EveryDay, skipping the Hebrew date work.
    If TabToday = SpDay_EveryDay And TabTommorow = SpDay_EveryDay Then
      Return True
    End If

    DateProp = TodayTomorrow(SelDate, Chool, TimeZone)
    Return CheckDayType(TabToday, DateProp.Today) And _
           CheckDayType(TabTommorow, DateProp.Tomorrow)

  End Function

  ''' <summary>
  ''' SchDayType is the requested pattern and MyDayType is an actual code, so an exact match always
  ''' passes. For example, pattern 5 accepts 3 and 4, and pattern 8 also accepts SpDay_CholHamoed.
  ''' </summary>
  Public Function CheckDayType(ByVal SchDayType As Byte, _
                               ByVal MyDayType As Byte) As Boolean
    If SchDayType = MyDayType Then Return True
    Select Case SchDayType
      Case SpDay_EveryDay
        Return True
      Case SpDay_ShabbathOrChag
        If MyDayType = SpDay_Shabbath Or MyDayType = SpDay_Chag Then Return True
      Case SpDay_CholOrCholHamoed
        If MyDayType = SpDay_Chol Or MyDayType = SpDay_CholHamoed Then Return True
      Case SpDay_TzomOrChol
        If MyDayType = SpDay_Chol Or MyDayType = SpDay_Tzom Or MyDayType = SpDay_CholHamoed Then Return True

    End Select
    Return False

  End Function

End Module
