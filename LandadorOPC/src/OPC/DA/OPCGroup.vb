' Wraps one OPC DA server group for a .NET client: it creates and removes the group on the server,
' adds and removes its items, reads and writes their values, and passes the server's callbacks on
' as .NET events. SetStatus drives connect, connectAllItems, disconnectAllItems and removeGroup.
' Group attributes live in local fields while the group is Stopped and are pushed to the server
' through IOPCGroupStateMgt.SetState once it exists. Values arrive in three ways: server
' subscription callbacks (OnDataChange and the others), explicit Sync/Async calls, or a timer that
' polls the Started items at UpdateRate when ConnectionType is one of the two read modes. Every
' server call is logged through Parent.OnLogTrace, and item errors are either thrown or passed to
' Parent.OnError.
Option Explicit On
Option Strict On

Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Text
Imports Landador.OPC.Common
Imports Landador.OPC.DA

Namespace OPC.DA
    Public Class OPCGroup
        Implements IOPCDataCallback
        Implements IDisposable

#Region "Attributes accessible thru properties"
#Region "Property based on a interface call"
        ''' <summary>
        ''' Group state as last set here; SetStatus changes it, and connect sets it as soon as
        ''' AddGroup succeeds so that later calls see a non-Stopped group.
        ''' </summary>
        Private mStatus As ConnectionState = ConnectionState.Stopped
        ''' <summary>
        ''' Counter behind TransactionID; each asynchronous call takes the next value, so the first
        ''' one is 1.
        ''' </summary>
        Private mTransactionID As Integer = 0
#End Region
#Region "Property based on a group state"
        ''' <summary>
        ''' Polling timer for the read connection types; WithEvents lets tmr_Elapsed bind to it, and
        ''' it starts disabled until ConnectionType selects a read mode.
        ''' </summary>
        Private WithEvents tmr As Timers.Timer
#End Region
#End Region

#Region "COM Server API Interfaces"
        ''' <summary>
        ''' Primary interface returned by AddGroup; getInterfaces casts it to the other group
        ''' interfaces below, and it stays Nothing while the group is Stopped.
        ''' </summary>
        Private mOPCGroupStateMgt As IOPCGroupStateMgt = Nothing
        Private mOPCItemMgt As IOPCItemMgt = Nothing
        Private mOPCSyncIO As IOPCSyncIO = Nothing
        Private mOPCAsyncIO2 As IOPCAsyncIO2 = Nothing
        ''' <summary>
        ''' Connection-point plumbing for IOPCDataCallback; the cookie is kept so removeGroup can
        ''' Unadvise, and 0 means no advise is active.
        ''' </summary>
        Private mPointContainer As IConnectionPointContainer = Nothing
        Private mCallbackCPoint As IConnectionPoint = Nothing
        Private mCallbackCookie As Integer = 0

        ''' <summary>
        ''' Struct types and marshaled sizes, computed once, used to lay out item definition arrays
        ''' and to step through the server's result array.
        ''' </summary>
        Private ReadOnly typeOPC_ITEM_DEF_32 As Type = GetType(OPC_ITEM_DEF_32)
        Private ReadOnly sizeOPC_ITEM_DEF_32 As Integer = Marshal.SizeOf(typeOPC_ITEM_DEF_32)
        Private ReadOnly typeOPC_ITEM_DEF_64 As Type = GetType(OPC_ITEM_DEF_64)
        Private ReadOnly sizeOPC_ITEM_DEF_64 As Integer = Marshal.SizeOf(typeOPC_ITEM_DEF_64)
        Private ReadOnly typeOPC_ITEM_RESULT As Type = GetType(OPC_ITEM_RESULT)
        Private ReadOnly sizeOPC_ITEM_RESULT As Integer = Marshal.SizeOf(typeOPC_ITEM_RESULT)
#End Region

#Region "OPC Server group attributes"
#Region "Related to the group (not OPC)"
        ''' <summary>
        ''' Friend so other classes can set the name directly, bypassing the server rename done in
        ''' the Name setter.
        ''' </summary>
        Friend mName As String
        Private ReadOnly mParent As OPCServerDA
#End Region
#Region "Attribute based on the OPC group state"
        ''' <summary>
        ''' Requested rate in milliseconds; after a server call it holds the revised rate the server
        ''' returned, and the polling timer interval follows it.
        ''' </summary>
        Private mUpdateRate As Integer = 1000
        ''' <summary>
        ''' Active flag sent to AddGroup; SetStatus sets it through isActive before connect, and
        ''' getStates refreshes it from the server afterwards.
        ''' </summary>
        Private mActive As Boolean = True
#End Region
#End Region

        ''' <summary>
        ''' Time bias, deadband and locale are kept locally and copied to the server when the group
        ''' is created or the property changes while connected.
        ''' </summary>
        Private mTimeBias As Integer = 0

        Private mPercentDeadband As Single = 0

        Private mLocaleID As Integer = 0
        ''' <summary>
        ''' Key of this group in Parent.Groups and the hGroup value that callbacks are checked
        ''' against.
        ''' </summary>
        Private mClientHandle As Integer
        ''' <summary>
        ''' Handle the server assigned in AddGroup; removeGroup resets it to 0.
        ''' </summary>
        Private mServerHandle As Integer = 0

#Region "Subscription object"
        ''' <summary>
        ''' Cached subscription flag; the isSubscribed getter refreshes it from the server when
        ''' connected, otherwise this value is returned.
        ''' </summary>
        Private mSuscribed As Boolean = True
        Private mConnectionType As ConnectionTypes = ConnectionTypes.Subscribed
#End Region

        ''' <summary>
        ''' Item collection owned by this group; OnDataChange looks up items in it using the client
        ''' handle as a string key.
        ''' </summary>
        Private ReadOnly mItems As New OPCItemCollection(Me)

#Region "Events publicated for the server"
        Friend Event CancelComplete As CancelCompleteEventHandler
        Public Event StatusChanged As StatusChangedEventHandler
        ''' <summary>
        ''' Evento generato all'atto di ricevere dati dal server OPC
        ''' </summary>
        ''' <remarks></remarks>
        Public Event DataChange As DataChangeEventHandler
        Public Event ReadComplete As DataChangeEventHandler
        Public Event WriteComplete As WriteCompleteEventHandler
#End Region

#Region "Private Members"
        ''' <summary>
        ''' Shared across all groups so that automatically assigned client handles are distinct
        ''' within the process.
        ''' </summary>
        Private Shared sHandleCount As Integer = 0

#End Region

        ''' <summary>
        ''' Passing -1 asks the other constructor to draw the client handle from the shared counter.
        ''' </summary>
        Friend Sub New(ByVal name As String, ByVal server As OPCServerDA)
            Me.New(name, server, -1)
        End Sub
        Friend Sub New(ByVal name As String, ByVal server As OPCServerDA, ByVal clientHandle As Integer)
            mName = name
            mParent = server
            tmr = New Timers.Timer() With {.AutoReset = True, .Enabled = False}
            ' An explicit handle moves the shared counter up to it so later automatic handles
            ' follow it; e.g. counter 3 and explicit handle 10 gives counter 10, and the next
            ' automatic handle is 11.
            If clientHandle = -1 Then
                mClientHandle = getHandle()
            Else
                If clientHandle > sHandleCount Then sHandleCount = clientHandle
                mClientHandle = clientHandle
            End If
        End Sub

        ''' <summary>
        ''' Increments before returning, so the first automatic handle is 1.
        ''' </summary>
        Private Shared Function getHandle() As Integer
            sHandleCount += 1
            Return sHandleCount
        End Function

#Region "Dispose"
#Region " IDisposable Support "
        ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
        Private disposedValue As Boolean = False        ' Per rilevare chiamate ridondanti

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' disposedValue ensures only the first Dispose call stops the group and disposes its
            ' items.
            If Not Me.disposedValue Then
                If disposing Then
                End If
                ' Stopping first removes the items and the group from the server when connected,
                ' before each OPCItem is disposed locally.
                SetStatus(ConnectionState.Stopped)
                For Each i As OPCItem In Items
                    i.Dispose()
                Next
            End If
            Me.disposedValue = True
        End Sub


        ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Non modificare questo codice. Inserire il codice di pulitura all'intero del sub
            ' Dispose(ByVal disposing As Boolean).
            Dispose(True)
            ' The class declares no finalizer, so this call only follows the standard dispose
            ' pattern.
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region

        Public ReadOnly Property Items() As OPCItemCollection
            Get
                Return mItems
            End Get
        End Property

#Region "Change attributes acting on group"
        ''' <summary>
        ''' Selecting AsyncronousRead or SyncronousRead starts the timer at UpdateRate and polls
        ''' once at once; any other type stops it. Server-side callbacks are then enabled only for
        ''' Subscribed, through isSubscribed.
        ''' </summary>
        Public Property ConnectionType() As ConnectionTypes
            Get
                Return mConnectionType
            End Get
            Set(ByVal value As ConnectionTypes)
                mConnectionType = value
                If mConnectionType = ConnectionTypes.AsyncronousRead OrElse mConnectionType = ConnectionTypes.SyncronousRead Then
                    tmr.Interval = UpdateRate
                    tmr.Start()
                    refreshActiveItem()
                Else
                    tmr.Stop()
                End If
                isSubscribed = mConnectionType = ConnectionTypes.Subscribed
            End Set
        End Property
        Public ReadOnly Property ServerHandle() As Integer
            Get
                Return mServerHandle
            End Get
        End Property
        Public ReadOnly Property Parent() As OPCServerDA
            Get
                Return mParent
            End Get
        End Property
