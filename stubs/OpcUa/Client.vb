' Stand-in for the OPC Foundation UA .NET stack (Opc.Ua.Client and Opc.Ua.Client.ComplexTypes): Session,
' Subscription, MonitoredItem and the node cache. A session talks to the server of this process that answers
' at its endpoint URL (see Opc.Ua.Server.ServerRegistry); a timer per subscription publishes changed values.
' Written from the callers in this repository; not the real stack.
Imports System.Threading
Imports Opc.Ua.Server

Namespace Opc.Ua.Client

    Public Interface ISession
        Inherits IDisposable
        ReadOnly Property SessionName As String
        ReadOnly Property Connected As Boolean
        ReadOnly Property Endpoint As EndpointDescription
    End Interface

    Public Class KeepAliveEventArgs
        Inherits EventArgs
        Friend Sub New(status As ServiceResult, currentState As ServerState, currentTime As DateTime)
            Me.Status = status : Me.CurrentState = currentState : Me.CurrentTime = currentTime
        End Sub
        ''' <summary>Nothing when the server answered.</summary>
        Public ReadOnly Property Status As ServiceResult
        Public ReadOnly Property CurrentState As ServerState
        Public ReadOnly Property CurrentTime As DateTime
        Public Property CancelKeepAlive As Boolean
    End Class

    Public Class NotificationEventArgs
        Inherits EventArgs
        Friend Sub New(subscription As Subscription, message As NotificationMessage)
            Me.Subscription = subscription : NotificationMessage = message
        End Sub
        Public ReadOnly Property Subscription As Subscription
        Public ReadOnly Property NotificationMessage As NotificationMessage
        Public ReadOnly Property StringTable As New StringCollection
    End Class

    Public Class PublishErrorEventArgs
        Inherits EventArgs
        Friend Sub New(status As ServiceResult, subscriptionId As UInteger)
            Me.Status = status : Me.SubscriptionId = subscriptionId
        End Sub
        Public ReadOnly Property Status As ServiceResult
        Public ReadOnly Property SubscriptionId As UInteger
    End Class

    Public Delegate Sub KeepAliveEventHandler(session As ISession, e As KeepAliveEventArgs)
    Public Delegate Sub NotificationEventHandler(session As ISession, e As NotificationEventArgs)
    Public Delegate Sub PublishErrorEventHandler(session As ISession, e As PublishErrorEventArgs)

    ''' <summary>A session with the server answering at the endpoint URL.</summary>
    Public Class Session
        Inherits SessionClientBatched
        Implements ISession

        Private mServer As StandardServer
        Private mToken As NodeId
        Private ReadOnly mConfiguration As ApplicationConfiguration
        Private ReadOnly mEndpoint As ConfiguredEndpoint
        Private ReadOnly mName As String
        Private ReadOnly mIdentity As IUserIdentity
        Private ReadOnly mSubscriptions As New List(Of Subscription)
        Private mKeepAliveTimer As Timer
        Private mKeepAliveInterval As Integer = 5000
        Private mConnected As Boolean

        Public Event KeepAlive As KeepAliveEventHandler
        Public Event Notification As NotificationEventHandler
        Public Event PublishError As PublishErrorEventHandler
        Public Event SessionClosing As EventHandler
        Public Event SubscriptionsChanged As EventHandler

        Private Sub New(configuration As ApplicationConfiguration, endpoint As ConfiguredEndpoint, name As String, identity As IUserIdentity)
            mConfiguration = configuration : mEndpoint = endpoint : mName = name : mIdentity = identity
            NodeCache = New NodeCache(Me)
            TypeTree = New TypeTable(Function(t) mServer?.CurrentInstance?.NodeManager?.FindSuperType(t))
            MessageContext = New ServiceMessageContext()
        End Sub

        ''' <summary>Connects and logs in; the returned task is already complete (faulted when the server refuses).</summary>
        Public Shared Function Create(configuration As ApplicationConfiguration, endpoint As ConfiguredEndpoint, updateBeforeConnect As Boolean, checkDomain As Boolean, sessionName As String, sessionTimeout As UInteger, identity As IUserIdentity, preferredLocales As IList(Of String)) As Task(Of Session)
            ' Only the configuration, endpoint, name and identity reach the session here:
            ' updateBeforeConnect, checkDomain, sessionTimeout and preferredLocales are ignored in
            ' this stub, whereas the stack uses them to refresh the endpoint description, check
            ' the server certificate's domain, request the session timeout and set the preferred
            ' locales.
            Try
                Dim s As New Session(configuration, endpoint, sessionName, identity)
                s.Open()
                Return Task.FromResult(s)
            Catch ex As Exception
                Return Task.FromException(Of Session)(ex)
            End Try
        End Function

        ''' <summary>A new session like the template (same endpoint, user and event handlers), owning its subscriptions.</summary>
        Public Shared Function Recreate(template As Session) As Session
            Dim s As New Session(template.mConfiguration, template.mEndpoint, template.mName, template.mIdentity)
            s.mKeepAliveInterval = template.mKeepAliveInterval
            s.KeepAliveEvent = template.KeepAliveEvent : s.NotificationEvent = template.NotificationEvent
            s.PublishErrorEvent = template.PublishErrorEvent : s.SessionClosingEvent = template.SessionClosingEvent
            s.SubscriptionsChangedEvent = template.SubscriptionsChangedEvent
            s.Open()
            Dim moved As Subscription()
            SyncLock template.mSubscriptions
                moved = template.mSubscriptions.ToArray()
                template.mSubscriptions.Clear()
            End SyncLock
            For Each sub_ In moved
                sub_.StopPublishing()
                s.AddSubscription(sub_)
                sub_.Recreate()
            Next
            Return s
        End Function

        Private Sub Open()
            Dim d As EndpointDescription = mEndpoint.Description
            mServer = ServerRegistry.Find(d.EndpointUrl)
            If Not mServer.GetEndpoints().Any(Function(e) e.SecurityMode = d.SecurityMode AndAlso e.SecurityPolicyUri = d.SecurityPolicyUri) Then
                Throw New ServiceResultException(StatusCodes.BadSecurityPolicyRejected, "The server has no endpoint with this security mode and policy.")
            End If
            If d.SecurityMode <> MessageSecurityMode.None Then
                Dim cert = mServer.Configuration.SecurityConfiguration?.ApplicationCertificate?.Find(False).Result
                If cert IsNot Nothing Then mConfiguration.CertificateValidator?.Validate(cert, mConfiguration)
            End If
            Dim client As New ApplicationDescription With {.ApplicationName = New LocalizedText(mConfiguration.ApplicationName),
                .ApplicationUri = mConfiguration.ApplicationUri, .ProductUri = mConfiguration.ProductUri, .ApplicationType = mConfiguration.ApplicationType}
            mToken = mServer.ServiceCreateSession(mName, client, d.EndpointUrl).AuthenticationToken
            Try
                mServer.ServiceActivateSession(Header(Nothing), If(mIdentity, New UserIdentity()).GetIdentityToken())
            Catch
                Try
                    mServer.ServiceCloseSession(Header(Nothing))
                Catch ex As ServiceResultException
                End Try
                Throw
            End Try
            mConnected = True
            StartKeepAlive()
        End Sub

        ''' <summary>Checks that the server still holds this session; throws BadSessionIdInvalid when it does not
        ''' (the caller then recreates the session) and BadNotConnected when no server answers.</summary>
        Public Sub Reconnect()
            Dim current As StandardServer = ServerRegistry.Find(mEndpoint.Description.EndpointUrl, False)
            If current IsNot mServer Then Throw New ServiceResultException(StatusCodes.BadSessionIdInvalid)
            mServer.ServiceKeepAlive(Header(Nothing))
            mConnected = True
            StartKeepAlive()
        End Sub

        Public Function Close() As StatusCode
            Return Close(10000)
        End Function
        ''' <summary>
        ''' The timeout argument is ignored in this stub, unlike the stack, which uses it to limit
        ''' how long closing the session may take.
        ''' </summary>
        Public Function Close(timeout As Integer) As StatusCode
            RaiseEvent SessionClosing(Me, EventArgs.Empty)
            mKeepAliveTimer?.Dispose()
            mKeepAliveTimer = Nothing
            For Each s In Subscriptions.ToArray()
                RemoveSubscription(s)
            Next
            If Not mConnected Then Return StatusCodes.Good
            mConnected = False
            Try
                mServer.ServiceCloseSession(Header(Nothing))
            Catch ex As ServiceResultException
                Return ex.StatusCode
            End Try
            Return StatusCodes.Good
        End Function

        Public Overrides Sub Dispose() Implements IDisposable.Dispose
            If mConnected Then Close()
            mKeepAliveTimer?.Dispose()
            mKeepAliveTimer = Nothing
        End Sub

        Public ReadOnly Property SessionName As String Implements ISession.SessionName
            Get
                Return mName
            End Get
        End Property
        Public ReadOnly Property Connected As Boolean Implements ISession.Connected
            Get
                Return mConnected
            End Get
        End Property
        Public ReadOnly Property Endpoint As EndpointDescription Implements ISession.Endpoint
            Get
                Return mEndpoint.Description
            End Get
        End Property
        Public ReadOnly Property ConfiguredEndpoint As ConfiguredEndpoint
            Get
                Return mEndpoint
            End Get
        End Property
        Public ReadOnly Property Identity As IUserIdentity
            Get
                Return If(mIdentity, New UserIdentity())
            End Get
        End Property
        Public ReadOnly Property NamespaceUris As NamespaceTable
            Get
                Return mServer?.CurrentInstance?.NamespaceUris
            End Get
        End Property
        Public ReadOnly Property NodeCache As NodeCache
        Public ReadOnly Property TypeTree As ITypeTable
        Public ReadOnly Property MessageContext As ServiceMessageContext
        Public ReadOnly Property Factory As EncodeableFactory
            Get
                Return MessageContext.Factory
            End Get
        End Property
        Public ReadOnly Property Subscriptions As IEnumerable(Of Subscription)
            Get
                SyncLock mSubscriptions
                    Return mSubscriptions.ToArray()
                End SyncLock
            End Get
        End Property
        Public ReadOnly Property SubscriptionCount As Integer
            Get
                Return Subscriptions.Count()
            End Get
        End Property

        ''' <summary>Milliseconds between keep-alive checks; each raises KeepAlive.</summary>
        Public Property KeepAliveInterval As Integer
            Get
                Return mKeepAliveInterval
            End Get
            Set(value As Integer)
                mKeepAliveInterval = Math.Max(value, 10)
                If mKeepAliveTimer IsNot Nothing Then StartKeepAlive()
            End Set
        End Property

        Private Sub StartKeepAlive()
            mKeepAliveTimer?.Dispose()
            mKeepAliveTimer = New Timer(AddressOf OnKeepAlive, Nothing, mKeepAliveInterval, mKeepAliveInterval)
        End Sub

        Private Sub OnKeepAlive(state As Object)
            Dim e As KeepAliveEventArgs
            Try
                Dim now As DateTime = mServer.ServiceKeepAlive(Header(Nothing))
                e = New KeepAliveEventArgs(Nothing, ServerState.Running, now)
            Catch ex As ServiceResultException
                e = New KeepAliveEventArgs(ex.Result, ServerState.Unknown, DateTime.UtcNow)
            End Try
            Try
                RaiseEvent KeepAlive(Me, e)
            Catch ex As Exception
                Utils.Trace(ex, "Error in a KeepAlive handler.")
            End Try
        End Sub

        Friend Overrides Function Target() As StandardServer
            If Not mConnected Then Throw New ServiceResultException(StatusCodes.BadSessionClosed)
            Return mServer
        End Function
        Friend Overrides Function Header(requestHeader As RequestHeader) As RequestHeader
            Dim h As RequestHeader = If(requestHeader, New RequestHeader())
            h.AuthenticationToken = mToken
            h.Timestamp = DateTime.UtcNow
            Return h
        End Function

        ''' <summary>The Value attribute of a node; throws ServiceResultException on a bad status.</summary>
        Public Function ReadValue(nodeId As NodeId) As DataValue
            Dim values As DataValueCollection = Nothing
            Dim diag As DiagnosticInfoCollection = Nothing
            Read(Nothing, 0, TimestampsToReturn.Both, New ReadValueIdCollection From {New ReadValueId With {.NodeId = nodeId}}, values, diag)
            If StatusCode.IsBad(values(0).StatusCode) Then Throw New ServiceResultException(values(0).StatusCode)
            Return values(0)
        End Function

        Public Function AddSubscription(subscription As Subscription) As Boolean
            SyncLock mSubscriptions
                If mSubscriptions.Contains(subscription) Then Return False
                mSubscriptions.Add(subscription)
            End SyncLock
            subscription.Session = Me
            RaiseEvent SubscriptionsChanged(Me, EventArgs.Empty)
            Return True
        End Function
        Public Function RemoveSubscription(subscription As Subscription) As Boolean
            SyncLock mSubscriptions
                If Not mSubscriptions.Remove(subscription) Then Return False
            End SyncLock
            If subscription.Created Then subscription.Delete(True)
            subscription.Session = Nothing
            RaiseEvent SubscriptionsChanged(Me, EventArgs.Empty)
            Return True
        End Function

        Friend Sub RaiseNotification(subscription As Subscription, message As NotificationMessage)
            RaiseEvent Notification(Me, New NotificationEventArgs(subscription, message))
        End Sub
        Friend Sub RaisePublishError(subscription As Subscription, status As ServiceResult)
            RaiseEvent PublishError(Me, New PublishErrorEventArgs(status, subscription.Id))
        End Sub

        Public Overrides Function ToString() As String
            Return mName
        End Function
    End Class

    <Flags()>
    Public Enum SubscriptionChangeMask
        None = 0
        Created = 1
        Deleted = 2
        Modified = 4
        ItemsAdded = 8
        ItemsRemoved = 16
        ItemsCreated = 32
        ItemsDeleted = 64
        ItemsModified = 128
    End Enum

    Public Class SubscriptionStateChangedEventArgs
        Inherits EventArgs
        Friend Sub New(status As SubscriptionChangeMask)
            Me.Status = status
        End Sub
        Public ReadOnly Property Status As SubscriptionChangeMask
    End Class

    Public Delegate Sub SubscriptionStateChangedEventHandler(subscription As Subscription, e As SubscriptionStateChangedEventArgs)

    ''' <summary>A subscription: once created, a timer asks the server every PublishingInterval for the changed
    ''' values of its monitored items and raises their Notification events.</summary>
    Public Class Subscription
        Implements IDisposable

        Private ReadOnly mItems As New List(Of MonitoredItem)
        Private ReadOnly mRemoved As New List(Of MonitoredItem)
        Private ReadOnly mPublishLock As New Object()
        Private mTimer As Timer
        Private mPublishFailed As Boolean
        ' items by the handle the server sends back with their values.
        Private ReadOnly mHandles As New Dictionary(Of UInteger, MonitoredItem)
        Private mLastHandle As UInteger

        Public Event StateChanged As SubscriptionStateChangedEventHandler
        Public Event PublishStatusChanged As EventHandler

        Public Property DisplayName As String = "Subscription"
        Public Property PublishingEnabled As Boolean = True
        Public Property PublishingInterval As Integer = 1000
        Public Property KeepAliveCount As UInteger = 10
        Public Property LifetimeCount As UInteger = 1000
        Public Property MaxNotificationsPerPublish As UInteger
        Public Property Priority As Byte
        Public Property Session As Session
        Public ReadOnly Property Id As UInteger
        Public ReadOnly Property Created As Boolean
        Public ReadOnly Property CurrentPublishingInterval As Double
        Public ReadOnly Property PublishingStopped As Boolean
            Get
                Return mPublishFailed
            End Get
        End Property
        Public ReadOnly Property MonitoredItems As IEnumerable(Of MonitoredItem)
            Get
                SyncLock mItems
                    Return mItems.ToArray()
                End SyncLock
            End Get
        End Property
        Public ReadOnly Property MonitoredItemCount As UInteger
            Get
                Return CUInt(MonitoredItems.Count())
            End Get
        End Property

        Private Function Server() As StandardServer
            If Session Is Nothing Then Throw New ServiceResultException(StatusCodes.BadSessionIdInvalid, "The subscription belongs to no session.")
            Return Session.Target()
        End Function

        Public Sub Create()
            If Created Then Throw New ServiceResultException(StatusCodes.BadInvalidState, "Subscription has already been created.")
            ' Only PublishingInterval and PublishingEnabled reach the server here, and the same
            ' holds for Modify; KeepAliveCount, LifetimeCount, MaxNotificationsPerPublish and
            ' Priority are not sent, while the stack passes all of them in its CreateSubscription
            ' and ModifySubscription requests.
            Dim s As Global.Opc.Ua.Server.Subscription = Server().ServiceCreateSubscription(Session.Header(Nothing), PublishingInterval, PublishingEnabled)
            _Id = s.Id
            _CurrentPublishingInterval = s.PublishingInterval
            _Created = True
            StartPublishing()
            RaiseEvent StateChanged(Me, New SubscriptionStateChangedEventArgs(SubscriptionChangeMask.Created))
        End Sub

        Public Sub Modify()
            _CurrentPublishingInterval = Server().ServiceModifySubscription(Session.Header(Nothing), Id, PublishingInterval, PublishingEnabled)
            StartPublishing()
            RaiseEvent StateChanged(Me, New SubscriptionStateChangedEventArgs(SubscriptionChangeMask.Modified))
        End Sub

        Public Sub Delete(silent As Boolean)
            StopPublishing()
            If Not Created Then Return
            _Created = False
            For Each item In MonitoredItems
                item.Status.SetCreated(Nothing, 0)
            Next
            Try
                Server().ServiceDeleteSubscription(Session.Header(Nothing), Id)
            Catch ex As ServiceResultException
                If Not silent Then Throw
            End Try
            RaiseEvent StateChanged(Me, New SubscriptionStateChangedEventArgs(SubscriptionChangeMask.Deleted))
        End Sub

        Friend Sub Recreate()
            _Created = False
            For Each item In MonitoredItems
                item.Status.SetCreated(Nothing, 0)
            Next
            Create()
            ApplyChanges()
        End Sub

        Public Sub AddItem(monitoredItem As MonitoredItem)
            SyncLock mItems
                If mItems.Contains(monitoredItem) Then Return
                mItems.Add(monitoredItem)
                mRemoved.Remove(monitoredItem)
            End SyncLock
            monitoredItem.Subscription = Me
        End Sub
        Public Sub AddItems(monitoredItems As IEnumerable(Of MonitoredItem))
            For Each m In monitoredItems
                AddItem(m)
            Next
        End Sub
        Public Sub RemoveItem(monitoredItem As MonitoredItem)
            SyncLock mItems
                If Not mItems.Remove(monitoredItem) Then Return
                If monitoredItem.Status.Created Then mRemoved.Add(monitoredItem)
            End SyncLock
            monitoredItem.Subscription = Nothing
        End Sub
        Public Sub RemoveItems(monitoredItems As IEnumerable(Of MonitoredItem))
            For Each m In monitoredItems.ToArray()
                RemoveItem(m)
            Next
        End Sub

        ''' <summary>Creates on the server the items added since the last call and deletes the removed ones. Each
        ''' item's Status.Error tells whether the server accepted it.</summary>
        Public Sub ApplyChanges()
            Dim removed As MonitoredItem()
            SyncLock mItems
                removed = mRemoved.ToArray()
                mRemoved.Clear()
            End SyncLock
            If Not Created Then Return
            Dim srv As StandardServer = Server()
            For Each item In removed
                srv.ServiceDeleteMonitoredItem(Session.Header(Nothing), Id, item.Status.Id)
                item.Status.SetCreated(Nothing, 0)
            Next
            For Each item In MonitoredItems.Where(Function(m) Not m.Status.Created)
                Dim serverId As UInteger
                mLastHandle += 1UI
                ' Only the node, attribute, monitoring mode and client handle are sent;
                ' SamplingInterval, QueueSize, Filter, DiscardOldest, IndexRange and Encoding are
                ' ignored in this stub, whereas the stack puts them in the CreateMonitoredItems
                ' request.
                Dim result As ServiceResult = srv.ServiceCreateMonitoredItem(Session.Header(Nothing), Id, item.StartNodeId, item.AttributeId, item.MonitoringMode, mLastHandle, serverId)
                ' ResolvedNodeId becomes StartNodeId even when RelativePath is set, unlike the
                ' stack, which first translates the relative path into the node it names.
                item.Resolve(item.StartNodeId)
                If ServiceResult.IsBad(result) Then
                    item.Status.SetError(result)
                Else
                    item.Status.SetCreated(Nothing, serverId)
                    SyncLock mHandles
                        mHandles(mLastHandle) = item
                    End SyncLock
                    srv.ServiceSetMonitoringMode(Session.Header(Nothing), Id, serverId, item.MonitoringMode)
                End If
            Next
            RaiseEvent StateChanged(Me, New SubscriptionStateChangedEventArgs(SubscriptionChangeMask.ItemsCreated))
        End Sub

        Public Function SetMonitoringMode(monitoringMode As MonitoringMode, monitoredItems As IList(Of MonitoredItem)) As List(Of ServiceResult)
            Dim results As New List(Of ServiceResult)
            For Each item In monitoredItems
                If Created AndAlso item.Status.Created Then
                    Server().ServiceSetMonitoringMode(Session.Header(Nothing), Id, item.Status.Id, monitoringMode)
                End If
                item.MonitoringMode = monitoringMode
                ' Each item gets Good here whatever the server did, unlike the stack, which
                ' returns the per-item results of the SetMonitoringMode service.
                results.Add(ServiceResult.Good)
            Next
            Return results
        End Function

        Private Sub StartPublishing()
            StopPublishing()
            Dim period As Integer = CInt(Math.Max(CurrentPublishingInterval, 10))
            mTimer = New Timer(AddressOf OnPublish, Nothing, period, period)
        End Sub
        Friend Sub StopPublishing()
            mTimer?.Dispose()
            mTimer = Nothing
        End Sub

        Private Sub OnPublish(state As Object)
            If Not Monitor.TryEnter(mPublishLock) Then Return
            Try
                Dim session_ As Session = Session
                If session_ Is Nothing OrElse Not Created Then Return
                Dim seq As UInteger
                Dim notifications As List(Of MonitoredItemNotification)
                Try
                    notifications = session_.Target().ServicePublish(session_.Header(Nothing), Id, seq)
                Catch ex As ServiceResultException
                    session_.RaisePublishError(Me, ex.Result)
                    If Not mPublishFailed Then
                        mPublishFailed = True
                        RaiseEvent PublishStatusChanged(Me, EventArgs.Empty)
                    End If
                    Return
                End Try
                If mPublishFailed Then
                    mPublishFailed = False
                    RaiseEvent PublishStatusChanged(Me, EventArgs.Empty)
                End If
                If notifications.Count = 0 Then Return
                Dim message As New NotificationMessage With {.SequenceNumber = seq, .PublishTime = DateTime.UtcNow}
                message.NotificationData.AddRange(notifications.Select(Function(n) New ExtensionObject(n)))
                session_.RaiseNotification(Me, message)
                For Each n In notifications
                    Dim item As MonitoredItem = Nothing
                    SyncLock mHandles
                        mHandles.TryGetValue(n.ClientHandle, item)
                    End SyncLock
                    If item IsNot Nothing AndAlso item.Status.Created Then item.RaiseNotification(n.Value)
                Next
            Catch ex As Exception
                Utils.Trace(ex, "Error publishing subscription {0}.", DisplayName)
            Finally
                Monitor.Exit(mPublishLock)
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            StopPublishing()
        End Sub

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    Public Class MonitoredItemStatus
        Public ReadOnly Property [Error] As ServiceResult
        Public ReadOnly Property Created As Boolean
        Public ReadOnly Property Id As UInteger
        Friend Sub SetError(result As ServiceResult)
            _Error = result : _Created = False : _Id = 0
        End Sub
        Friend Sub SetCreated(result As ServiceResult, id As UInteger)
            _Error = result : _Created = id <> 0UI : _Id = id
        End Sub
    End Class

    Public Class MonitoredItemNotificationEventArgs
        Inherits EventArgs
        Friend Sub New(notificationValue As IEncodeable)
            Me.NotificationValue = notificationValue
        End Sub
        Public ReadOnly Property NotificationValue As IEncodeable
    End Class

    Public Delegate Sub MonitoredItemNotificationEventHandler(monitoredItem As MonitoredItem, e As MonitoredItemNotificationEventArgs)

    ''' <summary>An attribute of a node watched by a subscription.</summary>
    Public Class MonitoredItem
        Private Shared sLastHandle As Integer
        Private mResolved As NodeId

        Public Sub New()
            Me.New(CUInt(Interlocked.Increment(sLastHandle)))
        End Sub
        Public Sub New(clientHandle As UInteger)
            Me.ClientHandle = clientHandle
        End Sub

        Public Event Notification As MonitoredItemNotificationEventHandler

        Public Property ClientHandle As UInteger
        Public Property DisplayName As String
        Public Property StartNodeId As NodeId = NodeId.Null
        Public Property RelativePath As String
        Public Property NodeClass As NodeClass = NodeClass.Variable
        Public Property AttributeId As UInteger = Attributes.Value
        Public Property IndexRange As String
        Public Property Encoding As QualifiedName
        Public Property MonitoringMode As MonitoringMode = MonitoringMode.Reporting
        Public Property SamplingInterval As Integer = -1
        Public Property Filter As MonitoringFilter
        Public Property QueueSize As UInteger
        Public Property DiscardOldest As Boolean = True
        Public ReadOnly Property Status As New MonitoredItemStatus
        Public Property Subscription As Subscription
        Public ReadOnly Property LastValue As IEncodeable
        Public ReadOnly Property Created As Boolean
            Get
                Return Status.Created
            End Get
        End Property
        Public ReadOnly Property ResolvedNodeId As NodeId
            Get
                Return If(mResolved, StartNodeId)
            End Get
        End Property

        Friend Sub Resolve(nodeId As NodeId)
            mResolved = nodeId
        End Sub

        Friend Sub RaiseNotification(value As DataValue)
            Dim n As New MonitoredItemNotification With {.ClientHandle = ClientHandle, .Value = value}
            _LastValue = n
            RaiseEvent Notification(Me, New MonitoredItemNotificationEventArgs(n))
        End Sub

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function
    End Class

    ''' <summary>Nodes of the session's server, fetched with Read and Browse and kept once found.</summary>
    Public Class NodeCache
        Private ReadOnly mSession As Session
        Private ReadOnly mNodes As New Dictionary(Of NodeId, Node)

        Friend Sub New(session As Session)
            mSession = session
        End Sub

        ''' <summary>The node, or Nothing when the server does not have it.</summary>
        Public Function Find(nodeId As ExpandedNodeId) As INode
            Dim id As NodeId = ExpandedNodeId.ToNodeId(nodeId, mSession.NamespaceUris)
            If id Is Nothing OrElse id.IsNullNodeId Then Return Nothing
            SyncLock mNodes
                Dim cached As Node = Nothing
                If mNodes.TryGetValue(id, cached) Then Return cached
            End SyncLock
            Try
                Dim ids As UInteger() = {Attributes.NodeClass, Attributes.BrowseName, Attributes.DisplayName, Attributes.Description, Attributes.DataType, Attributes.ValueRank}
                Dim values As DataValueCollection = Nothing
                Dim diag As DiagnosticInfoCollection = Nothing
                Dim request As New ReadValueIdCollection()
                request.AddRange(ids.Select(Function(a) New ReadValueId With {.NodeId = id, .AttributeId = a}))
                mSession.Read(Nothing, 0, TimestampsToReturn.Neither, request, values, diag)
                If StatusCode.IsBad(values(0).StatusCode) Then Return Nothing
                Dim nodeClass As NodeClass = CType(CInt(values(0).Value), NodeClass)
                ' Only variables get a typed node in this stub; objects, methods and type nodes
                ' come back as a plain Node without their class-specific attributes, whereas the
                ' stack builds the matching node class for each.
                Dim node As Node = If(nodeClass = NodeClass.Variable, New VariableNode With {.DataType = TryCast(values(4).Value, NodeId), .ValueRank = CInt(If(values(5).Value, -1))}, New Node())
                node.NodeId = id : node.NodeClass = nodeClass
                node.BrowseName = TryCast(values(1).Value, QualifiedName) : node.DisplayName = TryCast(values(2).Value, LocalizedText)
                node.Description = TryCast(values(3).Value, LocalizedText)
                Dim typeDef As ReferenceDescription = Browse(id, ReferenceTypeIds.HasTypeDefinition, False, False).FirstOrDefault()
                If typeDef IsNot Nothing Then node.TypeDefinitionId = typeDef.NodeId
                SyncLock mNodes
                    mNodes(id) = node
                End SyncLock
                Return node
            Catch ex As ServiceResultException
                Return Nothing
            End Try
        End Function

        ''' <summary>The first node reached from source by that reference type with that browse name.</summary>
        Public Function Find(source As ExpandedNodeId, referenceTypeId As NodeId, isInverse As Boolean, includeSubtypes As Boolean, browseName As QualifiedName) As INode
            Try
                For Each r In Browse(ExpandedNodeId.ToNodeId(source, mSession.NamespaceUris), referenceTypeId, isInverse, includeSubtypes)
                    If browseName Is Nothing OrElse r.BrowseName = browseName Then Return Find(r.NodeId)
                Next
            Catch ex As ServiceResultException
            End Try
            Return Nothing
        End Function

        Private Function Browse(id As NodeId, referenceTypeId As NodeId, isInverse As Boolean, includeSubtypes As Boolean) As ReferenceDescriptionCollection
            Dim results As BrowseResultCollection = Nothing
            Dim diag As DiagnosticInfoCollection = Nothing
            mSession.Browse(Nothing, Nothing, 0, New BrowseDescriptionCollection From {New BrowseDescription With {.NodeId = id,
                .BrowseDirection = If(isInverse, BrowseDirection.Inverse, BrowseDirection.Forward), .ReferenceTypeId = referenceTypeId,
                .IncludeSubtypes = includeSubtypes, .ResultMask = CUInt(BrowseResultMask.All)}}, results, diag)
            Return results(0).References
        End Function

        Public Sub Clear()
            SyncLock mNodes
                mNodes.Clear()
            End SyncLock
        End Sub
    End Class

End Namespace

Namespace Opc.Ua.Client.ComplexTypes

    ''' <summary>Makes the structured types of a session's server known to the session. In-process, the
    ''' server's types are already shared, so Load only checks that the session is connected.</summary>
    Public Class ComplexTypeSystem
        Private ReadOnly mSession As Session

        Public Sub New(session As Session)
            mSession = session
        End Sub

        Public Function Load(Optional onlyEnumTypes As Boolean = False, Optional throwOnError As Boolean = False) As Task(Of Boolean)
            Dim ok As Boolean = mSession IsNot Nothing AndAlso mSession.Connected
            If Not ok AndAlso throwOnError Then Return Task.FromException(Of Boolean)(New ServiceResultException(StatusCodes.BadNotConnected))
            Return Task.FromResult(ok)
        End Function
    End Class

End Namespace
