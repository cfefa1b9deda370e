Namespace Risorse

    '''<summary>
    '''  Classe di risorse fortemente tipizzata per la ricerca di stringhe localizzate e così via.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class IconsNet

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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.IconsNet", GetType(IconsNet).Assembly)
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

        Friend Shared ReadOnly Property Conn_05() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Conn_05", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Device_01() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Device_01", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Device_02() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Device_02", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property LockClose() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("LockClose", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property LockOpen() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("LockOpen", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Network_04() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Network_04", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Network_05() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Network_05", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Pc_17() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Pc_17", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Quadrato_Blu() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Quadrato_Blu", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property

        Friend Shared ReadOnly Property Search_01() As Global.System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Search_01", resourceCulture)
                Return CType(obj, Global.System.Drawing.Icon)
            End Get
        End Property
    End Class
End Namespace
