Option Strict Off
Option Explicit On

Namespace Risorse
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Public Class TestiCommon
    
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
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.Risorse.TestiCommon", GetType(TestiCommon).Assembly)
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
    '  Cerca una stringa localizzata simile a Client connesso al servizio (sessione {0})..
    '</summary>
    Public Shared ReadOnly Property ConnectEnd() As String
        Get
            Return ResourceManager.GetString("ConnectEnd", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Connessione di un client al servizio....
    '</summary>
    Public Shared ReadOnly Property ConnectInit() As String
        Get
            Return ResourceManager.GetString("ConnectInit", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Client disconnesso dal servizio (sessione {0})..
    '</summary>
    Public Shared ReadOnly Property Disconnect() As String
        Get
            Return ResourceManager.GetString("Disconnect", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Impossibile leggere il file..
    '</summary>
    Public Shared ReadOnly Property ErrorReadFile() As String
        Get
            Return ResourceManager.GetString("ErrorReadFile", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Impossibile scrivere il file..
    '</summary>
    Public Shared ReadOnly Property ErrorWriteFile() As String
        Get
            Return ResourceManager.GetString("ErrorWriteFile", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Selezionare prima uno slave o un&apos;area di memoria..
    '</summary>
    Public Shared ReadOnly Property mnuAddDispositivo_Click() As String
        Get
            Return ResourceManager.GetString("mnuAddDispositivo_Click", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Progetto chiuso..
    '</summary>
    Public Shared ReadOnly Property ProjectClosed() As String
        Get
            Return ResourceManager.GetString("ProjectClosed", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Progetto &apos;{0}&apos; caricato..
    '</summary>
    Public Shared ReadOnly Property ProjectLoad() As String
        Get
            Return ResourceManager.GetString("ProjectLoad", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Senza nome.
    '</summary>
    Public Shared ReadOnly Property SenzaNome() As String
        Get
            Return ResourceManager.GetString("SenzaNome", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Servizio {0} avviato..
    '</summary>
    Public Shared ReadOnly Property ServiceStarted() As String
        Get
            Return ResourceManager.GetString("ServiceStarted", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Servizio {0} arrestato..
    '</summary>
    Public Shared ReadOnly Property ServiceStopped() As String
        Get
            Return ResourceManager.GetString("ServiceStopped", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Servizio {0} arrestato per lo spegnimento del sistema..
    '</summary>
    Public Shared ReadOnly Property ServiceStopped2() As String
        Get
            Return ResourceManager.GetString("ServiceStopped2", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Impostazioni del log ricevute dal client (sessione {0})..
    '</summary>
    Public Shared ReadOnly Property SetAppSettings() As String
        Get
            Return ResourceManager.GetString("SetAppSettings", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Impostazioni del servizio ricevute dal client (sessione {0})..
    '</summary>
    Public Shared ReadOnly Property SetSettings() As String
        Get
            Return ResourceManager.GetString("SetSettings", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Avvio dell&apos;applicazione richiesto dal client (sessione {0})..
    '</summary>
    Public Shared ReadOnly Property StartApplication() As String
        Get
            Return ResourceManager.GetString("StartApplication", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Arresto dell&apos;applicazione richiesto dal client (sessione {0})..
    '</summary>
    Public Shared ReadOnly Property StopApplication() As String
        Get
            Return ResourceManager.GetString("StopApplication", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Il progetto è stato modificato. Salvare le modifiche?.
    '</summary>
    Public Shared ReadOnly Property strModifiche() As String
        Get
            Return ResourceManager.GetString("strModifiche", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Modifiche.
    '</summary>
    Public Shared ReadOnly Property strModifiche2() As String
        Get
            Return ResourceManager.GetString("strModifiche2", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Avvio del gateway, versione .
    '</summary>
    Public Shared ReadOnly Property strOPCServer2() As String
        Get
            Return ResourceManager.GetString("strOPCServer2", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Arresto del gateway..
    '</summary>
    Public Shared ReadOnly Property strOPCServer4() As String
        Get
            Return ResourceManager.GetString("strOPCServer4", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a Valori ammessi:.
    '</summary>
    Public Shared ReadOnly Property ValoriAmmessi() As String
        Get
            Return ResourceManager.GetString("ValoriAmmessi", resourceCulture)
        End Get
    End Property
    
    '<summary>
    '  Cerca una stringa localizzata simile a In attesa della disconnessione dei client ({0})....
    '</summary>
    Public Shared ReadOnly Property WaitingAppClosed2() As String
        Get
            Return ResourceManager.GetString("WaitingAppClosed2", resourceCulture)
        End Get
    End Property
End Class
End Namespace
