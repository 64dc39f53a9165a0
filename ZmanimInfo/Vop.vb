''' <summary>
''' Holds named string constants for display and formatting choices: calendar kinds, orderings of
''' day, month and year, 12- and 24-hour time styles, study schedules, and keys prefixed with tak.
''' Most values read as the option's label, while the values in the tak group repeat their names
''' exactly, underscores and case included. Because these are Const, each value is copied at compile
''' time into any code that references it, so changing a value means rebuilding those callers.
''' </summary>
Public Class Vop
    
    Public Const Begin_Kiddush_3 As String = "Begin Kiddush 3"
    
    Public Const Begin_Kiddush_7 As String = "Begin Kiddush 7"
    
    Public Const cCivil As String = "Civil"
    
    Public Const cHebrew As String = "Hebrew"
    
    Public Const cLimudim As String = "Limudim"
    
    Public Const cTime As String = "Time"
    
    Public Const Daf_Yerushalmi As String = "Daf Yerushalmi"
    
    Public Const Daf_Yomi_Bably As String = "Daf Yomi Bably"
    
    Public Const Daily_Mishna_Yomit As String = "Mishna Yomit"
    
    ''' <summary>
    ''' Both ampersands are part of the value. Where a caption treats a single ampersand as an
    ''' access-key marker, the pair shows as one ampersand. The same holds for the other values
    ''' below that contain "&amp;&amp;".
    ''' </summary>
    Public Const Day_a_Month As String = "Day && Month"
    
    Public Const Day_a_Month_a_Year As String = "Day && Month && Year"
    
    Public Const Day_of_month As String = "Day of month"
    
    Public Const Day_of_week As String = "Day of week"
    
    Public Const Days_from_Hyear_start As String = "Days from Hyear start"
    
    Public Const Days_from_year_start As String = "Days from year start"
    
    Public Const Description As String = "Description"
    
    Public Const Description_Parasha As String = "Description && Parasha"
    
    Public Const End_Kiddush As String = "End Kiddush"
    
    ''' <summary>
    ''' The 12h set has five labels: closest minute, next minute, previous minute, with seconds, and
    ''' quarter fractions. The 24h set below repeats them under its own prefix.
    ''' </summary>
    Public Const h12h_Closest_minute As String = "12h Closest minute"
    
    Public Const h12h_Next_minute As String = "12h Next minute"
    
    Public Const h12h_Previous_mintue As String = "12h Previous mintue"
    
    Public Const h12h_with_seconds As String = "12h with seconds"
    
    Public Const h12h1_4_1_2_3_4 As String = "12h ¼ ½ ¾"
    
    Public Const h24h_Closest_minute As String = "24h Closest minute"
    
    Public Const h24h_Next_minute As String = "24h Next minute"
    
    Public Const h24h_Previous_mintue As String = "24h Previous mintue"
    
    Public Const h24h_with_seconds As String = "24h with seconds"
    
    Public Const h24h1_4_1_2_3_4 As String = "24h ¼ ½ ¾"
    
    Public Const FixedText As String = "Fixed Text"
    
    Public Const Kriat_Hatora As String = "Kriat Hatora"
    
    Public Const Molad As String = "Molad"
    
    Public Const Month As String = "Month"
    
    Public Const Month_a_Day As String = "Month && Day"
    
    Public Const Month_a_Day_a_Year As String = "Month && Day && Year"
    
    Public Const Parasha As String = "Parasha"
    
    Public Const Personal As String = "Personal"
    
    Public Const RelativeHour As String = "Relative Hour"
    
    Public Const Sefirat_Haomer As String = "Sefirat Haomer"
    
    Public Const Tachanun As String = "Tachanun"
    
    ''' <summary>
    ''' Unlike the other tak constants, this name and its value both start with a capital T.
    ''' </summary>
    Public Const Tak_Alot As String = "Tak_Alot"
    
    Public Const tak_Mg As String = "tak_Mg"
    
    Public Const tak_Motzae As String = "tak_Motzae"
    
    Public Const tak_Sof_KS As String = "tak_Sof_KS"
    
    Public Const tak_Sunrise As String = "tak_Sunrise"
    
    Public Const tak_Sunset As String = "tak_Sunset"
    
    Public Const Weekly_Daf_Yomi As String = "Weekly Daf Yomi"
    
    Public Const Weekly_Mishna_Yomit As String = "Weekly Mishna Yomit"
    
    Public Const Weeks_numbers As String = "Weeks numbers"
    
    Public Const Year As String = "Year"
    
    ''' <summary>
    ''' The ten Arabic-Indic digits, zero to nine, are the same text that ParsiNumbers indexes by
    ''' digit value.
    ''' </summary>
    Private P As String = "٠١٢٣٤٥٦٧٨٩"
End Class
