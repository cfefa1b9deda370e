' Wraps an OPC UA client Subscription for a parent SessionUA. The publishing settings are kept in
' fields, so they outlast disconnects and are copied onto a new Subscription each time Connect
' builds one. Connect always runs Disconnect first. It then creates and registers the subscription
' only when the session is connected, and otherwise marks itself Connecting; it can also attach
' all items to the server in one batch. Disconnect detaches the items, sets them to Stopped, and
' deletes and disposes the server subscription. OnStatusChanged passes state changes on to the
' items, connecting those that were waiting, and then raises StatusChanged.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports Landador.Extensions
Imports Landador.McLog
Imports Landador.Risorse
Imports Opc.Ua
Imports Opc.Ua.Client

Namespace OPCUA

Public Class SubscriptionUA : Implements IDisposable

#Region " Constants "

    ''' <summary>
    ''' Public bounds for the publishing settings below. The property setters in this class assign
    ''' values without checking them against these constants.
    ''' </summary>
    Public Const PublishingIntervalMin As Integer = 1
    Public Const PublishingIntervalMax As Integer = 50000
    Public Const KeepAliveCountMin As Integer = 1
    Public Const KeepAliveCountMax As Integer = 700000000
    Public Const LifeTimeMin As Integer = 3
    Public Const LifeTimeMax As Integer = 2100000000
    Public Const MaxNotificationsPerPublishMin As Integer = 0
    Public Const MaxNotificationsPerPublishMax As Integer = 2100000000

#End Region

#Region " Fields "

    Private mName As String
    Private mIsConnected As Boolean
    Private mParent As SessionUA
    ''' <summary>
    ''' Own state only. The public State property combines it with the parent session's state before
    ''' reporting it.
    ''' </summary>
    Private mState As ConnectionState = ConnectionState.Stopped
    ''' <summary>
    ''' Defaults for a new subscription. Connect copies these fields onto each freshly created SDK
    ''' Subscription.
    ''' </summary>
    Private mPublishingEnabled As Boolean = True
    Private mPublishingInterval As Integer = 1000
    Private mKeepAliveCount As UInteger = 10
    Private mLifetimeCount As UInteger = 10
    Private mMaxNotificationsPerPublish As UInteger = 1000
    Private mPriority As Byte = 100

    ' NON serializzabili
    Private ReadOnly mItems As ItemUACollection = New ItemUACollection(Me)
    ''' <summary>
    ''' Declared WithEvents so the PublishStatusChanged and StateChanged handlers at the end of the
    ''' class are wired to it. It is Nothing whenever no server subscription exists.
    ''' </summary>
    Private WithEvents mSubscription As Subscription

    ' Events
    Public Event StatusChanged As EventHandler

#End Region

