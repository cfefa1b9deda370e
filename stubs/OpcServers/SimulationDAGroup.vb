' Stand-in for the group object of an OPC DA 2.0 COM server (created by SimulationDA.AddGroup): group state,
' items, sync and async read/write, Refresh2 and the IOPCDataCallback connection point. While the group is
' active, a timer at its update rate sends OnDataChange for the active items whose value or quality changed;
' async requests answer on a thread-pool thread.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Threading
Imports Landador.OPC
Imports Landador.OPC.DA

Namespace OpcServers

    ''' <summary>An item added to a group, with what was last sent for it.</summary>
    Friend Class GroupItem
        Friend Item As SimItem
        Friend ServerHandle As Integer
        Friend ClientHandle As Integer
        Friend Active As Boolean
        Friend RequestedType As VarEnum
        Friend Sent As Boolean
        Friend LastValue As Object
        Friend LastQuality As Short
    End Class

    Public Class SimulationDAGroup
        Implements IOPCGroupStateMgt, IOPCItemMgt, IOPCSyncIO, IOPCAsyncIO2, IConnectionPointContainer

        Private ReadOnly mServer As SimulationDA
        Private ReadOnly mServerHandle As Integer
        Private mName As String
        Private mActive As Boolean
        Private mUpdateRate As Integer
        Private mTimeBias As Integer
        Private mDeadband As Single
        Private mLCID As Integer
        Private mClientHandle As Integer
        Private mEnabled As Boolean = True
        Private ReadOnly mItems As New Dictionary(Of Integer, GroupItem)
        Private mLastItemHandle As Integer
        Private ReadOnly mCallback As ConnectionPoint
        Private ReadOnly mTimer As Timer
        Private ReadOnly mTick As New Object
        ''' <summary>Async requests not yet answered: cancel ID to transaction ID.</summary>
        Private ReadOnly mPending As New Dictionary(Of Integer, Integer)
        Private mLastCancelID As Integer

        Friend Sub New(server As SimulationDA, name As String, serverHandle As Integer, clientHandle As Integer, lcid As Integer, timeBias As Integer, deadband As Single)
            mServer = server
            mName = name
            mServerHandle = serverHandle
            mClientHandle = clientHandle
            mLCID = lcid
            mTimeBias = timeBias
            mDeadband = deadband
            mCallback = New ConnectionPoint(GetType(IOPCDataCallback).GUID, Me)
            mTimer = New Timer(AddressOf tick)
        End Sub

        Friend ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property

        Friend ReadOnly Property ServerHandle As Integer
            Get
                Return mServerHandle
            End Get
        End Property

        Friend ReadOnly Property UpdateRate As Integer
            Get
                Return mUpdateRate
            End Get
        End Property

        Friend Shared Function ReadSingle(p As IntPtr) As Single
            Dim a(0) As Single
            Marshal.Copy(p, a, 0, 1)
            Return a(0)
        End Function

        ''' <summary>Sets the active state and the (revised) update rate and runs the timer accordingly. A group
        ''' that turns active reports every active item again.</summary>
        Friend Sub SetActiveRate(active As Boolean, rate As Integer)
            SyncLock mItems
                If active AndAlso Not mActive Then
                    For Each gi As GroupItem In mItems.Values
                        gi.Sent = False
                    Next
                End If
                mActive = active
                mUpdateRate = Math.Max(rate, SimulationDA.MinUpdateRate)
                mTimer.Change(If(mActive, mUpdateRate, Timeout.Infinite), mUpdateRate)
            End SyncLock
        End Sub

        Friend Sub Close()
            mTimer.Dispose()
        End Sub

        ''' <summary>Reads an item in its requested type; returns the error of the conversion.</summary>
        Private Shared Function read(gi As GroupItem, ByRef value As Object, ByRef quality As Short, ByRef time As Date) As Integer
            Dim v As Object = gi.Item.Read(time)
            Try
                value = ConvertTo(v, gi.RequestedType)
                quality = SimulationDA.QualityGood
                Return 0
            Catch ex As Exception
                value = Nothing
                quality = 0
                Return ConversionError(ex)
            End Try
        End Function

        Private Function sink() As IOPCDataCallback
            Return mCallback.Sinks.OfType(Of IOPCDataCallback).FirstOrDefault
        End Function

        ''' <summary>Sends the items' current values through OnDataChange (transaction 0 for subscription updates).</summary>
        Private Sub sendData(callback As IOPCDataCallback, transID As Integer, items As List(Of GroupItem))
            If items.Count = 0 Then Return
            Dim n As Integer = items.Count
            Dim clientHandles(n - 1) As Integer, values(n - 1) As Object, qualities(n - 1) As Short, times(n - 1) As Long, errors(n - 1) As Integer
            For i As Integer = 0 To n - 1
                Dim time As Date
                errors(i) = read(items(i), values(i), qualities(i), time)
                clientHandles(i) = items(i).ClientHandle
                times(i) = time.ToFileTime
                If transID = 0 Then
                    items(i).LastValue = values(i)
                    items(i).LastQuality = qualities(i)
                    items(i).Sent = True
                End If
            Next
            Try
                callback.OnDataChange(transID, mClientHandle, If(qualities.All(Function(q) q = SimulationDA.QualityGood), 0, 1),
                                      If(errors.All(Function(e) e = 0), 0, 1), n, clientHandles, values, qualities, times, errors)
            Catch
            End Try
            mServer.Updated()
        End Sub

        ''' <summary>Update-rate tick: the active items whose value or quality changed since last sent.</summary>
        Private Sub tick(state As Object)
            If Not Monitor.TryEnter(mTick) Then Return
            Try
                Dim callback As IOPCDataCallback = sink()
                If callback Is Nothing OrElse Not mEnabled OrElse Not mActive Then Return
                Dim changed As New List(Of GroupItem)
                SyncLock mItems
                    For Each gi As GroupItem In mItems.Values
                        If Not gi.Active Then Continue For
                        Dim value As Object = Nothing, quality As Short, time As Date
                        read(gi, value, quality, time)
                        If Not gi.Sent OrElse quality <> gi.LastQuality OrElse Not StructuralComparisons.StructuralEqualityComparer.Equals(value, gi.LastValue) Then changed.Add(gi)
                    Next
                End SyncLock
                sendData(callback, 0, changed)
            Finally
                Monitor.Exit(mTick)
            End Try
        End Sub

        ''' <summary>The group items of server handles (Nothing for an unknown one) and their errors.</summary>
        Private Function lookup(count As Integer, serverHandles As Integer(), ByRef errors As Integer()) As GroupItem()
            Dim result(count - 1) As GroupItem
            errors = New Integer(count - 1) {}
            SyncLock mItems
                For i As Integer = 0 To count - 1
                    If Not mItems.TryGetValue(serverHandles(i), result(i)) Then errors(i) = OPCError.OPC_E_INVALIDHANDLE
                Next
            End SyncLock
            Return result
        End Function

        ''' <summary>Runs an answer later on a thread-pool thread unless Cancel2 comes first; returns the cancel ID.</summary>
        Private Function queue(transID As Integer, answer As Action(Of IOPCDataCallback)) As Integer
            Dim callback As IOPCDataCallback = sink()
            If callback Is Nothing Then Fail(ComSupport.CONNECT_E_NOCONNECTION)
            Dim cancelID As Integer
            SyncLock mPending
                mLastCancelID += 1
                cancelID = mLastCancelID
                mPending.Add(cancelID, transID)
            End SyncLock
            ThreadPool.QueueUserWorkItem(Sub(s)
                                             SyncLock mPending
                                                 If Not mPending.Remove(cancelID) Then Return
                                             End SyncLock
                                             Try
                                                 answer(callback)
                                             Catch
                                             End Try
                                         End Sub)
            Return cancelID
        End Function

#Region "IOPCGroupStateMgt"
        Public Sub GetState(ByRef pUpdateRate As Integer, ByRef pActive As Boolean, ByRef ppName As String, ByRef pTimeBias As Integer, ByRef pPercentDeadband As Single,
                            ByRef pLCID As Integer, ByRef phClientGroup As Integer, ByRef phServerGroup As Integer) Implements IOPCGroupStateMgt.GetState
            pUpdateRate = mUpdateRate
            pActive = mActive
            ppName = mName
            pTimeBias = mTimeBias
            pPercentDeadband = mDeadband
            pLCID = mLCID
            phClientGroup = mClientHandle
            phServerGroup = mServerHandle
        End Sub

        Public Sub SetState(pRequestedUpdateRate As IntPtr, ByRef pRevisedUpdateRate As Integer, pActive As IntPtr, pTimeBias As IntPtr, pPercentDeadband As IntPtr,
                            pLCID As IntPtr, phClientGroup As IntPtr) Implements IOPCGroupStateMgt.SetState
            If pPercentDeadband <> IntPtr.Zero Then
                Dim deadband As Single = ReadSingle(pPercentDeadband)
                If deadband < 0 OrElse deadband > 100 Then Fail(ComSupport.E_INVALIDARG)
                mDeadband = deadband
            End If
            If pTimeBias <> IntPtr.Zero Then mTimeBias = Marshal.ReadInt32(pTimeBias)
            If pLCID <> IntPtr.Zero Then mLCID = Marshal.ReadInt32(pLCID)
            If phClientGroup <> IntPtr.Zero Then mClientHandle = Marshal.ReadInt32(phClientGroup)
            SetActiveRate(If(pActive = IntPtr.Zero, mActive, Marshal.ReadInt32(pActive) <> 0),
                          If(pRequestedUpdateRate = IntPtr.Zero, mUpdateRate, Marshal.ReadInt32(pRequestedUpdateRate)))
            pRevisedUpdateRate = mUpdateRate
        End Sub

        Public Sub SetName(szName As String) Implements IOPCGroupStateMgt.SetName
            If String.IsNullOrEmpty(szName) Then Fail(ComSupport.E_INVALIDARG)
            If mServer.GroupNameInUse(szName, Me) Then Fail(OPCError.OPC_E_DUPLICATENAME)
            mName = szName
        End Sub
#End Region

#Region "IOPCItemMgt"
        Public Sub AddItems(dwCount As Integer, pItemArray As IntPtr, ByRef ppAddResults As IntPtr, ByRef ppErrors As IntPtr) Implements IOPCItemMgt.AddItems
            Dim defType As Type = If(IntPtr.Size = 8, GetType(OPC_ITEM_DEF_64), GetType(OPC_ITEM_DEF_32))
            Dim resultSize As Integer = Marshal.SizeOf(GetType(OPC_ITEM_RESULT))
            Dim errors(dwCount - 1) As Integer
            ppAddResults = Block(dwCount * resultSize)
            For i As Integer = 0 To dwCount - 1
                Dim def As Object = Marshal.PtrToStructure(IntPtr.Add(pItemArray, i * Marshal.SizeOf(defType)), defType)
                Dim item As SimItem = Nothing
                If String.IsNullOrEmpty(def.szItemID) Then
                    errors(i) = OPCError.OPC_E_INVALIDITEMID
                ElseIf Not SimulationDA.Items.TryGetValue(def.szItemID, item) Then
                    errors(i) = OPCError.OPC_E_UNKNOWNITEMID
                Else
                    Try
                        ConvertTo(item.Read(Nothing), CType(def.vtRequestedDataType, VarEnum))
                    Catch ex As Exception When Not TypeOf ex Is OverflowException
                        errors(i) = OPCError.OPC_E_BADTYPE
                    End Try
                End If
                If errors(i) <> 0 Then Continue For
                Dim gi As GroupItem
                SyncLock mItems
                    mLastItemHandle += 1
                    gi = New GroupItem With {.Item = item, .ServerHandle = mLastItemHandle, .ClientHandle = def.hClient, .Active = def.bActive,
                                             .RequestedType = CType(def.vtRequestedDataType, VarEnum)}
                    mItems.Add(gi.ServerHandle, gi)
                End SyncLock
                Marshal.StructureToPtr(New OPC_ITEM_RESULT With {.hServer = gi.ServerHandle, .vtCanonicalDataType = CShort(item.CanonicalType), .dwAccessRights = item.Rights},
                                       IntPtr.Add(ppAddResults, i * resultSize), False)
            Next
            ppErrors = Int32s(errors)
        End Sub

        Public Sub ValidateItems(dwCount As Integer, pItemArray As IntPtr, bBlobUpdate As Boolean, ByRef ppValidationResults As IntPtr, ByRef ppErrors As IntPtr) Implements IOPCItemMgt.ValidateItems
            ' This stub throws NotImplementedException, whereas an OPC DA server checks each item
            ' definition and reports its canonical type and access rights without adding it to the
            ' group.
            Throw New NotImplementedException
        End Sub

        Public Sub RemoveItems(dwCount As Integer, phServer() As Integer, ByRef ppErrors As IntPtr) Implements IOPCItemMgt.RemoveItems
            Dim errors As Integer() = Nothing
            lookup(dwCount, phServer, errors)
            SyncLock mItems
                For i As Integer = 0 To dwCount - 1
                    mItems.Remove(phServer(i))
                Next
            End SyncLock
            ppErrors = Int32s(errors)
        End Sub

        Public Sub SetActiveState(dwCount As Integer, phServer() As Integer, bActive As Boolean, ByRef ppErrors As IntPtr) Implements IOPCItemMgt.SetActiveState
            Dim errors As Integer() = Nothing
            For Each gi As GroupItem In lookup(dwCount, phServer, errors).Where(Function(g) g IsNot Nothing)
                If bActive AndAlso Not gi.Active Then gi.Sent = False
                gi.Active = bActive
            Next
            ppErrors = Int32s(errors)
        End Sub

        Public Sub SetClientHandles(dwCount As Integer, phServer() As Integer, phClient() As Integer, ByRef ppErrors As IntPtr) Implements IOPCItemMgt.SetClientHandles
            Dim errors As Integer() = Nothing
            Dim items As GroupItem() = lookup(dwCount, phServer, errors)
            For i As Integer = 0 To dwCount - 1
                If items(i) IsNot Nothing Then items(i).ClientHandle = phClient(i)
            Next
            ppErrors = Int32s(errors)
        End Sub

        Public Sub SetDatatypes(dwCount As Integer, phServer() As Integer, pRequestedDatatypes() As Short, ByRef ppErrors As IntPtr) Implements IOPCItemMgt.SetDatatypes
            Dim errors As Integer() = Nothing
            Dim items As GroupItem() = lookup(dwCount, phServer, errors)
            For i As Integer = 0 To dwCount - 1
                If items(i) Is Nothing Then Continue For
                Try
                    ConvertTo(items(i).Item.Read(Nothing), CType(pRequestedDatatypes(i), VarEnum))
                    items(i).RequestedType = CType(pRequestedDatatypes(i), VarEnum)
                    items(i).Sent = False
                Catch ex As Exception When Not TypeOf ex Is OverflowException
                    errors(i) = OPCError.OPC_E_BADTYPE
                End Try
            Next
            ppErrors = Int32s(errors)
        End Sub

        Public Sub CreateEnumerator(ByRef riid As Guid, ByRef ppUnk As Object) Implements IOPCItemMgt.CreateEnumerator
            ' This stub throws NotImplementedException, whereas an OPC DA server returns an
            ' enumerator over the items of the group.
            Throw New NotImplementedException
        End Sub
#End Region

#Region "IOPCSyncIO"
        ''' <summary>Each OPCITEMSTATE: client handle at 0, FILETIME at 4, quality at 12, VARIANT at 16.</summary>
        Public Sub Read(dwSource As OPC_DATA_SOURCE, dwCount As Integer, phServer() As Integer, ByRef ppItemValues As IntPtr, ByRef ppErrors As IntPtr) Implements IOPCSyncIO.Read
            ' dwSource is ignored in this stub, so cache and device reads both read the item
            ' afresh, even in an inactive group or for an inactive item; an OPC DA server answers
            ' a cache read with the cached value and gives quality OUT_OF_SERVICE when the group
            ' or item is inactive.
            Dim errors As Integer() = Nothing
            Dim items As GroupItem() = lookup(dwCount, phServer, errors)
            Dim size As Integer = 16 + UtilityOPC.VariantConstSize
            ppItemValues = Block(dwCount * size)
            For i As Integer = 0 To dwCount - 1
                If items(i) Is Nothing Then Continue For
                Dim value As Object = Nothing, quality As Short, time As Date
                errors(i) = read(items(i), value, quality, time)
                Dim p As IntPtr = IntPtr.Add(ppItemValues, i * size)
                Marshal.WriteInt32(p, items(i).ClientHandle)
                Marshal.WriteInt64(p, 4, time.ToFileTime)
                Marshal.WriteInt16(p, 12, quality)
                If value IsNot Nothing Then Marshal.GetNativeVariantForObject(value, IntPtr.Add(p, 16))
            Next
            ppErrors = Int32s(errors)
        End Sub

        Public Sub Write(dwCount As Integer, phServer() As Integer, pItemValues() As Object, ByRef ppErrors As IntPtr) Implements IOPCSyncIO.Write
            Dim errors As Integer() = Nothing
            Dim items As GroupItem() = lookup(dwCount, phServer, errors)
            For i As Integer = 0 To dwCount - 1
                If items(i) IsNot Nothing Then errors(i) = items(i).Item.Write(pItemValues(i))
            Next
            ppErrors = Int32s(errors)
        End Sub
