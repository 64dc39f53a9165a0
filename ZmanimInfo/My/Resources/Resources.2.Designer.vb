Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")>  _
    Friend Class resFixedTexts
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Globalization.CultureInfo
        
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncallableCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ZmanimInfo.resFixedTexts", GetType(resFixedTexts).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property ChabadDays() As String
            Get
                Return ResourceManager.GetString("ChabadDays", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Day_Description() As String
            Get
                Return ResourceManager.GetString("Day_Description", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Mishnayot_Num() As String
            Get
                Return ResourceManager.GetString("Mishnayot_Num", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Parashot_14_Kinds() As String
            Get
                Return ResourceManager.GetString("Parashot_14_Kinds", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Parashot_Data() As String
            Get
                Return ResourceManager.GetString("Parashot_Data", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Rambam_1_Pereq() As String
            Get
                Return ResourceManager.GetString("Rambam_1_Pereq", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Rambam_3_Pereq() As String
            Get
                Return ResourceManager.GetString("Rambam_3_Pereq", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Rambam_613() As String
            Get
                Return ResourceManager.GetString("Rambam_613", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Shas_Names() As String
            Get
                Return ResourceManager.GetString("Shas_Names", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TanyaMeuberet() As String
            Get
                Return ResourceManager.GetString("TanyaMeuberet", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TanyaPshuta() As String
            Get
                Return ResourceManager.GetString("TanyaPshuta", resourceCulture)
            End Get
        End Property
    End Class
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")>  _
    Friend Class resZmanim_resx
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Globalization.CultureInfo
        
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncallableCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ZmanimInfo.resZmanim.resx", GetType(resZmanim_resx).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend Shared ReadOnly Property Eng_Default() As String
            Get
                Return ResourceManager.GetString("Eng_Default", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Etrog_Heb_Daily() As String
            Get
                Return ResourceManager.GetString("Etrog_Heb_Daily", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Heb_Default() As String
            Get
                Return ResourceManager.GetString("Heb_Default", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Kise_Rachamim() As String
            Get
                Return ResourceManager.GetString("Kise_Rachamim", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Kotel1() As String
            Get
                Return ResourceManager.GetString("Kotel1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Levana_Times() As String
            Get
                Return ResourceManager.GetString("Levana_Times", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Or_Hachaim() As String
            Get
                Return ResourceManager.GetString("Or_Hachaim", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tokatzinski() As String
            Get
                Return ResourceManager.GetString("Tokatzinski", resourceCulture)
            End Get
        End Property
    End Class
End Namespace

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
    
    Public Const Day_a_Month As String = "Day && Month"
    
    Public Const Day_a_Month_a_Year As String = "Day && Month && Year"
    
    Public Const Day_of_month As String = "Day of month"
    
    Public Const Day_of_week As String = "Day of week"
    
    Public Const Days_from_Hyear_start As String = "Days from Hyear start"
    
    Public Const Days_from_year_start As String = "Days from year start"
    
    Public Const Description As String = "Description"
    
    Public Const Description_Parasha As String = "Description && Parasha"
    
    Public Const End_Kiddush As String = "End Kiddush"
    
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
    
    Private P As String = "٠١٢٣٤٥٦٧٨٩"
End Class
