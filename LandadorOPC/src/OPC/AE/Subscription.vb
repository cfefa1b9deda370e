Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports Landador.OPC.Common

Namespace OPC.AE

    ''' <summary>
    ''' An event subscription of an AE server. Stopped: no server object; Connected: created but
    ''' inactive; Started: active. Received events update the server's conditions, are kept in
    ''' Notifications and raised through EventChanged.
    ''' </summary>
    Public Class Subscription
        Implements IOPCEventSink, IDisposable

        ''' <summary>
        ''' Shared by every subscription in the process; it holds the highest handle either handed
        ''' out automatically or passed in explicitly.
        ''' </summary>
        Private Shared sHandleCount As Integer = 0

        Private ReadOnly mParent As OPCServerAE
        Private ReadOnly mClientHandle As Integer
        ''' <summary>
        ''' Only SetStatus changes this, and only after the server-side work has succeeded.
        ''' </summary>
        Private mStatus As ConnectionState = ConnectionState.Stopped
        Private mBufferTime As Integer
        Private mMaxSize As Integer
        Private mFilters As New SubscriptionFilters
        Private ReadOnly mConditions As New List(Of Condition)
        Private ReadOnly mNotifications As New List(Of EventNotification)

        ''' <summary>
        ''' These three exist only outside Stopped; a cookie of 0 means Advise never returned one.
        ''' </summary>
        Private mSubscriptionMgt As IOPCEventSubscriptionMgt
        Private mCallbackCPoint As IConnectionPoint
        Private mCallbackCookie As Integer

        Public Event StatusChanged As StatusChangedEventHandler
        Public Event EventChanged As EventChangedEventHandler

        ''' <summary>
        ''' A clientHandle of -1 takes the next automatic handle; an explicit one raises the
        ''' counter so later automatic handles stay above it.
        ''' </summary>
        Friend Sub New(name As String, server As OPCServerAE, clientHandle As Integer)
            Me.Name = name
            mParent = server
            ' Example: with the counter at 5, -1 gives handle 6; an explicit 10 then moves the
            ' counter to 10, so the next automatic handle is 11; an explicit 3 leaves the counter
            ' unchanged.
            If clientHandle = -1 Then
                sHandleCount += 1
                mClientHandle = sHandleCount
            Else
                If clientHandle > sHandleCount Then sHandleCount = clientHandle
                mClientHandle = clientHandle
            End If
        End Sub

        ''' <summary>
        ''' From Connected or Started this releases the server object and raises StatusChanged; when
        ''' already Stopped, SetStatus returns at once and nothing happens.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            SetStatus(ConnectionState.Stopped)
        End Sub