#Region " Properties "

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(value As String)
            ' ChangeKey runs before mName is updated, so the parent collection still sees the old
            ' name while re-keying. With no parent, only the field changes.
            mParent?.Subscriptions.ChangeKey(Me, value)
            mName = value
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML serialization because it points back to the owning session, which holds
    ''' this subscription in its Subscriptions collection.
    ''' </summary>
    <XmlIgnore()>
    Public Property Parent() As SessionUA
        Get
            Return mParent
        End Get
        Set(value As SessionUA)
            mParent = value
        End Set
    End Property

    Public Property IsConnected() As Boolean
        Get
            Return mIsConnected
        End Get
        Set(value As Boolean)
            mIsConnected = value
        End Set
    End Property

    ''' <summary>
    ''' Derived from the parent state. If the parent is Connected, this subscription's own state is
    ''' reported. If the parent is Connecting, an own Connected becomes Connecting and other states
    ''' pass through; for example, parent Connecting with mState Connected gives Connecting. If the
    ''' parent is Stopped, Stopped is reported.
    ''' </summary>
    Public ReadOnly Property State() As ConnectionState
        Get
            Dim sta As ConnectionState
            Select Case mParent.State
                Case ConnectionState.Connected : sta = mState
                Case ConnectionState.Connecting
                    If mState = ConnectionState.Connected Then
                        sta = ConnectionState.Connecting
                    Else
                        sta = mState
                    End If
                Case ConnectionState.Stopped : sta = mParent.State
            End Select
            Return sta
        End Get
    End Property

    ''' <summary>
    ''' Keeps mIsConnected in step with mState, so both Connecting and Connected count as connected.
    ''' </summary>
    Private Sub setState(state As ConnectionState)
        mState = state
        mIsConnected = (mState <> ConnectionState.Stopped)
    End Sub

#Region " Subscription Property "

    Public Property PublishingEnabled() As Boolean
        Get
            Return mPublishingEnabled
        End Get
        Set(value As Boolean)
            ' Each setter in this region follows the same pattern: the field keeps the value for
            ' the next Connect, and a live subscription receives it at once.
            mPublishingEnabled = value : If mSubscription IsNot Nothing Then mSubscription.PublishingEnabled = value
        End Set
    End Property

    Public Property PublishingInterval() As Integer
        Get
            Return mPublishingInterval
        End Get
        Set(value As Integer)
            mPublishingInterval = value : If mSubscription IsNot Nothing Then mSubscription.PublishingInterval = value
        End Set
    End Property

    Public Property KeepAliveCount() As UInteger
        Get
            Return mKeepAliveCount
        End Get
        Set(value As UInteger)
            mKeepAliveCount = value : If mSubscription IsNot Nothing Then mSubscription.KeepAliveCount = value
        End Set
    End Property

    Public Property LifetimeCount() As UInteger
        Get
            Return mLifetimeCount
        End Get
        Set(value As UInteger)
            mLifetimeCount = value : If mSubscription IsNot Nothing Then mSubscription.LifetimeCount = value
        End Set
    End Property

    Public Property MaxNotificationsPerPublish() As UInteger
        Get
            Return mMaxNotificationsPerPublish
        End Get
        Set(value As UInteger)
            mMaxNotificationsPerPublish = value : If mSubscription IsNot Nothing Then mSubscription.MaxNotificationsPerPublish = value
        End Set
    End Property

    Public Property Priority() As Byte
        Get
            Return mPriority
        End Get
        Set(value As Byte)
            mPriority = value : If mSubscription IsNot Nothing Then mSubscription.Priority = value
        End Set
    End Property

    Public ReadOnly Property Subscription() As Subscription
        Get
            Return mSubscription
        End Get
    End Property

#End Region

#Region " Items "

    Public ReadOnly Property Items() As ItemUACollection
        Get
            Return mItems
        End Get
    End Property

#End Region

#End Region

    ''' <summary>
    ''' connectAllItems decides whether items are also attached after the subscription itself is set
    ''' up.
    ''' </summary>
    Public Sub Connect(Optional connectAllItems As Boolean = False)

        If mState <> ConnectionState.Connected Then

            ' Clears any earlier server subscription and raises a Stopped notification before the
            ' new state is set.
            Disconnect() ' garantisce che sia stato eseguito disconnect()

            If mParent.State = ConnectionState.Connected Then

                mSubscription = New Subscription()
                With mSubscription
                    .PublishingEnabled = mPublishingEnabled
                    .PublishingInterval = mPublishingInterval
                    .KeepAliveCount = mKeepAliveCount
                    .LifetimeCount = mLifetimeCount
                    .MaxNotificationsPerPublish = mMaxNotificationsPerPublish
                    .Priority = mPriority
                    .DisplayName = mName
                End With

                ' The subscription is added to the session before Create, because Create sends the
                ' request through that session.
                mParent.Session.AddSubscription(mSubscription)
                mSubscription.Create()

                setState(ConnectionState.Connected)

            Else

                ' With no connected session, nothing is created and the subscription only records
                ' that it should connect.
                setState(ConnectionState.Connecting)

            End If

            ' With mState now Connected, this also calls Connect on every item that was left in
            ' the Connecting state.
            OnStatusChanged()

        End If

        ' Se la subscription esiste ed è connected posso aggiungere gli items
        If connectAllItems Then
            ' Without a server subscription, each item's own Connect runs, which can leave the
            ' items pending.
            If mSubscription Is Nothing Then
                ' Connetto solo monitoredItem(s) --> mSubscription è Nothing.
                For Each item As ItemUA In mItems
                    If connectAllItems Then item.Connect()
                Next
            Else
                ' Only items that are not yet connected and already have a MonitoredItem are
                ' collected, so a single ApplyChanges creates them all on the server.
                Dim lst_Items As New List(Of ItemUA)
                Dim lst_MoniteredItem As New List(Of MonitoredItem)
                For Each item As ItemUA In mItems
                    If connectAllItems Then
                        If item.State <> ConnectionState.Connected AndAlso item.MonitoredItem IsNot Nothing Then
                            lst_Items.Add(item) : lst_MoniteredItem.Add(item.MonitoredItem)
                        End If
                    Else
                        If item.IsConnected AndAlso item.MonitoredItem IsNot Nothing Then
                            lst_Items.Add(item) : lst_MoniteredItem.Add(item.MonitoredItem)
                        End If
                    End If
                Next
                mSubscription.AddItems(lst_MoniteredItem)
                mSubscription.ApplyChanges()
                ' Iscrive gli items in subscription.
                For Each item As ItemUA In lst_Items
                    ' Results are read from each MonitoredItem after ApplyChanges. Failures are
                    ' logged and the item is disconnected, while successes become Connected and
                    ' notify their listeners.
                    If ServiceResult.IsBad(item.MonitoredItem.Status.Error) Then
                        loggerWrite(item.MonitoredItem.Status.Error.ToString, TipoLog.Errore)
                        item.Disconnect()
                    Else
                        item.setState(ConnectionState.Connected)
                        item.OnStatusChanged()
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Can be called repeatedly. With no subscription it only resets the state to Stopped and
    ''' raises the event.
    ''' </summary>
    Public Sub Disconnect()

        If mSubscription IsNot Nothing Then

            Dim lst_ItemsSet As New List(Of MonitoredItem)
            For Each item As ItemUA In mItems
                If item.MonitoredItem IsNot Nothing Then lst_ItemsSet.Add(item.MonitoredItem)
            Next
            ' Items to remove from subscription
            mSubscription.RemoveItems(lst_ItemsSet)

            Try
                ' SubscritpionId diventa Nothing.
                mSubscription.ApplyChanges()
            Catch ex As Exception
                ' per impedire errori se aggiornamento rimosso o server non connected.
            End Try

            ' Items are set to Stopped before the server subscription is deleted, so item
            ' listeners see the stop first.
            For Each item As ItemUA In mItems
                item.setState(ConnectionState.Stopped)
                item.OnStatusChanged()
            Next

            ' Delete subscription from server.
            mSubscription.Delete(True)
            mParent.Session.RemoveSubscription(mSubscription)
            mSubscription.Dispose()
            mSubscription = Nothing

        End If

        ' Runs whether or not a subscription existed, so Disconnect always ends in Stopped with a
        ' notification.
        setState(ConnectionState.Stopped)
        OnStatusChanged()

    End Sub

    ''' <summary>
    ''' Only checks item flags; it connects nothing. Returns False at the first item that is not
    ''' connected, and True for an empty collection.
    ''' </summary>
    Public Function ConnectAllItems() As Boolean
        For Each item As ItemUA In mItems
            If Not item.IsConnected Then Return False
        Next
        Return True
    End Function

#Region "IDisposable Support"

    Private disposedValue As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Items are disposed first, then Disconnect runs on the same collection to release the
        ' server subscription. Repeated calls do nothing after the first.
        If Not Me.disposedValue Then
            If disposing Then
                For Each item As ItemUA In Items
                    item.Dispose()
                Next
                Disconnect()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Aggiunto da me "
    ''' <summary>
    ''' Delegates to the parent session, so Parent must be set before the event is raised.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property SynchronizingObject() As System.ComponentModel.ISynchronizeInvoke
        Get
            Return Parent.SynchronizingObject
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return mName
    End Function

    ''' <summary>
    ''' scatena tutti gli events di tutti gli items e dopo quello della subscription. Chiamata se cambia lo stato della subscription
    ''' </summary>
    Protected Friend Sub OnStatusChanged()
        Dim ite As ItemUA
        For Each ite In mItems
            ' Items that were waiting for this subscription are connected now. Every other item
            ' only re-raises its own status event.
            If mState = ConnectionState.Connected AndAlso ite.State = ConnectionState.Connecting Then
                ' connetto l'item che doveva essere connesso insieme alla subscription
                ite.Connect()
            Else
                ite.OnStatusChanged()
            End If
        Next
        ' cambiato state in subscription
        Dim e As New EventArgs
        Try
            ' The handler is copied to a local first, so a handler removed concurrently cannot
            ' become Nothing between the check and the call.
            Dim handler As EventHandler = StatusChangedEvent
            If handler IsNot Nothing Then
                ' When called off the UI thread, the event is posted asynchronously through the
                ' synchronizing object; otherwise it runs inline. Exceptions from inline handlers
                ' are swallowed by the Catch.
                If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                    SynchronizingObject.BeginInvoke(handler, New Object() {Me, e})
                Else
                    handler.Invoke(Me, e)
                End If
            End If
        Catch
        End Try
    End Sub

    Friend Sub loggerWrite(str As String, tipo As TipoLog)
        ' Prefixes the entry with the subscription name through the session logger. Nothing is
        ' logged when there is no parent.
        mParent?.loggerWrite(mName, str, tipo)
    End Sub