#End Region

#Region "Connections methods"
        Public ReadOnly Property Status() As ConnectionState
            Get
                Return mStatus
            End Get
        End Property
        ''' <summary>
        ''' Changes only the group itself; its items keep their state.
        ''' </summary>
        Public Sub SetStatus(ByVal value As ConnectionState)
            SetStatus(value, False)
        End Sub
        ''' <summary>
        ''' Moves the group between Stopped, Connected (on the server but inactive) and Started (on
        ''' the server and active). When all is True, the items follow: coming from Stopped they are
        ''' added to the server together; otherwise each item's Status is set to the new value, with
        ''' failures reported through Parent.OnError.
        ''' </summary>
        Public Sub SetStatus(ByVal value As ConnectionState, ByVal all As Boolean)
            Dim old As ConnectionState = mStatus
            ' Nothing happens to the group when the state is unchanged, but the items section
            ' below still runs, so SetStatus(x, True) can resync items to a group already in state
            ' x.
            If mStatus <> value Then
                ' En fonction de l'état actuel du groupe.
                Select Case mStatus
                    ' From Stopped, isActive only stores the flag, because the group does not
                    ' exist on the server yet; connect then passes it to AddGroup, so the group is
                    ' created inactive for Connected and active for Started.
                    Case ConnectionState.Stopped
                        If value = ConnectionState.Connected Then
                            ' A group can only be created while the parent server is connected;
                            ' otherwise an exception with a localized message is thrown and the
                            ' state is unchanged.
                            If Parent.Connected Then
                                isActive = False
                                connect()
                            Else
                                Throw New Exception(Format(Risorse.TestiDLL.ServerNonConnesso2, [Name]))
                            End If
                        ElseIf value = ConnectionState.Started Then
                            If Parent.Connected Then
                                isActive = True
                                connect()
                            Else
                                Throw New Exception(Format(Risorse.TestiDLL.ServerNonConnesso2, [Name]))
                            End If
                        End If
                    ' Going from Started to Connected first moves each Started item to Connected,
                    ' reporting item failures without stopping, and then deactivates the group on
                    ' the server.
                    Case ConnectionState.Started
                        If value = ConnectionState.Connected Then
                            For Each i As OPCItem In Items
                                If i.Status = ConnectionState.Started Then
                                    Try
                                        i.Status = ConnectionState.Connected
                                    Catch ex As Exception
                                        Parent.OnError(ex)
                                    End Try
                                End If
                            Next
                            isActive = False
                        ElseIf value = ConnectionState.Stopped Then
                            ' Leaving the server removes the items first and then the group,
                            ' forcing removal even if the server still holds references.
                            disconnectAllItems()
                            removeGroup(True)
                        End If
                    ' Connected to Started only reactivates the group; the items keep their own
                    ' state.
                    Case ConnectionState.Connected
                        If value = ConnectionState.Stopped Then
                            disconnectAllItems()
                            removeGroup(True)
                        ElseIf value = ConnectionState.Started Then
                            isActive = True
                        End If
                End Select
                ' Overrides the status connect set, then notifies listeners of the new value.
                mStatus = value
                OnStatusChanged(value)
            End If
            Dim s As OPCItem
            If all AndAlso Items.Count > 0 Then
                ' Uses the status from before the change: if the group was just created, its items
                ' need AddItems as one batch, active only when the target is Started.
                If old = ConnectionState.Stopped Then
                    If value <> ConnectionState.Stopped Then
                        Try
                            connectAllItems((value = ConnectionState.Started))
                        Catch ex As Exception
                            Parent.OnError(ex)
                        End Try
                    End If
                Else
                    ' The group already existed, so each item changes state on its own; Stopped
                    ' items moved out here go through their own Status setter.
                    For Each s In Items
                        Try
                            s.Status = value
                        Catch ex As Exception
                            Parent.OnError(ex)
                        End Try
                    Next
                End If
            End If
        End Sub
#End Region

#Region "Group Attributes (From OPC-DA specifications)"
        ''' <summary>
        ''' Names must be unique in the parent's group collection; a duplicate throws and nothing is
        ''' renamed.
        ''' </summary>
        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                If Not Parent.Groups.ContainsName(value) Then
                    ' While the group exists on the server it is renamed there first, so a server
                    ' failure leaves the local name unchanged.
                    If Status <> ConnectionState.Stopped Then
                        mOPCGroupStateMgt.SetName(value)
                    End If
                    mName = value
                Else
                    Throw New Exception(Risorse.TestiDLL.OPCGroupCollection_Add2)
                End If
            End Set
        End Property

        Public Property UpdateRate() As Integer
            Get
                Return mUpdateRate
            End Get
            Set(ByVal value As Integer)
                ' The new rate goes to the server through a CoTaskMem buffer; mUpdateRate is the
                ' revised-rate argument, so it takes whatever rate the server accepted rather than
                ' value itself.
                Dim pValue As Integer() = {value}
                If Status <> ConnectionState.Stopped Then
                    Dim p As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(GetType(Integer)))
                    Marshal.Copy(pValue, 0, p, 1)
                    Try
                        Try
                            ' Only the requested rate pointer is passed; the Nothing arguments
                            ' leave the other group attributes unchanged on the server.
                            mOPCGroupStateMgt.SetState(p, mUpdateRate, Nothing, Nothing, Nothing, Nothing, Nothing)
                        Catch e As System.Runtime.InteropServices.COMException
                            Throw e
                        End Try
                    Finally
                        Marshal.FreeCoTaskMem(p)
                    End Try
                Else
                    mUpdateRate = value
                End If
                ' The polling timer follows the stored rate, i.e. the server's revised rate when
                ' connected.
                tmr.Interval = mUpdateRate
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as the other state setters: stored locally when Stopped, otherwise sent
        ''' through SetState and stored only after the server accepts it.
        ''' </summary>
        Public Property TimeBias() As Integer
            Get
                Return mTimeBias
            End Get
            Set(ByVal value As Integer)
                Dim pValue As Integer() = {value}
                If Status = ConnectionState.Stopped Then
                    mTimeBias = value
                Else
                    Dim p As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(GetType(Integer)))
                    Marshal.Copy(pValue, 0, p, 1)
                    Try
                        Try
                            ' Passing mUpdateRate as the revised-rate slot also refreshes it from
                            ' the server on each SetState call.
                            mOPCGroupStateMgt.SetState(Nothing, mUpdateRate, Nothing, p, Nothing, Nothing, Nothing)
                            mTimeBias = value
                        Catch e As System.Runtime.InteropServices.COMException
                            Throw e
                        End Try
                    Finally
                        Marshal.FreeCoTaskMem(p)
                    End Try
                End If
            End Set
        End Property

        ''' <summary>
        ''' Percent deadband for the group, sent to the server as a single-precision value.
        ''' </summary>
        Public Property Deadband() As Single
            Get
                Return mPercentDeadband
            End Get
            Set(ByVal value As Single)
                Dim pValue As Single() = {value}
                If Status = ConnectionState.Stopped Then
                    mPercentDeadband = value
                Else
                    Dim p As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(GetType(Single)))
                    Marshal.Copy(pValue, 0, p, 1)
                    Try
                        Try
                            mOPCGroupStateMgt.SetState(Nothing, mUpdateRate, Nothing, Nothing, p, Nothing, Nothing)
                            mPercentDeadband = value
                        Catch e As System.Runtime.InteropServices.COMException
                            Throw e
                        End Try
                    Finally
                        Marshal.FreeCoTaskMem(p)
                    End Try
                End If
            End Set
        End Property

        ''' <summary>
        ''' Locale identifier for the group, written to the server in the LCID slot of SetState.
        ''' </summary>
        Public Property LocaleID() As Integer
            Get
                Return mLocaleID
            End Get
            Set(ByVal value As Integer)
                Dim pValue As Integer() = {value}
                If Status = ConnectionState.Stopped Then
                    mLocaleID = value
                Else
                    Dim p As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(GetType(Integer)))
                    Marshal.Copy(pValue, 0, p, 1)
                    Try
                        Try
                            mOPCGroupStateMgt.SetState(Nothing, mUpdateRate, Nothing, Nothing, Nothing, p, Nothing)
                            mLocaleID = value
                        Catch e As System.Runtime.InteropServices.COMException
                            Throw e
                        End Try
                    Finally
                        Marshal.FreeCoTaskMem(p)
                    End Try
                End If
            End Set
        End Property

        ''' <summary>
        ''' When connected, the server copy is updated first; then Parent.Groups.ChangeKey is called
        ''' while mClientHandle still holds the old handle, and only after that is the new one
        ''' stored.
        ''' </summary>
        Public Property ClientHandle() As Integer
            Get
                Return mClientHandle
            End Get
            Set(ByVal value As Integer)
                If Status <> ConnectionState.Stopped Then
                    Dim pValue As Integer() = {value}
                    Dim p As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(GetType(Integer)))
                    Marshal.Copy(pValue, 0, p, 1)
                    Try
                        Try
                            mOPCGroupStateMgt.SetState(Nothing, mUpdateRate, Nothing, Nothing, Nothing, Nothing, p)
                        Catch e As System.Runtime.InteropServices.COMException
                            Throw e
                        End Try
                    Finally
                        Marshal.FreeCoTaskMem(p)
                    End Try
                End If
                Parent.Groups.ChangeKey(Me, value)
                mClientHandle = value
            End Set
        End Property

        ''' <summary>
        ''' Hidden from property browsers; events are marshaled through this object when it requires
        ''' invoke.
        ''' </summary>
        <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property SynchronizingObject() As System.ComponentModel.ISynchronizeInvoke
            Get
                Return Parent.SynchronizingObject
            End Get
        End Property
