''' <summary>
''' The library's door for the program: each member hands on to the module function that does the
''' work.
''' </summary>
Public Class Gate
    ''' <summary>
    ''' Takes the user's name; it unlocks nothing.
    ''' </summary>
    Public Sub New(ByVal UserName As String)
    End Sub

    ''' <summary>
    ''' The built-in places (resGeneralData.WorldPlc).
    ''' </summary>
    Public Function GetdtLocations() As DataTable
        Return ConvertTextToDataTable(My.Resources.resGeneralData.WorldPlc)
    End Function

    ''' <summary>
    ''' The zmanim table the name selects: "כותל" is resZmanim_resx.Kotel1; any other name gives Nothing.
    ''' </summary>
    Public Function ZmanimTable(ByVal Name As String) As DataTable
        Select Case Name
            Case "כותל"
                Return Zmanim_Table_From_String(My.Resources.resZmanim_resx.Kotel1)
        End Select
        Return Nothing
    End Function

    Public Function JulDayToDate(ByVal JD As Double, ByVal TimeZone As Single) As Date
        Return JdToDate(JD, TimeZone)
    End Function

    Public Function DateToHebrew_Date(ByVal MyDate As Date, ByVal TimeZone As Single) As CSS.Hebrew_Date
        Return ModHebDate.DateToHebrew_Date(MyDate, TimeZone)
    End Function

    Public Function Keriah_Pereq_Pasuq(ByVal HebDate As CSS.Hebrew_Date, ByVal Chool As Boolean, ByVal TimeZone As Single, ByVal Eng As Boolean, ByVal Mukafin As Boolean) As DataTable
        Return ModHebDate.Keriah_Pereq_Pasuq(HebDate, Chool, TimeZone, Eng, Mukafin)
    End Function

    Public Function Content_Daily_Times(ByVal MyDate As Date, ByVal dtZmanim As DataTable, ByVal Place As CSS.PlaceProperties, ByVal DruidAshkenaz As Boolean, ByVal Parasha As Boolean, ByVal TextLanguage As Byte, ByVal Nusach As String) As DataTable
        Return modContent.Content_Daily_Times(MyDate, dtZmanim, Place, DruidAshkenaz, Parasha, TextLanguage, Nusach)
    End Function
End Class