#End Region

    Private Sub mSubscription_PublishStatusChanged(sender As Object, e As EventArgs) Handles mSubscription.PublishStatusChanged
        ' When the server's publish queue is empty then the server has no changed values to report. 
        ' When this happens the keep alive feature sends keep alive notifications at a regular interval to let the client know that the server is still running.
        ' When the server is configured to send keep alive messages at a fast rate the client's Session will correctly manage the connection stays open, but the client's CPU
        ' goes up significantly because the maintenance timer notifies the client more often. Set your keep alive interval to your real polling interval so that processing is
        ' only done during a true polling interval. 
        ' Potenzialmente pericoloso perche' comunque continua a funzionare in background. Inoltre puo' risultare inefficace perche' Subscription.PublishStatusChanged puo'
        ' arrivare con un ritardo maggiore dell'intervallo.
        Static sta As ConnectionState = ConnectionState.Connecting
        ' The Static value starts as Connecting, so the first event logs whenever the derived
        ' State differs. After that, only changes of State are logged.
        If sta <> State Then
            loggerWrite(TestiOpcUa.StateChanged.FormatWith(State.ToString), TipoLog.debug)
            sta = State
        End If
    End Sub

    Private Sub mSubscription_StateChanged(subscription As Subscription, e As SubscriptionStateChangedEventArgs) _
        Handles mSubscription.StateChanged
        ' Logs the SDK's own subscription status change for debugging only; the class state is
        ' left unchanged.
        loggerWrite(e.Status.ToString, TipoLog.debug)
    End Sub

End Class

End Namespace
