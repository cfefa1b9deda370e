Option Strict Off
Option Explicit On
Namespace Risorse
'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
Friend Class TestiDLL
    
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
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.TestiDLL", GetType(TestiDLL).Assembly)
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
    '''  Looks up a localized string similar to Codice :.
    '''</summary>
    Friend Shared ReadOnly Property CodiceDiErrore() As String
        Get
            Return ResourceManager.GetString("CodiceDiErrore", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to COMM_FAILURE.
    '''</summary>
    Friend Shared ReadOnly Property COMM_FAILURE() As String
        Get
            Return ResourceManager.GetString("COMM_FAILURE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Errore di comunicazione con il PLC.
    '''</summary>
    Friend Shared ReadOnly Property ComunicazioneErrore() As String
        Get
            Return ResourceManager.GetString("ComunicazioneErrore", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Configuration Error.
    '''</summary>
    Friend Shared ReadOnly Property CONFIG_ERROR() As String
        Get
            Return ResourceManager.GetString("CONFIG_ERROR", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Connessione manuale.
    '''</summary>
    Friend Shared ReadOnly Property ConnManuale() As String
        Get
            Return ResourceManager.GetString("ConnManuale", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to DEVICE_FAILURE.
    '''</summary>
    Friend Shared ReadOnly Property DEVICE_FAILURE() As String
        Get
            Return ResourceManager.GetString("DEVICE_FAILURE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Di.
    '''</summary>
    Friend Shared ReadOnly Property Di() As String
        Get
            Return ResourceManager.GetString("Di", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to EGU_EXCEEDED.
    '''</summary>
    Friend Shared ReadOnly Property EGU_EXCEEDED() As String
        Get
            Return ResourceManager.GetString("EGU_EXCEEDED", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Quality Error.
    '''</summary>
    Friend Shared ReadOnly Property ERROR_QUALITY_VALUE() As String
        Get
            Return ResourceManager.GetString("ERROR_QUALITY_VALUE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Gruppo.
    '''</summary>
    Friend Shared ReadOnly Property Gruppo() As String
        Get
            Return ResourceManager.GetString("Gruppo", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Gruppo non Connesso.
    '''</summary>
    Friend Shared ReadOnly Property GruppoNonConnesso() As String
        Get
            Return ResourceManager.GetString("GruppoNonConnesso", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to In Errore.
    '''</summary>
    Friend Shared ReadOnly Property InErrore() As String
        Get
            Return ResourceManager.GetString("InErrore", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to In Funzione.
    '''</summary>
    Friend Shared ReadOnly Property InFunzione() As String
        Get
            Return ResourceManager.GetString("InFunzione", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to LAST_KNOWN.
    '''</summary>
    Friend Shared ReadOnly Property LAST_KNOWN() As String
        Get
            Return ResourceManager.GetString("LAST_KNOWN", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to LAST_USABLE.
    '''</summary>
    Friend Shared ReadOnly Property LAST_USABLE() As String
        Get
            Return ResourceManager.GetString("LAST_USABLE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to LIMIT_CONST.
    '''</summary>
    Friend Shared ReadOnly Property LIMIT_CONST() As String
        Get
            Return ResourceManager.GetString("LIMIT_CONST", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to LIMIT_HIGH.
    '''</summary>
    Friend Shared ReadOnly Property LIMIT_HIGH() As String
        Get
            Return ResourceManager.GetString("LIMIT_HIGH", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to LIMIT_LOW.
    '''</summary>
    Friend Shared ReadOnly Property LIMIT_LOW() As String
        Get
            Return ResourceManager.GetString("LIMIT_LOW", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to LOCAL_OVERRIDE.
    '''</summary>
    Friend Shared ReadOnly Property LOCAL_OVERRIDE() As String
        Get
            Return ResourceManager.GetString("LOCAL_OVERRIDE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Modalità Test.
    '''</summary>
    Friend Shared ReadOnly Property ModalitàTest() As String
        Get
            Return ResourceManager.GetString("ModalitàTest", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Errore di enumerazione della rete in Server OPC.
    '''</summary>
    Friend Shared ReadOnly Property NetBrowseErrEnumerazione() As String
        Get
            Return ResourceManager.GetString("NetBrowseErrEnumerazione", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to non Configurato.
    '''</summary>
    Friend Shared ReadOnly Property NonConfigurato() As String
        Get
            Return ResourceManager.GetString("NonConfigurato", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Non connesso.
    '''</summary>
    Friend Shared ReadOnly Property NonConnesso() As String
        Get
            Return ResourceManager.GetString("NonConnesso", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to NOT_CONNECTED.
    '''</summary>
    Friend Shared ReadOnly Property NOT_CONNECTED() As String
        Get
            Return ResourceManager.GetString("NOT_CONNECTED", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Readable.
    '''</summary>
    Friend Shared ReadOnly Property OPC_ACCESS_RIGHTS_READABLE() As String
        Get
            Return ResourceManager.GetString("OPC_ACCESS_RIGHTS_READABLE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Read-Writeable.
    '''</summary>
    Friend Shared ReadOnly Property OPC_ACCESS_RIGHTS_READWRITEABLE() As String
        Get
            Return ResourceManager.GetString("OPC_ACCESS_RIGHTS_READWRITEABLE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Unknown.
    '''</summary>
    Friend Shared ReadOnly Property OPC_ACCESS_RIGHTS_UNKNOWN() As String
        Get
            Return ResourceManager.GetString("OPC_ACCESS_RIGHTS_UNKNOWN", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Writeable.
    '''</summary>
    Friend Shared ReadOnly Property OPC_ACCESS_RIGHTS_WRITEABLE() As String
        Get
            Return ResourceManager.GetString("OPC_ACCESS_RIGHTS_WRITEABLE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Impossibile aggiungere BrowseItems. Se il problema persiste contattare il produttore..
    '''</summary>
    Friend Shared ReadOnly Property OPCGroupCollection_Add1() As String
        Get
            Return ResourceManager.GetString("OPCGroupCollection_Add1", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Impossibile aggiungere BrowseItems .
    '''</summary>
    Friend Shared ReadOnly Property OPCGroupCollection_Add2() As String
        Get
            Return ResourceManager.GetString("OPCGroupCollection_Add2", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Impossibile aggiungere proprietà.
    '''</summary>
    Friend Shared ReadOnly Property OPCItemCollection_Add1() As String
        Get
            Return ResourceManager.GetString("OPCItemCollection_Add1", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to OUT_OF_SERVICE.
    '''</summary>
    Friend Shared ReadOnly Property OUT_OF_SERVICE() As String
        Get
            Return ResourceManager.GetString("OUT_OF_SERVICE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Ora Locale.
    '''</summary>
    Friend Shared ReadOnly Property PCLocale() As String
        Get
            Return ResourceManager.GetString("PCLocale", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to QUALITY_BAD.
    '''</summary>
    Friend Shared ReadOnly Property QUALITY_BAD() As String
        Get
            Return ResourceManager.GetString("QUALITY_BAD", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Good.
    '''</summary>
    Friend Shared ReadOnly Property QUALITY_GOOD() As String
        Get
            Return ResourceManager.GetString("QUALITY_GOOD", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Uncertain.
    '''</summary>
    Friend Shared ReadOnly Property QUALITY_UNCERTAIN() As String
        Get
            Return ResourceManager.GetString("QUALITY_UNCERTAIN", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Errore di Refresh.
    '''</summary>
    Friend Shared ReadOnly Property RefreshError() As String
        Get
            Return ResourceManager.GetString("RefreshError", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to SENSOR_FAILURE.
    '''</summary>
    Friend Shared ReadOnly Property SENSOR_FAILURE() As String
        Get
            Return ResourceManager.GetString("SENSOR_FAILURE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to SENSOR_NOT_ACCURATE.
    '''</summary>
    Friend Shared ReadOnly Property SENSOR_NOT_ACCURATE() As String
        Get
            Return ResourceManager.GetString("SENSOR_NOT_ACCURATE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Server non Connesso.
    '''</summary>
    Friend Shared ReadOnly Property ServerNonConnesso() As String
        Get
            Return ResourceManager.GetString("ServerNonConnesso", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Server Non Connesso.
    '''</summary>
    Friend Shared ReadOnly Property ServerNonConnesso2() As String
        Get
            Return ResourceManager.GetString("ServerNonConnesso2", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Sospeso.
    '''</summary>
    Friend Shared ReadOnly Property Sospeso() As String
        Get
            Return ResourceManager.GetString("Sospeso", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to SUB_NORMAL.
    '''</summary>
    Friend Shared ReadOnly Property SUB_NORMAL() As String
        Get
            Return ResourceManager.GetString("SUB_NORMAL", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Subscription.
    '''</summary>
    Friend Shared ReadOnly Property Subscription() As String
        Get
            Return ResourceManager.GetString("Subscription", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to Devi prima impostare il tipo di dato della variabile su un formato valido..
    '''</summary>
    Friend Shared ReadOnly Property TipoDatoNonValido() As String
        Get
            Return ResourceManager.GetString("TipoDatoNonValido", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_BOOL.
    '''</summary>
    Friend Shared ReadOnly Property VT_BOOL() As String
        Get
            Return ResourceManager.GetString("VT_BOOL", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_BSTR.
    '''</summary>
    Friend Shared ReadOnly Property VT_BSTR() As String
        Get
            Return ResourceManager.GetString("VT_BSTR", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_DATE.
    '''</summary>
    Friend Shared ReadOnly Property VT_DATE() As String
        Get
            Return ResourceManager.GetString("VT_DATE", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_I1.
    '''</summary>
    Friend Shared ReadOnly Property VT_I1() As String
        Get
            Return ResourceManager.GetString("VT_I1", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_I2.
    '''</summary>
    Friend Shared ReadOnly Property VT_I2() As String
        Get
            Return ResourceManager.GetString("VT_I2", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_I4.
    '''</summary>
    Friend Shared ReadOnly Property VT_I4() As String
        Get
            Return ResourceManager.GetString("VT_I4", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_I8.
    '''</summary>
    Friend Shared ReadOnly Property VT_I8() As String
        Get
            Return ResourceManager.GetString("VT_I8", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_R4.
    '''</summary>
    Friend Shared ReadOnly Property VT_R4() As String
        Get
            Return ResourceManager.GetString("VT_R4", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_R8.
    '''</summary>
    Friend Shared ReadOnly Property VT_R8() As String
        Get
            Return ResourceManager.GetString("VT_R8", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_UI1.
    '''</summary>
    Friend Shared ReadOnly Property VT_UI1() As String
        Get
            Return ResourceManager.GetString("VT_UI1", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_UI2.
    '''</summary>
    Friend Shared ReadOnly Property VT_UI2() As String
        Get
            Return ResourceManager.GetString("VT_UI2", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_UI4.
    '''</summary>
    Friend Shared ReadOnly Property VT_UI4() As String
        Get
            Return ResourceManager.GetString("VT_UI4", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to VT_UI8.
    '''</summary>
    Friend Shared ReadOnly Property VT_UI8() As String
        Get
            Return ResourceManager.GetString("VT_UI8", resourceCulture)
        End Get
    End Property
    
    '''<summary>
    '''  Looks up a localized string similar to WAITING_INITIAL_DATA.
    '''</summary>
    Friend Shared ReadOnly Property WAITING_INITIAL_DATA() As String
        Get
            Return ResourceManager.GetString("WAITING_INITIAL_DATA", resourceCulture)
        End Get
    End Property
End Class
End Namespace
