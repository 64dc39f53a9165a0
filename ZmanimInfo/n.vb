' Holds shared string constants used as setting or field names, plus the two mode names Sunset and
' Sunrise. Each value repeats its constant's name without the CN_ or Mode_ prefix; the two
' Seconds_addition constants have no prefix and repeat their names in full.
Option Explicit On

Public Class N
    Private P As String = "٠١٢٣٤٥٦٧٨٩"

    ''' <summary>
    ''' Code that stores or compares against these values depends on the exact spelling, so editing
    ''' a value changes the text that callers see.
    ''' </summary>
    Public Const CN_ZmanName As String = "ZmanName"
    Public Const CN_FixedMinutesAddition As String = "FixedMinutesAddition"
    Public Const CN_RelativeHoursAddition As String = "RelativeHoursAddition"
    Public Const CN_RelHoursForDay As String = "RelHoursForDay"
    Public Const CN_ViewOption As String = "ViewOption"
    Public Const CN_ZmanDisplay As String = "ZmanDisplay"

    Public Const CN_PlaceHeightCal As String = "PlaceHeightCal"

    Public Const CN_SpecialLoaction As String = "SpecialLoaction"
    Public Const CN_sHebName As String = "sHebName"
    Public Const CN_sRegion As String = "sRegion"
    Public Const Mode_Sunset As String = "Sunset"
    Public Const Mode_Sunrise As String = "Sunrise"
    Public Const CN_BaseTime_Properties As String = "BaseTime_Properties"
    Public Const CN_StartTime_Properties As String = "StartTime_Properties"
    Public Const CN_EndTime_Properties As String = "EndTime_Properties"
    Public Const CN_Today_Is As String = "Today_Is"
    Public Const CN_Tommorow_Is As String = "Tommorow_Is"
    Public Const CN_Details As String = "Details"
    Public Const CN_Special_Day As String = "Special_Day"

    Public Const Seconds_addition_to_Sunrise As String = "Seconds_addition_to_Sunrise"
    Public Const Seconds_addition_to_Sunset As String = "Seconds_addition_to_Sunset"

End Class