#End Region

#Region "Interfacing interface"

#Region "IOPCGroupStateMgt interface"
#Region "Get/Set State"
        ''' <summary>
        ''' OPC expects a BOOL, so True is sent as -1 and False as 0. When Stopped only the local
        ''' flag changes, and connect later passes it to AddGroup.
        ''' </summary>
        Private Property isActive() As Boolean
            Get
                Return mActive
            End Get
            Set(ByVal value As Boolean)
                Dim pValue As Integer() = {If(value, -1, 0)}

                If Status = ConnectionState.Stopped Then
                    mActive = value
                Else
                    Dim p As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(GetType(Integer)))
                    Marshal.Copy(pValue, 0, p, 1)
                    Try
                        Try
                            Parent.OnLogTrace(getLogString("IOPCGroupStateMgt.SetState"))
                            mOPCGroupStateMgt.SetState(Nothing, mUpdateRate, p, Nothing, Nothing, Nothing, Nothing)
                            mActive = value
                        Catch e As System.Runtime.InteropServices.COMException
                            Throw e
                        End Try
                    Finally
                        Marshal.FreeCoTaskMem(p)
                    End Try
                    ' After the active state changes on the server, the subscription flag is
                    ' pushed again so it matches ConnectionType.
                    isSubscribed = ConnectionType = ConnectionTypes.Subscribed
                End If
            End Set
        End Property
#End Region
#End Region

#Region "IOPCAsyncIO2 interface. Note this doesn't work with version 1"

        ''' <summary>
        ''' Maps to IOPCAsyncIO2 GetEnable/SetEnable, which turn OnDataChange callbacks on or off
        ''' for the whole group.
        ''' </summary>
        Private Property isSubscribed() As Boolean
            Get
                ' Reads the server's actual value when connected and caches it, so the Stopped
                ' case returns the last known or requested value.
                If Status <> ConnectionState.Stopped Then
                    Parent.OnLogTrace(getLogString("IOPCAsyncIO2.GetEnable"))
                    Dim s As Boolean
                    mOPCAsyncIO2.GetEnable(s)
                    mSuscribed = s
                End If
                Return mSuscribed
            End Get
            Set(ByVal value As Boolean)
                ' When Stopped the value is only cached; connect applies the ConnectionType-based
                ' value once the group exists.
                If Status <> ConnectionState.Stopped Then
                    Parent.OnLogTrace(getLogString("IOPCAsyncIO2.SetEnable"))
                    mOPCAsyncIO2.SetEnable(value)
                End If
                mSuscribed = value
            End Set
        End Property
#End Region
#End Region

