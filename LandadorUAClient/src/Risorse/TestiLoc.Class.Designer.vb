Namespace Risorse

    '''<summary>
    '''  Classe di risorse fortemente tipizzata per la ricerca di stringhe localizzate e così via.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class TestiLoc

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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.TestiLoc", GetType(TestiLoc).Assembly)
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

        Friend Shared ReadOnly Property AccettareUntrustedCertificate() As String
            Get
                Return ResourceManager.GetString("AccettareUntrustedCertificate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AckRequired() As String
            Get
                Return ResourceManager.GetString("AckRequired", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AggiuntoItem() As String
            Get
                Return ResourceManager.GetString("AggiuntoItem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property BadSecurityPolicyOrMode() As String
            Get
                Return ResourceManager.GetString("BadSecurityPolicyOrMode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Cancel() As String
            Get
                Return ResourceManager.GetString("Cancel", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property CertificateFileError() As String
            Get
                Return ResourceManager.GetString("CertificateFileError", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Condition() As String
            Get
                Return ResourceManager.GetString("Condition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ConnManuale() As String
            Get
                Return ResourceManager.GetString("ConnManuale", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EliminatoItem() As String
            Get
                Return ResourceManager.GetString("EliminatoItem", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErroreScrittura() As String
            Get
                Return ResourceManager.GetString("ErroreScrittura", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ErrorWriteFile() As String
            Get
                Return ResourceManager.GetString("ErrorWriteFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EventType() As String
            Get
                Return ResourceManager.GetString("EventType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FileCertificato() As String
            Get
                Return ResourceManager.GetString("FileCertificato", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property GetServers() As String
            Get
                Return ResourceManager.GetString("GetServers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Group() As String
            Get
                Return ResourceManager.GetString("Group", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ItemName() As String
            Get
                Return ResourceManager.GetString("ItemName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Lettura_Asincrona() As String
            Get
                Return ResourceManager.GetString("Lettura_Asincrona", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Lettura_Sincrona() As String
            Get
                Return ResourceManager.GetString("Lettura_Sincrona", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodKO() As String
            Get
                Return ResourceManager.GetString("MethodKO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MethodOK() As String
            Get
                Return ResourceManager.GetString("MethodOK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Nessuna() As String
            Get
                Return ResourceManager.GetString("Nessuna", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NewValue() As String
            Get
                Return ResourceManager.GetString("NewValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property NoServer() As String
            Get
                Return ResourceManager.GetString("NoServer", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PCLocale() As String
            Get
                Return ResourceManager.GetString("PCLocale", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ProjectLoad() As String
            Get
                Return ResourceManager.GetString("ProjectLoad", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Quality() As String
            Get
                Return ResourceManager.GetString("Quality", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Richiamo() As String
            Get
                Return ResourceManager.GetString("Richiamo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SelezionareUnGruppo() As String
            Get
                Return ResourceManager.GetString("SelezionareUnGruppo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Server() As String
            Get
                Return ResourceManager.GetString("Server", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Sessione() As String
            Get
                Return ResourceManager.GetString("Sessione", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Severity() As String
            Get
                Return ResourceManager.GetString("Severity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Sottoscrizione() As String
            Get
                Return ResourceManager.GetString("Sottoscrizione", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Source() As String
            Get
                Return ResourceManager.GetString("Source", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property State() As String
            Get
                Return ResourceManager.GetString("State", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SubCondition() As String
            Get
                Return ResourceManager.GetString("SubCondition", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TimeStamp() As String
            Get
                Return ResourceManager.GetString("TimeStamp", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TitoloPG() As String
            Get
                Return ResourceManager.GetString("TitoloPG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TitoloPI() As String
            Get
                Return ResourceManager.GetString("TitoloPI", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TitoloPS() As String
            Get
                Return ResourceManager.GetString("TitoloPS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TitoloPSott() As String
            Get
                Return ResourceManager.GetString("TitoloPSott", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property UntrustedCertificate() As String
            Get
                Return ResourceManager.GetString("UntrustedCertificate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Value() As String
            Get
                Return ResourceManager.GetString("Value", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Vuoto() As String
            Get
                Return ResourceManager.GetString("Vuoto", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
