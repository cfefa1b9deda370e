' Stand-in for the OPC Foundation UA .NET stack (Opc.Ua.Server): StandardServer with its session and
' subscription managers, identity checks, the master node manager and the node manager base class. There is
' no network listener: a client Session created in this process for a URL whose port a started server lists
' in its BaseAddresses talks to that server directly (ServerRegistry); any other port of this machine reaches
' a small demo server. Written from the callers in this repository; not the real stack.
Imports System.Threading

Namespace Opc.Ua.Server

    ''' <summary>
    ''' Serves client requests through direct calls within the process. Each Service method goes
    ''' through Run, which uses ValidateRequest to find the session from the request's
    ''' authentication token, runs the body, and calls OnRequestComplete even when the body throws.
    ''' Sessions and subscriptions are kept in the two managers of ServerInternalData. Start builds
    ''' that data, gets the address space from CreateMasterNodeManager, starts it, and then
    ''' registers the server, so OnServerStarted runs only once clients can reach the server. The
    ''' OPC UA .NET stack samples monitored items on their own schedule, but here they are read only
    ''' when Publish is called, so several changes between two publishes show up as just the latest
    ''' value. RequestType also lists fewer services than the stack's enum of that name.
    ''' </summary>
    Public Enum RequestType
        Unknown
        FindServers
        GetEndpoints
        CreateSession
        ActivateSession
        CloseSession
        Browse
        BrowseNext
        Read
        Write
        [Call]
        CreateMonitoredItems
        SetMonitoringMode
        DeleteMonitoredItems
        CreateSubscription
        ModifySubscription
        Publish
        DeleteSubscriptions
    End Enum

    Public Enum SessionEventReason
        Created
        Activated
        Impersonating
        Closing
    End Enum

    Public Delegate Sub SessionEventHandler(session As Session, reason As SessionEventReason)
    Public Delegate Sub ImpersonateEventHandler(session As Session, args As ImpersonateEventArgs)
    Public Delegate Sub SubscriptionEventHandler(subscription As Subscription, deleted As Boolean)

    ''' <summary>Raised when a session logs in: NewIdentity is the token sent; a handler sets Identity, or
    ''' throws a ServiceResultException (or sets IdentityValidationError) to refuse the login.</summary>
    Public Class ImpersonateEventArgs
        Inherits EventArgs
        Public Sub New(newIdentity As UserIdentityToken, userTokenPolicy As UserTokenPolicy)
            Me.NewIdentity = newIdentity : Me.UserTokenPolicy = userTokenPolicy
        End Sub
        Public ReadOnly Property NewIdentity As UserIdentityToken
        Public ReadOnly Property UserTokenPolicy As UserTokenPolicy
        Public Property Identity As IUserIdentity
        Public Property IdentityValidationError As ServiceResult
    End Class

    Public Class ServerProperties
        Public Property ProductUri As String
        Public Property ManufacturerName As String
        Public Property ProductName As String
        Public Property SoftwareVersion As String
        Public Property BuildNumber As String
        Public Property BuildDate As DateTime
    End Class

    ''' <summary>One request being served: who asks, from which session.</summary>
    Public Class OperationContext
        Private Shared sLastRequestId As Integer

        Friend Sub New(requestHeader As RequestHeader, requestType As RequestType, session As Session)
            Me.RequestHeader = requestHeader : Me.RequestType = requestType : Me.Session = session
            RequestId = CUInt(Interlocked.Increment(sLastRequestId))
        End Sub
        Public ReadOnly Property RequestHeader As RequestHeader
        Public ReadOnly Property RequestType As RequestType
        Public ReadOnly Property RequestId As UInteger
        Public ReadOnly Property Session As Session
        Public ReadOnly Property SessionId As NodeId
            Get
                Return Session?.Id
            End Get
        End Property
        ''' <summary>Never Nothing: an anonymous identity when the session has none.</summary>
        Public ReadOnly Property UserIdentity As IUserIdentity
            Get
                Return If(Session?.Identity, New UserIdentity())
            End Get
        End Property
    End Class

#Region "Sessions"
    Public Class Session
        Friend Sub New(name As String, client As ApplicationDescription, endpointUrl As String)
            Id = New NodeId(Guid.NewGuid(), 1US)
            AuthenticationToken = New NodeId(Guid.NewGuid(), 0US)
            SessionDiagnostics = New SessionDiagnosticsDataType With {.SessionId = Id, .SessionName = name,
                .ClientDescription = If(client, New ApplicationDescription()), .EndpointUrl = endpointUrl,
                .ClientConnectionTime = DateTime.UtcNow, .ClientLastContactTime = DateTime.UtcNow}
        End Sub
        Public ReadOnly Property Id As NodeId
        Friend ReadOnly Property AuthenticationToken As NodeId
        Public Property Identity As IUserIdentity
        Public ReadOnly Property SessionDiagnostics As SessionDiagnosticsDataType
        Public Property Activated As Boolean
        Public Overrides Function ToString() As String
            Return SessionDiagnostics.SessionName
        End Function
    End Class

    Public Interface ISessionManager
        Event SessionCreated As SessionEventHandler
        Event SessionActivated As SessionEventHandler
        Event SessionClosing As SessionEventHandler
        Event ImpersonateUser As ImpersonateEventHandler
        Function GetSessions() As IList(Of Session)
    End Interface

    Public Class SessionManager
        Implements ISessionManager
        Private ReadOnly mSessions As New Dictionary(Of NodeId, Session)

        Public Event SessionCreated As SessionEventHandler Implements ISessionManager.SessionCreated
        Public Event SessionActivated As SessionEventHandler Implements ISessionManager.SessionActivated
        Public Event SessionClosing As SessionEventHandler Implements ISessionManager.SessionClosing
        Public Event ImpersonateUser As ImpersonateEventHandler Implements ISessionManager.ImpersonateUser

        Public Function GetSessions() As IList(Of Session) Implements ISessionManager.GetSessions
            SyncLock mSessions
                Return mSessions.Values.ToList()
            End SyncLock
        End Function

        Friend Function Find(authenticationToken As NodeId) As Session
            If authenticationToken Is Nothing Then Return Nothing
            SyncLock mSessions
                Dim s As Session = Nothing
                mSessions.TryGetValue(authenticationToken, s)
                Return s
            End SyncLock
        End Function

        Friend Function CreateSession(name As String, client As ApplicationDescription, endpointUrl As String, maxSessions As Integer) As Session
            Dim s As New Session(name, client, endpointUrl)
            SyncLock mSessions
                If maxSessions > 0 AndAlso mSessions.Count >= maxSessions Then Throw New ServiceResultException(StatusCodes.BadTooManySessions)
                mSessions(s.AuthenticationToken) = s
            End SyncLock
            RaiseEvent SessionCreated(s, SessionEventReason.Created)
            Return s
        End Function

        ''' <summary>Checks the token against the accepted policies, lets ImpersonateUser validate it, then marks the
        ''' session active with the resulting identity.</summary>
        Friend Sub ActivateSession(session As Session, token As UserIdentityToken, policies As IList(Of UserTokenPolicy))
            token = If(token, New AnonymousIdentityToken())
            Dim tokenType As UserTokenType = New UserIdentity(token).TokenType
            Dim policy As UserTokenPolicy = If(policies Is Nothing OrElse policies.Count = 0,
                If(tokenType = UserTokenType.Anonymous, New UserTokenPolicy(UserTokenType.Anonymous), Nothing),
                policies.FirstOrDefault(Function(p) p.TokenType = tokenType))
            If policy Is Nothing Then Throw New ServiceResultException(StatusCodes.BadIdentityTokenInvalid, "The server does not accept " & tokenType.ToString() & " logins.")
            token.PolicyId = policy.PolicyId
            Dim args As New ImpersonateEventArgs(token, policy)
            RaiseEvent ImpersonateUser(session, args)
            If ServiceResult.IsBad(args.IdentityValidationError) Then Throw New ServiceResultException(args.IdentityValidationError)
            session.Identity = If(args.Identity, New UserIdentity(token))
            session.Activated = True
            RaiseEvent SessionActivated(session, SessionEventReason.Activated)
        End Sub

        ''' <summary>The session leaves the list before SessionClosing is raised.</summary>
        Friend Sub CloseSession(session As Session)
            SyncLock mSessions
                If Not mSessions.Remove(session.AuthenticationToken) Then Return
            End SyncLock
            RaiseEvent SessionClosing(session, SessionEventReason.Closing)
        End Sub
    End Class