#Region "Sync Read"
        ''' <summary>
        ''' Managed copy of one OPCITEMSTATE entry read from server memory in SyncRead.
        ''' </summary>
        Private Class OPCDAItemState
            Public HandleClient As Integer
            Public DataValue As Object
            Public Quality As Short
            Public TimeStamp As DateTime
            Public [Error] As Integer

            ''' <summary>
            ''' Diagnostic text with error and client handle in hex; value, time and quality are
            ''' added only when the error is 0.
            ''' </summary>
            Public Overrides Function ToString() As String
                Dim s As New StringBuilder("OPCIST: ", 256)
                s.AppendFormat("error=0x{0:x} hclt=0x{1:x}", Me.[Error], Me.HandleClient)
                If (Me.[Error] = 0) Then
                    s.AppendFormat(" val={0} time={1} qual=", Me.DataValue, Me.TimeStamp)
                    s.Append(UtilityOPC.QualityToString(Me.Quality))
                End If
                Return s.ToString()
            End Function
        End Class
        ''' <summary>
        ''' Reads the given items from the device synchronously, pushes each result into its OPCItem
        ''' through OnUpdated, and returns the per-item HRESULTs in input order.
        ''' </summary>
        Public Function SyncRead(ByVal items As OPCItem()) As Integer()
            Parent.OnLogTrace(getLogString("IOPCSyncIO.Read"))
            Dim ics As Integer()
            ' Reads from the device rather than the server cache.
            Dim source As OPC_DATA_SOURCE = OPC_DATA_SOURCE.DEVICE
            Dim cou As Integer = items.Length
            Dim hsv As Integer() = New Integer(cou - 1) {}
            For i As Integer = 0 To cou - 1
                hsv(i) = items(i).ServerHandle
            Next i
            Dim ipvs As IntPtr, ipErrors As IntPtr
            ' The server allocates both the OPCITEMSTATE array and the error array with CoTaskMem;
            ' this method copies and frees them.
            mOPCSyncIO.Read(source, cou, hsv, ipvs, ipErrors)
            ics = New Integer(cou - 1) {}
            Marshal.Copy(ipErrors, ics, 0, cou)
            Marshal.FreeCoTaskMem(ipErrors)
            Dim states As OPCDAItemState() = New OPCDAItemState(cou - 1) {}
            ' Steps through the state array by address: each entry has a 4-byte client handle, an
            ' 8-byte FILETIME at offset 4, a 2-byte quality at offset 12, and a VARIANT at offset
            ' 16.
            Dim pos As Long = ipvs.ToInt64()
            For i As Integer = 0 To cou - 1
                ' The client handle is read for every entry, including failed ones, so the pointer
                ' walk stays in step.
                states(i) = New OPCDAItemState() With {.HandleClient = Marshal.ReadInt32(CType(pos, System.IntPtr))}
                ' Failed items have no valid VARIANT to read, so they get no value and are not
                ' cleared.
                If UtilityOPC.IsOPCError(ics(i)) Then
                    states(i).DataValue = Nothing
                Else
                    Dim ft As Long = Marshal.ReadInt64(CType(pos, System.IntPtr), 4)
                    states(i).TimeStamp = DateTime.FromFileTime(ft)
                    states(i).Quality = Marshal.ReadInt16(CType(pos, System.IntPtr), 12)
                    Dim vit As Short = Marshal.ReadInt16(CType(pos, System.IntPtr), 16)
                    ' A VARIANT of type VT_ERROR carries its SCODE 8 bytes into the VARIANT, i.e.
                    ' offset 24 of the entry, and that code becomes the item's Error.
                    If vit = CShort(VarEnum.VT_ERROR) Then
                        states(i).[Error] = Marshal.ReadInt32(CType(pos, System.IntPtr), 24)
                    End If
                    ' Converts the VARIANT to a managed object, then clears the native copy so any
                    ' memory it owns is released before the whole block is freed.
                    states(i).DataValue = Marshal.GetObjectForNativeVariant(CType(pos + 16L, System.IntPtr))
                    UtilityOPC.VariantClear(CType(pos + 16L, System.IntPtr))
                End If
                ' Advances one entry: 16 header bytes plus the VARIANT size; e.g. with a 16-byte
                ' VARIANT the third entry starts 64 bytes after ipvs.
                pos = pos + (16 + UtilityOPC.VariantConstSize)
            Next i
            Marshal.FreeCoTaskMem(ipvs)
            ' Items are updated after all native memory is freed; a failed item keeps its current
            ' value with quality 0, the local time, and the error code.
            For i As Integer = 0 To cou - 1
                Dim item As OPCItem = items(i)
                If UtilityOPC.IsOPCError(ics(i)) Then
                    item.OnUpdated(item.Value, 0, Now, ics(i))
                Else
                    item.OnUpdated(states(i).DataValue, states(i).Quality, states(i).TimeStamp, ics(i))
                End If
            Next i
            Return ics
        End Function
#End Region

        ''' <summary>
        ''' Writes synchronously and returns the server's per-item HRESULTs; values must line up
        ''' with items one to one.
        ''' </summary>
        Public Function SyncWrite(ByVal items As OPCItem(), ByVal arrVal As Object()) As Integer()
            Parent.OnLogTrace(getLogString("IOPCSyncIO.Write"))
            Dim errors As Integer()
            Dim cou As Integer = items.Length
            ' A length mismatch throws before anything reaches the server.
            If cou <> arrVal.Length Then Marshal.ThrowExceptionForHR(&H80004004)
            Dim hsv As Integer() = New Integer(cou - 1) {}
            Dim pErrors As IntPtr
            For i As Integer = 0 To cou - 1
                hsv(i) = items(i).ServerHandle
            Next i
            mOPCSyncIO.Write(cou, hsv, arrVal, pErrors)
            errors = New Integer(cou - 1) {}
            Marshal.Copy(pErrors, errors, 0, cou)
            Marshal.FreeCoTaskMem(pErrors)
            Return errors
        End Function

        ''' <summary>
        ''' Queues an asynchronous read with a new transaction ID; the values arrive later through
        ''' OnReadComplete, and the returned array only tells which items were accepted.
        ''' </summary>
        Public Function AsyncRead(ByVal items As OPCItem()) As Integer()
            Parent.OnLogTrace(getLogString("IOPCAsyncIO2.Read"))
            Dim cancelID As Integer = 0
            Dim cou As Integer = items.Length
            Dim hsv As Integer() = New Integer(cou - 1) {}
            Dim pErrors As IntPtr
            For i As Integer = 0 To cou - 1
                hsv(i) = items(i).ServerHandle
            Next
            Try
                ' A COM failure of the whole call is rethrown as an OPCException carrying the same
                ' error code.
                mOPCAsyncIO2.Read(cou, hsv, TransactionID, cancelID, pErrors)
            Catch e As COMException
                Throw New OPCException(e.ErrorCode)
            End Try
            Dim errors As Integer() = New Integer(cou - 1) {}
            Marshal.Copy(pErrors, errors, 0, cou)
            Marshal.FreeCoTaskMem(pErrors)
            Return errors
        End Function

        ''' <summary>
        ''' Queues an asynchronous write; per-item results come back through OnWriteComplete. If the
        ''' async interface is not available, the method returns the single-element array {0}
        ''' without calling anything.
        ''' </summary>
        Public Function AsyncWrite(ByVal items As OPCItem(), ByVal arrVal As Object()) As Integer()
            Parent.OnLogTrace(getLogString("IOPCAsyncIO2.Write"))
            Dim errors As Integer() = {0}
            Dim i As Integer
            Dim pErrors As IntPtr = IntPtr.Zero, cancelID As Integer = 0
            If Not mOPCAsyncIO2 Is Nothing Then
                Dim cou As Integer = items.Length
                If cou <> arrVal.Length Then Marshal.ThrowExceptionForHR(&H80004004)
                Dim hsv As Integer() = New Integer(cou - 1) {}
                For i = 0 To cou - 1
                    hsv(i) = items(i).ServerHandle
                Next i
                Try
                    mOPCAsyncIO2.Write(cou, hsv, arrVal, TransactionID, cancelID, pErrors)
                    errors = New Integer(cou - 1) {}
                    Marshal.Copy(pErrors, errors, 0, cou)
                    Marshal.FreeCoTaskMem(pErrors)
                Catch ex As Exception
                    ' Any failure of the call or the copy is rethrown as one generic HRESULT
                    ' exception, so the original exception is not passed on.
                    Marshal.ThrowExceptionForHR(&H80004005)
                End Try
            End If
            Return errors
        End Function

        ''' <summary>
        ''' Asks the server to resend current device values for all active items of the group; the
        ''' data arrives through the callback. Only a Started group is refreshed, and otherwise the
        ''' call does nothing.
        ''' </summary>
        Public Sub Refresh()
            Parent.OnLogTrace(getLogString("IOPCAsyncIO2.Refresh2"))
            If Status = ConnectionState.Started Then
                Dim dataSource As OPC_DATA_SOURCE = OPC_DATA_SOURCE.DEVICE
                Dim transID As Integer = 0
                Try
                    mOPCAsyncIO2.Refresh2(dataSource, TransactionID, transID)
                Catch e As System.Runtime.InteropServices.COMException
                    ' One HRESULT is turned into an exception with a localized refresh message and
                    ' the COM error as inner exception; any other becomes an OPCException.
                    If e.ErrorCode = &H80004005 Then Throw New Exception(Risorse.TestiDLL.RefreshError, e) Else Throw New OPCException(e.ErrorCode)
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Cancels a pending asynchronous transaction by the ID the server gave when it was queued;
        ''' completion is reported through OnCancelComplete.
        ''' </summary>
        Friend Sub Cancel(ByVal cancelID As Integer)
            Parent.OnLogTrace(getLogString("IOPCAsyncIO2.Cancel2"))
            mOPCAsyncIO2.Cancel2(cancelID)
        End Sub

#Region "Connection / Disconnection"
        ''' <summary>
        ''' Creates the group on the server from the local fields, then gets its interfaces and
        ''' subscribes to callbacks. The caller must have set mActive first, since AddGroup uses it.
        ''' </summary>
        Private Sub connect()
            Parent.OnLogTrace(getLogString("IOPCServer.AddGroup"))
            Dim iid As Guid = GetType(IOPCGroupStateMgt).GUID

            Dim key As Object = Nothing

            ' Time bias and deadband are passed as pointers, so each value is copied into its own
            ' CoTaskMem buffer, freed in Finally whether AddGroup succeeds or not.
            Dim pTmpBias As Integer() = {mTimeBias}
            Dim bufTmpBias As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(mTimeBias))
            Marshal.Copy(pTmpBias, 0, bufTmpBias, 1)
            Dim pTmpDeadband As Single() = {mPercentDeadband}
            Dim bufTmpPercent As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(mPercentDeadband))
            Marshal.Copy(pTmpDeadband, 0, bufTmpPercent, 1)
            Try
                ' AddGroup writes the server handle into mServerHandle and the revised rate into
                ' mUpdateRate, and returns the group object through key.
                mParent.mOPCServer.AddGroup( _
                    mName, mActive, mUpdateRate, mClientHandle, _
                    bufTmpBias, bufTmpPercent, mLocaleID, _
                    mServerHandle, mUpdateRate, iid, key)
            Catch ex As Exception
                Throw ex
            Finally
                Marshal.FreeCoTaskMem(bufTmpBias)
                Marshal.FreeCoTaskMem(bufTmpPercent)
            End Try
            ' Status must leave Stopped here, before getStates, the interface calls and
            ' isSubscribed, because each of them skips the server when the group counts as
            ' Stopped.
            If (mActive) Then
                mStatus = ConnectionState.Started
            Else
                mStatus = ConnectionState.Connected
            End If

            ' A successful call that returns no object is turned into a COM exception, since
            ' nothing below can work without it.
            If (key Is Nothing) Then Marshal.ThrowExceptionForHR(&H80004002)
            mOPCGroupStateMgt = CType(key, IOPCGroupStateMgt)
            key = Nothing

            ' Reads back what the server actually applied so the local fields match it.
            getStates()
            Try
                ' Failures getting interfaces or advising the callback are reported, not thrown;
                ' the group stays on the server but may receive no callbacks.
                getInterfaces()
                adviseIOPCDataCallback()
            Catch e As Exception
                Parent.OnError(e)
            End Try
            ' Enables or disables server callbacks to match the connection type now that the async
            ' interface exists.
            isSubscribed = mConnectionType = ConnectionTypes.Subscribed
        End Sub

        ''' <summary>
        ''' Overwrites the local rate, active flag, name, bias, deadband, locale and both handles
        ''' with the server's values; it has no effect while Stopped.
        ''' </summary>
        Private Sub getStates()
            Parent.OnLogTrace(getLogString("IOPCGroupStateMgt.GetState"))
            Try
                If Status <> ConnectionState.Stopped Then
                    Dim cca As Boolean
                    mOPCGroupStateMgt.GetState(mUpdateRate, cca, mName, _
                                               mTimeBias, mPercentDeadband, mLocaleID, _
                                               mClientHandle, mServerHandle)
                    mActive = cca
                End If
            Catch e As System.Runtime.InteropServices.COMException
                Throw e
            End Try
        End Sub

        ''' <summary>
        ''' Tears down in dependency order: stop callbacks, drop the group interfaces, release the
        ''' group object, then ask the server to remove the group. Errors from Unadvise and
        ''' RemoveGroup are swallowed so teardown always finishes.
        ''' </summary>
        Private Sub removeGroup(ByVal bForce As Boolean)
            Parent.OnLogTrace(getLogString("IOPCServer.RemoveGroup"))
            ' Unadvise runs before the connection point is released, so the server has stopped
            ' calling back by the time its interfaces are gone.
            If Not (mCallbackCPoint Is Nothing) Then
                If Not (mCallbackCookie = 0) Then
                    Try
                        mCallbackCPoint.Unadvise(mCallbackCookie)
                    Catch
                    End Try
                    mCallbackCookie = 0
                End If

                UtilityOPC.ReleaseServer(mCallbackCPoint)
                mCallbackCPoint = Nothing
            End If

            ' These references are all casts of mOPCGroupStateMgt, so they are dropped but not
            ' released separately; only the main object is released below.
            mPointContainer = Nothing
            mOPCItemMgt = Nothing
            mOPCSyncIO = Nothing
            mOPCAsyncIO2 = Nothing

            If Not (mOPCGroupStateMgt Is Nothing) Then
                UtilityOPC.ReleaseServer(mOPCGroupStateMgt)
                mOPCGroupStateMgt = Nothing
            End If

            ' Removal uses the server handle from AddGroup, and the handle is cleared whatever the
            ' result.
            If Not (mParent.mOPCServer Is Nothing) Then
                Try
                    mParent.mOPCServer.RemoveGroup(mServerHandle, bForce)
                Catch
                End Try
            End If
            mServerHandle = 0
        End Sub

        ''' <summary>
        ''' Each cast queries the same group object for another interface through COM interop; an
        ''' interface the server does not support raises an InvalidCastException, which connect
        ''' reports through Parent.OnError.
        ''' </summary>
        Private Sub getInterfaces()
            mOPCItemMgt = CType(mOPCGroupStateMgt, IOPCItemMgt)
            mOPCSyncIO = CType(mOPCGroupStateMgt, IOPCSyncIO)
            mOPCAsyncIO2 = CType(mOPCGroupStateMgt, IOPCAsyncIO2)
            mPointContainer = CType(mOPCGroupStateMgt, IConnectionPointContainer)
        End Sub

        ''' <summary>
        ''' Registers this object as the group's IOPCDataCallback sink and keeps the cookie for
        ''' removeGroup.
        ''' </summary>
        Private Sub adviseIOPCDataCallback()
            Dim cdutc As Guid = GetType(IOPCDataCallback).GUID
            mPointContainer.FindConnectionPoint(cdutc, mCallbackCPoint)
            ' A server without this connection point leaves the group without callbacks instead of
            ' failing.
            If (mCallbackCPoint Is Nothing) Then Return
            mCallbackCPoint.Advise(Me, mCallbackCookie)
        End Sub

#End Region

#Region "TimeReadAsyncActive"
        ''' <summary>
        ''' System.Timers.Timer raises Elapsed on a pool thread, so the thread's UI culture is set
        ''' here so localized messages match the library's language.
        ''' </summary>
        Private Sub tmr_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmr.Elapsed
            System.Threading.Thread.CurrentThread.CurrentUICulture = LanguageMod.CultureInfo
            refreshActiveItem()
        End Sub

        ''' <summary>
        ''' Polls the Started items in the selected read mode. Errors go to Parent.OnError instead
        ''' of propagating, so a failed poll does not affect later timer ticks.
        ''' </summary>
        Private Sub refreshActiveItem()
            If mConnectionType = ConnectionTypes.AsyncronousRead Then
                Try
                    Dim result As Integer()
                    Dim items As OPCItem() = itemsStarted
                    If items.Length > 0 Then result = AsyncRead(items)
                Catch ex As Exception
                    Parent.OnError(ex)
                End Try
            ElseIf mConnectionType = ConnectionTypes.SyncronousRead Then
                Try
                    Dim result As Integer()
                    Dim items As OPCItem() = itemsStarted
                    If items.Length > 0 Then result = SyncRead(items)
                Catch ex As Exception
                    Parent.OnError(ex)
                End Try
            End If
        End Sub
#End Region

#Region "Item Management"

        ''' <summary>
        ''' Number of items currently Started; itemsStarted uses it to size its array.
        ''' </summary>
        Private ReadOnly Property numItemStarted() As Integer
            Get
                Dim count As Integer
                For Each i As OPCItem In Items
                    If i.Status = ConnectionState.Started Then count += 1
                Next
                Return count
            End Get
        End Property
        ''' <summary>
        ''' Snapshot of the Started items, taken under a lock on the group so two polls don't build
        ''' it at the same time; with none Started the array is empty.
        ''' </summary>
        Private ReadOnly Property itemsStarted() As OPCItem()
            Get
                SyncLock Me
                    Dim result(numItemStarted - 1) As OPCItem, cont As Integer
                    For Each i As OPCItem In Items
                        If i.Status = ConnectionState.Started Then
                            result(cont) = i
                            cont += 1
                        End If
                    Next
                    Return result
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Each read of this property consumes a new ID, so every async call gets its own
        ''' transaction number.
        ''' </summary>
        Private ReadOnly Property TransactionID() As Integer
            Get
                mTransactionID += 1
                Return mTransactionID
            End Get
        End Property

        ''' <summary>
        ''' Adds every item in the collection to the server as one AddItems batch, then stores the
        ''' returned server handles, access rights and canonical types. The struct layout depends on
        ''' pointer size, hence the 64-bit and 32-bit branches.
        ''' </summary>
        Private Sub connectAllItems(ByVal active As Boolean)
            Dim cont As Integer = mItems.Count
            Dim i As Integer
            ' IntPtr.Size tells the process bitness: 8 selects the 64-bit OPCITEMDEF layout,
            ' otherwise the 32-bit one.
            If IntPtr.Size = 8 Then
                Dim items(cont - 1) As OPC_ITEM_DEF_64
                For i = 0 To cont - 1
                    items(i) = New OPC_ITEM_DEF_64
                    With items(i)
                        ' The item's own active flag is set before it is copied into the
                        ' definition, so both agree.
                        mItems(i).isActive = active
                        .szItemID = mItems(i).ItemID
                        .bActive = mItems(i).isActive
                        .hClient = mItems(i).ClientHandle
                        .vtRequestedDataType = CShort(mItems(i).RequestedDataType)
                        .szAccessPath = mItems(i).AccessPath
                        .dwBlobSize = 0
                        .pBlob = IntPtr.Zero
                    End With
                Next
                Dim res As OPC_ITEM_RESULT()
                Dim err As Integer()
                Try
                    AddItems64(items, res, err)
                Catch e As COMException
                    Throw New OPCException(e.ErrorCode)
                Catch ex As Exception
                    Throw ex
                End Try
                ' Results line up with the definitions by index; OPCErrorCheck runs on each item's
                ' code before its result is applied.
                For i = 0 To cont - 1
                    With mItems(i)
                        UtilityOPC.OPCErrorCheck(err(i))
                        .mServerHandle = res(i).hServer
                        .AccessRights = CType(res(i).dwAccessRights, OPC_ACCESS_RIGHTS)
                        .CanonicalDataType = CType(res(i).vtCanonicalDataType, VarEnum)
                    End With
                Next
            Else
                Dim items(cont - 1) As OPC_ITEM_DEF_32
                For i = 0 To cont - 1
                    items(i) = New OPC_ITEM_DEF_32
                    With items(i)
                        mItems(i).isActive = active
                        .szItemID = mItems(i).ItemID
                        .bActive = mItems(i).isActive
                        .hClient = mItems(i).ClientHandle
                        .vtRequestedDataType = CShort(mItems(i).RequestedDataType)
                        .szAccessPath = mItems(i).AccessPath
                        .dwBlobSize = 0
                        .pBlob = IntPtr.Zero
                    End With
                Next
                Dim res As OPC_ITEM_RESULT()
                Dim err As Integer()
                Try
                    AddItems32(items, res, err)
                Catch e As COMException
                    Throw New OPCException(e.ErrorCode)
                Catch ex As Exception
                    Throw ex
                End Try
                For i = 0 To cont - 1
                    With mItems(i)
                        UtilityOPC.OPCErrorCheck(err(i))
                        .mServerHandle = res(i).hServer
                        .AccessRights = CType(res(i).dwAccessRights, OPC_ACCESS_RIGHTS)
                        .CanonicalDataType = CType(res(i).vtCanonicalDataType, VarEnum)
                    End With
                Next
            End If
            ' Items become Started or Connected to match the requested active state, and each one
            ' is notified.
            Dim item As OPCItem
            For i = 0 To cont - 1
                item = mItems(i)
                If active Then
                    item.mStatus = ConnectionState.Started
                Else
                    item.mStatus = ConnectionState.Connected
                End If
                ' When no data type was requested and the server's canonical type is an array of
                ' 8-byte integers, the item asks for an array of VARIANT instead.
                If CInt(item.RequestedDataType) = 0 AndAlso UtilityOPC.VarEnumIsArray(item.CanonicalDataType) Then
                    Select Case UtilityOPC.VarEnumBase(item.CanonicalDataType)
                        Case VarEnum.VT_I8, VarEnum.VT_UI8
                            item.RequestedDataType = VarEnum.VT_ARRAY Or VarEnum.VT_VARIANT
                    End Select
                End If
                item.OnStatusChanged(item.mStatus)
            Next
        End Sub

        ''' <summary>
        ''' Removes from the server every item that is not Stopped, then marks them all Stopped
        ''' locally even if the removal call fails.
        ''' </summary>
        Private Sub disconnectAllItems()
            Dim llista As New List(Of Integer)
            For i As Integer = 0 To mItems.Count - 1
                If mItems(i).Status <> ConnectionState.Stopped Then llista.Add(mItems(i).mServerHandle)
            Next
            ' Nothing is on the server, so no call is made.
            If llista.Count = 0 Then Exit Sub
            Dim err As Integer() = New Integer(llista.Count - 1) {}
            ' RemoveItems resizes err to one code per handle; a COM failure of the whole call is
            ' rethrown as OPCException after Finally has reset the items.
            Try
                RemoveItems(llista.ToArray, err)
            Catch e As COMException
                Throw New OPCException(e.ErrorCode)
            Finally
                ' Items are reset by their own state, not by the result codes, so the local view
                ' ends up Stopped even if the server rejected some handles.
                For i As Integer = 0 To Me.mItems.Count - 1
                    With Me.Items(i)
                        If .mStatus <> ConnectionState.Stopped Then
                            .mServerHandle = 0
                            .mStatus = ConnectionState.Stopped
                            .OnStatusChanged(.mStatus)
                        End If
                    End With
                Next
            End Try
            ' Per-item removal errors are reported one at a time, so one bad handle does not hide
            ' the rest.
            For i As Integer = 0 To err.Length - 1
                Try
                    UtilityOPC.OPCErrorCheck(err(i))
                Catch ex As Exception
                    Parent.OnError(ex)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Connects all the items with the active state in a list of items
        ''' </summary>
        ''' <param name="items">List of items to be connected with group state active</param>
        Public Sub ConnectItems(ByVal items As List(Of OPCItem), ByVal active As Boolean)
            ' Same steps as connectAllItems, but only for the given list, so items can join a
            ' group that is already connected without re-adding the others.
            Dim cont As Integer = items.Count
            Dim i As Integer
            If IntPtr.Size = 8 Then
                Dim item(cont - 1) As OPC_ITEM_DEF_64
                For i = 0 To cont - 1
                    item(i) = New OPC_ITEM_DEF_64
                    With item(i)
                        items(i).isActive = active
                        .szItemID = items(i).ItemID
                        .bActive = items(i).isActive
                        .hClient = items(i).ClientHandle
                        .vtRequestedDataType = CShort(items(i).RequestedDataType)
                        .szAccessPath = items(i).AccessPath
                        .dwBlobSize = 0
                        .pBlob = IntPtr.Zero
                    End With
                Next
                Dim res As OPC_ITEM_RESULT()
                Dim err As Integer()
                Try
                    AddItems64(item, res, err)
                Catch e As COMException
                    Throw New OPCException(e.ErrorCode)
                Catch ex As Exception
                    Throw ex
                End Try
                For i = 0 To cont - 1
                    With items(i)
                        UtilityOPC.OPCErrorCheck(err(i))
                        .mServerHandle = res(i).hServer
                        .AccessRights = CType(res(i).dwAccessRights, OPC_ACCESS_RIGHTS)
                        .CanonicalDataType = CType(res(i).vtCanonicalDataType, VarEnum)
                    End With
                Next
            Else
                Dim item(cont - 1) As OPC_ITEM_DEF_32
                For i = 0 To cont - 1
                    item(i) = New OPC_ITEM_DEF_32
                    With item(i)
                        items(i).isActive = active
                        .szItemID = items(i).ItemID
                        .bActive = items(i).isActive
                        .hClient = items(i).ClientHandle
                        .vtRequestedDataType = CShort(items(i).RequestedDataType)
                        .szAccessPath = items(i).AccessPath
                        .dwBlobSize = 0
                        .pBlob = IntPtr.Zero
                    End With
                Next
                Dim res As OPC_ITEM_RESULT()
                Dim err As Integer()
                Try
                    AddItems32(item, res, err)
                Catch e As COMException
                    Throw New OPCException(e.ErrorCode)
                Catch ex As Exception
                    Throw ex
                End Try
                For i = 0 To cont - 1
                    With items(i)
                        UtilityOPC.OPCErrorCheck(err(i))
                        .mServerHandle = res(i).hServer
                        .AccessRights = CType(res(i).dwAccessRights, OPC_ACCESS_RIGHTS)
                        .CanonicalDataType = CType(res(i).vtCanonicalDataType, VarEnum)
                    End With
                Next
            End If
            Dim j As OPCItem
            For i = 0 To cont - 1
                j = items(i)
                If active Then
                    j.mStatus = ConnectionState.Started
                Else
                    j.mStatus = ConnectionState.Connected
                End If
                ' Same array-of-8-byte-integer rule as in connectAllItems.
                If CInt(j.RequestedDataType) = 0 AndAlso UtilityOPC.VarEnumIsArray(j.CanonicalDataType) Then
                    Select Case UtilityOPC.VarEnumBase(j.CanonicalDataType)
                        Case VarEnum.VT_I8, VarEnum.VT_UI8
                            j.RequestedDataType = VarEnum.VT_ARRAY Or VarEnum.VT_VARIANT
                    End Select
                End If
                j.OnStatusChanged(j.mStatus)
            Next
        End Sub

        ''' <summary>
        ''' Disconnects all the items in a list of items
        ''' </summary>
        ''' <param name="items">List of items to be disconnected</param>
        Public Sub DisconnectItems(ByVal items As List(Of OPCItem))
            ' Removes only the listed items that are not Stopped; all listed non-Stopped items are
            ' reset locally even if the server call fails, and per-handle errors go to
            ' Parent.OnError.
            Dim llista As New List(Of Integer)
            For i As Integer = 0 To items.Count - 1
                If items(i).Status <> ConnectionState.Stopped Then llista.Add(items(i).mServerHandle)
            Next
            If llista.Count = 0 Then Exit Sub
            Dim err As Integer() = New Integer(llista.Count - 1) {}
            Try
                RemoveItems(llista.ToArray, err)
            Catch e As COMException
                Throw New OPCException(e.ErrorCode)
            Finally
                Dim j As OPCItem
                For i As Integer = 0 To items.Count - 1
                    j = items(i)
                    If j.mStatus <> ConnectionState.Stopped Then
                        j.mServerHandle = 0
                        j.mStatus = ConnectionState.Stopped
                        j.OnStatusChanged(j.mStatus)
                    End If
                Next
            End Try
            ' err has one code per removed handle, i.e. per non-Stopped item, not per list entry.
            For i As Integer = 0 To err.Length - 1
                Try
                    UtilityOPC.OPCErrorCheck(err(i))
                Catch ex As Exception
                    Parent.OnError(ex)
                End Try
            Next
        End Sub

#Region "Add"
        ''' <summary>
        ''' Add items to group.
        ''' </summary>
        ''' <param name="arrDef">Items definition to be added</param>
        ''' <param name="arrRes">Result</param>
        ''' <param name="arrErr">Arrys error associated to each added item</param>
        ''' <exception cref="ArgumentException"></exception>
        Friend Sub AddItems32(ByVal arrDef() As OPC_ITEM_DEF_32, ByRef arrRes() As OPC_ITEM_RESULT, ByRef arrErr() As Integer)
            ' Used only when IntPtr.Size is 4, so addresses fit in Integer arithmetic.
            Parent.OnLogTrace(getLogString("IOPCItemMgt.AddItems"))

            Dim cant As Integer = arrDef.Length
            Dim ppResults As IntPtr
            Dim ppErrors As IntPtr
            ' One contiguous CoTaskMem block holds all definitions; e.g. 3 items take 3 *
            ' sizeOPC_ITEM_DEF_32 bytes, each written at its own offset.
            Dim pItems As IntPtr = Marshal.AllocCoTaskMem(arrDef.Length * sizeOPC_ITEM_DEF_32)
            Dim pTmp As Integer = pItems.ToInt32
            For Each od_32 As OPC_ITEM_DEF_32 In arrDef
                ' False because the memory is fresh and holds no earlier structure to free.
                Marshal.StructureToPtr(od_32, CType(pTmp, System.IntPtr), False)
                pTmp += sizeOPC_ITEM_DEF_32
            Next
            ' The server allocates the result and error arrays with CoTaskMem; both are freed here
            ' once copied.
            mOPCItemMgt.AddItems(cant, pItems, ppResults, ppErrors)
            pTmp = pItems.ToInt32()
            For i As Integer = 0 To arrDef.Length - 1
                ' DestroyStructure frees the native strings StructureToPtr allocated for each
                ' definition before the block itself is released.
                Marshal.DestroyStructure(CType(pTmp, System.IntPtr), GetType(OPC_ITEM_DEF_32))
                pTmp += sizeOPC_ITEM_DEF_32
            Next i
            Marshal.FreeCoTaskMem(pItems)

            ' One HRESULT per definition, in the same order.
            ReDim arrErr(cant - 1)
            Marshal.Copy(ppErrors, arrErr, 0, cant)
            Marshal.FreeCoTaskMem(ppErrors)

            ReDim arrRes(cant - 1)
            pTmp = ppResults.ToInt32
            Try
                ' Each OPCITEMRESULT holds hServer at offset 0, the canonical VARIANT type at 4,
                ' access rights at 8, blob size at 12 and blob pointer at 16.
                For pos As Integer = 0 To cant - 1
                    arrRes(pos) = New OPC_ITEM_RESULT
                    ' Failed items keep an empty result, but the pointer still moves one entry on
                    ' so later entries are read at the right place.
                    If UtilityOPC.IsOPCError(arrErr(pos)) Then
                        pTmp = pTmp + sizeOPC_ITEM_RESULT
                        Continue For
                    End If

                    ' Fields are read one by one at fixed offsets instead of with PtrToStructure.
                    arrRes(pos).hServer = Marshal.ReadInt32(CType(pTmp, System.IntPtr))
                    arrRes(pos).vtCanonicalDataType = Marshal.ReadInt16(CType(pTmp + 4, System.IntPtr))
                    arrRes(pos).dwAccessRights = CType(Marshal.ReadInt32(CType(pTmp + 8, System.IntPtr)), OPC_ACCESS_RIGHTS)
                    ' A blob the server returned is its own CoTaskMem allocation and is freed
                    ' here, before the result array is freed in Finally.
                    Dim Tmp As Integer = Marshal.ReadInt32(CType(pTmp + 16, System.IntPtr))
                    If Tmp <> 0 Then
                        Dim MemoriaDaLiberare As Integer = Marshal.ReadInt32(CType(pTmp + 12, System.IntPtr))
                        If MemoriaDaLiberare > 0 Then
                            Dim arrTmp(MemoriaDaLiberare - 1) As Byte
                            Marshal.Copy(CType(Tmp, System.IntPtr), arrTmp, 0, MemoriaDaLiberare)
                        End If
                        Marshal.FreeCoTaskMem(CType(Tmp, System.IntPtr))
                    End If
                    pTmp = pTmp + sizeOPC_ITEM_RESULT
                Next
            Catch ex As Exception
                Throw ex
            Finally
                ' Runs whether or not reading failed, so the server's result array is always
                ' released.
                Marshal.FreeCoTaskMem(ppResults)
            End Try
        End Sub
        ''' <summary>
        ''' Add items to group.
        ''' </summary>
        ''' <param name="arrDef">Items definition to be added</param>
        ''' <param name="arrRes">Result</param>
        ''' <param name="arrErr">Arrys error associated to each added item</param>
        ''' <exception cref="ArgumentException"></exception>
        Friend Sub AddItems64(ByVal arrDef() As OPC_ITEM_DEF_64, ByRef arrRes() As OPC_ITEM_RESULT, ByRef arrErr() As Integer)
            Parent.OnLogTrace(getLogString("IOPCItemMgt.AddItems"))

            Dim cant As Integer = arrDef.Length
            Dim ppResults As IntPtr
            Dim ppErrors As IntPtr
            Dim pItems As IntPtr = Marshal.AllocCoTaskMem(arrDef.Length * sizeOPC_ITEM_DEF_64)
            ' 64-bit counterpart of AddItems32; addresses are kept in Int64, and the blob pointer
            ' at offset 16 is read as 8 bytes.
            Dim pTmp As Int64 = pItems.ToInt64
            For Each od_64 As OPC_ITEM_DEF_64 In arrDef
                Marshal.StructureToPtr(od_64, CType(pTmp, System.IntPtr), False)
                pTmp += sizeOPC_ITEM_DEF_64
            Next
            mOPCItemMgt.AddItems(cant, pItems, ppResults, ppErrors)
            pTmp = pItems.ToInt64
            For i As Integer = 0 To arrDef.Length - 1
                Marshal.DestroyStructure(CType(pTmp, System.IntPtr), GetType(OPC_ITEM_DEF_64))
                pTmp += sizeOPC_ITEM_DEF_64
            Next i
            Marshal.FreeCoTaskMem(pItems)

            ReDim arrErr(cant - 1)
            Marshal.Copy(ppErrors, arrErr, 0, cant)
            Marshal.FreeCoTaskMem(ppErrors)

            ReDim arrRes(cant - 1)
            pTmp = ppResults.ToInt64
            Try
                For pos As Integer = 0 To cant - 1
                    arrRes(pos) = New OPC_ITEM_RESULT
                    If UtilityOPC.IsOPCError(arrErr(pos)) Then
                        pTmp = pTmp + sizeOPC_ITEM_RESULT
                        Continue For
                    End If

                    arrRes(pos).hServer = Marshal.ReadInt32(CType(pTmp, System.IntPtr))
                    arrRes(pos).vtCanonicalDataType = Marshal.ReadInt16(CType(pTmp + 4, System.IntPtr))
                    arrRes(pos).dwAccessRights = CType(Marshal.ReadInt32(CType(pTmp + 8, System.IntPtr)), OPC_ACCESS_RIGHTS)
                    ' On 64-bit the blob pointer is 8 bytes wide, so it is read with ReadInt64.
                    Dim Tmp As Long = Marshal.ReadInt64(CType(pTmp + 16, System.IntPtr))
                    If Tmp <> 0 Then
                        Dim MemoriaDaLiberare As Integer = Marshal.ReadInt32(CType(pTmp + 12, System.IntPtr))
                        If MemoriaDaLiberare > 0 Then
                            Dim arrTmp(MemoriaDaLiberare - 1) As Byte
                            Marshal.Copy(CType(Tmp, System.IntPtr), arrTmp, 0, MemoriaDaLiberare)
                        End If
                        Marshal.FreeCoTaskMem(CType(Tmp, System.IntPtr))
                    End If
                    pTmp = pTmp + sizeOPC_ITEM_RESULT
                Next
            Catch ex As Exception
                Throw ex
            Finally
                Marshal.FreeCoTaskMem(ppResults)
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Removes items by server handle; arrErr receives one HRESULT per handle, copied from the
        ''' server's CoTaskMem array, which is then freed.
        ''' </summary>
        Friend Sub RemoveItems(ByVal arrHSrv() As Integer, ByRef arrErr() As Integer)
            Parent.OnLogTrace(getLogString("IOPCItemMgt.RemoveItems"))
            Dim cou As Integer = arrHSrv.Length
            Dim pErrs As IntPtr
            mOPCItemMgt.RemoveItems(cou, arrHSrv, pErrs)
            ReDim arrErr(cou - 1)
            Marshal.Copy(pErrs, arrErr, 0, cou)
            Marshal.FreeCoTaskMem(pErrs)
        End Sub

        ''' <summary>
        ''' Activates or deactivates items on the server by handle; arrErr is set to Nothing first
        ''' so a failed call leaves it empty rather than stale.
        ''' </summary>
        Friend Sub SetActiveState(ByVal arrHSrv() As Integer, ByVal activate As Boolean, ByRef arrErr() As Integer)
            Parent.OnLogTrace(getLogString("IOPCItemMgt.SetActiveState"))
            arrErr = Nothing
            Dim cou As Integer = arrHSrv.Length
            Dim pErrors As IntPtr
            Try
                mOPCItemMgt.SetActiveState(cou, arrHSrv, activate, pErrors)
            Catch e As COMException
                Throw e
            End Try
            ReDim arrErr(cou - 1)
            Marshal.Copy(pErrors, arrErr, 0, cou)
            Marshal.FreeCoTaskMem(pErrors)
        End Sub

        ''' <summary>
        ''' Gives the server new client handles for items; the two arrays must be the same length,
        ''' otherwise an OPCException is thrown before any call.
        ''' </summary>
        Friend Sub SetClientHandles(ByVal arrHSrv() As Integer, ByVal arrHClt As Integer(), ByRef arrErr() As Integer)
            Parent.OnLogTrace(getLogString("IOPCItemMgt.SetClientHandles"))

            arrErr = Nothing
            Dim cou As Integer = arrHSrv.Length
            ' Checked here because the server call takes a single count for both arrays.
            If cou <> arrHClt.Length Then Throw New OPCException(&H80004004)
            Dim pErrors As IntPtr
            Try
                mOPCItemMgt.SetClientHandles(cou, arrHSrv, arrHClt, pErrors)
            Catch e As COMException
                Throw e
            End Try
            ReDim arrErr(cou - 1)
            Marshal.Copy(pErrors, arrErr, 0, cou)
            Marshal.FreeCoTaskMem(pErrors)
        End Sub

        ''' <summary>
        ''' Changes requested data types by handle; one VARTYPE is needed per handle.
        ''' </summary>
        Friend Sub SetDatatypes(ByVal arrHSrv() As Integer, ByVal arrVT As Short(), ByRef arrErr() As Integer)
            Parent.OnLogTrace(getLogString("IOPCItemMgt.SetDataTypes"))
            arrErr = Nothing
            Dim cou As Integer = arrHSrv.Length
            If cou <> arrVT.Length Then
                Throw New OPCException(&H80004004)
            End If
            Dim pErrors As IntPtr
            Try
                mOPCItemMgt.SetDatatypes(cou, arrHSrv, arrVT, pErrors)
            Catch e As COMException
                Throw e
            End Try
            ReDim arrErr(cou - 1)
            Marshal.Copy(pErrors, arrErr, 0, cou)
            Marshal.FreeCoTaskMem(pErrors)
        End Sub

        ''' <summary>
        ''' Returns the group's item attribute enumerator, or Nothing if the server gives none.
        ''' </summary>
        Friend Function CreateAttrEnumerator() As IEnumOPCItemAttributes
            Parent.OnLogTrace(getLogString("IOPCItemMgt.CreateEnumerator"))
            Dim iid As Guid = GetType(IEnumOPCItemAttributes).GUID
            Dim pUnk As Object = Nothing
            Try
                mOPCItemMgt.CreateEnumerator(iid, pUnk)
            Catch e As COMException
                Throw e
            End Try
            ' The function name is the return value, so the Nothing check must come first.
            If (pUnk Is Nothing) Then Return Nothing
            CreateAttrEnumerator = CType(pUnk, IEnumOPCItemAttributes)
            pUnk = Nothing
        End Function

#End Region

#Region "Events"
        ''' <summary>
        ''' Raises StatusChanged on the synchronizing object's thread when one is set and requires
        ''' it, using BeginInvoke so the caller does not wait. Handler exceptions are swallowed.
        ''' </summary>
        Protected Friend Sub OnStatusChanged(ByVal eStatus As ConnectionState)
            Dim args As StatusChangedEventArgs = New StatusChangedEventArgs(eStatus)

            Try
                If StatusChangedEvent IsNot Nothing Then
                    ' When no marshaling is needed, the event is raised on the current thread,
                    ' which may be a COM callback thread.
                    If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                        SynchronizingObject.BeginInvoke(StatusChangedEvent, New Object() {Me, args})
                    Else
                        RaiseEvent StatusChanged(Me, args)
                    End If
                End If
            Catch
            End Try
        End Sub


        ''' <summary>
        ''' Subscription callback from the server. Each changed value is stored into its OPCItem
        ''' before DataChange is raised, so handlers see updated items.
        ''' </summary>
        Protected Sub OnDataChange(ByVal dwTransid As Integer, ByVal hGroup As Integer, ByVal hrMasterQuality As Integer, ByVal hrMasterError As Integer, ByVal dwCount As Integer, ByVal phClientItems As Integer(), ByVal pvValues As Object(), ByVal pwQualities As Short(), ByVal pftTimeStamps As Long(), ByVal pErrors As Integer()) Implements IOPCDataCallback.OnDataChange
            System.Threading.Thread.CurrentThread.CurrentUICulture = LanguageMod.CultureInfo
            Parent.OnLogTrace(getLogString("IOPCDataCallback.OnDataChange"))
            ' Callbacks meant for other groups or carrying no items are ignored; hGroup is
            ' compared with this group's client handle.
            If dwCount = 0 OrElse hGroup <> mClientHandle Then Exit Sub
            Dim items As OPCItem() = New OPCItem(dwCount - 1) {}
            For i As Integer = 0 To dwCount - 1
                ' Items are found by client handle as a string key; FILETIME timestamps become
                ' local DateTime values.
                items(i) = mItems(phClientItems(i).ToString)
                items(i).OnUpdated(pvValues(i), pwQualities(i), DateTime.FromFileTime(pftTimeStamps(i)), pErrors(i))
            Next
            Dim args As New DataChangeEventArgs(hrMasterError, hrMasterQuality, items, pErrors)
            If DataChangeEvent IsNot Nothing Then
                If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                    SynchronizingObject.BeginInvoke(DataChangeEvent, New Object() {Me, args})
                Else
                    RaiseEvent DataChange(Me, args)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Completion of an AsyncRead; items are updated as in OnDataChange, and handler exceptions
        ''' are swallowed.
        ''' </summary>
        Protected Sub OnReadComplete(ByVal dwTransid As Integer, ByVal hGroup As Integer, ByVal hrMasterQuality As Integer, ByVal hrMasterError As Integer, ByVal dwCount As Integer, ByVal phClientItems As Integer(), ByVal pvValues As Object(), ByVal pwQualities As Short(), ByVal pftTimeStamps As Long(), ByVal pErrors As Integer()) Implements IOPCDataCallback.OnReadComplete
            System.Threading.Thread.CurrentThread.CurrentUICulture = LanguageMod.CultureInfo
            Parent.OnLogTrace(getLogString("IOPCDataCallback.OnReadComplete"))
            If dwCount = 0 OrElse hGroup <> mClientHandle Then Exit Sub
            Dim items As OPCItem() = New OPCItem(dwCount - 1) {}
            For i As Integer = 0 To dwCount - 1
                items(i) = mItems(phClientItems(i).ToString)
                items(i).OnUpdated(pvValues(i), pwQualities(i), DateTime.FromFileTime(pftTimeStamps(i)), pErrors(i))
            Next
            Dim args As New DataChangeEventArgs(hrMasterError, hrMasterQuality, items, pErrors)
            Try
                If ReadCompleteEvent IsNot Nothing Then
                    If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                        SynchronizingObject.BeginInvoke(ReadCompleteEvent, New Object() {Me, args})
                    Else
                        RaiseEvent ReadComplete(Me, args)
                    End If
                End If
            Catch
            End Try
        End Sub


        ''' <summary>
        ''' Completion of an AsyncWrite; only items whose write failed get OnUpdated, with no value,
        ''' quality 0 and the error code. Lookup failures are swallowed, leaving that slot Nothing.
        ''' </summary>
        Protected Sub OnWriteComplete(ByVal dwTransID As Integer, ByVal hGroup As Integer, ByVal hrMasterError As Integer, ByVal dwCount As Integer, ByVal phClientItems As Integer(), ByVal pErrors As Integer()) Implements IOPCDataCallback.OnWriteComplete
            System.Threading.Thread.CurrentThread.CurrentUICulture = LanguageMod.CultureInfo
            Parent.OnLogTrace(getLogString("IOPCDataCallback.OnWriteComplete"))

            If dwCount = 0 OrElse hGroup <> mClientHandle Then Exit Sub
            Dim items As OPCItem() = New OPCItem(dwCount - 1) {}
            For i As Integer = 0 To dwCount - 1
                Try
                    items(i) = mItems(phClientItems(i).ToString)
                    ' Successful writes do not touch the item's value; the new value is expected
                    ' to arrive through a later data callback.
                    If UtilityOPC.IsOPCError(pErrors(i)) Then items(i).OnUpdated(Nothing, 0, Nothing, pErrors(i))
                Catch
                End Try
            Next
            Dim args As New WriteCompleteEventArgs(hrMasterError, items, pErrors)
            Try
                If WriteCompleteEvent IsNot Nothing Then
                    If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                        SynchronizingObject.BeginInvoke(WriteCompleteEvent, New Object() {Me, args})
                    Else
                        RaiseEvent WriteComplete(Me, args)
                    End If
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Confirms a Cancel; only the transaction ID and group handle are passed on, and only for
        ''' this group.
        ''' </summary>
        Protected Sub OnCancelComplete(ByVal dwTransid As Integer, ByVal hGroup As Integer) Implements IOPCDataCallback.OnCancelComplete
            Parent.OnLogTrace(getLogString("IOPCDataCallback.OnCancelComplete"))
            If hGroup <> mClientHandle Then Exit Sub
            Dim args As New CancelCompleteEventArgs(dwTransid, hGroup)
            Try
                If CancelCompleteEvent IsNot Nothing Then
                    If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                        SynchronizingObject.BeginInvoke(CancelCompleteEvent, New Object() {Me, args})
                    Else
                        RaiseEvent CancelComplete(Me, args)
                    End If
                End If
            Catch
            End Try
        End Sub
#End Region

#Region "TraceMgt"
        ''' <summary>
        ''' Prefixes each trace line with the server ProgID and the group name so logs from several
        ''' groups can be told apart.
        ''' </summary>
        Private Function getLogString(ByVal msg As String) As String
            Return String.Format("Server {0} - Group {1}: {2}", mParent.ServerNameProgID, mName, msg)
        End Function
#End Region
    End Class
End Namespace
