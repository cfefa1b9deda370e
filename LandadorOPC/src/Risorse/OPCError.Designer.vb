Option Strict Off
Option Explicit On
Namespace Risorse
'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
Friend Class OPCError
    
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
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.OPCError", GetType(OPCError).Assembly)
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
    '''  Looks up a localized string similar to connection already advised.
    '''</summary>
    Friend Shared ReadOnly Property CONNECT_E_ADVISELIMIT() As String
        Get
            Return ResourceManager.GetString("CONNECT_E_ADVISELIMIT", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to cannot connect now, notifications not expected.
    '''</summary>
    Friend Shared ReadOnly Property CONNECT_E_CANNOTCONNECT() As String
        Get
            Return ResourceManager.GetString("CONNECT_E_CANNOTCONNECT", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to no connection has been made on this advise connection.
    '''</summary>
    Friend Shared ReadOnly Property CONNECT_E_NOCONNECTION() As String
        Get
            Return ResourceManager.GetString("CONNECT_E_NOCONNECTION", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to connect this one (instead of last one).
    '''</summary>
    Friend Shared ReadOnly Property CONNECT_E_OVERRIDDEN() As String
        Get
            Return ResourceManager.GetString("CONNECT_E_OVERRIDDEN", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to read or write not allowed to this item.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_BADRIGHTS() As String
        Get
            Return ResourceManager.GetString("OPC_E_BADRIGHTS", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to you are trying to write to an item but trying to write the wrong type of value to it. This error might also imply that the data type specified for the item was not a valid data type for OPC. You will need to re-add the item with another data type (even VT_EMPTY) so that the server will supply you...
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_BADTYPE() As String
        Get
            Return ResourceManager.GetString("OPC_E_BADTYPE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to server is deferring processing and it requests that you do not make calls into the server.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_BUSY() As String
        Get
            Return ResourceManager.GetString("OPC_E_BUSY", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to the item has no deadband.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_DEADBANDNOTSET() As String
        Get
            Return ResourceManager.GetString("OPC_E_DEADBANDNOTSET", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to the item does not support deadband.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_DEADBANDNOTSUPPORTED() As String
        Get
            Return ResourceManager.GetString("OPC_E_DEADBANDNOTSUPPORTED", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to a group by this name is already present in this server instance.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_DUPLICATENAME() As String
        Get
            Return ResourceManager.GetString("OPC_E_DUPLICATENAME", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to invalid property id.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_INVALID_PID() As String
        Get
            Return ResourceManager.GetString("OPC_E_INVALID_PID", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to invalid branch name.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_INVALIDBRANCHNAME() As String
        Get
            Return ResourceManager.GetString("OPC_E_INVALIDBRANCHNAME", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to invalid config file.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_INVALIDCONFIGFILE() As String
        Get
            Return ResourceManager.GetString("OPC_E_INVALIDCONFIGFILE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to invalid continuation point.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_INVALIDCONTINUATIONPOINT() As String
        Get
            Return ResourceManager.GetString("OPC_E_INVALIDCONTINUATIONPOINT", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to invalid filter.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_INVALIDFILTER() As String
        Get
            Return ResourceManager.GetString("OPC_E_INVALIDFILTER", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to this handle was not issued by the server for this group or item.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_INVALIDHANDLE() As String
        Get
            Return ResourceManager.GetString("OPC_E_INVALIDHANDLE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to item is not available and the server refuses to accept it.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_INVALIDITEMID() As String
        Get
            Return ResourceManager.GetString("OPC_E_INVALIDITEMID", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to server cannot meet the requested time.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_INVALIDTIME() As String
        Get
            Return ResourceManager.GetString("OPC_E_INVALIDTIME", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to buffering is not supported.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_NOBUFFERING() As String
        Get
            Return ResourceManager.GetString("OPC_E_NOBUFFERING", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to the server does not have information about the requested object.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_NOINFO() As String
        Get
            Return ResourceManager.GetString("OPC_E_NOINFO", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to item not found.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_NOTFOUND() As String
        Get
            Return ResourceManager.GetString("OPC_E_NOTFOUND", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to server does not support the given method.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_NOTSUPPORTED() As String
        Get
            Return ResourceManager.GetString("OPC_E_NOTSUPPORTED", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to we do not accept public groups on this server instance.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_PUBLIC() As String
        Get
            Return ResourceManager.GetString("OPC_E_PUBLIC", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to value is out of range.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_RANGE() As String
        Get
            Return ResourceManager.GetString("OPC_E_RANGE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to update data rates were not specified on the item. The server has no default to give, so it refused to add it.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_RATENOTSET() As String
        Get
            Return ResourceManager.GetString("OPC_E_RATENOTSET", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to the given item id is not known to the server.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_UNKNOWNITEMID() As String
        Get
            Return ResourceManager.GetString("OPC_E_UNKNOWNITEMID", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to unknown access path.
    '''</summary>
    Friend Shared ReadOnly Property OPC_E_UNKNOWNPATH() As String
        Get
            Return ResourceManager.GetString("OPC_E_UNKNOWNPATH", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to condition was already acked by another client.
    '''</summary>
    Friend Shared ReadOnly Property OPC_S_ALREADYACKED() As String
        Get
            Return ResourceManager.GetString("OPC_S_ALREADYACKED", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to the value was accepted with clamping.
    '''</summary>
    Friend Shared ReadOnly Property OPC_S_CLAMP() As String
        Get
            Return ResourceManager.GetString("OPC_S_CLAMP", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to data queue overflow (some data lost).
    '''</summary>
    Friend Shared ReadOnly Property OPC_S_DATAQUEUEOVERFLOW() As String
        Get
            Return ResourceManager.GetString("OPC_S_DATAQUEUEOVERFLOW", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to device was in use, setting processed anyway.
    '''</summary>
    Friend Shared ReadOnly Property OPC_S_INUSE() As String
        Get
            Return ResourceManager.GetString("OPC_S_INUSE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to invalid buffer time.
    '''</summary>
    Friend Shared ReadOnly Property OPC_S_INVALIDBUFFERTIME() As String
        Get
            Return ResourceManager.GetString("OPC_S_INVALIDBUFFERTIME", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to invalid max data size.
    '''</summary>
    Friend Shared ReadOnly Property OPC_S_INVALIDMAXSIZE() As String
        Get
            Return ResourceManager.GetString("OPC_S_INVALIDMAXSIZE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to the value is accepted, but the update rate is changed.
    '''</summary>
    Friend Shared ReadOnly Property OPC_S_UNSUPPORTEDRATE() As String
        Get
            Return ResourceManager.GetString("OPC_S_UNSUPPORTEDRATE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to the specified category contains a duplicate filters (or subcategories).
    '''</summary>
    Friend Shared ReadOnly Property OPCCPX_E_FILTER_DUPLICATE() As String
        Get
            Return ResourceManager.GetString("OPCCPX_E_FILTER_DUPLICATE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to a filter value contains an invalid item id.
    '''</summary>
    Friend Shared ReadOnly Property OPCCPX_E_FILTER_ERROR() As String
        Get
            Return ResourceManager.GetString("OPCCPX_E_FILTER_ERROR", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to a filter value is not of a type supported by the requested condition.
    '''</summary>
    Friend Shared ReadOnly Property OPCCPX_E_FILTER_INVALID() As String
        Get
            Return ResourceManager.GetString("OPCCPX_E_FILTER_INVALID", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to the data type of a buffered item has changed.
    '''</summary>
    Friend Shared ReadOnly Property OPCCPX_E_TYPE_CHANGED() As String
        Get
            Return ResourceManager.GetString("OPCCPX_E_TYPE_CHANGED", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to the filter resulted in no data being passed to the client.
    '''</summary>
    Friend Shared ReadOnly Property OPCCPX_S_FILTER_NO_DATA() As String
        Get
            Return ResourceManager.GetString("OPCCPX_S_FILTER_NO_DATA", resourceCulture)
        End Get
    End Property
End Class
End Namespace
