Namespace My.Resources
    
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
