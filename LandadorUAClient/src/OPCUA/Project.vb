' Holds one OPC UA client project: its session collection, client configuration, and saved log and
' window settings, written to and read from a file through SerializeUtil. A separate Settings
' class below holds per-user preferences. A new Project stamps its configuration version together
' with the executing assembly's title and version. It owns a SessionUACollection that it walks to
' connect, disconnect and dispose the sessions, their subscriptions and their items. The logging
' helpers forward to the shared logger in Utility.Logger.Log, so that logger must be assigned
' before they run. The synchronizing object is kept out of XML serialization and has to be set
' again after a project is loaded.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Xml.Serialization
Imports Landador.Configurazione
Imports Landador.McLog

Namespace OPCUA

    Public Class Project
        Implements IConfigurationFile
        Implements IDisposable

#Region "Private"

        ''' <summary>
        ''' Version number put into every new ConfigurationInfo, alongside the assembly title and
        ''' version.
        ''' </summary>
        Private Const CONFIGURATION_VERSION As Integer = 1

        Private mConfigurationInfo As ConfigurationInfo

        Public Event Log As LogEventHandler

        Private mSettingsLog As McLog.ImpostazioniLog
        Private mSettingsFinestra As ImpostazioniFinestra

#End Region

#Region "Costruttori"

        '------------------------------------------------------------------------------
        Public Sub New()
            ' Title and version are read from the assembly running this code, so the header
            ' records which build created the project.
            Dim ass As New Configurazione.AssemblyAttributes(Reflection.Assembly.GetExecutingAssembly)
            mConfigurationInfo = New ConfigurationInfo(CONFIGURATION_VERSION, ass.Title, ass.Version)
        End Sub

        Public ReadOnly Property ConfigurationInfo As Configurazione.ConfigurationInfo Implements IConfigurationFile.ConfigurationInfo
            Get
                Return mConfigurationInfo
            End Get
        End Property

        ''' <summary>
        ''' Replaces the header as a whole, for example with one read from a loaded file; no version
        ''' comparison is made here.
        ''' </summary>
        Public Sub SetConfigurationInfo(ci As Configurazione.ConfigurationInfo) Implements IConfigurationFile.SetConfigurationInfo
            mConfigurationInfo = ci
        End Sub

#End Region

#Region "Shared"

        '------------------------------------------------------------------------------
        Public Shared Function ReadFromFile(fileName As String) As Project
            ' Deserializes a complete Project from the file; the cast assumes SerializeUtil
            ' returns an instance of the requested type.
            Return CType(SerializeUtil.ReadFromFile(fileName, GetType(Project)), Project)
        End Function

#End Region

#Region "Log"

        '------------------------------------------------------------------------------
        Public Sub WriteToFile(fileName As String)
            ' Serializes this whole object, sessions and client configuration included, into the
            ' given file.
            SerializeUtil.WriteToFile(fileName, Me)
        End Sub

        '------------------------------------------------------------------------------
        Friend Sub OnLog(ByVal message As String, ByVal type As TipoLog)
            ' Every OnLog helper ends here and writes to the process-wide logger instead of
            ' raising the Log event; Utility.Logger.Log must already be assigned or this call
            ' throws.
            Utility.Logger.Log.Write(message, type, True)
        End Sub
        '------------------------------------------------------------------------------
        Friend Sub OnLogWarning(ByVal message As String)
            OnLog(message, TipoLog.Warning)
        End Sub
        '------------------------------------------------------------------------------
        Friend Sub OnLogData(ByVal message As String)
            OnLog(message, TipoLog.Data)
        End Sub
        '------------------------------------------------------------------------------
        Friend Sub OnLogError(ByVal message As String)
            OnLog(message, TipoLog.Errore)
        End Sub
        '------------------------------------------------------------------------------
        Friend Sub OnLogException(ByVal message As String)
            OnLog(message, TipoLog.Exception)
        End Sub
        '------------------------------------------------------------------------------
        Friend Sub OnLogInfo(ByVal message As String)
            OnLog(message, TipoLog.Info)
        End Sub
        '------------------------------------------------------------------------------
        Friend Sub OnLogTrace(ByVal message As String)
            OnLog(message, TipoLog.Trace)
        End Sub

        '------------------------------------------------------------------------------
        Public Property SettingsLog As McLog.ImpostazioniLog
            Get
                Return mSettingsLog
            End Get
            Set(value As McLog.ImpostazioniLog)
                mSettingsLog = value
            End Set
        End Property

        '------------------------------------------------------------------------------
        Public Property SettingsFinestra As ImpostazioniFinestra
            Get
                Return mSettingsFinestra
            End Get
            Set(value As ImpostazioniFinestra)
                mSettingsFinestra = value
            End Set
        End Property

