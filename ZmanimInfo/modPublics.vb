' Shared day-type codes and globals. SetDayProperties returns only codes 0, 1, 3, 4 and 7.
' CheckDayType accepts the composite codes 2, 5, 6 and 8 as patterns that match several of those
' day types.
Option Explicit On

Public Module modPublics

  Public Const SpDay_Chol As Byte = 0
  Public Const SpDay_CholHamoed As Byte = 1
  Public Const SpDay_CholOrCholHamoed As Byte = 2
  Public Const SpDay_Shabbath As Byte = 3
  Public Const SpDay_Chag As Byte = 4
  Public Const SpDay_ShabbathOrChag As Byte = 5
  Public Const SpDay_EveryDay As Byte = 6
  Public Const SpDay_Tzom As Byte = 7
  Public Const SpDay_TzomOrChol As Byte = 8

  Public Const JdNoView As Double = -1.0E-18
  ''' <summary>
  ''' When set, lets ArcGim show its message box for input without the mark.
  ''' </summary>
  Public ShowMsgBox As Boolean = False

  Public altitudeSunrise_Sunset() As Single = {-0.833, _
                                               -0.833, _
                                               -0.833, _
                                               -0.833, _
                                               -0.833, _
                                               -0.833, _
                                               -0.833, _
                                               -0.833, _
                                               -0.833, _
                                               -0.833, _
                                               -0.833, _
                                               -0.833}
  Public Special_altitude_Sunrise_Sunset As Boolean = False
  Private P As String = "٠١٢٣٤٥٦٧٨٩"
  ''' <summary>
  ''' Holds 1001 values, at indices 0 to 1000.
  ''' </summary>
  Public UTtimeArr(1000) As Double

End Module