#Region "Properties"
        Public Property Name As String

        Public ReadOnly Property ClientHandle As Integer
            Get
                Return mClientHandle
            End Get
        End Property

        ''' <summary>
        ''' Requested buffer time in ms; while connected it holds the value the server revised.
        ''' </summary>
        Public Property BufferTime As Integer
            Get
                Return mBufferTime
            End Get
            Set(value As Integer)
                mBufferTime = value
            End Set
        End Property

        Public Property MaxSize As Integer
            Get
                Return mMaxSize
            End Get
            Set(value As Integer)
                mMaxSize = value
            End Set
        End Property

        Public Property Filters As SubscriptionFilters
            Get
                Return mFilters
            End Get
            Set(value As SubscriptionFilters)
                ' Nothing is replaced by empty filters, so setFilter and UpdateConditions never
                ' see a null filter object. Assigning here sends nothing to the server;
                ' UpdateProperties does that.
                mFilters = If(value, New SubscriptionFilters)
            End Set
        End Property

        Public ReadOnly Property Status As ConnectionState
            Get
                Return mStatus
            End Get
        End Property

        Public ReadOnly Property Parent As OPCServerAE
            Get
                Return mParent
            End Get
        End Property

        ''' <summary>
        ''' The server's conditions that the filters let through (see UpdateConditions).
        ''' </summary>
        Public ReadOnly Property Conditions As List(Of Condition)
            Get
                Return mConditions
            End Get
        End Property

        ''' <summary>
        ''' Every event received, oldest first.
        ''' </summary>
        Public ReadOnly Property Notifications As List(Of EventNotification)
            Get
                Return mNotifications
            End Get
        End Property
#End Region

#Region "Status"
        ''' <summary>
        ''' From Stopped the subscription is created on the server (which must be connected), then
        ''' filtered and advised; Connected and Started switch its active state; Stopped releases it.
        ''' </summary>
        Public Sub SetStatus(value As ConnectionState)
            ' Setting the current status again is a no-op and raises no event.
            If value = mStatus Then Exit Sub
            ' From Stopped, either target creates the object, with the active flag taken from the
            ' target: Stopped to Started calls connect(True), Stopped to Connected calls
            ' connect(False).
            If mStatus = ConnectionState.Stopped Then
                ' The check comes before any change, so a failure leaves the status Stopped.
                If Not mParent.Connected Then Throw New Exception(Risorse.TestiDLL.ServerNonConnesso)
                connect(value = ConnectionState.Started)
            ElseIf value = ConnectionState.Stopped Then
                disconnect()
            Else
                ' Only the move between Connected and Started reaches this branch; it switches
                ' activity on the existing object.
                setActive(value = ConnectionState.Started)
            End If
            ' The status is stored and the event raised only when no exception came from the
            ' branch above.
            mStatus = value
            OnStatusChanged(value)
        End Sub

        Private Sub connect(active As Boolean)
            Dim iid As Guid = GetType(IOPCEventSubscriptionMgt).GUID
            Dim unk As Object = Nothing
            Dim revisedBufferTime As Integer, revisedMaxSize As Integer
            ' The requested buffer time and size go in, and the server returns its own values in
            ' the two locals.
            mParent.mOPCServer.CreateEventSubscription(active, mBufferTime, mMaxSize, mClientHandle, iid, unk, revisedBufferTime, revisedMaxSize)
            ' A call that succeeds but returns no object is turned into a COM exception, so
            ' mSubscriptionMgt is never set to Nothing here.
            If unk Is Nothing Then Marshal.ThrowExceptionForHR(&H80004002)
            mSubscriptionMgt = CType(unk, IOPCEventSubscriptionMgt)
            ' From here BufferTime and MaxSize report the server's values, and a later
            ' UpdateProperties sends these back.
            mBufferTime = revisedBufferTime
            mMaxSize = revisedMaxSize
            ' The filter and the callback are not fatal: their errors go to the server's Error event.
            Try
                setFilter()
            Catch ex As Exception
                mParent.OnError(ex)
            End Try
            Try
                Dim container As IConnectionPointContainer = CType(unk, IConnectionPointContainer)
                ' FindConnectionPoint can leave the point Nothing; Advise is then skipped and
                ' OnEvent is never called.
                container.FindConnectionPoint(GetType(IOPCEventSink).GUID, mCallbackCPoint)
                ' Advise registers this object as the sink; the returned cookie is needed later to
                ' Unadvise.
                If mCallbackCPoint IsNot Nothing Then mCallbackCPoint.Advise(Me, mCallbackCookie)
            Catch ex As Exception
                mParent.OnError(ex)
            End Try
            ' Conditions are rebuilt from the local filters, even when the server rejected them.
            UpdateConditions()
        End Sub

        Private Sub disconnect()
            If mCallbackCPoint IsNot Nothing Then
                ' Advise may have failed and left the cookie at 0, in which case there is nothing
                ' to unadvise.
                If mCallbackCookie <> 0 Then
                    Try
                        ' Unadvise errors are ignored so the COM references below are still
                        ' released.
                        mCallbackCPoint.Unadvise(mCallbackCookie)
                    Catch
                    End Try
                    mCallbackCookie = 0
                End If
                ' The callback point is released before the subscription object it came from.
                ReleaseServer(mCallbackCPoint)
                mCallbackCPoint = Nothing
            End If
            ReleaseServer(mSubscriptionMgt)
            mSubscriptionMgt = Nothing
        End Sub

        Private Sub setActive(active As Boolean)
            ' SetState takes pointers, and the two zero pointers below leave buffer time and size
            ' as they are. The revised values returned here are discarded.
            Dim p As IntPtr = Marshal.AllocCoTaskMem(4)
            Try
                Marshal.WriteInt32(p, If(active, 1, 0))
                Dim revisedBufferTime As Integer, revisedMaxSize As Integer
                mSubscriptionMgt.SetState(p, IntPtr.Zero, IntPtr.Zero, mClientHandle, revisedBufferTime, revisedMaxSize)
            Finally
                Marshal.FreeCoTaskMem(p)
            End Try
        End Sub

        Private Sub setFilter()
            With mFilters
                ' Null categories are sent as an empty array with count 0.
                Dim categories As Integer() = If(.Categories, New Integer() {})
                Dim areas As String() = .AreasList.ToArray
                Dim sources As String() = .SourcesList.ToArray
                mSubscriptionMgt.SetFilter(.EventTypes, categories.Length, categories, .LowSeverity, .HighSeverity,
                                           areas.Length, areas, sources.Length, sources)
            End With
        End Sub

        ''' <summary>
        ''' Sends buffer time, maximum size and filters to the server while the subscription exists
        ''' there; the server's revised buffer time and size replace the requested ones.
        ''' </summary>
        Public Sub UpdateProperties()
            ' While Stopped the values are only kept; connect sends them when the subscription is
            ' created.
            If mStatus = ConnectionState.Stopped Then Exit Sub
            Dim pBuffer As IntPtr = Marshal.AllocCoTaskMem(4)
            Dim pSize As IntPtr = Marshal.AllocCoTaskMem(4)
            Try
                Marshal.WriteInt32(pBuffer, mBufferTime)
                Marshal.WriteInt32(pSize, mMaxSize)
                ' The zero first pointer leaves the active state unchanged, so this works in both
                ' Connected and Started.
                mSubscriptionMgt.SetState(IntPtr.Zero, pBuffer, pSize, mClientHandle, mBufferTime, mMaxSize)
            Finally
                Marshal.FreeCoTaskMem(pBuffer)
                Marshal.FreeCoTaskMem(pSize)
            End Try
            ' The filter is sent only after SetState succeeds. Conditions is not rebuilt here, so
            ' call UpdateConditions after changing filters.
            setFilter()
        End Sub

        ''' <summary>
        ''' Rebuilds Conditions from the server's conditions: none unless condition events are
        ''' selected, then those whose category is selected (all when the list is empty) and whose
        ''' source is selected directly or lies in a selected area.
        ''' </summary>
        Public Sub UpdateConditions()
            ' The list is cleared first, so filters without condition events leave it empty.
            mConditions.Clear()
            If Not mFilters.IsEventTypeCondition Then Exit Sub
            Dim areas As List(Of String) = mFilters.AreasList
            Dim sources As List(Of String) = mFilters.SourcesList
            For Each c As Condition In mParent.Conditions
                ' Example: with Categories {3, 7}, a condition of category 5 is skipped; with
                ' Nothing or an empty array, no condition is skipped for its category.
                If mFilters.Categories IsNot Nothing AndAlso mFilters.Categories.Length > 0 AndAlso
                   Array.IndexOf(mFilters.Categories, c.CategoryID) < 0 Then Continue For
                If mFilters.IsAllSources OrElse sources.Contains(c.Source) OrElse
                   areas.Exists(Function(a) c.Area = a OrElse c.Area.StartsWith(a & ".")) Then
                    mConditions.Add(c)
                End If
            Next
        End Sub
