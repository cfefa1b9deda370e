Namespace Risorse

    '''<summary>
    '''  Classe di risorse fortemente tipizzata per la ricerca di stringhe localizzate e così via.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class IconsLocali

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New
        End Sub

        '''<summary>
        '''  Restituisce l'istanza di ResourceManager nella cache utilizzata da questa classe.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.IconsLocali", GetType(IconsLocali).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Esegue l'override della proprietà CurrentUICulture del thread corrente per tutte le
        '''  ricerche di risorse eseguite utilizzando questa classe di risorse fortemente tipizzata.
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

        Friend Shared ReadOnly Property Array() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Array", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Attribute() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Attribute", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property ByteString() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("ByteString", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property ClosedFolder() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("ClosedFolder", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property InputArgument() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("InputArgument", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Method() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Method", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Number() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Number", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Object_() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Object_", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property ObjectType() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("ObjectType", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property OpenFolder() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("OpenFolder", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property OutputArgument() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("OutputArgument", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Property_() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Property_", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Reference() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Reference", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property String_() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("String_", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Structure_() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Structure_", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property TBD() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("TBD", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Variable() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Variable", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property View() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("View", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property
    End Class
End Namespace
