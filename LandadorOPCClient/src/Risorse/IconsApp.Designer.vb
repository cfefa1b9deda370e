Option Strict Off
Option Explicit On

Namespace Risorse
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Class IconsApp
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    Friend Sub New()
        MyBase.New()
    End Sub
    
    '<summary>
    '  Restituisce l'istanza di ResourceManager nella cache utilizzata da questa classe.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.IconsApp", GetType(IconsApp).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '<summary>
    '  Esegue l'override della proprietà CurrentUICulture del thread corrente per tutte le
    '  ricerche di risorse eseguite utilizzando questa classe di risorse fortemente tipizzata.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    '<summary>
    '  Consente di cercare un'icona localizzata di tipo System.Drawing.Icon.
    '</summary>
    Friend Shared ReadOnly Property _Object() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("_Object", resourceCulture)
            Return CType(obj,System.Drawing.Icon)
        End Get
    End Property
    
    '<summary>
    '  Consente di cercare un'icona localizzata di tipo System.Drawing.Icon.
    '</summary>
    Friend Shared ReadOnly Property Condizione() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Condizione", resourceCulture)
            Return CType(obj,System.Drawing.Icon)
        End Get
    End Property
    
    '<summary>
    '  Consente di cercare un'icona localizzata di tipo System.Drawing.Icon.
    '</summary>
    Friend Shared ReadOnly Property Evento() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Evento", resourceCulture)
            Return CType(obj,System.Drawing.Icon)
        End Get
    End Property
    
    '<summary>
    '  Consente di cercare un'icona localizzata di tipo System.Drawing.Icon.
    '</summary>
    Friend Shared ReadOnly Property Pc_17() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Pc_17", resourceCulture)
            Return CType(obj,System.Drawing.Icon)
        End Get
    End Property
    
    '<summary>
    '  Consente di cercare un'icona localizzata di tipo System.Drawing.Icon.
    '</summary>
    Friend Shared ReadOnly Property Variable() As System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Variable", resourceCulture)
            Return CType(obj,System.Drawing.Icon)
        End Get
    End Property
End Class
End Namespace