#End Region

#Region "Subscriptions"
    Public Class Subscription
        Private Shared sLastId As Integer
        Friend ReadOnly Items As New Dictionary(Of UInteger, MonitoredItem)
        Friend mLastItemId As UInteger

        Friend Sub New(session As Session)
            Id = CUInt(Interlocked.Increment(sLastId))
            Me.Session = session
            Diagnostics = New SubscriptionDiagnosticsDataType With {.SessionId = session.Id, .SubscriptionId = Id}
        End Sub
        Public ReadOnly Property Id As UInteger
        Public ReadOnly Property Session As Session
        Public Property PublishingInterval As Double
        Public Property PublishingEnabled As Boolean = True
        Public Property KeepAliveCount As UInteger
        Public Property LifetimeCount As UInteger
        Public Property MaxNotificationsPerPublish As UInteger
        Public Property Priority As Byte
        Public ReadOnly Property MonitoredItemCount As UInteger
            Get
                SyncLock Items
                    Return CUInt(Items.Count)
                End SyncLock
            End Get
        End Property
        Public ReadOnly Property Diagnostics As SubscriptionDiagnosticsDataType
    End Class

    ''' <summary>A sampled attribute of a subscription; Last is the value sent last.</summary>
    Friend Class MonitoredItem
        Public Id As UInteger
        Public ClientHandle As UInteger
        Public NodeId As NodeId
        Public AttributeId As UInteger
        Public Mode As MonitoringMode
        Public Last As DataValue
    End Class

    Public Interface ISubscriptionManager
        Event SubscriptionCreated As SubscriptionEventHandler
        Event SubscriptionDeleted As SubscriptionEventHandler
        Function GetSubscriptions() As IList(Of Subscription)
    End Interface

    Public Class SubscriptionManager
        Implements ISubscriptionManager
        Private ReadOnly mSubscriptions As New List(Of Subscription)

        Public Event SubscriptionCreated As SubscriptionEventHandler Implements ISubscriptionManager.SubscriptionCreated
        Public Event SubscriptionDeleted As SubscriptionEventHandler Implements ISubscriptionManager.SubscriptionDeleted

        Public Function GetSubscriptions() As IList(Of Subscription) Implements ISubscriptionManager.GetSubscriptions
            SyncLock mSubscriptions
                Return mSubscriptions.ToList()
            End SyncLock
        End Function

        Friend Sub Add(s As Subscription)
            SyncLock mSubscriptions
                mSubscriptions.Add(s)
            End SyncLock
            RaiseEvent SubscriptionCreated(s, False)
        End Sub

        Friend Function Find(session As Session, id As UInteger) As Subscription
            SyncLock mSubscriptions
                Dim s As Subscription = mSubscriptions.FirstOrDefault(Function(x) x.Id = id)
                If s Is Nothing OrElse s.Session IsNot session Then Throw New ServiceResultException(StatusCodes.BadSubscriptionIdInvalid)
                Return s
            End SyncLock
        End Function

        Friend Sub Delete(s As Subscription)
            SyncLock mSubscriptions
                If Not mSubscriptions.Remove(s) Then Return
            End SyncLock
            RaiseEvent SubscriptionDeleted(s, True)
        End Sub

        Friend Sub DeleteAll(session As Session)
            For Each s In GetSubscriptions().Where(Function(x) x.Session Is session)
                Delete(s)
            Next
        End Sub
    End Class
#End Region

#Region "Server"
    Public Interface IServerInternal
        ReadOnly Property SessionManager As ISessionManager
        ReadOnly Property SubscriptionManager As ISubscriptionManager
        ReadOnly Property NodeManager As MasterNodeManager
        ReadOnly Property NamespaceUris As NamespaceTable
        ReadOnly Property TypeTree As ITypeTable
        ReadOnly Property DefaultSystemContext As ISystemContext
    End Interface

    Friend Class ServerInternalData
        Implements IServerInternal
        Friend ReadOnly Sessions As New SessionManager()
        Friend ReadOnly Subscriptions As New SubscriptionManager()
        Friend Master As MasterNodeManager
        Friend ReadOnly StartTime As DateTime = DateTime.UtcNow
        Friend ReadOnly ServerUri As String

        Friend Sub New(configuration As ApplicationConfiguration)
            ServerUri = configuration.ApplicationUri
            NamespaceUris = New NamespaceTable()
            NamespaceUris.GetIndexOrAppend(If(configuration.ApplicationUri, "urn:localhost:server"))
            TypeTree = New TypeTable(Function(t) Master?.FindSuperType(t))
            DefaultSystemContext = New SystemContext With {.NamespaceUris = NamespaceUris, .UserIdentity = New UserIdentity()}
        End Sub

        Public ReadOnly Property SessionManager As ISessionManager Implements IServerInternal.SessionManager
            Get
                Return Sessions
            End Get
        End Property
        Public ReadOnly Property SubscriptionManager As ISubscriptionManager Implements IServerInternal.SubscriptionManager
            Get
                Return Subscriptions
            End Get
        End Property
        Public ReadOnly Property NodeManager As MasterNodeManager Implements IServerInternal.NodeManager
            Get
                Return Master
            End Get
        End Property
        Public ReadOnly Property NamespaceUris As NamespaceTable Implements IServerInternal.NamespaceUris
        Public ReadOnly Property TypeTree As ITypeTable Implements IServerInternal.TypeTree
        Public ReadOnly Property DefaultSystemContext As ISystemContext Implements IServerInternal.DefaultSystemContext
    End Class

    ''' <summary>An OPC UA server. Start(configuration) builds the address space from the node managers given by
    ''' CreateMasterNodeManager and makes the server reachable, in this process, at the ports of
    ''' configuration.ServerConfiguration.BaseAddresses.</summary>
    Public Class StandardServer
        Implements IDisposable

        Private mInternal As ServerInternalData
        Private mConfiguration As ApplicationConfiguration
        Private mProperties As ServerProperties

        Public Sub New()
        End Sub

        Protected ReadOnly Property ServerInternal As IServerInternal
            Get
                Return mInternal
            End Get
        End Property
        Public ReadOnly Property CurrentInstance As IServerInternal
            Get
                Return mInternal
            End Get
        End Property
        Public ReadOnly Property Configuration As ApplicationConfiguration
            Get
                Return mConfiguration
            End Get
        End Property
        Public ReadOnly Property ServerProperties As ServerProperties
            Get
                Return mProperties
            End Get
        End Property
        Public ReadOnly Property IsRunning As Boolean

        Public Overridable Sub Start(configuration As ApplicationConfiguration)
            If IsRunning Then Throw New ServiceResultException(StatusCodes.BadInvalidState, "The server is already running.")
            If configuration Is Nothing Then Throw New ArgumentNullException(NameOf(configuration))
            If configuration.ServerConfiguration Is Nothing Then configuration.ServerConfiguration = New ServerConfiguration()
            mConfiguration = configuration
            OnServerStarting(configuration)
            mInternal = New ServerInternalData(configuration)
            mInternal.Master = CreateMasterNodeManager(mInternal, configuration)
            mInternal.Master.Startup()
            mProperties = LoadServerProperties()
            _IsRunning = True
            ServerRegistry.Register(Me)
            OnServerStarted(mInternal)
        End Sub

        ''' <summary>Closes every session (SessionClosing, SubscriptionDeleted) and takes the server off its ports.</summary>
        Public Overridable Sub [Stop]()
            If Not IsRunning Then Return
            OnServerStopping()
            ServerRegistry.Unregister(Me)
            _IsRunning = False
            For Each s In mInternal.Sessions.GetSessions()
                mInternal.Subscriptions.DeleteAll(s)
                mInternal.Sessions.CloseSession(s)
            Next
            mInternal.Master.Shutdown()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub

        ''' <summary>One endpoint per base address and security policy (None when the configuration lists none).</summary>
        Public Function GetEndpoints() As EndpointDescriptionCollection
            Dim result As New EndpointDescriptionCollection()
            If mConfiguration Is Nothing Then Return result
            Dim sc As ServerConfiguration = mConfiguration.ServerConfiguration
            Dim policies As IList(Of ServerSecurityPolicy) = sc.SecurityPolicies
            If policies.Count = 0 Then policies = {New ServerSecurityPolicy With {.SecurityMode = MessageSecurityMode.None, .SecurityPolicyUri = SecurityPolicies.None}}
            Dim tokens As New UserTokenPolicyCollection()
            tokens.AddRange(If(sc.UserTokenPolicies.Count > 0, sc.UserTokenPolicies, {New UserTokenPolicy(UserTokenType.Anonymous)}))
            For Each address In sc.BaseAddresses
                For Each p In policies
                    result.Add(New EndpointDescription(address) With {.Server = GetApplicationDescription(), .SecurityMode = p.SecurityMode,
                        .SecurityPolicyUri = p.SecurityPolicyUri, .SecurityLevel = If(p.SecurityLevel > 0, p.SecurityLevel, CByte(p.SecurityMode)),
                        .UserIdentityTokens = tokens, .TransportProfileUri = "http://opcfoundation.org/UA-Profile/Transport/uatcp-uasc-uabinary"})
                Next
            Next
            Return result
        End Function

        Friend Function GetApplicationDescription() As ApplicationDescription
            Dim d As New ApplicationDescription With {.ApplicationName = New LocalizedText(mConfiguration.ApplicationName),
                .ApplicationUri = mConfiguration.ApplicationUri, .ProductUri = mConfiguration.ProductUri, .ApplicationType = mConfiguration.ApplicationType}
            d.DiscoveryUrls.AddRange(mConfiguration.ServerConfiguration.BaseAddresses)
            Return d
        End Function

        Protected Overridable Function CreateMasterNodeManager(server As IServerInternal, configuration As ApplicationConfiguration) As MasterNodeManager
            Return New MasterNodeManager(server, configuration, Nothing)
        End Function

        Protected Overridable Function LoadServerProperties() As ServerProperties
            Return New ServerProperties With {.ProductName = mConfiguration.ApplicationName, .ProductUri = mConfiguration.ProductUri,
                .ManufacturerName = String.Empty, .SoftwareVersion = Utils.GetAssemblySoftwareVersion(),
                .BuildNumber = Utils.GetAssemblyBuildNumber(), .BuildDate = Utils.GetAssemblyTimestamp()}
        End Function

        ''' <summary>Finds the session of the request (BadSessionIdInvalid when there is none, BadSessionNotActivated
        ''' before login) and returns the context the request runs in. Overrides may refuse a request by throwing.</summary>
        Protected Overridable Function ValidateRequest(requestHeader As RequestHeader, requestType As RequestType) As OperationContext
            If Not IsRunning Then Throw New ServiceResultException(StatusCodes.BadServerHalted)
            Dim session As Session = mInternal.Sessions.Find(requestHeader?.AuthenticationToken)
            If session Is Nothing Then Throw New ServiceResultException(StatusCodes.BadSessionIdInvalid)
            If Not session.Activated AndAlso requestType <> RequestType.ActivateSession AndAlso requestType <> RequestType.CloseSession Then
                Throw New ServiceResultException(StatusCodes.BadSessionNotActivated)
            End If
            session.SessionDiagnostics.ClientLastContactTime = DateTime.UtcNow
            Return New OperationContext(requestHeader, requestType, session)
        End Function

        Protected Overridable Sub OnServerStarting(configuration As ApplicationConfiguration)
        End Sub
        Protected Overridable Sub OnServerStarted(server As IServerInternal)
        End Sub
        Protected Overridable Sub OnServerStopping()
        End Sub
        Protected Overridable Sub OnRequestComplete(context As OperationContext)
        End Sub

