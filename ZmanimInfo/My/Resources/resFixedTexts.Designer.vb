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
End Namespace
