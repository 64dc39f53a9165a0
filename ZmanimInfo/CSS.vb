''' <summary>
''' The structures that the modules and the program share.
''' </summary>
Public Class CSS

    Public Structure Hebrew_Date
        Dim Day As Short
        Dim Month As Short
        Dim Year As Short
        Dim Hours As Double
    End Structure

    Public Structure PlaceProperties
        Dim HebName As String
        Dim EngName As String
        ''' <summary>
        ''' Positive west and negative east of Greenwich, as PlaceDataByNumber sets it (Jerusalem
        ''' -35.225, New York 73.949); SunData and RisingTransitSetting subtract it from the
        ''' sidereal angle.
        ''' </summary>
        Dim nLongitude As Single
        Dim nLatitude As Single
        Dim nTimeZone As Single
        ''' <summary>
        ''' SunData rounds it with CShort and passes it to NJDTLD next to nTimeZone.
        ''' </summary>
        Dim nSummer As Single
        Dim iHeight As Integer
        Dim iCandleLight As Integer
        Dim sRegion As String 'Israel הארץ
        Dim sTag As String
        ''' <summary>
        ''' Kept as text: Str_To_PlaceData copies fields 7 and 8 of a tab-separated line into this
        ''' field and the next one without parsing them.
        ''' </summary>
        Dim Seconds_addition_to_Sunrise As String
        Dim Seconds_addition_to_Sunset As String
    End Structure

    ''' <summary>
    ''' Degrees throughout. SunData fills it with Altitude = GeoAltitude + Parallax + Refraction,
    ''' and sets the last two to 0 when GeoAltitude is below -0.85.
    ''' </summary>
    Public Structure StarData
        Dim GeoAltitude As Double
        Dim Altitude As Double
        Dim Refraction As Double
        Dim Azimuth As Double
        Dim Parallax As Double
        Dim Declination As Double
        Dim RightAscension As Double
        Dim HourAngle As Double
    End Structure

    Public Structure BaseTime
        Dim Type As String
        Dim SetOrRiseAltitude As Double
        Dim JD As Double
        Dim ConsiderLocationAlt As Boolean
        Dim Num As Double
    End Structure

    Public Structure Book
        Dim Name As String
        Dim NumberPages As Short
        Dim PageNum1 As Boolean
    End Structure

    Public Structure StringAndNumber
        Dim Str As String
        Dim Num As Short
    End Structure

    Public Structure StringAndNumberAndBoolean
        Dim Str As String
        Dim Num As Short
        Dim Bool As Boolean
    End Structure

    Public Structure Date_And_Message
        Dim dDate As Date
        Dim tText As String
    End Structure

End Class
