Option Strict Off
Option Explicit On

Namespace Risorse
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Public Class Icons
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    Friend Sub New()
        MyBase.New()
    End Sub
    
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.Risorse.Icons", GetType(Icons).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    Public Shared ReadOnly Property Quadrato_Giallo2bis() As Global.System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Quadrato_Giallo2bis", resourceCulture)
            Return CType(obj,Global.System.Drawing.Icon)
        End Get
    End Property
    
    Public Shared ReadOnly Property Quadrato_Verde2bis() As Global.System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Quadrato_Verde2bis", resourceCulture)
            Return CType(obj,Global.System.Drawing.Icon)
        End Get
    End Property
    
    Public Shared ReadOnly Property Quadrato_Blu2() As Global.System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Quadrato_Blu2", resourceCulture)
            Return CType(obj,Global.System.Drawing.Icon)
        End Get
    End Property
    
    Public Shared ReadOnly Property Quadrato_Giallo2() As Global.System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Quadrato_Giallo2", resourceCulture)
            Return CType(obj,Global.System.Drawing.Icon)
        End Get
    End Property
    
    Public Shared ReadOnly Property Cechio_GialloRosso() As Global.System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Cechio_GialloRosso", resourceCulture)
            Return CType(obj,Global.System.Drawing.Icon)
        End Get
    End Property
    
    Public Shared ReadOnly Property Quadrato_Rosso2() As Global.System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Quadrato_Rosso2", resourceCulture)
            Return CType(obj,Global.System.Drawing.Icon)
        End Get
    End Property
    
    Public Shared ReadOnly Property Quadrato_Verde2() As Global.System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Quadrato_Verde2", resourceCulture)
            Return CType(obj,Global.System.Drawing.Icon)
        End Get
    End Property
    
    Public Shared ReadOnly Property Cechio_VerdeRosso() As Global.System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Cechio_VerdeRosso", resourceCulture)
            Return CType(obj,Global.System.Drawing.Icon)
        End Get
    End Property
    
    Public Shared ReadOnly Property Download_01() As Global.System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Download_01", resourceCulture)
            Return CType(obj,Global.System.Drawing.Icon)
        End Get
    End Property
    
    Public Shared ReadOnly Property Download_03() As Global.System.Drawing.Icon
        Get
            Dim obj As Object = ResourceManager.GetObject("Download_03", resourceCulture)
            Return CType(obj,Global.System.Drawing.Icon)
        End Get
    End Property
End Class
End Namespace