#End Region

#Region "IOPCAsyncIO2"
        Public Sub Read(dwCount As Integer, phServer() As Integer, dwTransactionID As Integer, ByRef pdwCancelID As Integer, ByRef ppErrors As IntPtr) Implements IOPCAsyncIO2.Read
            Dim errors As Integer() = Nothing
            Dim items As List(Of GroupItem) = lookup(dwCount, phServer, errors).Where(Function(g) g IsNot Nothing).ToList
            ppErrors = Int32s(errors)
            If items.Count = 0 Then Return
            pdwCancelID = queue(dwTransactionID,
                Sub(callback)
                    Dim n As Integer = items.Count
                    Dim values(n - 1) As Object, qualities(n - 1) As Short, times(n - 1) As Long, errs(n - 1) As Integer
                    For i As Integer = 0 To n - 1
                        Dim time As Date
                        errs(i) = read(items(i), values(i), qualities(i), time)
                        times(i) = time.ToFileTime
                    Next
                    callback.OnReadComplete(dwTransactionID, mClientHandle, If(qualities.All(Function(q) q = SimulationDA.QualityGood), 0, 1),
                                            If(errs.All(Function(e) e = 0), 0, 1), n, items.Select(Function(g) g.ClientHandle).ToArray, values, qualities, times, errs)
                End Sub)
        End Sub

        Public Sub Write(dwCount As Integer, phServer() As Integer, pItemValues() As Object, dwTransactionID As Integer, ByRef pdwCancelID As Integer, ByRef ppErrors As IntPtr) Implements IOPCAsyncIO2.Write
            Dim errors As Integer() = Nothing
            Dim items As GroupItem() = lookup(dwCount, phServer, errors)
            Dim values As Object() = CType(pItemValues.Clone, Object())
            ppErrors = Int32s(errors)
            If items.All(Function(g) g Is Nothing) Then Return
            pdwCancelID = queue(dwTransactionID,
                Sub(callback)
                    Dim done As Integer() = Enumerable.Range(0, dwCount).Where(Function(i) items(i) IsNot Nothing).ToArray
                    Dim errs As Integer() = done.Select(Function(i) items(i).Item.Write(values(i))).ToArray
                    callback.OnWriteComplete(dwTransactionID, mClientHandle, If(errs.All(Function(e) e = 0), 0, 1), done.Length,
                                             done.Select(Function(i) items(i).ClientHandle).ToArray, errs)
                End Sub)
        End Sub

        Public Sub Refresh2(dwSource As OPC_DATA_SOURCE, dwTransactionID As Integer, ByRef pdwCancelID As Integer) Implements IOPCAsyncIO2.Refresh2
            ' dwSource is ignored here too, so a cache refresh reads every active item afresh like
            ' a device refresh, where an OPC DA server sends the cached values for a cache
            ' refresh.
            Dim items As List(Of GroupItem)
            SyncLock mItems
                items = mItems.Values.Where(Function(g) g.Active).ToList
            End SyncLock
            If Not mActive OrElse items.Count = 0 Then Fail(ComSupport.E_FAIL)
            pdwCancelID = queue(dwTransactionID, Sub(callback) sendData(callback, dwTransactionID, items))
        End Sub

        Public Sub Cancel2(dwCancelID As Integer) Implements IOPCAsyncIO2.Cancel2
            Dim transID As Integer
            SyncLock mPending
                If Not mPending.TryGetValue(dwCancelID, transID) Then Fail(ComSupport.E_FAIL)
                mPending.Remove(dwCancelID)
            End SyncLock
            sink()?.OnCancelComplete(transID, mClientHandle)
        End Sub

        Public Sub SetEnable(bEnable As Boolean) Implements IOPCAsyncIO2.SetEnable
            mEnabled = bEnable
        End Sub

        Public Sub GetEnable(ByRef pbEnable As Boolean) Implements IOPCAsyncIO2.GetEnable
            pbEnable = mEnabled
        End Sub
#End Region

#Region "IConnectionPointContainer"
        Public Sub EnumConnectionPoints(ByRef ppEnum As IEnumConnectionPoints) Implements IConnectionPointContainer.EnumConnectionPoints
            ' This stub throws NotImplementedException, whereas under the COM
            ' IConnectionPointContainer contract this method returns an enumerator over the
            ' container's connection points, here the single IOPCDataCallback point.
            Throw New NotImplementedException
        End Sub

        Public Sub FindConnectionPoint(ByRef riid As Guid, ByRef ppCP As IConnectionPoint) Implements IConnectionPointContainer.FindConnectionPoint
            ppCP = ConnectionPoint.Find({mCallback}, riid)
        End Sub
#End Region

    End Class

End Namespace
