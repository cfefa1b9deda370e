' Stand-in for an OPC AE 1.10 COM server ("Landador.SimulationAE.1"): the event server object with its
' categories, areas and sources, condition states and acknowledgements, over a small simulated plant shared by
' every instance in the process. Every 250 ms the plant is evaluated from the clock since it started: each tank's
' level is a sine and drives its LevelAlarm condition (sub-conditions HI and LO, acknowledgement required); the
' pump starts and stops (simple events); an acknowledgement also gives a tracking event. Events go to the
' subscriptions (SimulationAESubscription) whose state and filter let them through.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports Landador.OPC
Imports Landador.OPC.AE

Namespace OpcServers

    ''' <summary>A condition of a source, driven by the source's level.</summary>
    Friend Class SimCondition
        Friend Source As String
        Friend Name As String
        Friend Period As Double
        Friend Phase As Double
        Friend State As Short = SimulationAE.Enabled Or SimulationAE.Acked
        Friend ActiveSub As String = String.Empty
        Friend Cookie As Integer
        Friend Level As Double
        Friend SubCondLastActive, CondLastActive, CondLastInactive, LastAckTime As Long
        Friend AcknowledgerID As String = String.Empty
        Friend Comment As String = String.Empty
    End Class

    <ComVisible(True), Guid("55bdfe77-063b-4468-996a-d707390d4c91"), ProgId("Landador.SimulationAE.1"), ClassInterface(ClassInterfaceType.None)>
    Public Class SimulationAE
        Inherits ServerBase
        Implements IOPCEventServer

        Friend Const Enabled As Short = 1, Active As Short = 2, Acked As Short = 4
        Friend Const DeviceCategory As Integer = 1, OperatorCategory As Integer = 2, LevelCategory As Integer = 3

        Private Shared ReadOnly sCategories As (ID As Integer, Type As EventType, Description As String, Attributes As (ID As Integer, Name As String, Type As VarEnum)())() = {
            (DeviceCategory, EventType.Simple, "Device events", {(1, "Running", VarEnum.VT_BOOL)}),
            (OperatorCategory, EventType.Tracking, "Operator actions", {(2, "Comment", VarEnum.VT_BSTR)}),
            (LevelCategory, EventType.Condition, "Level alarms", {(3, "Level", VarEnum.VT_R8)})}

        Private Const LevelAlarm As String = "LevelAlarm"
        Private Shared ReadOnly sSubConditions As (Name As String, Definition As String, Severity As Integer, Description As String)() = {
            ("HI", "Level > 80", 600, "High level"),
            ("LO", "Level < 20", 400, "Low level")}

        Private Const Pump As String = "Plant.Line1.Pump1"
        Private Shared ReadOnly sSources As String() = {"Plant.Line1.Tank1", Pump, "Plant.Line2.Tank2"}
        Private Shared ReadOnly sConditions As SimCondition() = {
            New SimCondition With {.Source = "Plant.Line1.Tank1", .Name = LevelAlarm, .Period = 8},
            New SimCondition With {.Source = "Plant.Line2.Tank2", .Name = LevelAlarm, .Period = 20, .Phase = 2}}

        Private Shared ReadOnly sLock As New Object
        Private Shared ReadOnly sStarted As Date = Date.Now
        Private Shared ReadOnly sSubscriptions As New List(Of WeakReference(Of SimulationAESubscription))
        Private Shared sPumpRunning As Boolean
        Private Shared sLastCookie As Integer
        Private Shared sLastUpdate As Long
        Private Shared ReadOnly sTimer As New Threading.Timer(AddressOf evaluate, Nothing, 250, 250)

        Private Shared Function newEvent(source As String, type As EventType, category As Integer, severity As Integer, message As String) As ONEVENTSTRUCT
            Return New ONEVENTSTRUCT With {.szSource = source, .ftTime = Date.Now.ToFileTime, .szMessage = message, .dwEventType = type,
                                           .dwEventCategory = category, .dwSeverity = severity, .wQuality = &HC0S, .szConditionName = String.Empty,
                                           .szSubconditionName = String.Empty, .szActorID = String.Empty}
        End Function

        Private Shared Function conditionEvent(c As SimCondition, mask As ChangeMask, message As String, actor As String) As ONEVENTSTRUCT
            Dim e As ONEVENTSTRUCT = newEvent(c.Source, EventType.Condition, LevelCategory, severityOf(c), message)
            e.wChangeMask = CShort(mask)
            e.wNewState = c.State
            e.szConditionName = c.Name
            e.szSubconditionName = c.ActiveSub
            e.bAckRequired = (c.State And Acked) = 0
            e.ftActiveTime = c.SubCondLastActive
            e.dwCookie = c.Cookie
            e.szActorID = actor
            Return e
        End Function

        Private Shared Function severityOf(c As SimCondition) As Integer
            Return If(c.ActiveSub = String.Empty, 100, sSubConditions.First(Function(s) s.Name = c.ActiveSub).Severity)
        End Function

        ''' <summary>Hands the events to the live subscriptions (outside the plant's lock).</summary>
        Private Shared Sub raise(events As List(Of ONEVENTSTRUCT))
            If events.Count = 0 Then Return
            Dim subscriptions As New List(Of SimulationAESubscription)
            SyncLock sSubscriptions
                sSubscriptions.RemoveAll(Function(w) Not w.TryGetTarget(Nothing))
                For Each w In sSubscriptions
                    Dim s As SimulationAESubscription = Nothing
                    If w.TryGetTarget(s) Then subscriptions.Add(s)
                Next
            End SyncLock
            sLastUpdate = Date.Now.ToFileTime
            For Each ev As ONEVENTSTRUCT In events
                For Each s As SimulationAESubscription In subscriptions
                    s.Deliver(ev)
                Next
            Next
        End Sub

        ''' <summary>Timer tick: the pump's state and the tanks' levels at this time; changes become events.</summary>
        Private Shared Sub evaluate(state As Object)
            Dim events As New List(Of ONEVENTSTRUCT)
            SyncLock sLock
                Dim t As Double = (Date.Now - sStarted).TotalSeconds
                Dim running As Boolean = Math.Sin(2 * Math.PI * t / 15) > 0
                If running <> sPumpRunning Then
                    sPumpRunning = running
                    events.Add(newEvent(Pump, EventType.Simple, DeviceCategory, 200, "Pump1 " & If(running, "started", "stopped")))
                End If
                For Each c As SimCondition In sConditions
                    c.Level = 50 + 40 * Math.Sin(2 * Math.PI * t / c.Period + c.Phase)
                    Dim [sub] As String = If(c.Level > 80, "HI", If(c.Level < 20, "LO", String.Empty))
                    If [sub] = c.ActiveSub Then Continue For
                    Dim now As Long = Date.Now.ToFileTime
                    Dim mask As ChangeMask = ChangeMask.SubCondition Or ChangeMask.Severity Or ChangeMask.Message
                    If [sub] = String.Empty Then
                        c.State = c.State And Not Active
                        c.CondLastInactive = now
                        mask = mask Or ChangeMask.ActiveState
                    Else
                        If (c.State And Active) = 0 Then
                            c.CondLastActive = now
                            mask = mask Or ChangeMask.ActiveState
                        End If
                        c.State = (c.State Or Active) And Not Acked
                        c.SubCondLastActive = now
                        sLastCookie += 1
                        c.Cookie = sLastCookie
                        mask = mask Or ChangeMask.AcknowledgeState
                    End If
                    c.ActiveSub = [sub]
                    events.Add(conditionEvent(c, mask, $"{c.Source} level {If([sub] = String.Empty, "normal", [sub])} ({c.Level:0.0})", String.Empty))
                Next
            End SyncLock
            raise(events)
        End Sub

        Private Shared Function findCondition(source As String, name As String) As SimCondition
            Dim c As SimCondition = sConditions.FirstOrDefault(Function(x) x.Source = source AndAlso x.Name = name)
            If c Is Nothing Then Fail(E_INVALIDARG)
            Return c
        End Function

        Private Shared Function category(id As Integer) As (ID As Integer, Type As EventType, Description As String, Attributes As (ID As Integer, Name As String, Type As VarEnum)())
            If Not sCategories.Any(Function(c) c.ID = id) Then Fail(E_INVALIDARG)
            Return sCategories.First(Function(c) c.ID = id)
        End Function

        Friend Shared Sub Register(subscription As SimulationAESubscription)
            SyncLock sSubscriptions
                sSubscriptions.Add(New WeakReference(Of SimulationAESubscription)(subscription))
            End SyncLock
        End Sub

#Region "IOPCEventServer"
        Public Function GetStatus(ByRef ppEventServerStatus As IntPtr) As Integer Implements IOPCEventServer.GetStatus
            Dim status As SERVER_STATUS_32 = If(IntPtr.Size = 8, New SERVER_STATUS_64, New SERVER_STATUS_32)
            Dim version As Version = GetType(SimulationAE).Assembly.GetName.Version
            With status
                .ftStartTime = sStarted.ToFileTime
                .ftCurrentTime = Date.Now.ToFileTime
                .ftLastUpdateTime = sLastUpdate
                .dwServerState = OPC_EVENT_SERVER_STATUS.RUNNING
                .wMajorVersion = CShort(version.Major)
                .wMinorVersion = CShort(version.Minor)
                .wBuildNumber = CShort(version.Build)
                .szVendorInfo = "Landador simulation OPC AE server (stand-in)"
            End With
            ppEventServerStatus = Struct(status)
            Return 0
        End Function

        Public Sub CreateEventSubscription(bActive As Boolean, dwBufferTime As Integer, dwMaxSize As Integer, hClientSubscription As Integer, ByRef riid As Guid,
                                           ByRef ppUnk As Object, ByRef pdwRevisedBufferTime As Integer, ByRef pdwRevisedMaxSize As Integer) Implements IOPCEventServer.CreateEventSubscription
            Dim s As New SimulationAESubscription(bActive, dwBufferTime, dwMaxSize, hClientSubscription)
            Register(s)
            ppUnk = s
            pdwRevisedBufferTime = dwBufferTime
            pdwRevisedMaxSize = dwMaxSize
        End Sub

        ''' <summary>By event type, category, severity, area and source.</summary>
        Public Sub QueryAvailableFilters(ByRef pdwFilterMask As Integer) Implements IOPCEventServer.QueryAvailableFilters
            pdwFilterMask = 31
        End Sub

        Public Sub QueryEventCategories(dwEventType As Integer, ByRef pdwCount As Integer, ByRef ppdwEventCategories As IntPtr, ByRef ppszEventCategoryDescs As IntPtr) Implements IOPCEventServer.QueryEventCategories
            Dim found = sCategories.Where(Function(c) (c.Type And dwEventType) <> 0).ToArray
            pdwCount = found.Length
            ppdwEventCategories = Int32s(found.Select(Function(c) c.ID).ToArray)
            ppszEventCategoryDescs = Strings(found.Select(Function(c) c.Description).ToArray)
        End Sub

        Public Sub QueryConditionNames(dwEventCategory As Integer, ByRef pdwCount As Integer, ByRef ppszConditionNames As IntPtr) Implements IOPCEventServer.QueryConditionNames
            Dim names As String() = If(category(dwEventCategory).Type = EventType.Condition, sConditions.Select(Function(c) c.Name).Distinct.ToArray, New String() {})
            pdwCount = names.Length
            ppszConditionNames = Strings(names)
        End Sub

        Public Sub QuerySubConditionNames(szConditionName As String, ByRef pdwCount As Integer, ByRef ppszSubConditionNames As IntPtr) Implements IOPCEventServer.QuerySubConditionNames
            If szConditionName <> LevelAlarm Then Fail(E_INVALIDARG)
            pdwCount = sSubConditions.Length
            ppszSubConditionNames = Strings(sSubConditions.Select(Function(s) s.Name).ToArray)
        End Sub

        Public Sub QuerySourceConditions(szSource As String, ByRef pdwCount As Integer, ByRef ppszConditionNames As IntPtr) Implements IOPCEventServer.QuerySourceConditions
            If Not sSources.Contains(szSource) Then Fail(E_INVALIDARG)
            Dim names As String() = sConditions.Where(Function(c) c.Source = szSource).Select(Function(c) c.Name).ToArray
            pdwCount = names.Length
            ppszConditionNames = Strings(names)
        End Sub

        Public Sub QueryEventAttributes(dwEventCategory As Integer, ByRef pdwCount As Integer, ByRef ppdwAttrIDs As IntPtr, ByRef ppszAttrDescs As IntPtr, ByRef ppvtAttrTypes As IntPtr) Implements IOPCEventServer.QueryEventAttributes
            Dim attributes = category(dwEventCategory).Attributes
            pdwCount = attributes.Length
            ppdwAttrIDs = Int32s(attributes.Select(Function(a) a.ID).ToArray)
            ppszAttrDescs = Strings(attributes.Select(Function(a) a.Name).ToArray)
            ppvtAttrTypes = Int16s(attributes.Select(Function(a) CShort(a.Type)).ToArray)
        End Sub

        Public Sub TranslateToItemIDs(szSource As String, dwEventCategory As Integer, szConditionName As String, szSubconditionName As String, dwCount As Integer, pdwAssocAttrIDs() As Integer,
                                      ByRef ppszAttrItemIDs As IntPtr, ByRef ppszNodeNames As IntPtr, ByRef ppCLSIDs As IntPtr) Implements IOPCEventServer.TranslateToItemIDs
            Throw New NotImplementedException
        End Sub

        ''' <summary>The condition's state with its sub-conditions and the values of the asked attributes.</summary>
        Public Sub GetConditionState(szSource As String, szConditionName As String, dwNumEventAttrs As Integer, pdwAttributeIDs() As Integer, ByRef ppConditionState As IntPtr) Implements IOPCEventServer.GetConditionState
            Dim state As OPC_CONDITION_STATE_32
            SyncLock sLock
                Dim c As SimCondition = findCondition(szSource, szConditionName)
                Dim active = sSubConditions.FirstOrDefault(Function(s) s.Name = c.ActiveSub)
                Dim ids As Integer() = If(pdwAttributeIDs, New Integer() {}).Take(dwNumEventAttrs).ToArray
                state = New OPC_CONDITION_STATE_32 With {
                    .wState = c.State, .szActiveSubCondition = c.ActiveSub, .szASCDefinition = active.Definition, .dwASCSeverity = severityOf(c),
                    .szASCDescription = active.Description, .wQuality = &HC0S, .ftLastAckTime = c.LastAckTime, .ftSubCondLastActive = c.SubCondLastActive,
                    .ftCondLastActive = c.CondLastActive, .ftCondLastInactive = c.CondLastInactive, .szAcknowledgerID = c.AcknowledgerID, .szComment = c.Comment,
                    .dwNumSCs = sSubConditions.Length, .pszSCNames = Strings(sSubConditions.Select(Function(s) s.Name).ToArray),
                    .pszSCDefinitions = Strings(sSubConditions.Select(Function(s) s.Definition).ToArray),
                    .pdwSCSeverities = Int32s(sSubConditions.Select(Function(s) s.Severity).ToArray),
                    .pszSCDescriptions = Strings(sSubConditions.Select(Function(s) s.Description).ToArray),
                    .dwNumEventAttrs = ids.Length, .pEventAttributes = Variants(ids.Select(Function(id) If(id = 3, CObj(c.Level), Nothing)).ToArray),
                    .pErrors = Int32s(ids.Select(Function(id) If(id = 3, 0, CInt(OPCError.OPC_E_INVALID_PID))).ToArray)}
            End SyncLock
            If IntPtr.Size = 4 Then
                ppConditionState = Struct(state)
            Else
                ' The 64-bit layout has the same public fields (typed ValueType, so that the box itself is set).
                Dim state64 As ValueType = New OPC_CONDITION_STATE_64
                For Each f As Reflection.FieldInfo In GetType(OPC_CONDITION_STATE_32).GetFields
                    GetType(OPC_CONDITION_STATE_64).GetField(f.Name).SetValue(state64, f.GetValue(state))
                Next
                ppConditionState = Struct(state64)
            End If
        End Sub

        Public Sub EnableConditionByArea(dwNumAreas As Integer, pszAreas() As String) Implements IOPCEventServer.EnableConditionByArea
            ' Enabling and disabling conditions, by area or by source, all throw
            ' NotImplementedException, which a COM caller receives as E_NOTIMPL. So every
            ' condition keeps the Enabled bit it starts with, whereas in OPC AE these calls set or
            ' clear that state for the conditions of the given areas or sources.
            Throw New NotImplementedException
        End Sub

        Public Sub EnableConditionBySource(dwNumSources As Integer, pszSources() As String) Implements IOPCEventServer.EnableConditionBySource
            Throw New NotImplementedException
        End Sub

        Public Sub DisableConditionByArea(dwNumAreas As Integer, pszAreas() As String) Implements IOPCEventServer.DisableConditionByArea
            Throw New NotImplementedException
        End Sub

        Public Sub DisableConditionBySource(dwNumSources As Integer, pszSources() As String) Implements IOPCEventServer.DisableConditionBySource
            Throw New NotImplementedException
        End Sub

        ''' <summary>
        ''' Acknowledges the conditions whose cookie and active time are those of their last activation; each
        ''' acknowledgement gives a condition event and a tracking event.
        ''' </summary>
        Public Sub AckCondition(dwCount As Integer, szAcknowledgerID As String, szComment As String, pszSource() As String, pszConditionName() As String,
                                pftActiveTime() As Long, pdwCookie() As Integer, ByRef ppErrors As IntPtr) Implements IOPCEventServer.AckCondition
            Dim errors(dwCount - 1) As Integer
            Dim events As New List(Of ONEVENTSTRUCT)
            SyncLock sLock
                For i As Integer = 0 To dwCount - 1
                    Dim source As String = pszSource(i), name As String = pszConditionName(i)
                    Dim c As SimCondition = sConditions.FirstOrDefault(Function(x) x.Source = source AndAlso x.Name = name)
                    If c Is Nothing Then
                        errors(i) = E_INVALIDARG
                    ElseIf (c.State And Acked) <> 0 Then
                        errors(i) = OPCError.OPC_S_ALREADYACKED
                    ElseIf pdwCookie(i) <> c.Cookie OrElse pftActiveTime(i) <> c.SubCondLastActive Then
                        errors(i) = OPCError.OPC_E_INVALIDTIME
                    Else
                        c.State = c.State Or Acked
                        c.LastAckTime = Date.Now.ToFileTime
                        c.AcknowledgerID = szAcknowledgerID
                        c.Comment = szComment
                        events.Add(conditionEvent(c, ChangeMask.AcknowledgeState, $"{c.Source} {c.Name} acknowledged", szAcknowledgerID))
                        Dim tracking As ONEVENTSTRUCT = newEvent(c.Source, EventType.Tracking, OperatorCategory, 100, $"{szAcknowledgerID} acknowledged {c.Name}: {szComment}")
                        tracking.szActorID = szAcknowledgerID
                        events.Add(tracking)
                    End If
                Next
            End SyncLock
            ppErrors = Int32s(errors)
            raise(events)
        End Sub

        Public Sub CreateAreaBrowser(ByRef riid As Guid, ByRef ppUnk As Object) Implements IOPCEventServer.CreateAreaBrowser
            ppUnk = New AreaBrowser(sSources)
        End Sub
#End Region

    End Class

    ''' <summary>Browses the areas (the dotted prefixes of the sources) and the sources of an area.</summary>
    Public Class AreaBrowser
        Implements IOPCEventAreaBrowser

        Private ReadOnly mSources As String()
        Private mPosition As String = String.Empty

        Friend Sub New(sources As String())
            mSources = sources
        End Sub

        Public Sub ChangeBrowsePosition(dwBrowseDirection As OPC_BROWSE_DIRECTION, szString As String) Implements IOPCEventAreaBrowser.ChangeBrowsePosition
            Select Case dwBrowseDirection
                Case OPC_BROWSE_DIRECTION.UP
                    If mPosition = String.Empty Then Fail(E_FAIL)
                    mPosition = mPosition.Substring(0, Math.Max(mPosition.LastIndexOf("."c), 0))
                Case OPC_BROWSE_DIRECTION.DOWN
                    If Not Children(mSources, mPosition, True).Contains(szString) Then Fail(OPCError.OPC_E_INVALIDBRANCHNAME)
                    mPosition = Qualified(mPosition, szString)
                Case Else
                    If Not String.IsNullOrEmpty(szString) AndAlso Not IsBranch(mSources, szString) Then Fail(OPCError.OPC_E_INVALIDBRANCHNAME)
                    mPosition = If(szString, String.Empty)
            End Select
        End Sub

        Public Sub BrowseOPCAreas(dwBrowseFilterType As OPC_BROWSE_TYPE, szFilterCriteria As String, ByRef ppIEnumString As IEnumString) Implements IOPCEventAreaBrowser.BrowseOPCAreas
            ppIEnumString = New EnumString(Matching(Children(mSources, mPosition, dwBrowseFilterType = OPC_BROWSE_TYPE.AREA), szFilterCriteria))
        End Sub

        Public Sub GetQualifiedAreaName(szAreaName As String, ByRef pszQualifiedAreaName As String) Implements IOPCEventAreaBrowser.GetQualifiedAreaName
            If Not Children(mSources, mPosition, True).Contains(szAreaName) Then Fail(E_INVALIDARG)
            pszQualifiedAreaName = Qualified(mPosition, szAreaName)
        End Sub

        Public Sub GetQualifiedSourceName(szSourceName As String, ByRef pszQualifiedSourceName As String) Implements IOPCEventAreaBrowser.GetQualifiedSourceName
            If Not Children(mSources, mPosition, False).Contains(szSourceName) Then Fail(E_INVALIDARG)
            pszQualifiedSourceName = Qualified(mPosition, szSourceName)
        End Sub

    End Class

    ''' <summary>An event subscription: active state, filter, and the client's IOPCEventSink connection point.</summary>
    Public Class SimulationAESubscription
        Implements IOPCEventSubscriptionMgt, IConnectionPointContainer

        Private mActive As Boolean
        Private mBufferTime As Integer
        Private mMaxSize As Integer
        Private mClientHandle As Integer
        Private mEventTypes As Integer = EventType.All
        Private mCategories As Integer() = {}
        Private mLowSeverity As Integer = 1
        Private mHighSeverity As Integer = 1000
        Private mAreas As String() = {}
        Private mSources As String() = {}
        Private ReadOnly mSink As ConnectionPoint

        Friend Sub New(active As Boolean, bufferTime As Integer, maxSize As Integer, clientHandle As Integer)
            mActive = active
            mBufferTime = bufferTime
            mMaxSize = maxSize
            mClientHandle = clientHandle
            mSink = New ConnectionPoint(GetType(IOPCEventSink).GUID, Me)
        End Sub

        ''' <summary>Sends one event if the subscription is active and its filter lets the event through
        ''' (no attributes: none were selected).</summary>
        Friend Sub Deliver(ev As ONEVENTSTRUCT)
            Dim sink As IOPCEventSink = mSink.Sinks.OfType(Of IOPCEventSink).FirstOrDefault
            If sink Is Nothing OrElse Not mActive OrElse (mEventTypes And ev.dwEventType) = 0 OrElse
               (mCategories.Length > 0 AndAlso Not mCategories.Contains(ev.dwEventCategory)) OrElse
               ev.dwSeverity < mLowSeverity OrElse ev.dwSeverity > mHighSeverity Then Return
            If (mAreas.Length > 0 OrElse mSources.Length > 0) AndAlso Not mSources.Contains(ev.szSource) AndAlso
               Not mAreas.Any(Function(a) ev.szSource.StartsWith(a & ".")) Then Return
            Try
                ' Each event goes out at once in its own OnEvent call. The buffer time and max
                ' size kept by this subscription are never applied here, whereas an OPC AE server
                ' collects events for up to the buffer time and sends up to the max size per call.
                sink.OnEvent(mClientHandle, False, False, 1, {ev})
            Catch
            End Try
        End Sub

        Public Sub SetFilter(dwEventType As Integer, dwNumCategories As Integer, pdwEventCategories() As Integer, dwLowSeverity As Integer, dwHighSeverity As Integer,
                             dwNumAreas As Integer, pszAreaList() As String, dwNumSources As Integer, pszSourceList() As String) Implements IOPCEventSubscriptionMgt.SetFilter
            If (dwEventType And Not EventType.All) <> 0 OrElse dwLowSeverity > dwHighSeverity Then Fail(E_INVALIDARG)
            mEventTypes = dwEventType
            mCategories = If(pdwEventCategories, New Integer() {}).Take(dwNumCategories).ToArray
            mLowSeverity = dwLowSeverity
            mHighSeverity = dwHighSeverity
            mAreas = If(pszAreaList, New String() {}).Take(dwNumAreas).ToArray
            mSources = If(pszSourceList, New String() {}).Take(dwNumSources).ToArray
        End Sub

        Public Sub GetFilter(ByRef pdwEventType As Integer, ByRef pdwNumCategories As Integer, ByRef ppdwEventCategories As IntPtr, ByRef pdwLowSeverity As Integer, ByRef pdwHighSeverity As Integer,
                             ByRef pdwNumAreas As Integer, ByRef ppszAreaList As IntPtr, ByRef pdwNumSources As Integer, ByRef ppszSourceList As IntPtr) Implements IOPCEventSubscriptionMgt.GetFilter
            ' GetFilter, SelectReturnedAttributes, GetReturnedAttributes, Refresh, CancelRefresh
            ' and GetState all throw NotImplementedException, so a COM client gets E_NOTIMPL. In
            ' OPC AE these return the subscription's filter, attribute selection and state, or
            ' resend the active and unacknowledged conditions. A client that refreshes or reads
            ' the filter back therefore fails against this stub.
            Throw New NotImplementedException
        End Sub

        Public Sub SelectReturnedAttributes(dwEventCategory As Integer, dwCount As Integer, dwAttributeIDs() As Integer) Implements IOPCEventSubscriptionMgt.SelectReturnedAttributes
            Throw New NotImplementedException
        End Sub

        Public Sub GetReturnedAttributes(dwEventCategory As Integer, ByRef pdwCount As Integer, ByRef ppdwAttributeIDs As IntPtr) Implements IOPCEventSubscriptionMgt.GetReturnedAttributes
            Throw New NotImplementedException
        End Sub

        Public Sub Refresh(dwConnection As Integer) Implements IOPCEventSubscriptionMgt.Refresh
            Throw New NotImplementedException
        End Sub

        Public Sub CancelRefresh(dwConnection As Integer) Implements IOPCEventSubscriptionMgt.CancelRefresh
            Throw New NotImplementedException
        End Sub

        Public Sub GetState(ByRef pbActive As Boolean, ByRef pdwBufferTime As Integer, ByRef pdwMaxSize As Integer, ByRef phClientSubscription As Integer) Implements IOPCEventSubscriptionMgt.GetState
            Throw New NotImplementedException
        End Sub

        Public Sub SetState(pbActive As IntPtr, pdwBufferTime As IntPtr, pdwMaxSize As IntPtr, hClientSubscription As Integer, ByRef pdwRevisedBufferTime As Integer, ByRef pdwRevisedMaxSize As Integer) Implements IOPCEventSubscriptionMgt.SetState
            If pbActive <> IntPtr.Zero Then mActive = Marshal.ReadInt32(pbActive) <> 0
            If pdwBufferTime <> IntPtr.Zero Then mBufferTime = Marshal.ReadInt32(pdwBufferTime)
            If pdwMaxSize <> IntPtr.Zero Then mMaxSize = Marshal.ReadInt32(pdwMaxSize)
            mClientHandle = hClientSubscription
            pdwRevisedBufferTime = mBufferTime
            pdwRevisedMaxSize = mMaxSize
        End Sub

        Public Sub EnumConnectionPoints(ByRef ppEnum As IEnumConnectionPoints) Implements IConnectionPointContainer.EnumConnectionPoints
            ' EnumConnectionPoints throws NotImplementedException (E_NOTIMPL to a COM caller),
            ' whereas a standard IConnectionPointContainer enumerates its connection points. Only
            ' FindConnectionPoint works here, for the IOPCEventSink point.
            Throw New NotImplementedException
        End Sub

        Public Sub FindConnectionPoint(ByRef riid As Guid, ByRef ppCP As IConnectionPoint) Implements IConnectionPointContainer.FindConnectionPoint
            ppCP = ConnectionPoint.Find({mSink}, riid)
        End Sub

    End Class

End Namespace
