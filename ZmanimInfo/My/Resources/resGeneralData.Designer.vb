Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")>  _
    Friend Class resGeneralData

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("ZmanimInfo.resGeneralData", GetType(resGeneralData).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property Tokatzinski() As String
            Get
                Return ResourceManager.GetString("Tokatzinski", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WorldPlc() As String
            Get
                Return ResourceManager.GetString("WorldPlc", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