#End Region

#Region "Sessions"

        ''' <summary>
        ''' The collection is created with this project as its owner, and the instance is never
        ''' replaced, only its contents.
        ''' </summary>
        Private ReadOnly mSessions As New SessionUACollection(Me)

        ReadOnly Property Sessions As SessionUACollection
            Get
                Return mSessions
            End Get
        End Property

#End Region

        '------------------------------------------------------------------------------
        ' Data
        '------------------------------------------------------------------------------
        Private mClientConfig As ClientConfig

        Public Property ClientConfig As ClientConfig
            Get
                ' Lazily created so that callers, including ClientInstance when it copies this
                ' into its settings, never receive Nothing.
                If mClientConfig Is Nothing Then
                    mClientConfig = New ClientConfig
                End If
                Return mClientConfig
            End Get
            Set(value As ClientConfig)
                mClientConfig = value
            End Set
        End Property

        '------------------------------------------------------------------------------
        Private mSynchronizingObject As ISynchronizeInvoke

        ''' <summary>
        ''' Not browsable and XmlIgnore because it is a runtime object: it is never written to the
        ''' project file and ClientInstance assigns it after each project is attached.
        ''' </summary>
        <DefaultValue(CType(Nothing, String)), Browsable(False), XmlIgnore>
        Public Property SynchronizingObject() As ISynchronizeInvoke
            Get
                Return mSynchronizingObject
            End Get
            Set(ByVal Value As ISynchronizeInvoke)
                mSynchronizingObject = Value
            End Set
        End Property

        '------------------------------------------------------------------------------
        ' Connect
        '------------------------------------------------------------------------------
        Public Sub Connect(all As Boolean)
            ' Each session connects before its children, and with all set each subscription
            ' connects before its items. Example: 2 sessions with 1 subscription of 3 items each
            ' and all=True gives 2 session, 2 subscription and 6 item connects.
            For Each s As SessionUA In mSessions
                s.Connect()
                If all Then
                    For Each sbs As SubscriptionUA In s.Subscriptions
                        ' False is passed straight through to the subscription's Connect; its
                        ' items are connected explicitly right after.
                        sbs.Connect(False)
                        For Each i As ItemUA In sbs.Items
                            i.Connect()
                        Next
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Connects only the sessions; subscriptions and items are left as they are.
        ''' </summary>
        Public Sub Connect()
            Connect(False)
        End Sub

        '------------------------------------------------------------------------------
        ' Disconnect
        '------------------------------------------------------------------------------
        Public Sub Disconnect()
            ' Only sessions are told to disconnect; subscriptions and items are not visited here.
            For Each s As SessionUA In mSessions
                s.Disconnect()
            Next
        End Sub

        '------------------------------------------------------------------------------
        'Per rilevare chiamate ridondanti
        Private disposedValue As Boolean

        '------------------------------------------------------------------------------
        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' The flag turns a second call into a no-op; sessions are disposed only on the
            ' explicit path, never from a finalizer.
            If Not Me.disposedValue Then
                If disposing Then
                    For Each s As SessionUA In mSessions
                        s.Dispose()
                    Next
                End If
            End If
            Me.disposedValue = True
        End Sub

        '------------------------------------------------------------------------------
        ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Non modificare. Inserire il codice di pulitura in dispose(disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

    '------------------------------------------------------------------------------
    Public Class Settings
        Inherits UserSettingsBase

        '------------------------------------------------------------------------------
        Private mSettingsLog As McLog.ImpostazioniLog
        Private mSettingsFinestra As ImpostazioniFinestra
        Private mFileRecenti As List(Of String)
        ''' <summary>
        ''' A freshly created Settings starts with Italian and a window that is not topmost.
        ''' </summary>
        Private mLanguage As Landador.Languages = Landador.Languages.Italian
        Private mTopMost As Boolean = False
        Private mClientConfig As ClientConfig

        '------------------------------------------------------------------------------
        Public Shadows Shared Function Restore(ByVal file As String) As Settings
            ' Shadows the base Restore so callers get a typed Settings; any failure from the base
            ' restore reaches the caller, unlike RestoreOrEmpty.
            Return UserSettingsBase.Restore(Of Settings)(file)
        End Function
        '------------------------------------------------------------------------------
        Public Shadows Shared Function Restore() As Settings
            Return UserSettingsBase.Restore(Of Settings)()
        End Function
        '------------------------------------------------------------------------------
        Public Shared Function RestoreOrEmpty(ByVal [file] As String) As Settings
            ' An absent file and an unreadable file both give default settings with File set to
            ' the requested path, so the path is kept on the returned object.
            If IO.File.Exists(file) Then
                Try
                    Return UserSettingsBase.Restore(Of Settings)(file)
                Catch ex As Exception
                    ' The restore exception is discarded and defaults are returned in its place.
                    Return New Settings() With {.File = file}
                End Try
            End If
            Return New Settings() With {.File = [file]}
        End Function

        '------------------------------------------------------------------------------
        Public Property SettingsLog() As McLog.ImpostazioniLog
            Get
                Return mSettingsLog
            End Get
            Set(value As McLog.ImpostazioniLog)
                mSettingsLog = value
            End Set
        End Property
        '------------------------------------------------------------------------------
        Public Property SettingsFinestra() As ImpostazioniFinestra
            Get
                Return mSettingsFinestra
            End Get
            Set(ByVal value As ImpostazioniFinestra)
                mSettingsFinestra = value
            End Set
        End Property

        '------------------------------------------------------------------------------
        Public Property FileRecenti() As List(Of String)
            Get
                ' Lazily created so callers can add recent files without checking for Nothing.
                If mFileRecenti Is Nothing Then
                    mFileRecenti = New List(Of String)
                End If
                Return mFileRecenti
            End Get
            Set(ByVal value As List(Of String))
                mFileRecenti = value
            End Set
        End Property
        '------------------------------------------------------------------------------
        Public Property Language() As Landador.Languages
            Get
                Return mLanguage
            End Get
            Set(ByVal value As Landador.Languages)
                mLanguage = value
            End Set
        End Property
        '------------------------------------------------------------------------------
        Public Property TopMost() As Boolean
            Get
                Return mTopMost
            End Get
            Set(ByVal value As Boolean)
                mTopMost = value
            End Set
        End Property
        '------------------------------------------------------------------------------
        Public Property ClientConfig As ClientConfig
            Get
                ' Lazily created as in Project; ClientInstance.loadConfiguration reads this
                ' property directly to build the OPC UA configuration.
                If mClientConfig Is Nothing Then
                    mClientConfig = New ClientConfig
                End If
                Return mClientConfig
            End Get
            Set(value As ClientConfig)
                mClientConfig = value
            End Set
        End Property

        '------------------------------------------------------------------------------
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Binds new settings to a file path; used when the install constructor cannot restore that
        ''' file.
        ''' </summary>
        Public Sub New(ByVal file As String)
            MyBase.New(file)
        End Sub

    End Class


End Namespace
