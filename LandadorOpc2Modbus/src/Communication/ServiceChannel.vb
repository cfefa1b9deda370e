' Acts as the per-client WCF endpoint that lets a client read and change the service's settings
' and start or stop the application, with replies sent back through a callback contract. A client
' must call Connect first, because it captures the callback channel and context channel that every
' other operation depends on. Connect also adds the instance to a shared registry of live
' sessions. An explicit Disconnect or the channel's Closed event removes the instance from that
' registry. Settings and run state are not held here but in the global LandadorApplication, so
' every session sees the same values.
Imports System.ServiceModel
Imports Landador.Extensions
Imports RSC = Landador.Risorse.TestiCommon

Namespace Communication
  ''' <summary>
  ''' PerSession makes WCF create one instance per client session, so the two instance fields keep
  ''' that one client's channels for the whole session.
  ''' </summary>
  <ServiceBehavior(InstanceContextMode:=InstanceContextMode.PerSession)> _
  Public Class ServiceChannel
    Implements IServiceChannel

#Region " Member Variables "
    ''' <summary>
    ''' Set by Connect and cleared on disconnect; SetSettings, GetSettings and RefreshApplication
    ''' call through it, so they fail if called before Connect.
    ''' </summary>
    Private mCallback As IServiceChannelCallback = Nothing
    ''' <summary>
    ''' WithEvents is what connects the Closed handler below; assigning Nothing to this field
    ''' detaches all its handlers.
    ''' </summary>
    Private WithEvents mContextChannel As IContextChannel

    ''' <summary>
    ''' Holds one entry per connected session across all instances; LandadorService.OnStop reads its
    ''' Count while waiting for clients to leave.
    ''' </summary>
    Private Shared ReadOnly msServiceChannels As List(Of ServiceChannel) = New List(Of ServiceChannel)()
#End Region

#Region " Member Properties "

    Private ReadOnly Property LandadorApplication() As LandadorApplication
      Get
        Return modMain.LandadorApplication
      End Get
    End Property

    Private ReadOnly Property Logger() As McLog.Log
      Get
        Return modMain.LandadorApplication.Logger
      End Get
    End Property

    ''' <summary>
    ''' Returns the shared list instance itself rather than a copy; this class locks on that same
    ''' instance whenever it changes the list.
    ''' </summary>
    Public Shared ReadOnly Property ServiceChannels() As List(Of ServiceChannel)
      Get
        Return msServiceChannels
      End Get
    End Property

    Public ReadOnly Property Callback() As IServiceChannelCallback
      Get
        Return mCallback
      End Get
    End Property

    Public ReadOnly Property ContextChannel() As IContextChannel
      Get
        Return mContextChannel
      End Get
    End Property
#End Region

#Region " Constructor/Destructor "
    Public Sub New()
    End Sub

