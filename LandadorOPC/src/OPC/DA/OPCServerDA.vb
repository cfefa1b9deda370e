' Wraps a COM OPC Data Access server. The constructors record its name and node, and Connect
' activates the COM object by CLSID, by a CLSID resolved from the ProgID, or by ProgID, either
' locally or on a remote node. Connect then obtains the IOPCServer, IOPCCommon and
' IOPCItemProperties interfaces, subscribes to shutdown callbacks and caches the server status.
' Disconnect undoes these steps, stopping groups before the COM references are released. Property
' queries copy server-allocated native arrays into managed lists and free them. A two-minute timer
' reconnects when UpdateLastGoodUpdate has not been called for over five minutes, and every event
' can be marshalled through an optional ISynchronizeInvoke.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Threading
Imports Landador.OPC.Common
Imports Landador.Risorse
Imports System.Timers
Imports Landador.OPC.DA


Namespace OPC.DA

    <Runtime.InteropServices.ComVisible(True)>
    Public Class OPCServerDA
        Implements IOPCShutdown
        Implements IDisposable

#Region "Members"

        ''' <summary>
        ''' Raw COM object returned by activation; the interface fields below are casts of this same
        ''' object, and disconnectCommon releases it last.
        ''' </summary>
        Protected mOPCserverObj As Object = Nothing 'com object

        Protected mConnected As Boolean = False

        ''' <summary>
        ''' Set in Connect and used by LocaleID, ClientName and QueryAvailableLocaleIDs; it is
        ''' Nothing whenever the server is not connected.
        ''' </summary>
        Private mOPCCommon As IOPCCommon = Nothing
        Private mPointContainer As IConnectionPointContainer = Nothing
        ''' <summary>
        ''' Connection point for IOPCShutdown; stays Nothing if the server does not expose one, and
        ''' then no shutdown callbacks arrive.
        ''' </summary>
        Private mShutdownCPoint As IConnectionPoint = Nothing
        ''' <summary>
        ''' Advise cookie; 0 means "not advised", which is why disconnectCommon skips Unadvise for 0
        ''' and resets it to 0 afterwards.
        ''' </summary>
        Private mShutdownCookie As Integer = 0

        Private mClientName As String = String.Empty
        Private mLocaleID As Integer = 0
        Private mSynchronizingObject As ISynchronizeInvoke = Nothing

        ''' <summary>
        ''' Friend so that related classes in the assembly can reach the live server interface; it
        ''' is Nothing while disconnected.
        ''' </summary>
        Friend mOPCServer As IOPCServer = Nothing
        ''' <summary>
        ''' Optional interface: it stays Nothing if the server does not implement it, and
        ''' QueryAvailableProperties then returns an empty list.
        ''' </summary>
        Private mOPCItemProperties As IOPCItemProperties = Nothing

        ''' <summary>
        ''' Status snapshot filled by getStatus. BandWidth, VendorInfo, versions and StartTime read
        ''' it as cached, while ServerState, CurrentTime and LastUpdateTime refresh it first.
        ''' </summary>
        Private mServerStatus As SERVER_STATUS_32
        Private ReadOnly mNome As OPCServerName
        Private mNode As String
        ''' <summary>
        ''' Group collection built with this server as owner, so groups are connected, started and
        ''' stopped together with it.
        ''' </summary>
        Private ReadOnly mGroups As New OPCGroupCollection(Me)
        Private mID As Integer
        ''' <summary>
        ''' Owning collection, assigned from outside this class; when present, the ID setter re-keys
        ''' this server inside it.
        ''' </summary>
        Friend mServers As OPCServerDACollection

        ''' <summary>
        ''' Starts at DateTime.MinValue. If UpdateLastGoodUpdate is never called, the first timer
        ''' tick after connecting already sees more than five minutes elapsed and forces a
        ''' reconnect.
        ''' </summary>
        Private mLastGoodUpdate As DateTime = DateTime.MinValue
        ''' <summary>
        ''' Created on first Connect and reused afterwards. WithEvents wires its Elapsed event to
        ''' mTimerLastGoodUpdate_Elapsed, which runs on a thread-pool thread.
        ''' </summary>
        Private WithEvents mTimerLastGoodUpdate As Timers.Timer

        ' specifica intervallo minore del timeout per test del server
        Private Const LastGoodUpdateInterval As Integer = 120000
        ' verifichiamo ogni 2 minuti

        Private disposedValue As Boolean = False ' Per rilevare chiamate ridondanti

#End Region

#Region "Construction - Destruction"

        ''' <summary>
        ''' Each constructor stores the creating thread's UI culture in LanguageMod.CultureInfo;
        ''' OnLog later reapplies it to whatever thread logs.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            LanguageMod.CultureInfo = Thread.CurrentThread.CurrentUICulture

            mNome = New OPCServerName

            mNode = String.Empty
            ' The handle is obtained from GetServerHandle and can later be replaced through the ID
            ' property.
            mID = GetServerHandle()

        End Sub

        Public Sub New(name As OPCServerName, node As String)
            MyBase.New()

            LanguageMod.CultureInfo = Thread.CurrentThread.CurrentUICulture

            mNome = name
            mNode = node
            mID = GetServerHandle()

        End Sub

        Public Sub New(name As OPCServerName)
            ' Delegates with an empty node, which makes Connect activate the server on the local
            ' machine.
            Me.New(name, String.Empty)
        End Sub

        Public Sub New(progID As String, node As String)
            MyBase.New()

            LanguageMod.CultureInfo = Thread.CurrentThread.CurrentUICulture

            ' CLSID starts as Guid.Empty. On the first successful ProgID-to-CLSID lookup, Connect
            ' writes the CLSID here so later connects can use it directly.
            mNome = New OPCServerName With {
                .ProgID = progID,
                .CLSID = Global.System.Guid.Empty
                }

            mNode = node
            mID = GetServerHandle()

        End Sub

        Public Sub New(progID As String)
            Me.New(progID, String.Empty)
        End Sub

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' disposedValue makes repeated Dispose calls harmless: only the first call disconnects
            ' and disposes the groups.
            If disposedValue = False Then
                If disposing Then
                End If

                ' Disconnect runs whether or not disposing is True, so the groups are stopped and
                ' the COM references dropped before the groups are disposed.
                Disconnect()

                For Each group In Groups
                    group.Dispose()
                Next

            End If

            disposedValue = True

        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Dispose(True) has already released everything, so finalization is suppressed.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Meant to be called whenever fresh data arrives; the inactivity timer compares this
        ''' timestamp with the current time.
        ''' </summary>
        Public Sub UpdateLastGoodUpdate()
            ' dobbiamo aggiornare lo stato
            mLastGoodUpdate = Now

        End Sub

