Namespace Risorse
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Class TestiLoc
        
        Private Shared resourceMan As Global.System.Resources.ResourceManager
        
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo
        
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
        Friend Sub New()
            MyBase.New
        End Sub
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.TestiLoc", GetType(TestiLoc).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Connesso.
        '''</summary>
        Friend Shared ReadOnly Property Connesso() As String
            Get
                Return ResourceManager.GetString("Connesso", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Disconnesso.
        '''</summary>
        Friend Shared ReadOnly Property Disconnesso() As String
            Get
                Return ResourceManager.GetString("Disconnesso", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Mapping Gruppo.
        '''</summary>
        Friend Shared ReadOnly Property MappingGruppo() As String
            Get
                Return ResourceManager.GetString("MappingGruppo", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Mapping Server.
        '''</summary>
        Friend Shared ReadOnly Property MappingServer() As String
            Get
                Return ResourceManager.GetString("MappingServer", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to  Could not change name variable please check if the var name already exists..
        '''</summary>
        Friend Shared ReadOnly Property mnuAddVariabile_Click() As String
            Get
                Return ResourceManager.GetString("mnuAddVariabile_Click", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to  Could not add variable please check if the var name already exists..
        '''</summary>
        Friend Shared ReadOnly Property mnuAddVariabile_Click2() As String
            Get
                Return ResourceManager.GetString("mnuAddVariabile_Click2", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Writing variable {0}, new value {1}.
        '''</summary>
        Friend Shared ReadOnly Property ScritturaVariabileOPC() As String
            Get
                Return ResourceManager.GetString("ScritturaVariabileOPC", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
