Imports System

Namespace Risorse.Modulo
	
''' <summary>
'''  Classe di risorse fortemente tipizzata per la ricerca di stringhe localizzate e così via.
''' </summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
 Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
 Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
Friend Module TestiLoc
	
	Private resourceMan As Global.System.Resources.ResourceManager
	
	Private resourceCulture As Global.System.Globalization.CultureInfo
	
	'''<summary>
	'''  Restituisce l'istanza di ResourceManager nella cache utilizzata da questa classe.
	'''</summary>
    Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Landador.Risorse.TestiLoc", GetType(TestiLoc).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
	
	'''<summary>
	'''  Esegue l'override della proprietà CurrentUICulture del thread corrente per tutte le
	'''  ricerche di risorse eseguite utilizzando questa classe di risorse fortemente tipizzata.
	'''</summary>
    Friend Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Gruppi.
	'''</summary>
    Friend ReadOnly Property ColCaptionColName() As String
        Get
            Return ResourceManager.GetString("ColCaptionColName", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a ams.Net.
	'''</summary>
    Friend ReadOnly Property ColCaptionColService() As String
        Get
            Return ResourceManager.GetString("ColCaptionColService", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a DNS dell&apos;host.
	'''</summary>
    Friend ReadOnly Property ColCaptionHost() As String
        Get
            Return ResourceManager.GetString("ColCaptionHost", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Id.
	'''</summary>
    Friend ReadOnly Property ColCaptionId() As String
        Get
            Return ResourceManager.GetString("ColCaptionId", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Intervallo di campionamento (ms).
	'''</summary>
    Friend ReadOnly Property ColCaptionSamplingInterval() As String
        Get
            Return ResourceManager.GetString("ColCaptionSamplingInterval", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Indice spazio dei nomi.
	'''</summary>
    Friend ReadOnly Property ColCaptionSPARESIName() As String
        Get
            Return ResourceManager.GetString("ColCaptionSPARESIName", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Stato.
	'''</summary>
    Friend ReadOnly Property ColCaptionState() As String
        Get
            Return ResourceManager.GetString("ColCaptionState", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Booleano.
	'''</summary>
    Friend ReadOnly Property DatatypeBool() As String
        Get
            Return ResourceManager.GetString("DatatypeBool", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Stringa.
	'''</summary>
    Friend ReadOnly Property DataTypeString() As String
        Get
            Return ResourceManager.GetString("DataTypeString", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a DateTime.
	'''</summary>
    Friend ReadOnly Property DatatypeTime() As String
        Get
            Return ResourceManager.GetString("DatatypeTime", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Elemento.
	'''</summary>
    Friend ReadOnly Property DtGridTextColName() As String
        Get
            Return ResourceManager.GetString("DtGridTextColName", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a ID Nodo.
	'''</summary>
    Friend ReadOnly Property DtGridTextColNodeID() As String
        Get
            Return ResourceManager.GetString("DtGridTextColNodeID", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Dimensione Array.
	'''</summary>
    Friend ReadOnly Property DtGridTextColValueRank() As String
        Get
            Return ResourceManager.GetString("DtGridTextColValueRank", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Valore.
	'''</summary>
    Friend ReadOnly Property DtGridTextColValue() As String
        Get
            Return ResourceManager.GetString("DtGridTextColValue", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Errore durante l&apos;esportazione della configurazione.
	'''</summary>
    Friend ReadOnly Property ErrExportData() As String
        Get
            Return ResourceManager.GetString("ErrExportData", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Errore durante l&apos;importazione della configurazione.
	'''</summary>
    Friend ReadOnly Property ErrImportData() As String
        Get
            Return ResourceManager.GetString("ErrImportData", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Esporta i dati in file XML.
	'''</summary>
    Friend ReadOnly Property FDBoxFileCaption() As String
        Get
            Return ResourceManager.GetString("FDBoxFileCaption", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Nessuno disponibile.
	'''</summary>
    Friend ReadOnly Property MsgErrorEmptyAC() As String
        Get
            Return ResourceManager.GetString("MsgErrorEmptyAC", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Si è verificato un errore durante la modifica della proprietà.
	'''</summary>
    Friend ReadOnly Property MsgErrorModifyProp() As String
        Get
            Return ResourceManager.GetString("MsgErrorModifyProp", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Valore non valido per {0}.
	'''</summary>
    Friend ReadOnly Property MsgInvalidValue() As String
        Get
            Return ResourceManager.GetString("MsgInvalidValue", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a La proprietà contiene dati non validi.
	'''</summary>
    Friend ReadOnly Property MsgInvalidValues() As String
        Get
            Return ResourceManager.GetString("MsgInvalidValues", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Impossibile completare il comando, un client è già connesso..
	'''</summary>
    Friend ReadOnly Property MsgNotExecutableCmd() As String
        Get
            Return ResourceManager.GetString("MsgNotExecutableCmd", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Attenzione, la modifica non è session safe.
	'''</summary>
    Friend ReadOnly Property MsgSaveAttentionCaption() As String
        Get
            Return ResourceManager.GetString("MsgSaveAttentionCaption", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Il cliente è già stato configurato in precedenza con un percorso diverso e incompatibile. Salvare comunque la configurazione?.
	'''</summary>
    Friend ReadOnly Property MsgSavePathAttention() As String
        Get
            Return ResourceManager.GetString("MsgSavePathAttention", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Uno o più elementi sono in contrasto. Al momento non è possibile salvare una configurazione non compatibile .
	'''</summary>
    Friend ReadOnly Property MsgSavePathAttentionNoAction() As String
        Get
            Return ResourceManager.GetString("MsgSavePathAttentionNoAction", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Impossibile avviare l&apos;elemento .
	'''</summary>
    Friend ReadOnly Property MsgStartEx() As String
        Get
            Return ResourceManager.GetString("MsgStartEx", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Impossibile arrestare l&apos;elemento.
	'''</summary>
    Friend ReadOnly Property MsgStopEx() As String
        Get
            Return ResourceManager.GetString("MsgStopEx", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Proprieta&apos; di Item.
	'''</summary>
    Friend ReadOnly Property TitoloPI() As String
        Get
            Return ResourceManager.GetString("TitoloPI", resourceCulture)
        End Get
    End Property
	
	'''<summary>
	'''  Cerca una stringa localizzata simile a Proprieta&apos; di OPC.
	'''</summary>
    Friend ReadOnly Property TitoloPO() As String
        Get
            Return ResourceManager.GetString("TitoloPO", resourceCulture)
        End Get
    End Property
	
End Module
End Namespace
