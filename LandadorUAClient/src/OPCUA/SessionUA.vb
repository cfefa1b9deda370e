' Wraps one OPC UA client session: it holds the connection settings (URL, security mode and
' policy, authentication, keep-alive) and serializes them to XML, with both passwords written only
' in encrypted form. Connect discovers the server's endpoints, picks one that matches the
' settings, creates the session, loads complex types and connects every subscription that is not
' stopped. A failed connect or a bad keep-alive starts a retry timer. On each tick the timer
' either runs the full connect again or calls Reconnect, falling back to Recreate for some status
' codes. Every state change goes through OnStatusChanged, which drives the subscriptions and
' raises StatusChanged on the project's synchronizing object when one needs it. Log lines are
' passed to Parent.OnLog and are dropped when there is no parent.
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.IO
Imports System.Timers
Imports Opc.Ua
Imports Opc.Ua.Client
Imports Opc.Ua.Client.ComplexTypes
Imports Opc.Ua.Configuration
Imports Landador.McLog
Imports Landador.Utility
Imports Landador.Extensions
Imports Landador.Risorse

Namespace OPCUA
Public Class SessionUA
    Implements IDisposable

    ''' <summary>
    ''' Lower bound applied by the KeepAliveInterval setter. It also seeds mReconnectPeriod, where
    ''' the same number is read as seconds.
    ''' </summary>
    Public Const KeepAliveIntervalMin = 10
    Public Const KeepAliveIntervalMax = 3600000

    ''' <summary>
    ''' Key passed to EncryptToString and DecryptFromString for both password fields. Changing it
    ''' makes previously saved ciphertext fail to decrypt, and the setters then turn that failure
    ''' into an empty password.
    ''' </summary>
    Private Const EncriptPassword = "<ENCRYPTION-KEY>"

    Private mURL As String = String.Empty
    Private ReadOnly mEndpoint As EndpointDescription
    Private mSecurityMode As MessageSecurityMode = MessageSecurityMode.None
    Private mSecurityPolicy As String = SecurityPolicies.GetDisplayName(SecurityPolicies.None)
    Private mName As String

    Private mAuthenticationType As UserTokenType = UserTokenType.Anonymous
    Private mUsername As String = String.Empty
    Private mPassword As String = String.Empty

    Private mCertificateFile As String = String.Empty
    Private mCertificatePassword As String = String.Empty

    Private mCheckDomains As Boolean = True

    Private mKeepAliveInterval As Integer = 5000
    Private mParent As Project

    Private mIsConnected As Boolean

    Private WithEvents mSession As Session

    ''' <summary>
    ''' Retry delay in seconds; beginReconnect multiplies it by 1000, so 10 gives a 10000 ms timer.
    ''' </summary>
    Private ReadOnly mReconnectPeriod As Integer = KeepAliveIntervalMin
    ''' <summary>
    ''' The collection receives this session as its owner when it is built.
    ''' </summary>
    Private ReadOnly mSubscriptions As New SubscriptionUACollection(Me)
    Private WithEvents mReconnectTimer As System.Timers.Timer
    Private mState As ConnectionState = ConnectionState.Stopped

    Public Event StatusChanged As EventHandler
    Public Event ReconnectComplete As EventHandler
    Public Event ReconnectStarting As EventHandler
    Public Event KeepAliveComplete As EventHandler

    Public Sub New()
    End Sub

    Public Sub New(serverUrl As String)
        Me.New(serverUrl, Nothing)
    End Sub

    ''' <summary>
    ''' Only the endpoint's security mode and policy are kept, with the policy URI converted to its
    ''' display name. getEndpoint rediscovers the actual endpoint on every connect by matching these
    ''' two values.
    ''' </summary>
    Public Sub New(serverUrl As String, endpoint As EndpointDescription)
        mURL = serverUrl
        If endpoint IsNot Nothing Then
            mSecurityMode = endpoint.SecurityMode
            mSecurityPolicy = SecurityPolicies.GetDisplayName(endpoint.SecurityPolicyUri)
        End If
    End Sub

    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Subscriptions are disposed before Disconnect closes the session, and the flag is set
        ' even when disposing is False.
        If Not Me.disposedValue Then
            If disposing Then
                For Each s As SubscriptionUA In Subscriptions
                    s.Dispose()
                Next
                Disconnect()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Property Name As String
        Get
            Return mName
        End Get
        Set(value As String)
            ' A session in its project's collection keeps its key in step with the name.
            If mParent IsNot Nothing AndAlso value <> mName AndAlso mParent.Sessions.Contains(Me) Then mParent.Sessions.ChangeKey(Me, value)
            mName = value
        End Set
    End Property
    Public Property URL As String
        Get
            Return mURL
        End Get
        Set(value As String)
            mURL = value
        End Set
    End Property
    Public Property SecurityMode As MessageSecurityMode
        Get
            Return mSecurityMode
        End Get
        Set(value As MessageSecurityMode)
            mSecurityMode = value
        End Set
    End Property
    Public Property SecurityPolicy As String
        Get
            Return mSecurityPolicy
        End Get
        Set(value As String)
            mSecurityPolicy = value
        End Set
    End Property
    Public Property AuthenticationType As UserTokenType
        Get
            Return mAuthenticationType
        End Get
        Set(value As UserTokenType)
            ' IssuedToken is stored as Anonymous because connectInternal only builds identities
            ' for UserName and Certificate. Any other type leaves the identity Nothing.
            Select Case value
                Case UserTokenType.IssuedToken
                    value = UserTokenType.Anonymous
            End Select
            mAuthenticationType = value
        End Set
    End Property
    Public Property Username() As String
        Get
            Return mUsername
        End Get
        Set(value As String)
            mUsername = value
        End Set
    End Property
    ''' <summary>
    ''' Kept out of the XML; the value is serialized through PasswordEncripted under the element
    ''' name "Password".
    ''' </summary>
    <XmlIgnore()>
    Public Property Password() As String
        Get
            Return mPassword
        End Get
        Set(value As String)
            mPassword = value
        End Set
    End Property
    ''' <summary>
    ''' Ottiene o imposta il valore del campo Password criptato
    ''' </summary>
    <XmlElement(ElementName:="Password")>
    Public Property PasswordEncripted As String
        Get
            Return mPassword.EncryptToString(EncriptPassword)
        End Get
        Set(value As String)
            ' Ciphertext that cannot be decrypted gives an empty password instead of making
            ' deserialization fail.
            Try
                mPassword = value.DecryptFromString(EncriptPassword)
            Catch ex As Exception
                mPassword = String.Empty
            End Try
        End Set
    End Property

    Public Property CertificateFile As String
        Get
            Return mCertificateFile
        End Get
        Set(value As String)
            mCertificateFile = value
        End Set
    End Property

    <XmlIgnore()>
    Public Property CertificatePassword() As String
        Get
            Return mCertificatePassword
        End Get
        Set(value As String)
            mCertificatePassword = value
        End Set
    End Property

    ''' <summary>
    ''' Ottiene o imposta il valore del campo Password criptato
    ''' </summary>
    <XmlElement(ElementName:="CertificatePassword")>
    Public Property CertificatePasswordEncripted As String
        Get
            Return mCertificatePassword.EncryptToString(EncriptPassword)
        End Get
        Set(value As String)
            Try
                mCertificatePassword = value.DecryptFromString(EncriptPassword)
            Catch ex As Exception
                mCertificatePassword = String.Empty
            End Try
        End Set
    End Property

    Public Property KeepAliveInterval As Integer
        Get
            Return mKeepAliveInterval
        End Get
        Set(value As Integer)
            ' Values below the minimum are raised to it, so 0 becomes 10; there is no upper clamp
            ' here. A live session receives the new value at once.
            If value < KeepAliveIntervalMin Then value = KeepAliveIntervalMin

            mKeepAliveInterval = value
            If mSession IsNot Nothing AndAlso mSession.KeepAliveInterval <> mKeepAliveInterval Then
                mSession.KeepAliveInterval = mKeepAliveInterval
            End If
        End Set
    End Property

    Public Property CheckDomains As Boolean
        Get
            Return mCheckDomains
        End Get
        Set(value As Boolean)
            mCheckDomains = value
        End Set
    End Property
    ''' <summary>
    ''' OnStatusChanged recomputes this on every call, so a value set here lasts only until the next
    ''' state change.
    ''' </summary>
    Public Property IsConnected As Boolean

        Get
            Return mIsConnected
        End Get
        Set
            mIsConnected = Value
        End Set
    End Property

    Public ReadOnly Property State As ConnectionState
        Get
            Return mState
        End Get
    End Property

    <Browsable(False), DefaultValue(CStr(Nothing)), XmlIgnore()>
    Public ReadOnly Property SynchronizingObject As ISynchronizeInvoke

        Get
            ' Reads through the parent project, so Parent must be set before this property or the
            ' event raisers that use it are reached.
            Return mParent.SynchronizingObject
        End Get
    End Property

    <XmlIgnore()>
    Public Property Parent As Project

        Get
            Return mParent
        End Get
        Set
            mParent = Value
        End Set
    End Property

    Public ReadOnly Property Configuration As ApplicationConfiguration
        Get
            If mParent Is Nothing Then Return Nothing

            ' All sessions of a project share the configuration held by the project's session
            ' collection.
            Return mParent.Sessions.Configuration
        End Get
    End Property

    Public ReadOnly Property Session As Session
        Get
            Return mSession
        End Get
    End Property
    Public ReadOnly Property Subscriptions As SubscriptionUACollection
        Get
            Return mSubscriptions
        End Get
    End Property

    Public Sub Connect()

        connectInternal(isReconnect:=False)
    End Sub
    ''' <summary>
    ''' Errors never escape this method: they are logged and turned into a scheduled retry. When
    ''' isReconnect is False, the existing session is torn down first. When the call comes from the
    ''' retry timer, mSession is already Nothing.
    ''' </summary>
    Private Sub connectInternal(isReconnect As Boolean)
        If Not isReconnect Then
            Disconnect()
        End If

        If Me.Configuration Is Nothing Then
            Throw New ArgumentNullException("Configuration is NULL!!")
        End If

        Try
            Dim selectedEndpoint As EndpointDescription = getEndpoint()
            Dim endpointConfig = EndpointConfiguration.Create(Me.Configuration)
            Dim endpoint = New ConfiguredEndpoint(Nothing, selectedEndpoint, endpointConfig)

            ' An unnamed session takes the application name from the configuration before the
            ' session is created.
            If mName.IsEmptyOrWhiteSpace() Then mName = Me.Configuration.ApplicationName

            Dim userIdentity As IUserIdentity = Nothing
            Select Case mAuthenticationType
                Case UserTokenType.UserName
                    userIdentity = New UserIdentity(mUsername, mPassword)
                Case UserTokenType.Certificate
                    ' The certificate is loaded from the file with its password, using the machine
                    ' key store and exportable keys.
                    userIdentity = New UserIdentity(New System.Security.Cryptography.X509Certificates.X509Certificate2(mCertificateFile, mCertificatePassword, System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.MachineKeySet Or System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.Exportable))
            End Select

            ' Create is awaited by blocking on Result, so its failures arrive wrapped in an
            ' AggregateException and are unwrapped below. The arguments pass False for updating
            ' before connecting and mCheckDomains for the domain check.
            mSession = Opc.Ua.Client.Session.Create(Me.Configuration, endpoint, False, mCheckDomains, mName, CUInt(Me.Configuration.ClientConfiguration.DefaultSessionTimeout), userIdentity, Nothing).Result
            With mSession
                .KeepAliveInterval = mKeepAliveInterval
                ' Handlers are attached by hand rather than through WithEvents; Disconnect removes
                ' exactly this set.
                AddHandler .KeepAlive, AddressOf mSession_KeepAlive
                AddHandler .PublishError, AddressOf mSession_PublishError
                AddHandler .SessionClosing, AddressOf mSession_SessionClosing
                AddHandler .SubscriptionsChanged, AddressOf mSession_SubscriptionsChanged
                AddHandler .Notification, AddressOf mSession_Notification
            End With

            ' fetch the complex type definitions from the server.
            Try
                Dim complexTypeSystem As ComplexTypeSystem = New ComplexTypeSystem(mSession)
                ' A failure to load complex types is only logged, and the connection still counts
                ' as established.
                complexTypeSystem.Load(False)
            Catch ex As Exception
                loggerWrite(ex.Message, TipoLog.Errore)
            End Try

            ' OnStatusChanged already connects subscriptions that are in the Connecting state; the
            ' loop below then calls Connect on every subscription that is not Stopped.
            OnStatusChanged(ConnectionState.Connected)

            For Each Subscription As SubscriptionUA In mSubscriptions
                If Subscription.State <> ConnectionState.Stopped Then Subscription.Connect(False)
            Next
        Catch ae As AggregateException
            ' Each inner exception is logged separately before the retry is scheduled.
            For Each ex As Exception In ae.InnerExceptions
                loggerWrite(ex.Message, TipoLog.Errore)
            Next
            ' beginReconnect already sets the state to Connecting and starts the timer.
            beginReconnect()
            OnStatusChanged(ConnectionState.Connecting)
        Catch ex As Exception
            loggerWrite(ex.Message, TipoLog.Errore)
            beginReconnect()
            OnStatusChanged(ConnectionState.Connecting)
        End Try
    End Sub

    ''' <summary>
    ''' The timer is stopped first so a pending tick cannot reopen a session that is being closed.
    ''' Subscriptions are disconnected before the session closes, with a wait of up to 10000 ms. The
    ''' state becomes Stopped even when no session existed.
    ''' </summary>
    Public Sub Disconnect()
        mReconnectTimer?.Stop()

        If mSession IsNot Nothing Then
            For Each subscription In mSubscriptions
                subscription.Disconnect()
            Next
            With mSession
                .Close(10000)
                RemoveHandler .KeepAlive, AddressOf mSession_KeepAlive
                RemoveHandler .PublishError, AddressOf mSession_PublishError
                RemoveHandler .SessionClosing, AddressOf mSession_SessionClosing
                RemoveHandler .SubscriptionsChanged, AddressOf mSession_SubscriptionsChanged
                RemoveHandler .Notification, AddressOf mSession_Notification
                .Dispose()
            End With
            mSession = Nothing
        End If

        OnStatusChanged(ConnectionState.Stopped)
    End Sub

    Private Function getEndpoint() As EndpointDescription
        If Not mURL.StartsWith("opc.tcp") AndAlso Not mURL.EndsWith("/discovery") Then
            mURL &= "/discovery"
        End If

        Dim serverUri As Uri = New Uri(mURL)
        Dim discoveryEndpoint = EndpointConfiguration.Create()
        ' Discovery calls give up after 5000 ms.
        discoveryEndpoint.OperationTimeout = 5000

        Dim selectedEndpoint As EndpointDescription = Nothing
        Using client = Opc.Ua.DiscoveryClient.Create(serverUri, discoveryEndpoint)
            Dim endpoints = client.GetEndpoints(Nothing)
            For i As Integer = 0 To endpoints.Count - 1
                Dim endpoint = endpoints(i)
                ' Candidates must share the URL's scheme, the configured mode and the policy URI
                ' looked up from its display name. Among the matches the highest SecurityLevel
                ' wins, and ties keep the earliest: levels 1, 3, 3 select the first endpoint at
                ' level 3.
                If endpoint.EndpointUrl.StartsWith(serverUri.Scheme) AndAlso
                    endpoint.SecurityMode = mSecurityMode AndAlso
                    endpoint.SecurityPolicyUri = SecurityPolicies.GetUri(mSecurityPolicy) Then

                    If selectedEndpoint Is Nothing Then
                        selectedEndpoint = endpoint
                    End If

                    If endpoint.SecurityLevel > selectedEndpoint.SecurityLevel Then
                        selectedEndpoint = endpoint
                    End If
                End If
            Next

            ' No match at all is reported as an exception, which connectInternal catches and turns
            ' into a retry.
            If selectedEndpoint Is Nothing Then
                Throw New Exception(TestiLoc.BadSecurityPolicyOrMode)
            End If
        End Using

        ' When the schemes agree, the host and port the server reported are replaced by the ones
        ' in the configured URL. A reported hostA:4840 becomes the typed hostB:4841, so the client
        ' connects to the address the user supplied.
        Dim endpointUri = Opc.Ua.Utils.ParseUri(selectedEndpoint.EndpointUrl)
        If endpointUri IsNot Nothing AndAlso endpointUri.Scheme = serverUri.Scheme Then
            Dim updater As New UriBuilder(endpointUri)
            updater.Host = serverUri.DnsSafeHost
            updater.Port = serverUri.Port

            selectedEndpoint.EndpointUrl = updater.ToString()
        End If

        Return selectedEndpoint
    End Function


    Private Sub mSession_Notification(uaSession As ISession, e As NotificationEventArgs)
        ' Logs each notification at Debug level with its publish time and sequence number,
        ' prefixed with the subscription's display name.
        LoggerWrite(e.Subscription.DisplayName, $"{e.NotificationMessage.PublishTime} - {TestiOpcUa.NotificationN}{e.NotificationMessage.SequenceNumber}", TipoLog.Debug)
    End Sub

    Private Sub mSession_PublishError(uaSession As ISession, e As PublishErrorEventArgs)
        LoggerWrite(TestiOpcUa.PublishError & " - " & e.Status.Message, TipoLog.Errore)
    End Sub

    Private Function mSession_RenewUserIdentity(uaSession As Session, identity As IUserIdentity) As IUserIdentity
        Return Nothing
    End Function

    Private Sub mSession_SessionClosing(sender As Object, e As EventArgs)
        LoggerWrite(TestiOpcUa.SessionClosing, TipoLog.Info)
    End Sub

    Private Sub mSession_SubscriptionsChanged(sender As Object, e As EventArgs)
        LoggerWrite(TestiOpcUa.SubscriptionsChanged, TipoLog.Debug)
    End Sub

    ''' <summary>
    ''' When a synchronizing object needs marshaling, the method queues itself there with the same
    ''' arguments and returns. s_lastState is a Static local, so it keeps its value per instance
    ''' between calls.
    ''' </summary>
    Private Sub mSession_KeepAlive(uaSession As ISession, e As KeepAliveEventArgs)
        Static s_lastState As ServerState = ServerState.Unknown

        If Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
            Dim d As New KeepAliveEventHandler(AddressOf mSession_KeepAlive)
            Me.SynchronizingObject.BeginInvoke(d, New Object() {uaSession, e})
            Return
        End If

        Try
            ' check for events from discarded sessions.
            If Not Object.ReferenceEquals(uaSession, mSession) Then
                Return
            End If

            ' check if just recovered from communication error.
            If e.CurrentState <> s_lastState Then
                s_lastState = e.CurrentState
                ' A state change is logged, together with the server time converted to local time,
                ' unless the new state is Unknown.
                If e.CurrentState <> ServerState.Unknown Then LoggerWrite(TestiOpcUa.ServerStatus.FormatWith(e.CurrentState, e.CurrentTime.ToLocalTime()), TipoLog.Info)
            End If

            ' A bad status schedules a retry and suppresses KeepAliveComplete for this tick.
            If ServiceResult.IsBad(e.Status) Then
                LoggerWrite("Keep Alive - " & e.Status.Message, TipoLog.Errore)
                beginReconnect()
                Return
            End If

            ' send notification everything is OK.
            OnKeepAliveComplete()

        Catch exception As Exception
            LoggerWrite(exception.ToString(), TipoLog.Fatale)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a line from the localized session label, the session name and the text. The line is
    ''' dropped when there is no parent.
    ''' </summary>
    Friend Sub loggerWrite(str As String, tipo As TipoLog)
        If Me.mParent Is Nothing Then Exit Sub
        Dim log As String = "{0} {1}: {2}".FormatWith(TestiLoc.Sessione, mName, str)

        Parent.OnLog(log, tipo)
    End Sub

    ''' <summary>
    ''' Same as above, with the localized subscription label and the subscription name inserted
    ''' after the session name.
    ''' </summary>
    Friend Sub loggerWrite(subscription As String, str As String, tipo As TipoLog)
        If Me.mParent Is Nothing Then Exit Sub
        Dim log As String = "{0} {1} - {2} {3}: {4}".FormatWith(TestiLoc.Sessione, mName, TestiLoc.Sottoscrizione, subscription, str)

        Parent.OnLog(log, tipo)
    End Sub

    ''' <summary>
    ''' Logs only real transitions, but every call recomputes IsConnected, walks the subscriptions
    ''' and raises StatusChanged. When the session is Connected, subscriptions still in Connecting
    ''' are connected; all others just refresh their own status.
    ''' </summary>
    Protected Friend Sub OnStatusChanged(newState As ConnectionState)

        If mState <> newState Then
            mState = newState
            loggerWrite(TestiOpcUa.StateChanged.FormatWith(newState.ToString()), TipoLog.Debug)
        End If

        mIsConnected = mState <> ConnectionState.Stopped

        For Each Subscription As SubscriptionUA In mSubscriptions
            If mState = ConnectionState.Connected AndAlso Subscription.State = ConnectionState.Connecting Then
                Subscription.Connect(False)
            Else
                Subscription.OnStatusChanged()
            End If
        Next

        Dim e As New EventArgs
        Try
            ' StatusChangedEvent is the hidden delegate field Visual Basic generates for the
            ' event. Copying it keeps the null check and the invoke working on the same list of
            ' handlers.
            Dim handler As EventHandler = StatusChangedEvent
            If handler IsNot Nothing Then
                ' BeginInvoke queues the handler without waiting, so its exceptions are not caught
                ' by this Try.
                If Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
                    Me.SynchronizingObject.BeginInvoke(handler, New Object() {Me, e})
                Else
                    handler.Invoke(Me, e)
                End If
            End If
        Catch
            ' throw away any errors caused by event subscribers.
        End Try
    End Sub
    ''' <summary>
    ''' Raises ReconnectComplete using the same marshaling and error swallowing as OnStatusChanged.
    ''' </summary>
    Protected Friend Sub OnReconnectComplete()
        Dim e As New EventArgs
        Try
            Dim handler As EventHandler = ReconnectCompleteEvent
            If handler IsNot Nothing Then
                If Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
                    Me.SynchronizingObject.BeginInvoke(handler, New Object() {Me, e})
                Else
                    handler.Invoke(Me, e)
                End If
            End If
        Catch
            ' throw away any errors caused by event subscribers.
        End Try
    End Sub
    ''' <summary>
    ''' Raised by the timer handler before every retry attempt, whichever path that attempt takes.
    ''' </summary>
    Protected Friend Sub OnReconnectStarting()
        Dim e As New EventArgs
        Try
            Dim handler As EventHandler = ReconnectStartingEvent
            If handler IsNot Nothing Then
                If Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
                    Me.SynchronizingObject.BeginInvoke(handler, New Object() {Me, e})
                Else
                    handler.Invoke(Me, e)
                End If
            End If
        Catch
            ' throw away any errors caused by event subscribers.
        End Try
    End Sub

    ''' <summary>
    ''' Raised only after a keep-alive that is current and has a good status.
    ''' </summary>
    Protected Friend Sub OnKeepAliveComplete()
        Dim e As New EventArgs
        Try
            Dim handler As EventHandler = KeepAliveCompleteEvent
            If handler IsNot Nothing Then
                If Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
                    Me.SynchronizingObject.BeginInvoke(handler, New Object() {Me, e})
                Else
                    handler.Invoke(Me, e)
                End If
            End If
        Catch
            ' throw away any errors caused by event subscribers.
        End Try
    End Sub

    Public Overrides Function ToString() As String
        Return $"{mName} ({mURL})"
    End Function

#Region "Reconnect Handling"

    ''' <summary>
    ''' The timer is created lazily on the first failure and reused afterwards; starting it only
    ''' when disabled keeps repeated failures from resetting the countdown.
    ''' </summary>
    Private Sub beginReconnect()
        OnStatusChanged(ConnectionState.Connecting)
        If mReconnectTimer Is Nothing Then mReconnectTimer = New System.Timers.Timer(mReconnectPeriod * 1000.0)

        If mReconnectTimer.Enabled = False Then
            mReconnectTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' The timer has no synchronizing object of its own, so this runs on a thread-pool thread.
    ''' Stopping first limits each scheduled retry to one attempt. With no session the full connect
    ''' runs again and reschedules itself on failure. Otherwise the result of doReconnect decides
    ''' between Connected and another retry.
    ''' </summary>
    Private Sub mReconnectTimer_Elapsed(sender As Object, e As ElapsedEventArgs) Handles mReconnectTimer.Elapsed

        mReconnectTimer.Stop()
        OnReconnectStarting()
        loggerWrite(TestiOpcUa.TryReconnect, TipoLog.Debug)

        If mSession Is Nothing Then
            Try
                ' do the reconnect.
                connectInternal(True)
            Catch ex As Exception
                loggerWrite(ex.Message, TipoLog.Errore)
            End Try

        ElseIf doReconnect() Then
            OnStatusChanged(ConnectionState.Connected)
        Else
            beginReconnect()
        End If

    End Sub

    ''' <summary>
    ''' Returns False without logging for any failure other than the three listed status codes.
    ''' Those three lead to Session.Recreate. The old session is closed only after the new one has
    ''' been created, then the field is replaced.
    ''' </summary>
    Private Function doReconnect() As Boolean
        ' try a reconnect.
        Try
            mSession.Reconnect()
            Return True
        Catch ex As Exception
            Dim createNewSession As Boolean = False

            Dim e = TryCast(ex, ServiceResultException)
            If e IsNot Nothing Then
                Select Case CUInt(e.StatusCode)
                    Case StatusCodes.BadSessionIdInvalid, StatusCodes.BadSessionClosed, &H80580000UI
                        createNewSession = True
                End Select
            End If

            If Not createNewSession Then Return False
        End Try

        ' try to recreate session.
        Try
            Dim newSession = Opc.Ua.Client.Session.Recreate(mSession)
            mSession.Close()
            mSession = newSession
            Return True
        Catch exception As Exception
            loggerWrite(exception.Message, TipoLog.Errore)
            Return False
        End Try
    End Function

#End Region

End Class

End Namespace