#End Region

#Region "Events"

        Public Event ShutdownRequested As ShutdownRequestEventHandler

        Public Event ConnectedChanged As ConnectedChangedEventHandler

        Public Event [Error] As System.IO.ErrorEventHandler

        Public Event Log As LogEventHandler

#End Region

#Region "Methods"

        ''' <summary>
        ''' Numeric handle of this server; the owning collection keys servers by its string form.
        ''' </summary>
        Public Property ID As Integer
            Get
                Return mID
            End Get
            Set(value As Integer)
                ' The collection is re-keyed and CheckServerHandle is called with the new value
                ' before mID changes, so both see the new value while the old one is still stored.
                If mServers IsNot Nothing Then
                    mServers.ChangeKey(Me, value.ToString)
                End If
                ' Check: ID already exists?
                CheckServerHandle(value)

                ' Change ID
                mID = value
            End Set
        End Property

        Public Sub Connect()
            Connect(False)
        End Sub

        ''' <summary>
        ''' Does nothing to the COM side when already connected. When all is True, the groups are
        ''' still started even if the server was already connected.
        ''' </summary>
        Public Sub Connect(all As Boolean)


            'only connect if it's not connected
            If Not Connected Then

                ' The remaining steps run only on a fresh connection: activate, cast the
                ' interfaces, advise shutdown, read the status, raise ConnectedChanged, start the
                ' timer.
                OnLogTrace(getLogString("Connect"))

                'connect to the com server
                ' Under Mono, COM activation is not available: the server is created by its ProgID.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then
                    ' This branch bypasses the CLSID/ProgID lookup below and creates the object
                    ' straight from the ProgID.
                    mOPCserverObj = CreateObject(ServerNameProgID)
                Else
                Dim typ As Type = Nothing

                ' Lookup order is a stored valid CLSID first, then a CLSID resolved from the
                ' ProgID, then the ProgID itself. Each step uses the remote-node overload only
                ' when ServerNode is not empty.
                If mNome.CLSIDIsValid Then
                    If String.IsNullOrEmpty(ServerNode) Then
                        ' The throwOnError argument True makes a failed lookup raise an exception
                        ' instead of returning Nothing, so Connect aborts before any state
                        ' changes.
                        typ = Type.GetTypeFromCLSID(mNome.CLSID, True)
                    Else
                        typ = Type.GetTypeFromCLSID(mNome.CLSID, ServerNode, True)
                    End If

                Else
                    Dim progClsId As Guid = Nothing
                    Try
                        ' A lookup failure is reported through the Error event instead of
                        ' aborting; progClsId then stays empty and the ProgID fallback below is
                        ' used.
                        progClsId = OPCServerBrowser.GetCLSIDFromProgID(mNome.ProgID, ServerNode)
                    Catch ex As Exception
                        OnError(ex)
                    End Try

                    If progClsId <> Global.System.Guid.Empty Then
                        ' Caching the resolved CLSID means a later reconnect takes the CLSID
                        ' branch and skips the lookup.
                        mNome.CLSID = progClsId

                        If String.IsNullOrEmpty(ServerNode) Then
                            typ = Type.GetTypeFromCLSID(mNome.CLSID, True)
                        Else
                            typ = Type.GetTypeFromCLSID(mNome.CLSID, ServerNode, True)
                        End If

                    Else
                        If String.IsNullOrEmpty(ServerNode) Then
                            typ = Type.GetTypeFromProgID(ServerNameProgID, True)
                        Else
                            typ = Type.GetTypeFromProgID(ServerNameProgID, ServerNode, True)
                        End If
                    End If

                End If


                ' Activator.CreateInstance on a COM type performs the COM activation, locally or
                ' on the node the type was bound to.
                mOPCserverObj = Activator.CreateInstance(typ)
                End If

                ' DirectCast throws if the object does not implement IOPCServer; the Nothing check
                ' covers a null object, which is turned into a COM exception from the fixed
                ' HRESULT.
                mOPCServer = DirectCast(mOPCserverObj, IOPCServer)
                If (mOPCServer Is Nothing) Then
                    Marshal.ThrowExceptionForHR(&H80040200)
                End If

                'get common interface
                mOPCCommon = DirectCast(mOPCserverObj, IOPCCommon)

                'get connection point
                'If can't, not fatal but continue
                Try
                    ' Shutdown subscription is optional: a missing container or connection point
                    ' is reported through the Error event and the connection continues.
                    mPointContainer = DirectCast(mOPCserverObj, IConnectionPointContainer)
                    adviseIOPCShutdown()
                Catch ex As Exception
                    OnError(ex)
                End Try

                'get item properties interface
                'If can't, not fatal but continue
                Try
                    ' Failure here leaves mOPCItemProperties as Nothing, and the property queries
                    ' depend on that.
                    mOPCItemProperties = DirectCast(mOPCServer, IOPCItemProperties)
                Catch
                End Try

                'we allow a bit of time between the CoCreateInstance and the first call
                'to the com server
                Thread.Sleep(500)

                ' Fills the cached status before mConnected is set, so status-based properties
                ' have data as soon as ConnectedChanged is raised.
                getStatus(mServerStatus)
                mConnected = True
                OnConnectedChanged(mConnected)

                If mTimerLastGoodUpdate Is Nothing Then
                    ' AutoReset True keeps it firing every LastGoodUpdateInterval milliseconds
                    ' (120000 ms, that is 2 minutes) until Disconnect stops it.
                    mTimerLastGoodUpdate = New Timers.Timer(LastGoodUpdateInterval) With {.AutoReset = True}
                End If
                mTimerLastGoodUpdate.Start()

            End If
            If all Then
                ' Each group is started on its own; a failing group is reported through the Error
                ' event and the others are still started.
                For Each grp As OPCGroup In Groups
                    Try
                        grp.SetStatus(ConnectionState.Started, all)
                    Catch ex As Exception
                        OnError(ex)
                    End Try
                Next
            End If

        End Sub

        ''' <summary>
        ''' Does nothing when not connected. Shutdown order: stop the timer, stop the groups while
        ''' the server is still reachable, drop the optional interfaces, release the COM object,
        ''' then clear the flag and raise ConnectedChanged.
        ''' </summary>
        Public Sub Disconnect()

            If Connected Then
                ' Connected being True means Connect has already created the timer, so it cannot
                ' be Nothing here.
                mTimerLastGoodUpdate.Stop()

                'disconnect from all groups
                For Each group As OPCGroup In Groups
                    Try
                        ' Group stop failures are reported but do not stop the disconnect, so the
                        ' COM references are always released.
                        group.SetStatus(ConnectionState.Stopped)
                    Catch ex As Exception
                        OnError(ex)
                    End Try
                Next

                'release item properties interface
                mOPCItemProperties = Nothing

                'release the common server interfaces
                disconnectCommon()

                'release the server interface
                mOPCServer = Nothing

                mConnected = False

                OnConnectedChanged(mConnected)

            End If

        End Sub

        ''' <summary>
        ''' Unadvises the shutdown sink before releasing the connection point and the server object,
        ''' because Unadvise needs a live connection point.
        ''' </summary>
        Private Sub disconnectCommon()

            'disconnect the common interfaces
            OnLogTrace(getLogString("Disconnect"))

            If mShutdownCPoint IsNot Nothing Then

                If mShutdownCookie <> 0 Then
                    Try
                        ' An Unadvise failure is only reported; the cookie is still reset so the
                        ' same cookie is never unadvised twice.
                        mShutdownCPoint.Unadvise(mShutdownCookie)
                    Catch ex As Exception
                        OnError(ex)
                    End Try
                    mShutdownCookie = 0
                End If

                UtilityOPC.ReleaseServer(mShutdownCPoint)
                mShutdownCPoint = Nothing
            End If

            mPointContainer = Nothing
            mOPCCommon = Nothing

            If mOPCserverObj IsNot Nothing Then
                ' The interface fields are casts of this same object, so they are cleared before
                ' or alongside this release and never used afterwards.
                UtilityOPC.ReleaseServer(mOPCserverObj)
                mOPCserverObj = Nothing
            End If

        End Sub

        ''' <summary>
        ''' Requires a connection and throws a localized "not connected" exception otherwise. The
        ''' server fills msg for the given code and locale, and COM errors propagate to the caller.
        ''' </summary>
        Public Function GetErrorString(errorCode As Integer, localeID As Integer) As String

            OnLogTrace(getLogString("IOPCServer.GetErrorString"))

            Dim msg As String = Nothing

            If Connected Then
                Try
                    mOPCServer.GetErrorString(errorCode, localeID, msg)
                Catch ex As COMException
                    Throw ex
                End Try
            Else
                Throw New Exception(TestiDLL.ServerNonConnesso)
            End If

            Return msg

        End Function

        ''' <summary>
        ''' Maps the server state to localized text. ServerState calls getStatus, so each call makes
        ''' a round trip to the server. Any state not listed gets the same "not connected" text as a
        ''' disconnected server.
        ''' </summary>
        Public Function ServerStateToString() As String

            If Connected Then

                Select Case ServerState

                    Case OPC_SERVER_STATUS.RUNNING
                        Return TestiDLL.InFunzione

                    Case OPC_SERVER_STATUS.FAILED
                        Return TestiDLL.InErrore

                    Case OPC_SERVER_STATUS.NOCONFIG
                        Return TestiDLL.NonConfigurato

                    Case OPC_SERVER_STATUS.SUSPENDED
                        Return TestiDLL.Sospeso

                    Case OPC_SERVER_STATUS.TEST
                        Return TestiDLL.ModalitàTest

                    Case OPC_SERVER_STATUS.COMM_FAULT
                        Return TestiDLL.ComunicazioneErrore

                    Case Else
                        Return TestiDLL.NonConnesso

                End Select

            Else
                Return TestiDLL.NonConnesso
            End If

        End Function

        ''' <summary>
        ''' The browser is built on the live IOPCServer interface, so it is only usable while this
        ''' server stays connected.
        ''' </summary>
        Public Function CreateBrowser() As OPCBrowserDA

            If mConnected Then
                Try
                    Dim Browser As New OPCBrowserDA(mOPCServer)
                    Return Browser
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                Throw New Exception(TestiDLL.ServerNonConnesso)
            End If

        End Function

        ''' <summary>
        ''' Returns Nothing when the server gives back no array or a count below 1; otherwise it
        ''' copies count Int32 values and frees the COM-allocated block.
        ''' </summary>
        Public Function QueryAvailableLocaleIDs() As Integer()

            If Connected Then

                Dim localeIDs() As Integer

                Dim count As Integer
                Dim localeIDsPtr As IntPtr

                Try
                    mOPCCommon.QueryAvailableLocaleIDs(count, localeIDsPtr)
                Catch ex As COMException

                    Throw ex

                End Try

                If localeIDsPtr.Equals(IntPtr.Zero) Then
                    Return Nothing
                End If

                If count < 1 Then
                    ' The block is still freed when it is empty, because the server allocated it.
                    Marshal.FreeCoTaskMem(localeIDsPtr)
                    Return Nothing
                End If

                ' An upper bound of count - 1 gives exactly count elements; for example count 3
                ' gives indices 0 to 2.
                localeIDs = New Integer(count - 1) {}

                Marshal.Copy(localeIDsPtr, localeIDs, 0, count)

                Marshal.FreeCoTaskMem(localeIDsPtr)

                Return localeIDs

            Else
                Throw New Exception(TestiDLL.ServerNonConnesso)
            End If

        End Function

        Public Function QueryAvailableProperties(itemID As String) As List(Of OPCProperty)
            Return Me.QueryAvailableProperties(itemID, False)
        End Function


        ''' <summary>
        ''' The server returns three parallel COM-allocated arrays of the same length: property IDs
        ''' (4 bytes each), pointers to description strings (pointer-sized) and VARTYPE codes (2
        ''' bytes each).
        ''' </summary>
        Public Function QueryAvailableProperties(itemID As String, all As Boolean) As List(Of OPCProperty)

            Dim propertyIDsPtr As IntPtr
            Dim propertyDescriptionsPtr As IntPtr
            Dim propertyDataTypesPtr As IntPtr
            Dim count As Integer
            Dim prop As OPCProperty
            Dim propertyIDs As New List(Of OPCProperty)()

            count = 0

            If mOPCItemProperties Is Nothing Then
                ' With no IOPCItemProperties interface (not connected, or not supported) the
                ' result is an empty list, not an exception.
                Return propertyIDs
            End If

            Try
                mOPCItemProperties.QueryAvailableProperties(itemID, count, propertyIDsPtr,
                    propertyDescriptionsPtr, propertyDataTypesPtr)
            Catch ex As COMException

                ' COM failures are rethrown as OPCException carrying the HRESULT.
                Throw New OPCException(ex.ErrorCode)

            End Try

            If count = 0 Then
                Return propertyIDs
            End If

            ''added 2/6/2011
            Dim idsPtr As Long = propertyIDsPtr.ToInt64()
            ' Addresses are held as Long so they can be advanced by byte offsets on both 32-bit
            ' and 64-bit processes.
            Dim descriptionsPtr As Long = propertyDescriptionsPtr.ToInt64()
            Dim dataTypesPtr As Long = propertyDataTypesPtr.ToInt64()

            If idsPtr = 0 OrElse descriptionsPtr = 0 OrElse dataTypesPtr = 0 Then
                ' If any of the three arrays is missing while count is nonzero, a COM exception is
                ' raised from the fixed HRESULT.
                Marshal.ThrowExceptionForHR(&H80004004)
            End If

            'better compatibility with matrikon

            ' Ordine corretto: Properties, Description, Datatype

            For i As Integer = 0 To count - 1

                ' Entry i sits at ids + 4*i, descriptions + IntPtr.Size*i and types + 2*i. For
                ' example, on 64-bit with count 3 the description pointers are read at offsets 0,
                ' 8 and 16.
                prop = New OPCProperty() With {
                        .mPropertyID = Marshal.ReadInt32(CType(idsPtr, IntPtr))
                }

                idsPtr = idsPtr + 4 'sizeof(UInt32);

                Dim ptr As IntPtr
                If IntPtr.Size = 8 Then
                    ptr = CType(Marshal.ReadInt64(CType(descriptionsPtr, IntPtr)), IntPtr)
                    descriptionsPtr = descriptionsPtr + 8
                Else
                    ptr = CType(Marshal.ReadInt32(CType(descriptionsPtr, IntPtr)), IntPtr)
                    descriptionsPtr = descriptionsPtr + 4
                End If
                prop.mDescription = Marshal.PtrToStringUni(ptr)
                ' Each description string was allocated separately by the server, so it is freed
                ' right after being copied, before the outer arrays are freed.
                Marshal.FreeCoTaskMem(ptr)

                prop.mDataType = CType(Marshal.ReadInt16(CType(dataTypesPtr, IntPtr)),
                    VarEnum)
                dataTypesPtr = dataTypesPtr + 2 'sizeof(Int16);

                ' Unless all is True, only property IDs above 6 are kept; for example ID 5 is
                ' skipped and ID 7 is added. Skipped entries still have their strings freed above.
                If all OrElse prop.PropertyID > 6 Then
                    propertyIDs.Add(prop)

                End If

            Next

            ' The three outer arrays are freed only after the loop, since the loop reads through
            ' them.
            Marshal.FreeCoTaskMem(propertyIDsPtr)
            Marshal.FreeCoTaskMem(propertyDescriptionsPtr)
            Marshal.FreeCoTaskMem(propertyDataTypesPtr)

            Return propertyIDs

        End Function

        ''' <summary>
        ''' Reads the values of the given properties in one call; results come back in the same
        ''' order as properties. This method uses mOPCItemProperties without checking it, so it
        ''' needs a server that exposes IOPCItemProperties.
        ''' </summary>
        Public Function GetItemProperties(itemID As String, properties As List(Of OPCProperty)) As List(Of OPCPropertyData)

            Dim dataPtr As IntPtr
            Dim errorIDsPtr As IntPtr
            Dim propData As OPCPropertyData

            Dim opcPropertyDatas As New List(Of OPCPropertyData)()

            Dim count As Integer = properties.Count
            ' An empty request returns an empty list without calling the server.
            If count < 1 Then
                Return opcPropertyDatas
            End If

            Dim propertyIDs(count - 1) As Integer
            Dim i As Integer

            For i = 0 To count - 1
                propertyIDs(i) = properties(i).PropertyID
            Next

            mOPCItemProperties.GetItemProperties(itemID, count, propertyIDs,
                dataPtr, errorIDsPtr)

            'better compatibility with matrikon
            'Note starting with Windows 7, we should be using IntPtr.Size instead of Marshal.SystemDefaultCharSize
            'to determine if IntPtr is 4 bytes or 8 bytes

            Dim vpvDatas As Long = dataPtr.ToInt64()
            Dim errorIDs As Long = errorIDsPtr.ToInt64()

            ' Missing result arrays are turned into a COM exception from the fixed HRESULT.
            If vpvDatas = 0 OrElse errorIDs = 0 Then
                Marshal.ThrowExceptionForHR(&H80004004)
            End If

            For i = 0 To count - 1

                propData = New OPCPropertyData()

                With propData
                    .mPropertyID = propertyIDs(i)
                    ' Error codes are 4-byte entries; the pointer advances by 4 for every item,
                    ' whether or not that item succeeded.
                    .mError = Marshal.ReadInt32(CType(errorIDs, IntPtr))
                    errorIDs = errorIDs + 4

                    If .Error = 0 Then

                        ' Only successful entries hold a VARIANT: it is converted to a managed
                        ' object, then VariantClear frees whatever the VARIANT owned.
                        .mData = Marshal.GetObjectForNativeVariant(CType(vpvDatas, IntPtr))
                        VariantClear(CType(vpvDatas, IntPtr))

                    Else
                        .mData = Nothing
                    End If

                    ' The pointer advances by one VARIANT size even for failed entries, keeping it
                    ' aligned with the error array; entry i is at data + i*VariantConstSize.
                    vpvDatas = vpvDatas + UtilityOPC.VariantConstSize

                End With

                opcPropertyDatas.Add(propData)

            Next

            ' The outer arrays are freed last; the contents of each VARIANT were already cleared
            ' inside the loop.
            Marshal.FreeCoTaskMem(dataPtr)
            Marshal.FreeCoTaskMem(errorIDsPtr)

            Return opcPropertyDatas

        End Function

        ''' <summary>
        ''' Asks the server which item ID holds each given property. The result order matches
        ''' properties, and items with a nonzero error get a Nothing ItemID.
        ''' </summary>
        Public Function LookupItemIDs(itemID As String, properties As List(Of OPCProperty)) As List(Of OPCPropertyItemID)

            Dim newItemIDsPtr As IntPtr, errorIDsPtr As IntPtr
            Dim newItemID As OPCPropertyItemID

            Dim newItemIDs As New List(Of OPCPropertyItemID)()

            Dim count As Integer = properties.Count
            If count < 1 Then
                Return newItemIDs
            End If


            'added 2/6/2011
            Dim idsPtr As Long
            Dim errorIDs As Long

            Dim propertyIDs() As Integer = New Integer(count - 1) {}

            For i As Integer = 0 To count - 1
                propertyIDs(i) = properties(i).PropertyID
            Next

            ' Like GetItemProperties, this calls mOPCItemProperties without checking it for
            ' Nothing.
            mOPCItemProperties.LookupItemIDs(itemID, count, propertyIDs, newItemIDsPtr, errorIDsPtr)

            'better compatibility with Matrikon

            'Note starting with Windows 7, we should be using IntPtr.Size instead of Marshal.SystemDefaultCharSize
            'to determine if IntPtr is 4 bytes or 8 bytes
            idsPtr = newItemIDsPtr.ToInt64()
            errorIDs = errorIDsPtr.ToInt64()

            ' Missing result arrays are turned into a COM exception from the fixed HRESULT.
            If idsPtr = 0 OrElse errorIDs = 0 Then
                Marshal.ThrowExceptionForHR(&H80004004)
            End If

            For i As Integer = 0 To count - 1

                newItemID = New OPCPropertyItemID()

                With newItemID
                    .mPropertyID = properties(i).PropertyID
                    .mError = Marshal.ReadInt32(CType(errorIDs, IntPtr))
                    errorIDs = errorIDs + 4
                    ' Only successful entries hold a string pointer, which is read with the
                    ' process pointer width, copied and then freed individually.
                    If .Error = 0 Then
                        Dim ptr As IntPtr
                        If IntPtr.Size = 8 Then
                            ptr = CType(Marshal.ReadInt64(CType(idsPtr, IntPtr)), IntPtr)
                        Else
                            ptr = CType(Marshal.ReadInt32(CType(idsPtr, IntPtr)), IntPtr)
                        End If
                        .mItemID = Marshal.PtrToStringUni(ptr)
                        Marshal.FreeCoTaskMem(ptr)
                    Else

                        .mItemID = Nothing
                    End If
                    ' The pointer array advances by IntPtr.Size for every entry, so entry i is at
                    ' IntPtr.Size*i whatever its error code.
                    idsPtr = idsPtr + IntPtr.Size

                End With
                newItemIDs.Add(newItemID)
            Next

            Marshal.FreeCoTaskMem(newItemIDsPtr)
            Marshal.FreeCoTaskMem(errorIDsPtr)

            Return newItemIDs
        End Function

        ''' <summary>
        ''' The server returns a pointer to a COM-allocated status structure; it is copied into
        ''' serverStatus, and the finally block frees its embedded strings and the block itself even
        ''' if copying fails.
        ''' </summary>
        Private Sub getStatus(ByRef serverStatus As SERVER_STATUS_32)

            OnLogTrace(getLogString("IOPCServer.GetStatus"))

            Dim statusInfo As IntPtr = IntPtr.Zero

            Try

                serverStatus = New SERVER_STATUS_32()

                ' The HRESULT goes to OPCErrorCheck before the pointer is read.
                Dim hr As Integer = mOPCServer.GetStatus(statusInfo)

                OPCErrorCheck(hr)

                ' In a 64-bit process the native layout matches SERVER_STATUS_64, so it is read
                ' into that type and copied field by field into the 32-bit-shaped cache.
                If System.IntPtr.Size = 8 Then

                    'marshal the return to our own structure
                    Dim tmp64 As New SERVER_STATUS_64()
                    Marshal.PtrToStructure(statusInfo, tmp64)

                    With tmp64
                        serverStatus.ftStartTime = .ftStartTime
                        serverStatus.ftCurrentTime = .ftCurrentTime
                        serverStatus.ftLastUpdateTime = .ftLastUpdateTime
                        serverStatus.eServerState = .eServerState
                        serverStatus.dwGroupCount = .dwGroupCount
                        serverStatus.dwBandWidth = .dwBandWidth
                        serverStatus.wMajorVersion = .wMajorVersion
                        serverStatus.wMinorVersion = .wMinorVersion
                        serverStatus.wBuildNumber = .wBuildNumber
                        serverStatus.szVendorInfo = .szVendorInfo
                    End With

                Else

                    Marshal.PtrToStructure(statusInfo, serverStatus)

                End If

            Finally

                'use fini to deallocate
                'any allocated strings
                If statusInfo <> IntPtr.Zero Then
                    If System.IntPtr.Size = 8 Then
                        ' DestroyStructure uses the same layout as the read so that embedded
                        ' strings such as the vendor info are freed correctly before FreeCoTaskMem
                        ' releases the block.
                        Marshal.DestroyStructure(statusInfo, GetType(SERVER_STATUS_64))
                    Else
                        Marshal.DestroyStructure(statusInfo, GetType(SERVER_STATUS_32))
                    End If
                    Marshal.FreeCoTaskMem(statusInfo)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Registers this object as the IOPCShutdown sink. Exceptions propagate to Connect, which
        ''' reports them and carries on without shutdown callbacks.
        ''' </summary>
        Private Sub adviseIOPCShutdown()

            Dim iid As Guid = GetType(IOPCShutdown).GUID

            mPointContainer.FindConnectionPoint(iid, mShutdownCPoint)

            If mShutdownCPoint Is Nothing Then
                Return
            End If

            ' The cookie returned here is kept so that disconnectCommon can Unadvise.
            mShutdownCPoint.Advise(Me, mShutdownCookie)

        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Groups As OPCGroupCollection
            Get
                Return mGroups
            End Get
        End Property

        Public ReadOnly Property Connected As Boolean
            Get
                Return mConnected
            End Get
        End Property

        ''' <summary>
        ''' While connected, the getter reads the locale back from the server and caches it; while
        ''' disconnected it returns the cached value. The setter pushes the value to the server only
        ''' when connected.
        ''' </summary>
        Public Property LocaleID As Integer
            Get
                If Connected Then
                    mOPCCommon.GetLocaleID(mLocaleID)
                End If

                Return mLocaleID
            End Get
            Set(value As Integer)
                If Connected Then
                    mOPCCommon.SetLocaleID(value)
                End If
                mLocaleID = value
            End Set
        End Property

        Public Property ClientName As String
            Get
                Return mClientName
            End Get
            Set

                ' When disconnected the name is only stored locally.
                If Connected Then
                    mOPCCommon.SetClientName(Value)
                End If
                mClientName = Value

            End Set
        End Property

        <DefaultValue(CStr(Nothing))>
        <Browsable(False)>
        Public Property SynchronizingObject As ISynchronizeInvoke
            Get
                Return mSynchronizingObject
            End Get
            Set(value As ISynchronizeInvoke)
                mSynchronizingObject = value
            End Set
        End Property

        Public Property ServerNode As String
            Get
                Return mNode
            End Get
            Set(value As String)
                ' Nothing is normalized to an empty string, which Connect treats as the local
                ' machine.
                If String.IsNullOrEmpty(value) Then
                    mNode = String.Empty
                Else
                    mNode = value
                End If
            End Set
        End Property

        Public Property ServerNameProgID As String
            Get
                Return mNome.ProgID
            End Get
            Set(value As String)
                ' Clearing ServerName makes ToString fall back to the new ProgID.
                mNome.ProgID = value
                mNome.ServerName = String.Empty
            End Set
        End Property

        Public ReadOnly Property ServerName As String
            Get
                Return mNome.ServerName
            End Get
        End Property

        Public Property ServerNameGUID As String
            Get
                ' Formats the CLSID in uppercase inside braces, for example "{0A1B...}".
                Return "{" & mNome.CLSID.ToString.ToUpper & "}"
            End Get
            Set(value As String)
                ' The Guid constructor throws on malformed text, leaving the stored CLSID
                ' unchanged.
                Dim g As New Guid(value)
                mNome.CLSID = g
                mNome.ServerName = String.Empty
            End Set
        End Property

        Public ReadOnly Property ServerState As OPC_SERVER_STATUS
            Get
                If Connected Then
                    getStatus(mServerStatus)
                    Return mServerStatus.eServerState
                Else
                    ' Disconnected servers report state 0, which ServerStateToString maps to the
                    ' "not connected" text.
                    Return CType(0, OPC_SERVER_STATUS)
                End If
            End Get
        End Property

        Public ReadOnly Property BandWidth As Integer
            Get
                If Connected Then
                    Return mServerStatus.dwBandWidth
                Else
                    Return 0
                End If

            End Get
        End Property

        Public ReadOnly Property VendorInfo As String
            Get
                If Connected Then
                    Return mServerStatus.szVendorInfo
                Else
                    Return Nothing
                End If

            End Get
        End Property

        Public ReadOnly Property BuildNumber As UShort
            Get
                If Connected Then
                    ' Reinterprets the 16-bit pattern as unsigned, so a stored value of -1 is
                    ' returned as 65535.
                    Return BitConverter.ToUInt16(BitConverter.GetBytes(mServerStatus.wBuildNumber), 0)
                Else
                    Return 0
                End If

            End Get
        End Property

        Public ReadOnly Property MajorVersion As Short
            Get
                If Connected Then
                    Return mServerStatus.wMajorVersion
                Else
                    Return 0
                End If

            End Get
        End Property

        Public ReadOnly Property MinorVersion As Short
            Get
                If Connected Then
                    Return mServerStatus.wMinorVersion
                Else
                    Return 0
                End If

            End Get
        End Property

        Public ReadOnly Property StartTime As DateTime
            Get
                If Connected Then
                    ' The FILETIME fields from the server are converted to local DateTime values.
                    Return DateTime.FromFileTime(mServerStatus.ftStartTime)
                Else
                    Return DateTime.MinValue
                End If

            End Get
        End Property

        Public ReadOnly Property CurrentTime As DateTime
            Get
                If Connected Then
                    getStatus(mServerStatus)
                    Return DateTime.FromFileTime(mServerStatus.ftCurrentTime)
                Else
                    Return DateTime.MinValue
                End If

            End Get
        End Property

        Public ReadOnly Property LastUpdateTime As DateTime
            Get
                If Connected Then
                    getStatus(mServerStatus)
                    Return DateTime.FromFileTime(mServerStatus.ftLastUpdateTime)
                Else
                    Return DateTime.MinValue
                End If
            End Get
        End Property

        ''' <summary>
        ''' Runs every 2 minutes on a timer thread. If more than 5 minutes have passed since the
        ''' last good update, it fully disconnects and reconnects with all groups started. For
        ''' example, with the last update at 10:00, ticks at 10:02 and 10:04 only log, and the tick
        ''' at 10:06 (6 minutes) restarts the server.
        ''' </summary>
        Private Sub mTimerLastGoodUpdate_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles mTimerLastGoodUpdate.Elapsed
            If Connected Then

                OnLogWarning(getLogString($"Test inattività Server - ultimo aggiornamento: {mLastGoodUpdate.ToLongTimeString}."))

                If (Now - mLastGoodUpdate).TotalMinutes > 5 Then
                    ' devo aver perso il server
                    OnLogWarning(getLogString("Riavvio Server per inattività."))
                    Disconnect()
                    ' The one-second pause separates releasing the old COM object from activating
                    ' the new one.
                    Thread.Sleep(1000)
                    Connect(True)
                    OnLogWarning(getLogString("Server riavviato per inattività."))
                End If
            End If
        End Sub


        ''' <summary>
        ''' Shows the server name, or the ProgID when that is empty, plus the node in parentheses
        ''' when one is set; for example ProgID "Srv.1" on node "PC2" gives "Srv.1 (PC2)".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = mNome.ServerName
            If String.IsNullOrEmpty(s) Then s = mNome.ProgID
            If String.IsNullOrEmpty(mNode) Then
                Return s
            Else
                Return s & " (" & mNode & ")"
            End If
        End Function

#End Region

#Region "iopcshutdown interface"

        ''' <summary>
        ''' Called by the COM server through the advised connection point. It raises
        ''' ShutdownRequested with the given reason and does not disconnect by itself.
        ''' </summary>
        Protected Sub ShutdownRequest(reason As String) Implements IOPCShutdown.ShutdownRequest
            OnLogTrace(getLogString("IOPCShutdown.ShutdownRequest"))

            Dim args As New ShutdownRequestEventArgs(reason)
            Try
                Dim handler As ShutdownRequestEventHandler = ShutdownRequestedEvent
                If handler IsNot Nothing Then
                    ' When a synchronizing object needs marshalling, the handler is queued with
                    ' BeginInvoke and this method returns without waiting; otherwise the handler
                    ' runs on the calling thread.
                    If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                        SynchronizingObject.BeginInvoke(handler, New Object() {Me, args})
                    Else
                        handler.Invoke(Me, args)
                    End If
                End If
            Catch
            End Try
        End Sub

#End Region

#Region "OnEventName"

        ''' <summary>
        ''' Raised after every state change in Connect and Disconnect, using the same marshalling
        ''' and exception-swallowing rules as the other events.
        ''' </summary>
        Protected Friend Sub OnConnectedChanged(bConnected As Boolean)
            Dim args As New ConnectedChangedEventArgs(bConnected)
            Try
                Dim handler As ConnectedChangedEventHandler = ConnectedChangedEvent
                If handler IsNot Nothing Then
                    If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                        SynchronizingObject.BeginInvoke(handler, New Object() {Me, args})
                    Else
                        handler.Invoke(Me, args)
                    End If
                End If
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Used throughout for non-fatal failures; handler exceptions are swallowed so that
        ''' reporting an error cannot itself fail.
        ''' </summary>
        Protected Friend Sub OnError(ex As Exception)
            Dim args As New System.IO.ErrorEventArgs(ex)
            Try
                Dim handler As System.IO.ErrorEventHandler = ErrorEvent
                If handler IsNot Nothing Then
                    If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                        SynchronizingObject.BeginInvoke(handler, New Object() {Me, args})
                    Else
                        handler.Invoke(Me, args)
                    End If
                End If
            Catch
            End Try
        End Sub

        Friend Sub OnLog(message As String, type As LogType)
            ' Applies the culture stored in LanguageMod.CultureInfo to the current thread first,
            ' so messages logged from COM or timer threads are localized with the culture the
            ' constructors captured.
            Thread.CurrentThread.CurrentUICulture = LanguageMod.CultureInfo

            Dim args As New LogEventArgs(message, type)
            Try
                Dim handler As LogEventHandler = LogEvent
                If handler IsNot Nothing Then
                    If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
                        SynchronizingObject.BeginInvoke(handler, New Object() {Me, args})
                    Else
                        handler.Invoke(Me, args)
                    End If
                End If
            Catch
            End Try
        End Sub

        Friend Sub OnLogWarning(message As String)
            OnLog(message, LogType.Warning)
        End Sub

        Friend Sub OnLogData(message As String)
            OnLog(message, LogType.Data)
        End Sub

        Friend Sub OnLogError(message As String)
            OnLog(message, LogType.[Error])
        End Sub

        Friend Sub OnLogException(message As String)
            OnLog(message, LogType.[Exception])
        End Sub

        Friend Sub OnLogInfo(message As String)
            OnLog(message, LogType.Info)
        End Sub

        Friend Sub OnLogTrace(message As String)
            OnLog(message, LogType.Trace)
        End Sub

#End Region

#Region "Utility"

        ''' <summary>
        ''' Prefixes every log message with the ProgID, for example "Server Srv.1: Connect".
        ''' </summary>
        Private Function getLogString(msg As String) As String
            Return $"Server {ServerNameProgID}: {msg}"
        End Function

#End Region

    End Class

End Namespace