#Region "Services called by the client side of this stand-in"
        Private Function Run(Of T)(header As RequestHeader, type As RequestType, body As Func(Of OperationContext, T)) As T
            Dim context As OperationContext = ValidateRequest(header, type)
            Try
                Return body(context)
            Finally
                OnRequestComplete(context)
            End Try
        End Function

        Friend Function ServiceCreateSession(name As String, client As ApplicationDescription, endpointUrl As String) As Session
            If Not IsRunning Then Throw New ServiceResultException(StatusCodes.BadServerHalted)
            Return mInternal.Sessions.CreateSession(name, client, endpointUrl, mConfiguration.ServerConfiguration.MaxSessionCount)
        End Function

        Friend Sub ServiceActivateSession(header As RequestHeader, token As UserIdentityToken)
            Run(header, RequestType.ActivateSession, Function(c)
                mInternal.Sessions.ActivateSession(c.Session, token, mConfiguration.ServerConfiguration.UserTokenPolicies)
                Return True
            End Function)
        End Sub

        Friend Sub ServiceCloseSession(header As RequestHeader)
            Run(header, RequestType.CloseSession, Function(c)
                mInternal.Subscriptions.DeleteAll(c.Session)
                mInternal.Sessions.CloseSession(c.Session)
                Return True
            End Function)
        End Sub

        Friend Function ServiceRead(header As RequestHeader, nodesToRead As ReadValueIdCollection, timestamps As TimestampsToReturn) As DataValueCollection
            Return Run(header, RequestType.Read, Function(c)
                Dim r As New DataValueCollection()
                For Each n In nodesToRead
                    Dim dv As DataValue = mInternal.Master.Read(Context(c), n.NodeId, n.AttributeId)
                    If timestamps = TimestampsToReturn.Neither OrElse timestamps = TimestampsToReturn.Server Then dv.SourceTimestamp = DateTime.MinValue
                    If timestamps = TimestampsToReturn.Neither OrElse timestamps = TimestampsToReturn.Source Then dv.ServerTimestamp = DateTime.MinValue
                    r.Add(dv)
                Next
                Return r
            End Function)
        End Function

        Friend Function ServiceWrite(header As RequestHeader, nodesToWrite As WriteValueCollection) As StatusCodeCollection
            Return Run(header, RequestType.Write, Function(c)
                Dim r As New StatusCodeCollection()
                For Each w In nodesToWrite
                    r.Add(mInternal.Master.Write(Context(c), w))
                Next
                Return r
            End Function)
        End Function

        Friend Function ServiceBrowse(header As RequestHeader, view As ViewDescription, nodesToBrowse As BrowseDescriptionCollection) As BrowseResultCollection
            Return Run(header, RequestType.Browse, Function(c)
                Dim r As New BrowseResultCollection()
                For Each b In nodesToBrowse
                    r.Add(mInternal.Master.Browse(b))
                Next
                Return r
            End Function)
        End Function

        Friend Function ServiceCall(header As RequestHeader, methodsToCall As CallMethodRequestCollection) As CallMethodResultCollection
            Return Run(header, RequestType.Call, Function(c)
                Dim r As New CallMethodResultCollection()
                For Each m In methodsToCall
                    r.Add(mInternal.Master.Call(Context(c), m))
                Next
                Return r
            End Function)
        End Function

        Friend Function ServiceCreateSubscription(header As RequestHeader, publishingInterval As Double, enabled As Boolean) As Subscription
            Return Run(header, RequestType.CreateSubscription, Function(c)
                Dim s As New Subscription(c.Session)
                s.PublishingInterval = Math.Max(publishingInterval, mConfiguration.ServerConfiguration.MinPublishingInterval)
                s.Diagnostics.PublishingInterval = s.PublishingInterval
                s.PublishingEnabled = enabled
                mInternal.Subscriptions.Add(s)
                Return s
            End Function)
        End Function

        Friend Function ServiceModifySubscription(header As RequestHeader, id As UInteger, publishingInterval As Double, enabled As Boolean) As Double
            Return Run(header, RequestType.ModifySubscription, Function(c)
                Dim s As Subscription = mInternal.Subscriptions.Find(c.Session, id)
                s.PublishingInterval = Math.Max(publishingInterval, mConfiguration.ServerConfiguration.MinPublishingInterval)
                s.Diagnostics.PublishingInterval = s.PublishingInterval
                s.PublishingEnabled = enabled
                Return s.PublishingInterval
            End Function)
        End Function

        Friend Sub ServiceDeleteSubscription(header As RequestHeader, id As UInteger)
            Run(header, RequestType.DeleteSubscriptions, Function(c)
                mInternal.Subscriptions.Delete(mInternal.Subscriptions.Find(c.Session, id))
                Return True
            End Function)
        End Sub

        ''' <summary>Adds a monitored item; a node or attribute the server does not have gives a bad result.</summary>
        Friend Function ServiceCreateMonitoredItem(header As RequestHeader, subscriptionId As UInteger, nodeId As NodeId, attributeId As UInteger, mode As MonitoringMode, clientHandle As UInteger, ByRef itemId As UInteger) As ServiceResult
            Dim id As UInteger
            Dim result As ServiceResult = Run(header, RequestType.CreateMonitoredItems, Function(c)
                Dim s As Subscription = mInternal.Subscriptions.Find(c.Session, subscriptionId)
                Dim probe As DataValue = mInternal.Master.Read(Context(c), nodeId, attributeId)
                If probe.StatusCode = StatusCodes.BadNodeIdUnknown OrElse probe.StatusCode = StatusCodes.BadAttributeIdInvalid Then Return New ServiceResult(probe.StatusCode)
                SyncLock s.Items
                    s.mLastItemId += 1UI
                    id = s.mLastItemId
                    s.Items(id) = New MonitoredItem With {.Id = id, .ClientHandle = clientHandle, .NodeId = nodeId, .AttributeId = attributeId, .Mode = mode}
                End SyncLock
                s.Diagnostics.MonitoredItemCount = s.MonitoredItemCount
                Return ServiceResult.Good
            End Function)
            itemId = id
            Return result
        End Function

        Friend Sub ServiceSetMonitoringMode(header As RequestHeader, subscriptionId As UInteger, itemId As UInteger, mode As MonitoringMode)
            Run(header, RequestType.SetMonitoringMode, Function(c)
                Dim s As Subscription = mInternal.Subscriptions.Find(c.Session, subscriptionId)
                SyncLock s.Items
                    Dim item As MonitoredItem = Nothing
                    If Not s.Items.TryGetValue(itemId, item) Then Throw New ServiceResultException(StatusCodes.BadMonitoredItemIdInvalid)
                    ' a disabled item sends its current value again once it is re-enabled.
                    If mode = MonitoringMode.Disabled Then item.Last = Nothing
                    item.Mode = mode
                End SyncLock
                Return True
            End Function)
        End Sub

        Friend Sub ServiceDeleteMonitoredItem(header As RequestHeader, subscriptionId As UInteger, itemId As UInteger)
            Run(header, RequestType.DeleteMonitoredItems, Function(c)
                Dim s As Subscription = mInternal.Subscriptions.Find(c.Session, subscriptionId)
                SyncLock s.Items
                    s.Items.Remove(itemId)
                End SyncLock
                s.Diagnostics.MonitoredItemCount = s.MonitoredItemCount
                Return True
            End Function)
        End Sub

        ''' <summary>Samples every enabled item and returns the values that changed since they were last sent
        ''' (reporting items only). sequenceNumber is set when there is something to send.</summary>
        Friend Function ServicePublish(header As RequestHeader, subscriptionId As UInteger, ByRef sequenceNumber As UInteger) As List(Of MonitoredItemNotification)
            Dim seq As UInteger
            Dim result As List(Of MonitoredItemNotification) = Run(header, RequestType.Publish, Function(c)
                Dim s As Subscription = mInternal.Subscriptions.Find(c.Session, subscriptionId)
                Dim list As New List(Of MonitoredItemNotification)
                Dim items As MonitoredItem()
                SyncLock s.Items
                    items = s.Items.Values.ToArray()
                End SyncLock
                For Each item In items
                    If item.Mode = MonitoringMode.Disabled Then Continue For
                    Dim dv As DataValue = mInternal.Master.Read(Context(c), item.NodeId, item.AttributeId)
                    If item.Last IsNot Nothing AndAlso item.Last.StatusCode = dv.StatusCode AndAlso Utils.IsEqual(item.Last.Value, dv.Value) Then Continue For
                    item.Last = dv
                    If item.Mode = MonitoringMode.Reporting AndAlso s.PublishingEnabled Then list.Add(New MonitoredItemNotification With {.ClientHandle = item.ClientHandle, .Value = dv})
                Next
                If s.MaxNotificationsPerPublish > 0 AndAlso list.Count > s.MaxNotificationsPerPublish Then
                    For Each n In list.Skip(CInt(s.MaxNotificationsPerPublish))
                        SyncLock s.Items
                            For Each i In s.Items.Values.Where(Function(x) x.ClientHandle = n.ClientHandle)
                                i.Last = Nothing ' sent with a later publish.
                            Next
                        End SyncLock
                    Next
                    list = list.Take(CInt(s.MaxNotificationsPerPublish)).ToList()
                End If
                If list.Count > 0 Then
                    seq = s.Diagnostics.NextSequenceNumber
                    s.Diagnostics.NextSequenceNumber += 1UI
                    s.Diagnostics.DataChangeNotificationsCount += CUInt(list.Count)
                End If
                Return list
            End Function)
            sequenceNumber = seq
            Return result
        End Function

        Private Function Context(c As OperationContext) As ISystemContext
            Return New SystemContext With {.UserIdentity = c.UserIdentity, .SessionId = c.SessionId, .NamespaceUris = mInternal.NamespaceUris}
        End Function

        ''' <summary>State and time for a client's keep-alive.</summary>
        Friend Function ServiceKeepAlive(header As RequestHeader) As DateTime
            Return Run(header, RequestType.Read, Function(c) DateTime.UtcNow)
        End Function