#End Region

    Public Sub Connect() Implements IServiceChannel.Connect
      LandadorApplication.ServiceLogger.WriteInfo(RSC.ConnectInit, True)

      ' OperationContext.Current exists only while a service operation is running, so the channels
      ' can be captured only inside an operation.
      mCallback = OperationContext.Current.GetCallbackChannel(Of IServiceChannelCallback)()
      mContextChannel = OperationContext.Current.Channel

      ' Sessions run on different threads and List is not thread-safe, so the add and the remove
      ' both lock the list.
      SyncLock msServiceChannels
        msServiceChannels.Add(Me)
      End SyncLock

      LandadorApplication.ServiceLogger.WriteInfo(RSC.ConnectEnd.FormatWith(mContextChannel.SessionId), True)
    End Sub

    Public Sub Disconnect() Implements IServiceChannel.Disconnect
      privateDisconnect()
    End Sub

    ''' <summary>
    ''' After applying the settings, the method saves them and sends back the resulting
    ''' ServiceSetting, so the client sees what was actually kept; for example, a ProjectFile sent
    ''' while the application runs is dropped.
    ''' </summary>
    Public Sub SetSettings(ByVal serviceSetting As ServiceSettings) Implements IServiceChannel.SetSettings
      LandadorApplication.ServiceLogger.WriteInfo(RSC.SetSettings.FormatWith(mContextChannel.SessionId), True)

      With serviceSetting
        LandadorApplication.ServiceLogger.Impostazioni = .SettingsServiceLog

        'evito la sovrascrittura
        'con la sovrascrittura salva le stesse impostazioni del server, per cui ho salvato tre volte le impostazioni, a me interessa solo l'ultima
        LandadorApplication.ServiceSetting.StartAppOnStart = .StartAppOnStart
        LandadorApplication.ServiceSetting.StartChannelOnStart = .StartChannelOnStart
        LandadorApplication.ServiceSetting.ExitWithNoClient = .ExitWithNoClient

        'evito di modificare le configurazioni quando il file è già caricato
        If LandadorApplication.ApplicationIsStarted = False Then
          ' The project file, LeggiFileConfigurazione and UpdateVariableTags run only while the
          ' application is stopped, so a running application keeps its loaded project.
          LandadorApplication.ServiceSetting.ProjectFile = .ProjectFile
          LandadorApplication.LeggiFileConfigurazione()
          LandadorApplication.UpdateVariableTags()
        End If

        LandadorApplication.ServiceSetting.Language = .Language
      End With

      LandadorApplication.SaveServiceSetting()

      mCallback.SendSettings(LandadorApplication.ServiceSetting)
    End Sub

    Public Sub GetSettings() Implements IServiceChannel.GetSettings
      mCallback.SendSettings(LandadorApplication.ServiceSetting)
    End Sub

    ''' <summary>
    ''' The guard turns a repeated start into a no-op and logs only an actual change of state;
    ''' StopApplication mirrors this.
    ''' </summary>
    Public Sub StartApplication() Implements IServiceChannel.StartApplication
      With LandadorApplication
        If .ApplicationIsStarted = False Then
          .ServiceLogger.WriteInfo(RSC.StartApplication.FormatWith(mContextChannel.SessionId), True)
          .ApplicationIsStarted = True
        End If
      End With
    End Sub

    Public Sub StopApplication() Implements IServiceChannel.StopApplication
      With LandadorApplication
        If .ApplicationIsStarted Then
          .ServiceLogger.WriteInfo(RSC.StopApplication.FormatWith(mContextChannel.SessionId), True)
          .ApplicationIsStarted = False
        End If
      End With
    End Sub

    Public Sub RefreshApplication() Implements IServiceChannel.RefreshApplication
      Dim impLog As McLog.ImpostazioniLog = Nothing
      If Logger IsNot Nothing Then impLog = Logger.Impostazioni
      ' impLog stays Nothing when no Logger exists, and the client receives it as such.
      mCallback.ApplicationStatusChange(LandadorApplication.ApplicationIsStarted, impLog)
    End Sub

    Public Sub SetAppSettings(ByVal impLog As McLog.ImpostazioniLog) Implements IServiceChannel.SetAppSettings
      LandadorApplication.ServiceLogger.WriteInfo(RSC.SetAppSettings.FormatWith(mContextChannel.SessionId), True)
      ' With no Logger the received settings are dropped, but SaveApplicationSetting still runs.
      If Logger IsNot Nothing Then Logger.Impostazioni = impLog
      LandadorApplication.SaveApplicationSetting()
    End Sub

    ''' <summary>
    ''' Used by both the explicit Disconnect and the Closed event; the session id is logged before
    ''' the channel field is cleared, because it is read from that channel.
    ''' </summary>
    Private Sub privateDisconnect()
      LandadorApplication.ServiceLogger.WriteInfo(RSC.Disconnect.FormatWith(mContextChannel.SessionId), True)

      mContextChannel = Nothing
      SyncLock msServiceChannels
        msServiceChannels.Remove(Me)
      End SyncLock
      mCallback = Nothing
    End Sub

    ''' <summary>
    ''' Covers clients that drop without calling Disconnect, so they still leave the registry.
    ''' </summary>
    Private Sub mContextChannel_Closed(sender As Object, e As EventArgs) Handles mContextChannel.Closed
      LandadorApplication.ServiceLogger.WriteTrace("Context Channel Closed.", True)
      privateDisconnect()
    End Sub

    ''' <summary>
    ''' This handler and the three below only write trace lines.
    ''' </summary>
    Private Sub mContextChannel_Faulted(sender As Object, e As EventArgs) Handles mContextChannel.Faulted
      LandadorApplication.ServiceLogger.WriteTrace("Context Channel Faulted.", True)
    End Sub

    Private Sub mContextChannel_Opening(sender As Object, e As EventArgs) Handles mContextChannel.Opening
      LandadorApplication.ServiceLogger.WriteTrace("Context Channel Opening.", True)
    End Sub

    Private Sub mContextChannel_Closing(sender As Object, e As EventArgs) Handles mContextChannel.Closing
      LandadorApplication.ServiceLogger.WriteTrace("Context Channel Closing.", True)
    End Sub

    Private Sub mContextChannel_Opened(sender As Object, e As EventArgs) Handles mContextChannel.Opened
      LandadorApplication.ServiceLogger.WriteTrace("Context Channel Opened.", True)
    End Sub
  End Class
End Namespace
