Option Strict Off
Option Explicit On

Namespace Global.Landador.Risorse
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Public Class TestiOpcUa
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    Friend Sub New()
        MyBase.New()
    End Sub
    
    '<summary>
    '  Restituisce l'istanza di ResourceManager nella cache utilizzata da questa classe.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.Risorse.TestiOpcUa", GetType(TestiOpcUa).Assembly)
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
    Public Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a ID sessione.
    '</summary>
    Public Shared ReadOnly Property IdSessione() As String
        Get
            Return ResourceManager.GetString("IdSessione", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a ID sottoscrizione.
    '</summary>
    Public Shared ReadOnly Property IsSottoscrizione() As String
        Get
            Return ResourceManager.GetString("IsSottoscrizione", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Accesso non riuscito per l'utente {0}..
    '</summary>
    Public Shared ReadOnly Property LoginFailed() As String
        Get
            Return ResourceManager.GetString("LoginFailed", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Elementi monitorati.
    '</summary>
    Public Shared ReadOnly Property MonitoredItemCount() As String
        Get
            Return ResourceManager.GetString("MonitoredItemCount", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Prossimo numero di sequenza.
    '</summary>
    Public Shared ReadOnly Property NextSequenceNumber() As String
        Get
            Return ResourceManager.GetString("NextSequenceNumber", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Applicazione.
    '</summary>
    Public Shared ReadOnly Property NomeApplicazione() As String
        Get
            Return ResourceManager.GetString("NomeApplicazione", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Notifica n. .
    '</summary>
    Public Shared ReadOnly Property NotificationN() As String
        Get
            Return ResourceManager.GetString("NotificationN", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Scrittura non consentita a questo utente..
    '</summary>
    Public Shared ReadOnly Property OPCUA_NoWriteAllowed() As String
        Get
            Return ResourceManager.GetString("OPCUA_NoWriteAllowed", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Errore di pubblicazione.
    '</summary>
    Public Shared ReadOnly Property PublishError() As String
        Get
            Return ResourceManager.GetString("PublishError", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Intervallo di pubblicazione.
    '</summary>
    Public Shared ReadOnly Property PublishingInterval() As String
        Get
            Return ResourceManager.GetString("PublishingInterval", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Stato del server: {0} ({1}).
    '</summary>
    Public Shared ReadOnly Property ServerStatus() As String
        Get
            Return ResourceManager.GetString("ServerStatus", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Chiusura della sessione.
    '</summary>
    Public Shared ReadOnly Property SessionClosing() As String
        Get
            Return ResourceManager.GetString("SessionClosing", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Sessione.
    '</summary>
    Public Shared ReadOnly Property Sessione() As String
        Get
            Return ResourceManager.GetString("Sessione", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Stato cambiato: {0}.
    '</summary>
    Public Shared ReadOnly Property StateChanged() As String
        Get
            Return ResourceManager.GetString("StateChanged", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Sottoscrizioni modificate.
    '</summary>
    Public Shared ReadOnly Property SubscriptionsChanged() As String
        Get
            Return ResourceManager.GetString("SubscriptionsChanged", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Tentativo di riconnessione....
    '</summary>
    Public Shared ReadOnly Property TryReconnect() As String
        Get
            Return ResourceManager.GetString("TryReconnect", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Ultimo contatto.
    '</summary>
    Public Shared ReadOnly Property UltimoContatto() As String
        Get
            Return ResourceManager.GetString("UltimoContatto", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Utente {0} accettato..
    '</summary>
    Public Shared ReadOnly Property UserNameAccepted() As String
        Get
            Return ResourceManager.GetString("UserNameAccepted", resourceCulture)
        End Get
    End Property

    '<summary>
    '  Cerca una stringa localizzata simile a Certificato utente {0} accettato..
    '</summary>
    Public Shared ReadOnly Property X509TokenAccepted() As String
        Get
            Return ResourceManager.GetString("X509TokenAccepted", resourceCulture)
        End Get
    End Property
End Class
End Namespace