#End Region

#Region "IOPCEventSink"
        Private Sub OnEvent(hClientSubscription As Integer, bRefresh As Boolean, bLastRefresh As Boolean, dwCount As Integer, pEvents As ONEVENTSTRUCT()) Implements IOPCEventSink.OnEvent
            ' The callback arrives on a COM thread, so the UI culture captured for the library is
            ' applied there first.
            Threading.Thread.CurrentThread.CurrentUICulture = LanguageMod.CultureInfo
            ' Events carrying another subscription's handle are dropped; nothing is stored and no
            ' event is raised.
            If hClientSubscription <> mClientHandle Then Exit Sub
            Dim notifications(dwCount - 1) As EventNotification
            For i As Integer = 0 To dwCount - 1
                Dim ev As ONEVENTSTRUCT = pEvents(i)
                Dim n As New EventNotification(Me)
                With n
                    .ClientHandle = hClientSubscription
                    .SourceID = ev.szSource
                    ' FromFileTime converts the server's FILETIME to local time.
                    .Time = DateTime.FromFileTime(ev.ftTime)
                    .Message = ev.szMessage
                    .EventType = CType(ev.dwEventType, EventType)
                    .CategoryID = ev.dwEventCategory
                    .Severity = ev.dwSeverity
                    .ConditionName = ev.szConditionName
                    .SubConditionName = ev.szSubconditionName
                    ' The attribute VARIANTs belong to the server, so they are read, not freed.
                    .Attributes = UtilityOPC.GetVARIANTs(ev.pEventAttributes, ev.dwNumEventAttrs, False)
                    .ChangeMask = ev.wChangeMask
                    .NewState = ev.wNewState
                    .Quality = ev.wQuality
                    .AckRequired = ev.bAckRequired
                    .ActiveTime = DateTime.FromFileTime(ev.ftActiveTime)
                    .Cookie = ev.dwCookie
                    .ActorID = ev.szActorID
                End With
                ' The shared Condition is updated before handlers run, so they already see its new
                ' state.
                If n.EventType = EventType.Condition Then updateCondition(n)
                notifications(i) = n
            Next
            ' Batches are appended in arrival order, and nothing here removes entries.
            mNotifications.AddRange(notifications)
            Dim args As New EventChangedEventArgs(notifications, bRefresh, bLastRefresh)
            Try
                ' Copying the backing field keeps a handler that unsubscribes at the same moment
                ' from leaving a null delegate between the test and the call.
                Dim handler As EventChangedEventHandler = EventChangedEvent
                If handler IsNot Nothing Then
                    If mParent.SynchronizingObject IsNot Nothing AndAlso mParent.SynchronizingObject.InvokeRequired Then
                        ' BeginInvoke queues the call on the UI thread and returns at once, so
                        ' OnEvent can finish before the handlers run.
                        mParent.SynchronizingObject.BeginInvoke(handler, New Object() {Me, args})
                    Else
                        handler.Invoke(Me, args)
                    End If
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Copies a condition event into the server's condition (added when the server did not
        ''' list it) and into Conditions when it is not there yet.
        ''' </summary>
        Private Sub updateCondition(n As EventNotification)
            Dim key As String = Condition.GetUniqueName(n.SourceID, n.ConditionName)
            Dim cond As Condition
            ' When the server already lists the condition under this key, that object is reused.
            If mParent.Conditions.Contains(key) Then
                cond = mParent.Conditions(key)
            Else
                ' A condition the server did not list is created from the event's name, source and
                ' category, and is added to the server's conditions.
                cond = New Condition With {.Name = n.ConditionName, .Source = n.SourceID, .CategoryID = n.CategoryID}
                mParent.Conditions.Add(cond)
            End If
            With cond
                .Quality = n.Quality
                .Severity = n.Severity
                .ActiveSubcondition = n.SubConditionName
                .AckRequired = n.AckRequired
                .Cookie = n.Cookie
                .SubCondLastActive = n.ActiveTime
                ' The indexer tests a change-mask bit, and the timestamps move only when the
                ' active state actually changed. Example: an event going active stamps
                ' CondLastActive; one going inactive stamps CondLastInactive.
                If n(ChangeMask.ActiveState) Then
                    If n.Active Then .CondLastActive = n.Time Else .CondLastInactive = n.Time
                End If
                ' The acknowledgement time and actor are recorded only on a change to the
                ' acknowledged state.
                If n(ChangeMask.AcknowledgeState) AndAlso n.Acknowledged Then
                    .LastAckTime = n.Time
                    .AcknowledgerID = n.ActorID
                End If
                .State = n.NewState
            End With
            ' The condition joins Conditions without the category and area checks of
            ' UpdateConditions.
            If Not mConditions.Contains(cond) Then mConditions.Add(cond)
        End Sub
#End Region

        ''' <summary>
        ''' It uses the same dispatch as OnEvent and is raised only after mStatus already holds the
        ''' new value.
        ''' </summary>
        Private Sub OnStatusChanged(status As ConnectionState)
            Dim args As New StatusChangedEventArgs(status)
            Try
                Dim handler As StatusChangedEventHandler = StatusChangedEvent
                If handler IsNot Nothing Then
                    If mParent.SynchronizingObject IsNot Nothing AndAlso mParent.SynchronizingObject.InvokeRequired Then
                        mParent.SynchronizingObject.BeginInvoke(handler, New Object() {Me, args})
                    Else
                        handler.Invoke(Me, args)
                    End If
                End If
            Catch
            End Try
        End Sub

        Public Overrides Function ToString() As String
            ' This returns Nothing when Name was never set.
            Return Name
        End Function

    End Class

End Namespace