#End Region
    End Class
#End Region

#Region "Registry of servers reachable in this process"
    ''' <summary>Maps URLs to servers: a started StandardServer owns the ports of its BaseAddresses; any other
    ''' port of this machine gets a demo server of the stand-in. Other hosts are unreachable.</summary>
    Friend NotInheritable Class ServerRegistry
        Private Shared ReadOnly sServers As New List(Of StandardServer)
        Friend Const DemoUrl As String = "opc.tcp://localhost:48400/OpcUaStub/Demo"

        Friend Shared Sub Register(server As StandardServer)
            SyncLock sServers
                sServers.Add(server)
            End SyncLock
        End Sub
        Friend Shared Sub Unregister(server As StandardServer)
            SyncLock sServers
                sServers.Remove(server)
            End SyncLock
        End Sub

        Friend Shared Function IsLocal(host As String) As Boolean
            host = host.Trim("["c, "]"c)
            Dim ip As Net.IPAddress = Nothing
            If Net.IPAddress.TryParse(host, ip) Then Return Net.IPAddress.IsLoopback(ip)
            Dim me_ As String = Net.Dns.GetHostName()
            Return host.Equals("localhost", StringComparison.OrdinalIgnoreCase) OrElse host = "." OrElse
                host.Equals(me_, StringComparison.OrdinalIgnoreCase) OrElse host.Equals(me_.Split("."c)(0), StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>The server answering at the URL; throws BadNotConnected when none can.</summary>
        Friend Shared Function Find(url As String, Optional startDemo As Boolean = True) As StandardServer
            Dim uri As Uri = Utils.ParseUri(url)
            If uri Is Nothing Then Throw New ServiceResultException(StatusCodes.BadInvalidArgument, "Invalid URL: " & url)
            If Not IsLocal(uri.Host) Then Throw New ServiceResultException(StatusCodes.BadNotConnected, "No server is reachable at " & url)
            SyncLock sServers
                For Each s In sServers
                    For Each address In s.Configuration.ServerConfiguration.BaseAddresses
                        Dim a As Uri = Utils.ParseUri(address)
                        If a IsNot Nothing AndAlso a.Scheme = uri.Scheme AndAlso a.Port = uri.Port Then Return s
                    Next
                Next
                If Not startDemo Then Throw New ServiceResultException(StatusCodes.BadNotConnected, "No server is reachable at " & url)
                Dim demo As New DemoServer()
                demo.Start(DemoServer.CreateConfiguration(uri))
                Return demo
            End SyncLock
        End Function

        ''' <summary>The discovery server port (4840) lists every server of this process and the demo server;
        ''' another port lists the server there.</summary>
        Friend Shared Function FindServers(url As Uri) As ApplicationDescriptionCollection
            Dim result As New ApplicationDescriptionCollection()
            If url.Port = 4840 AndAlso IsLocal(url.Host) Then
                Find(DemoUrl)
                SyncLock sServers
                    result.AddRange(sServers.Select(Function(s) s.GetApplicationDescription()))
                End SyncLock
            Else
                result.Add(Find(url.ToString()).GetApplicationDescription())
            End If
            Return result
        End Function
    End Class
#End Region

End Namespace
