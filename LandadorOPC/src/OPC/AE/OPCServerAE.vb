' Wraps an OPC Alarms and Events server reached through COM. Connect finds the server class by
' CLSID, by a ProgID-to-CLSID lookup, or by ProgID alone, then creates it and casts it to the
' event-server and common interfaces. It registers this object as the shutdown sink and reads the
' server status. UpdateCategoriesAreas then loads the category tree (attributes, condition and
' subcondition names) and walks the area and source hierarchy through a browser, building the flat
' condition list. Query methods lock on the instance, throw if mOPCServer is Nothing, turn
' COMException into OPCException and copy server-allocated arrays into managed ones.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.ComponentModel
Imports Landador.OPC.Common
Imports Landador.Risorse
Namespace OPC.AE
	''' <summary>
	''' Implements the shutdown interface so the COM server can call ShutdownRequest on this
	''' instance once adviseIOPCShutdown has registered it; Dispose disconnects if still connected.
	''' </summary>
	Public Class OPCServerAE
		Implements Landador.OPC.Common.IOPCShutdown, IDisposable

		'Variabili generali
		Protected mOPCserverObj As Object = Nothing
		''' <summary>
		''' Becomes True only at the end of Connect, after the first status read; most members check
		''' it before touching a COM interface.
		''' </summary>
		Protected mConnected As Boolean = False
		'Handle IConnectionPointContainer
		Dim mPointContainer As IConnectionPointContainer = Nothing
		'Handle Connection Point
		Dim mShutdownCPoint As IConnectionPoint = Nothing
		'Cookie del sink
		Dim mShutdownCookie As Integer = 0
		'Interfaccia OPCCommon
		Dim mOPCCommon As IOPCCommon = Nothing
		'Oggetto di Sincronizzazione
		Dim mSynchronizingObject As ISynchronizeInvoke = Nothing
		''' <summary>
		''' The query methods test this for Nothing rather than testing mConnected; Disconnect sets
		''' it to Nothing after releasing the COM objects.
		''' </summary>
		Friend mOPCServer As IOPCEventServer = Nothing
		Private mLocaleID As Integer = 0
		Private mClientName As String = String.Empty
		''' <summary>
		''' Status cache filled by getStatus. VendorInfo, BuildNumber, MajorVersion, MinorVersion
		''' and StartTime read it without refreshing, so they show the last read made by Connect,
		''' ServerState, CurrentTime or LastUpdateTime.
		''' </summary>
		Private mServerStatus As SERVER_STATUS_32
		Private mNome As Common.OPCServerName
		Private mNode As String
		''' <summary>
		''' Keeps this initial mask until UpdateCategoriesAreas replaces it with the mask returned
		''' by the server; the setter stores locally and sends nothing to the server.
		''' </summary>
		Private mAvailableFilters As Integer = 31
		Private mCategories As New CategoryCollection
		''' <summary>
		''' Root of the browsed hierarchy; the BaseArea setter also forces this name onto any area
		''' assigned in its place.
		''' </summary>
		Private mBaseArea As New Area("__Base__")
		''' <summary>
		''' Flat list holding one Condition per source/condition pair found while browsing; getAreas
		''' clears it and rebuilds it.
		''' </summary>
		Private mConditions As New ConditionCollection(Me)
		''' <summary>
		''' Taken from UtilityOPC.GetServerHandle in every constructor; its string form is also the
		''' key of this server in mServers.
		''' </summary>
		Private mID As Integer
		Friend mServers As OPCServerAECollection
		Private mSubscriptions As New SubscriptionCollection(Me)
		''' <summary>
		''' Starts True and becomes False when getConditionState meets NotImplementedException or
		''' any non-COM exception; nothing in this class sets it back to True.
		''' </summary>
		Private mGetConditionStateImplemented As Boolean = True

#Region " IDisposable Support "
		Private disposedValue As Boolean = False        ' Per rilevare chiamate ridondanti

		' IDisposable
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			' The disconnect runs whether or not disposing is True, and only on the first call,
			' because disposedValue is set afterwards.
			If Not Me.disposedValue Then
				If disposing Then
				End If

				If Connected Then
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
#End Region
#Region "Events"
		'Shutdown del server
		Public Event ShutdownRequested As ShutdownRequestEventHandler Implements Common.IOPCShutdown.ShutdownRequested
		'Connected Changed
		Public Event ConnectedChanged As Landador.OPC.Common.ConnectedChangedEventHandler Implements [Landador].OPC.Common.IOPCShutdown.ConnectedChanged
		''' <summary>
		''' Carries exceptions that Connect, Disconnect, disconnectCommon and getAreas catch and
		''' report here instead of throwing.
		''' </summary>
		Public Event [Error] As System.IO.ErrorEventHandler
#End Region
#Region "Costruttori"
		''' <summary>
		''' Each constructor copies the current thread's UI culture into the shared LanguageMod
		''' culture and takes a new handle from UtilityOPC.GetServerHandle; this one leaves mNome at
		''' its default.
		''' </summary>
		Public Sub New()
			Landador.OPC.Common.LanguageMod.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
			mNode = String.Empty
			mID = UtilityOPC.GetServerHandle
		End Sub

		''' <summary>
		''' An empty node makes Connect use the GetTypeFromCLSID and GetTypeFromProgID overloads
		''' without a server argument.
		''' </summary>
		Public Sub New(ByVal name As Common.OPCServerName, ByVal node As String)
			Landador.OPC.Common.LanguageMod.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
			mNome = name
			mNode = node
			mID = UtilityOPC.GetServerHandle
		End Sub

		Public Sub New(ByVal name As Common.OPCServerName)
			Me.New(name, String.Empty)
		End Sub

		''' <summary>
		''' The CLSID is set to Guid.Empty, so Connect's choice between the CLSID path and the
		''' ProgID lookup rests on mNome.CLSIDIsValid for that value.
		''' </summary>
		Public Sub New(ByVal progID As String, ByVal node As String)
			Landador.OPC.Common.LanguageMod.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
			mNome = New Common.OPCServerName
			mNome.ProgID = progID
			mNome.CLSID = System.Guid.Empty
			mNode = node
			mID = UtilityOPC.GetServerHandle
		End Sub

		Public Sub New(ByVal progID As String)
			Me.New(progID, String.Empty)
		End Sub
#End Region
		''' <summary>
		''' The setter rekeys this server in the owning collection under the new value's string,
		''' validates the value with UtilityOPC.CheckServerHandle, then stores it.
		''' </summary>
		Public Property ID() As Integer
			Get
				Return mID
			End Get
			Set(ByVal Value As Integer)
				If mServers IsNot Nothing Then
					mServers.ChangeKey(Me, Value.ToString)
				End If
				UtilityOPC.CheckServerHandle(Value)
				mID = Value
			End Set
		End Property
		''' <summary>
		''' Asks the server's connection point container for the point whose IID is the GUID of the
		''' Common IOPCShutdown interface and registers Me as its sink. It needs mPointContainer to
		''' be set, which Connect does just before calling it. If no point is found, the cookie
		''' stays zero and disconnectCommon skips Unadvise.
		''' </summary>
		Private Sub adviseIOPCShutdown()
			Dim iidIOCPShutdown As Guid = GetType(Landador.OPC.Common.IOPCShutdown).GUID
			mPointContainer.FindConnectionPoint(iidIOCPShutdown, mShutdownCPoint)
			If mShutdownCPoint IsNot Nothing Then
				mShutdownCPoint.Advise(Me, mShutdownCookie)
			End If
		End Sub

		Public ReadOnly Property Connected() As Boolean
			Get
				Return mConnected
			End Get
		End Property

		''' <summary>
		''' While connected, the getter reads the locale back from the server on each access. The
		''' setter sends the value to the server before caching it, so a COM failure leaves the
		''' cached value unchanged.
		''' </summary>
		Public Property LocaleID() As Integer
			Get
				If Connected Then
					mOPCCommon.GetLocaleID(mLocaleID)
				End If
				Return mLocaleID
			End Get
			Set(ByVal Value As Integer)
				If Connected Then
					mOPCCommon.SetLocaleID(Value)
				End If
				mLocaleID = Value
			End Set
		End Property

		''' <summary>
		''' The getter returns only the cached name; the setter forwards the value to the server
		''' only while connected.
		''' </summary>
		Public Property ClientName() As String
			Get
				Return mClientName
			End Get
			Set(ByVal Value As String)
				If Connected Then
					mOPCCommon.SetClientName(Value)
				End If
				mClientName = Value
			End Set
		End Property

		Public Property AvailableFilters() As Integer
			Get
				Return mAvailableFilters
			End Get
			Set(ByVal Value As Integer)
				mAvailableFilters = Value
			End Set
		End Property
		''' <summary>
		''' The setter renames the assigned area to "__Base__", so the root keeps its fixed name
		''' whatever object is supplied.
		''' </summary>
		Public Property BaseArea() As Area
			Get
				Return mBaseArea
			End Get
			Set(ByVal Value As Area)
				mBaseArea = Value
				mBaseArea.Name = "__Base__"
			End Set
		End Property
		Public ReadOnly Property Categories() As CategoryCollection
			Get
				Return mCategories
			End Get
		End Property
		Public ReadOnly Property Conditions() As ConditionCollection
			Get
				Return mConditions
			End Get
		End Property

		Public ReadOnly Property Subscriptions() As SubscriptionCollection
			Get
				Return mSubscriptions
			End Get
		End Property

		<DefaultValue(CType(Nothing, String)), Browsable(False)> _
		Public Property SynchronizingObject() As ISynchronizeInvoke
			Get
				Return Me.mSynchronizingObject
			End Get
			Set(ByVal Value As ISynchronizeInvoke)
				Me.mSynchronizingObject = Value
			End Set
		End Property

		''' <summary>
		''' The server returns a count and a CoTaskMem block of locale IDs; for a count of 2 the
		''' array ids(0..1) is filled by Marshal.Copy and the block is freed. A null pointer or a
		''' count below 1 gives Nothing rather than an empty array, and a disconnected server
		''' throws.
		''' </summary>
		Public Function QueryAvailableLocaleIDs() As Integer()
			If Connected Then
				Dim ids As Integer()
				Dim count As Integer
				Dim IntPtr As IntPtr
				Try
					mOPCCommon.QueryAvailableLocaleIDs(count, IntPtr)
				Catch e As COMException
					Throw e
				End Try
				If IntPtr.Equals(IntPtr.Zero) Then
					Return Nothing
				End If
				If count < 1 Then
					Marshal.FreeCoTaskMem(IntPtr)
					Return Nothing
				End If
				ReDim ids(count - 1)
				Marshal.Copy(IntPtr, ids, 0, count)
				Marshal.FreeCoTaskMem(IntPtr)
				Return ids
			Else
				Throw New Exception(TestiDLL.ServerNonConnesso)
			End If
		End Function
		''' <summary>
		''' Asks the server, through the common interface, for the text of errorCode; COM errors are
		''' rethrown and a disconnected server throws.
		''' </summary>
		Public Function GetErrorString(ByVal errorCode As Integer, ByVal localeID As Integer) As String
			Dim errorString As String = Nothing
			If Connected Then
				Try
					mOPCCommon.GetErrorString(errorCode, errorString)
				Catch e As COMException
					Throw e
				End Try
			Else
				Throw New Exception(TestiDLL.ServerNonConnesso)
			End If
			Return errorString
		End Function
		''' <summary>
		''' Reading ServerState refreshes the status cache. Each known state maps to a localized
		''' text, and any unlisted value returns the same "not connected" text as a disconnected
		''' server.
		''' </summary>
		Function ServerStateToString() As String
			Dim ServerState As OPC_EVENT_SERVER_STATUS
			If Connected Then
				ServerState = Me.ServerState
				Select Case ServerState
					Case OPC_EVENT_SERVER_STATUS.RUNNING
						Return TestiDLL.InFunzione

					Case OPC_EVENT_SERVER_STATUS.FAILED
						Return TestiDLL.InErrore

					Case OPC_EVENT_SERVER_STATUS.NOCONFIG
						Return TestiDLL.NonConfigurato

					Case OPC_EVENT_SERVER_STATUS.SUSPENDED
						Return TestiDLL.Sospeso

					Case OPC_EVENT_SERVER_STATUS.TEST
						Return TestiDLL.ModalitàTest

					Case OPC_EVENT_SERVER_STATUS.COMM_FAULT
						Return TestiDLL.ComunicazioneErrore

						'indefinito
					Case Else
						Return TestiDLL.NonConnesso
				End Select
			Else
				Return TestiDLL.NonConnesso
			End If
		End Function
		Public ReadOnly Property GetConditionStateImplemented() As Boolean
			Get
				Return mGetConditionStateImplemented
			End Get
		End Property

		''' <summary>
		''' The browser is built on the current mOPCServer; getAreas, the caller in this class,
		''' disposes it when finished.
		''' </summary>
		Public Function CreateBrowser() As OPCBrowserAE
			If mConnected Then
				Try
					Dim browser As New OPCBrowserAE(mOPCServer)
					Return browser
				Catch ex As Exception
					Throw ex
				End Try
			Else
				Throw New Exception(TestiDLL.ServerNonConnesso)
			End If
		End Function
		''' <summary>
		''' GetStatus returns a pointer to a server-allocated status block. In a 64-bit process the
		''' block is read as SERVER_STATUS_64 and copied field by field into the 32-bit shape;
		''' otherwise it is read directly. Any exception is discarded, leaving serverStatus as the
		''' fresh default structure. Finally destroys and frees the block whenever the pointer is
		''' non-zero.
		''' </summary>
		Private Sub getStatus(ByRef serverStatus As SERVER_STATUS_32)
			Dim IntPtr As New IntPtr
			Try
				' Reset first, so a failed call leaves a default status (state 0) instead of the
				' previous values.
				serverStatus = New SERVER_STATUS_32
				Dim hr As Integer = mOPCServer.GetStatus(IntPtr)
				UtilityOPC.OPCErrorCheck(hr)
				' Size is the shared pointer-width member, so this tests the process bitness (8
				' bytes in 64-bit), not the pointer value held in the local.
				If IntPtr.Size = 8 Then
					Dim serverStatus64 As New SERVER_STATUS_64
					Marshal.PtrToStructure(IntPtr, serverStatus64)
					With serverStatus64
						serverStatus.ftStartTime = .ftStartTime
						serverStatus.ftCurrentTime = .ftCurrentTime
						serverStatus.ftLastUpdateTime = .ftLastUpdateTime
						serverStatus.dwServerState = .dwServerState
						serverStatus.wMajorVersion = .wMajorVersion
						serverStatus.wMinorVersion = .wMinorVersion
						serverStatus.wBuildNumber = .wBuildNumber
						serverStatus.szVendorInfo = .szVendorInfo
					End With
				Else
					'OPC_EVENT_SERVER_STATUS32
					Marshal.PtrToStructure(IntPtr, serverStatus)
				End If
			Catch ex As Exception
			Finally
				' The block is freed with the same layout used to read it, so the string fields
				' inside it are destroyed before the memory is returned.
				If Not IntPtr = IntPtr.Zero Then
					If IntPtr.Size = 8 Then
						Marshal.DestroyStructure(IntPtr, GetType(SERVER_STATUS_64))
					Else
						Marshal.DestroyStructure(IntPtr, GetType(SERVER_STATUS_32))
					End If
					Marshal.FreeCoTaskMem(IntPtr)
				End If
			End Try
		End Sub
		''' <summary>
		''' Every read calls getStatus, so this property also refreshes the values read by
		''' VendorInfo and the version properties; it returns 0 while disconnected.
		''' </summary>
		Public ReadOnly Property ServerState() As OPC_EVENT_SERVER_STATUS
			Get
				If Connected Then
					getStatus(mServerStatus)
					Return mServerStatus.dwServerState
				Else
					Return 0
				End If
			End Get
		End Property

		Public ReadOnly Property VendorInfo() As String
			Get
				If Connected Then
					Return mServerStatus.szVendorInfo
				Else
					Return Nothing
				End If
			End Get
		End Property

		''' <summary>
		''' Reinterprets the bytes of the stored value as an unsigned 16-bit number, so a stored -1
		''' reads as 65535 instead of failing a range conversion.
		''' </summary>
		Public ReadOnly Property BuildNumber() As UShort
			Get
				If Connected Then
					Return BitConverter.ToUInt16(BitConverter.GetBytes(mServerStatus.wBuildNumber), 0)
				Else
					Return 0
				End If
			End Get
		End Property
		Public ReadOnly Property MajorVersion() As Short
			Get
				If Connected Then
					Return mServerStatus.wMajorVersion
				Else
					Return 0
				End If
			End Get
		End Property
		Public ReadOnly Property MinorVersion() As Short
			Get
				If Connected Then
					Return mServerStatus.wMinorVersion
				Else
					Return 0
				End If
			End Get
		End Property
		''' <summary>
		''' Converts the cached FILETIME to local time without refreshing; it is DateTime.MinValue
		''' while disconnected.
		''' </summary>
		Public ReadOnly Property StartTime() As DateTime
			Get
				If Connected Then
					Return DateTime.FromFileTime(mServerStatus.ftStartTime)
				Else
					Return DateTime.MinValue
				End If
			End Get
		End Property
		''' <summary>
		''' Refreshes the status before converting, unlike StartTime.
		''' </summary>
		Public ReadOnly Property CurrentTime() As DateTime
			Get
				If Connected Then
					getStatus(mServerStatus)
					Return DateTime.FromFileTime(mServerStatus.ftCurrentTime)
				Else
					Return DateTime.MinValue
				End If
			End Get
		End Property
		Public ReadOnly Property LastUpdateTime() As DateTime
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
		''' Called by the server through the advised connection point. When SynchronizingObject
		''' requires it, the event is queued with BeginInvoke and the call returns without waiting;
		''' otherwise handlers run on the calling thread. Exceptions are swallowed so none propagate
		''' back into the COM call.
		''' </summary>
		Protected Sub ShutdownRequest(ByVal reason As String) Implements Common.IOPCShutdown.ShutdownRequest
			Dim args As ShutdownRequestEventArgs = New ShutdownRequestEventArgs(reason)
			Try
				If ShutdownRequestedEvent IsNot Nothing Then
					If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
						SynchronizingObject.BeginInvoke(ShutdownRequestedEvent, New Object() {Me, args})
					Else
						RaiseEvent ShutdownRequested(Me, args)
					End If
				End If
			Catch
			End Try
		End Sub
		''' <summary>
		''' Uses the same raise pattern as ShutdownRequest; Connect and Disconnect call it after
		''' changing mConnected, so handlers see the new value.
		''' </summary>
		Protected Friend Sub OnConnectedChanged(ByVal bConnected As Boolean)
			Dim args As ConnectedChangedEventArgs = New ConnectedChangedEventArgs(bConnected)
			Try
				If ConnectedChangedEvent IsNot Nothing Then
					If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
						SynchronizingObject.BeginInvoke(ConnectedChangedEvent, New Object() {Me, args})
					Else
						RaiseEvent ConnectedChanged(Me, args)
					End If
				End If
			Catch
			End Try
		End Sub
		''' <summary>
		''' Uses the same raise pattern; exceptions thrown by handlers are swallowed so reporting an
		''' error cannot raise another one.
		''' </summary>
		Protected Friend Sub OnError(ByVal ex As Exception)
			Dim args As System.IO.ErrorEventArgs = New System.IO.ErrorEventArgs(ex)
			Try
				If ErrorEvent IsNot Nothing Then
					If SynchronizingObject IsNot Nothing AndAlso SynchronizingObject.InvokeRequired Then
						SynchronizingObject.BeginInvoke(ErrorEvent, New Object() {Me, args})
					Else
						RaiseEvent [Error](Me, args)
					End If
				End If
			Catch
			End Try
		End Sub
#Region " Proprietà dichiarative "
		''' <summary>
		''' Nothing is stored as String.Empty, which Connect treats as the local machine.
		''' </summary>
		Public Property ServerNode() As String
			Get
				Return mNode
			End Get
			Set(ByVal Value As String)
				If String.IsNullOrEmpty(Value) Then
					mNode = String.Empty
				Else
					mNode = Value
				End If
			End Set
		End Property
		''' <summary>
		''' Clearing ServerName makes ToString fall back to the new ProgID.
		''' </summary>
		Public Property ServerNameProgID() As String
			Get
				Return mNome.ProgID
			End Get
			Set(ByVal Value As String)
				mNome.ProgID = Value

				mNome.ServerName = String.Empty
			End Set
		End Property
		Public ReadOnly Property ServerName() As String
			Get
				Return mNome.ServerName
			End Get
		End Property

		''' <summary>
		''' The getter returns the CLSID in braces and upper case. The setter parses with the Guid
		''' constructor, so a malformed string throws before mNome changes.
		''' </summary>
		Public Property ServerNameGUID() As String
			Get
				Return "{" + mNome.CLSID.ToString.ToUpper + "}"
			End Get

			Set(ByVal Value As String)
				Dim Guid As Guid = New Guid(Value)
				mNome.CLSID = Guid
				mNome.ServerName = String.Empty
			End Set
		End Property
		''' <summary>
		''' With ServerName empty, ProgID "Vendor.AE.1" and node "host", the result is "Vendor.AE.1
		''' (host)"; with an empty node it is just "Vendor.AE.1".
		''' </summary>
		Public Overrides Function ToString() As String
			Dim serverName As String = mNome.ServerName
			If String.IsNullOrEmpty(serverName) Then
				serverName = mNome.ProgID
			End If
			If String.IsNullOrEmpty(mNode) Then
				Return serverName
			End If
			Return serverName & " (" & mNode & ")"
		End Function
#End Region
#Region "Connect/Disconnect"
		Public Sub Connect()
			Connect(False)
		End Sub

		''' <summary>
		''' When already connected, the creation steps are skipped but UpdateCategoriesAreas still
		''' runs, so calling Connect again rebuilds the categories, areas and conditions.
		''' </summary>
		Public Sub Connect(ByVal all As Boolean)
			If Not Connected Then
				' Under Mono, COM activation is not available: the server is created by its ProgID.
				If Type.GetType("Mono.Runtime") IsNot Nothing Then
					mOPCserverObj = CreateObject(ServerNameProgID)
				Else
				Dim serverType As Type = Nothing
				'Ricerca del server
				If mNome.CLSIDIsValid Then
					If String.IsNullOrEmpty(ServerNode) Then
						serverType = Type.GetTypeFromCLSID(mNome.CLSID, True)
					Else
						serverType = Type.GetTypeFromCLSID(mNome.CLSID, ServerNode, True)
					End If
				Else
					'Ricerche le classi alternative (CLSID List)
					Dim clsid As New Guid
					' A lookup failure is only reported through Error; clsid stays empty and the
					' code falls back to resolving by ProgID.
					Try
						clsid = OPCServerBrowser.GetCLSIDFromProgID(mNome.ProgID, ServerNode)
					Catch ex As Exception
						Me.OnError(ex)
					End Try
					If Not clsid = System.Guid.Empty Then
						'Fondamentale perchè in affterior sary consultato il valore di ProgID
						mNome.CLSID = clsid
						If String.IsNullOrEmpty(ServerNode) Then
							serverType = Type.GetTypeFromCLSID(mNome.CLSID, True)
						Else
							serverType = Type.GetTypeFromCLSID(mNome.CLSID, ServerNode, True)
						End If
					Else
						If String.IsNullOrEmpty(ServerNode) Then
							serverType = Type.GetTypeFromProgID(ServerNameProgID, True)
						Else
							serverType = Type.GetTypeFromProgID(ServerNameProgID, ServerNode, True)
						End If
					End If
				End If
				'Creazione server object
				mOPCserverObj = Activator.CreateInstance(serverType)
				End If
				'Cast del server object
				mOPCServer = CType(mOPCserverObj, IOPCEventServer)
				If mOPCServer Is Nothing Then
					Marshal.ThrowExceptionForHR(&H80040200)
				End If
				'Cast dell'oggetto OPCCommon
				mOPCCommon = CType(mOPCserverObj, Landador.OPC.Common.IOPCCommon)
				'Advise del Connection Point
				Try
					' A failure to advise the shutdown point is reported through Error and the
					' connection continues without shutdown notifications.
					mPointContainer = CType(mOPCserverObj, IConnectionPointContainer)
					adviseIOPCShutdown()
				Catch ex As Exception
					Me.OnError(ex)
				End Try
				Threading.Thread.Sleep(500)
				' This first read fills mServerStatus, so VendorInfo, the version properties and
				' StartTime have values once mConnected is True.
				getStatus(mServerStatus)
				mConnected = True
				Me.OnConnectedChanged(mConnected)
			End If
			UpdateCategoriesAreas()
		End Sub
		''' <summary>
		''' Categories are loaded before areas because getConditions, reached from getAreas, looks
		''' up each condition's category in mCategories. Exceptions from the query methods are not
		''' caught here, so Connect can throw after mConnected is already True.
		''' </summary>
		Public Sub UpdateCategoriesAreas()
			If mConnected Then
				mAvailableFilters = queryAvailableFilters()
				getCategories()
				getAreas()
			End If
		End Sub

		''' <summary>
		''' Subscriptions are stopped first, while the server reference is still valid; a failure on
		''' one is reported and the loop continues. mOPCServer is cleared only after
		''' disconnectCommon has released the other references.
		''' </summary>
		Public Sub Disconnect()
			If Connected Then
				'Stop Sottoscrizioni
				For Each sottoscrizione As Subscription In mSubscriptions
					Try
						sottoscrizione.SetStatus(Common.ConnectionState.Stopped)
					Catch ex As Exception
						Me.OnError(ex)
					End Try
				Next

				disconnectCommon()

				mOPCServer = Nothing
				mConnected = False
				Me.OnConnectedChanged(mConnected)
			End If
		End Sub
		''' <summary>
		''' Unadvise runs only for a non-zero cookie, and its failure is reported without stopping
		''' the release of the connection point and the server object.
		''' </summary>
		Private Sub disconnectCommon()
			'Unadvise del CP ed eliminazione handle
			If mShutdownCPoint IsNot Nothing Then
				If mShutdownCookie <> 0 Then
					Try
						mShutdownCPoint.Unadvise(mShutdownCookie)
					Catch ex As Exception
						Me.OnError(ex)
					End Try
					mShutdownCookie = 0
				End If
				UtilityOPC.ReleaseServer(mShutdownCPoint)
				mShutdownCPoint = Nothing
			End If
			mPointContainer = Nothing
			'Rilascio degli oggetti
			mOPCCommon = Nothing
			If mOPCserverObj IsNot Nothing Then
				UtilityOPC.ReleaseServer(mOPCserverObj)
				mOPCserverObj = Nothing
			End If
		End Sub
#End Region
#Region "Categorie e Attributi"
		''' <summary>
		''' Returns the filter mask reported by the server; the lock serialises this call with the
		''' other server queries.
		''' </summary>
		Private Function queryAvailableFilters() As Integer
			SyncLock (Me)
				If mOPCServer Is Nothing Then
					Throw New Exception("Server not connected")
				End If
				Dim dwFilterMask As Integer = 0
				Try
					mOPCServer.QueryAvailableFilters(dwFilterMask)
				Catch ex As COMException
					Throw New OPCException(ex.ErrorCode)
				End Try
				Return dwFilterMask
			End SyncLock
		End Function
		''' <summary>
		''' The server fills a count, an array of category IDs and an array of description strings;
		''' both arrays are copied through the UtilityOPC helpers with True as the last argument.
		''' For a count of 3, Category(description(i), id(i), eventType) is built for i = 0 to 2. A
		''' zero count returns an empty array without reading the pointers.
		''' </summary>
		Public Function queryEventCategories(ByVal eventType As EventType) As Category()
			SyncLock (Me)
				If mOPCServer Is Nothing Then
					Throw New Exception("Server not connected")
				End If
				Dim dwCount As Integer = 0
				Dim pdwEventCategories As IntPtr = IntPtr.Zero
				Dim ppszEventCategoryDescriptions As IntPtr = IntPtr.Zero
				Try
					mOPCServer.QueryEventCategories(eventType, dwCount, pdwEventCategories, ppszEventCategoryDescriptions)
				Catch ex As COMException
					Throw New OPCException(ex.ErrorCode)
				End Try
				If dwCount = 0 Then
					Return New Category() {}
				End If
				Dim eventCategories As Integer() = UtilityOPC.GetInt32s(pdwEventCategories, dwCount, True)
				Dim eventCategoryDescriptions As String() = UtilityOPC.GetUnicodeStrings(ppszEventCategoryDescriptions, dwCount, True)
				Dim resultCategories(dwCount - 1) As Category
				Dim i As Integer = 0
				For i = 0 To dwCount - 1
					resultCategories(i) = New Category(eventCategoryDescriptions(i), eventCategories(i), eventType)
				Next
				Return resultCategories
			End SyncLock
		End Function
		''' <summary>
		''' The server returns IDs, description strings and Int16 type codes in three parallel
		''' arrays of dwCount entries; each Attribute pairs the entries at the same index. A zero
		''' count returns an empty array.
		''' </summary>
		Public Function queryEventAttributes(ByVal eventCategory As Integer) As Attribute()
			SyncLock (Me)
				If mOPCServer Is Nothing Then
					Throw New Exception("Server not connected")
				End If
				Dim dwCount As Integer = 0
				Dim ppszAttributeIDs As IntPtr = IntPtr.Zero
				Dim pdwAttributeIDs As IntPtr = IntPtr.Zero
				Dim ppvtAttributeTypes As IntPtr = IntPtr.Zero
				Try
					mOPCServer.QueryEventAttributes(eventCategory, dwCount, pdwAttributeIDs, ppszAttributeIDs, ppvtAttributeTypes)
				Catch ex As COMException
					Throw New OPCException(ex.ErrorCode)
				End Try
				If dwCount = 0 Then
					Return New Landador.OPC.AE.Attribute() {}
				End If
				Dim attributeIDs As Integer() = UtilityOPC.GetInt32s(pdwAttributeIDs, dwCount, True)
				Dim attributeDescriptions As String() = UtilityOPC.GetUnicodeStrings(ppszAttributeIDs, dwCount, True)
				Dim pvtAttributeTypes As Int16() = UtilityOPC.GetInt16s(ppvtAttributeTypes, dwCount, True)
				Dim attributes(dwCount - 1) As Landador.OPC.AE.Attribute

				Dim i As Integer = 0
				For i = 0 To dwCount - 1
					attributes(i) = New Landador.OPC.AE.Attribute(attributeDescriptions(i), attributeIDs(i), pvtAttributeTypes(i))
				Next
				Return attributes
			End SyncLock
		End Function
#End Region
#Region "Condition e Subcondition"
		''' <summary>
		''' Each acknowledgement is split into parallel arrays of source, condition, FILETIME active
		''' time and cookie, and all are sent in one server call. The per-entry result codes are
		''' reinterpreted as unsigned, so -1 becomes 4294967295. A Nothing or empty input returns an
		''' empty array without calling the server, though the connection check still runs first.
		''' </summary>
		Friend Function AcknowledgeCondition(ByVal acknowledgerID As String, ByVal comment As String, ByVal acknowledgements As EventAcknowledgement()) As UInt32()
			SyncLock (Me)
				If mOPCServer Is Nothing Then
					Throw New Exception("Server not connected")
				End If
				If acknowledgements Is Nothing OrElse acknowledgements.Length = 0 Then
					Return New UInteger() {}
				End If
				Dim conditionCount As Integer = acknowledgements.Length
				Dim pszSourceName(conditionCount - 1) As String
				Dim pszConditionName(conditionCount - 1) As String
				Dim ftActiveTime(conditionCount - 1) As Int64
				Dim dwCookie(conditionCount - 1) As Integer
				Dim i As Integer = 0
				For i = 0 To conditionCount - 1
					pszSourceName(i) = acknowledgements(i).SourceName
					pszConditionName(i) = acknowledgements(i).ConditionName
					ftActiveTime(i) = acknowledgements(i).ActiveTime.ToFileTime()
					dwCookie(i) = acknowledgements(i).Cookie
				Next i
				Dim pErrors As IntPtr = IntPtr.Zero
				Try
					' Make server call
					mOPCServer.AckCondition(acknowledgements.Length, acknowledgerID, comment, pszSourceName, pszConditionName, ftActiveTime, dwCookie, pErrors)
				Catch ex As COMException
					Throw New OPCException(ex.ErrorCode)
				End Try
				Dim errors As Integer() = UtilityOPC.GetInt32s(pErrors, conditionCount, True)
				Dim erroriUI(conditionCount - 1) As UInteger
				For i = 0 To conditionCount - 1
					erroriUI(i) = BitConverter.ToUInt32(BitConverter.GetBytes(errors(i)), 0)
				Next i
				Return erroriUI
			End SyncLock
		End Function
		''' <summary>
		''' Lists the condition names for a source, given its qualified name; a zero count returns
		''' an empty array.
		''' </summary>
		Public Function QuerySourceConditions(ByVal sourceName As String) As String()
			SyncLock (Me)
				If mOPCServer Is Nothing Then
					Throw New Exception("Server not connected")
				End If
				Dim dwCount As Integer = 0
				Dim ppszConditionNames As IntPtr = IntPtr.Zero
				Try
					mOPCServer.QuerySourceConditions(sourceName, dwCount, ppszConditionNames)
				Catch ex As COMException
					Throw New OPCException(ex.ErrorCode)
				End Try
				If dwCount = 0 Then
					Return New String() {}
				End If
				Dim conditionNames As String() = UtilityOPC.GetUnicodeStrings(ppszConditionNames, dwCount, True)
				Return conditionNames
			End SyncLock
		End Function
		''' <summary>
		''' Asks the server for the subcondition names of a condition name; a zero count returns an
		''' empty array.
		''' </summary>
		Public Function QuerySubSourceConditions(ByVal conditionName As String) As String()
			SyncLock (Me)
				If mOPCServer Is Nothing Then
					Throw New Exception("Server not connected")
				End If
				Dim dwSubConditionCount As Integer = 0
				Dim ppszSubConditionNames As IntPtr = IntPtr.Zero
				Try
					mOPCServer.QuerySubConditionNames(conditionName, dwSubConditionCount, ppszSubConditionNames)
				Catch ex As COMException
					Throw New OPCException(ex.ErrorCode)
				End Try
				If dwSubConditionCount = 0 Then
					Return New String() {}
				End If
				' convert returned data into string[]
				Dim subConditionNames As String() = UtilityOPC.GetUnicodeStrings(ppszSubConditionNames, dwSubConditionCount, True)
				' ritorna la lista di sottocondizioni di una data condizione
				Return subConditionNames
			End SyncLock
		End Function
		''' <summary>
		''' Lists the condition names of one event category; getCategories calls it for each
		''' condition-type category.
		''' </summary>
		Public Function QueryConditionNames(ByVal eventCategory As Integer) As String()
			SyncLock (Me)
				If mOPCServer Is Nothing Then
					Throw New Exception("Server not connected")
				End If
				Dim dwConditionNames As Integer = 0
				Dim ppszConditionNames As IntPtr = IntPtr.Zero
				Try
					mOPCServer.QueryConditionNames(eventCategory, dwConditionNames, ppszConditionNames)
				Catch ex As COMException
					Throw New OPCException(ex.ErrorCode)
				End Try
				If dwConditionNames = 0 Then
					Return New String() {}
				End If
				' convert returned condition names to string[]
				Dim conditionNames As String() = UtilityOPC.GetUnicodeStrings(ppszConditionNames, dwConditionNames, True)
				Return conditionNames
			End SyncLock
		End Function

#End Region
		''' <summary>
		''' Clears the categories, then fills them with the simple, tracking and condition
		''' categories in that order. Every category gets its attributes, and condition categories
		''' also get their condition names, each with its subcondition names. Query exceptions
		''' propagate to the caller.
		''' </summary>
		Private Sub getCategories()
			With mCategories
				.Clear()
				'Get tutte le categories
				.AddRange(queryEventCategories(EventType.Simple))
				.AddRange(queryEventCategories(EventType.Tracking))
				.AddRange(queryEventCategories(EventType.Condition))

				For Each cat As Category In mCategories.Values
					'Get degli attributi
					cat.Attributes.AddRange(queryEventAttributes(cat.ID))
					'Se è una condizione ?
					If cat.EventType = EventType.Condition Then
						'Get di tutte le condizioni
						Dim sourceConditionName As String
						For Each sourceConditionName In QueryConditionNames(cat.ID)
							Dim condName As New ConditionName(sourceConditionName)
							condName.CategoryID = cat.ID
							cat.Conditions.Add(condName)
							'Get delle sottocondizioni 
							Dim subSourceConditionName As String
							For Each subSourceConditionName In QuerySubSourceConditions(condName.Name)
								Dim subCondName As New SubconditionName(subSourceConditionName)
								condName.SubConditions.Add(subCondName)
							Next
						Next
					End If
				Next
			End With
		End Sub
		''' <summary>
		''' Positions a new browser at the root and clears the base area and mConditions before the
		''' recursive walk. Any failure is reported through Error, so the tree may be left partly
		''' filled; Finally always disposes the browser.
		''' </summary>
		Private Sub getAreas()
			Dim browser As OPCBrowserAE = Nothing
			Try
				browser = CreateBrowser()
				browser.MoveToRoot()
				mBaseArea.Areas.Clear()
				mBaseArea.Sources.Clear()
				mConditions.Clear()
				getAreas(browser, mBaseArea)
			Catch ex As Exception
				Me.OnError(ex)
			Finally
				If browser IsNot Nothing Then
					browser.Dispose()
				End If
			End Try
		End Sub
		''' <summary>
		''' Adds all child areas, then each source along with its conditions, and only then descends
		''' into each child area. The MoveDown/MoveUp pair around each recursive call keeps the
		''' browser's position matched to parentArea.
		''' </summary>
		Private Sub getAreas(ByVal browser As OPCBrowserAE, ByVal parentArea As Area)
			Dim listaAree As List(Of String) = browser.GetAreas
			Dim i As Integer
			For i = 0 To listaAree.Count - 1
				Dim a As New Area(listaAree(i))
				a.QualifiedName = browser.GetQualifiedAreaName(listaAree(i))
				parentArea.Areas.Add(a)
			Next
			listaAree = browser.GetSources
			For i = 0 To listaAree.Count - 1
				Dim s As New Source(listaAree(i))
				s.QualifiedName = browser.GetQualifiedSourceName(listaAree(i))
				parentArea.Sources.Add(s)
				getConditions(s)
			Next
			For Each a As Area In parentArea.Areas
				'espando ogni branch
				browser.MoveDown(a.Name)
				Me.getAreas(browser, a)
				browser.MoveUp()
			Next
		End Sub
		''' <summary>
		''' For each condition on the source, subconditions are attached and the first condition
		''' category listing the same name supplies the CategoryID; if none matches, the ID stays at
		''' its ConditionName default. A condition name shared by two sources yields two entries in
		''' mConditions.
		''' </summary>
		Private Sub getConditions(ByVal src As Source)
			Dim listaSourceConditions As String() = QuerySourceConditions(src.QualifiedName)
			Dim i As Integer
			For i = 0 To listaSourceConditions.Length - 1
				Dim condName As New ConditionName(listaSourceConditions(i))
				src.Conditions.Add(condName)
				getSubConditions(condName)
				'Cerca categoria
				Dim cat As Category = Nothing
				Dim found As Boolean = False
				' Exit For leaves only the inner loop; the found flag then stops the outer loop at
				' the first match.
				For Each cat In mCategories.Values
					If cat.EventType = EventType.Condition Then
						For Each cond As ConditionName In cat.Conditions
							If cond.Name = condName.Name Then
								condName.CategoryID = cat.ID
								found = True
								Exit For
							End If
						Next
					End If
					If found Then Exit For
				Next
				Dim newCond As New Condition
				newCond.Name = condName.Name
				newCond.Source = src.QualifiedName
				newCond.CategoryID = condName.CategoryID
				mConditions.Add(newCond)
			Next
		End Sub
		''' <summary>
		''' Fills condName's subconditions from the server's names for that condition name, adding
		''' to any already present.
		''' </summary>
		Private Sub getSubConditions(ByVal condName As ConditionName)
			Dim listaSubSourceConditions As String() = QuerySubSourceConditions(condName.Name)
			Dim i As Integer
			For i = 0 To listaSubSourceConditions.Length - 1
				Dim subCondName As New SubconditionName(listaSubSourceConditions(i))
				condName.SubConditions.Add(subCondName)
			Next
		End Sub
		''' <summary>
		''' Requests the values of the category's attribute IDs, or none when the condition has no
		''' category. NotImplementedException and other non-COM exceptions clear
		''' mGetConditionStateImplemented before being rethrown, while COM errors become
		''' OPCException and leave the flag set. The result is decoded with the layout that matches
		''' the pointer width, then "State" is announced.
		''' </summary>
		Friend Sub getConditionState(ByVal cond As Condition)
			SyncLock (Me)
				If mOPCServer Is Nothing Then
					Throw New Exception("Server not connected")
				End If
				Dim ppConditionState As IntPtr = IntPtr.Zero
				Dim attributesIDs As Integer() = New Integer() {}
				Try
					If Not cond.Category Is Nothing Then
						'Attributi richiesti
						attributesIDs = cond.Category.AttributeIDs.ToArray
					End If

					mOPCServer.GetConditionState(cond.Source, cond.Name, attributesIDs.Length, attributesIDs, ppConditionState)
				Catch ex As NotImplementedException
					mGetConditionStateImplemented = False
					Throw ex
				Catch ex As COMException
					Throw New OPCException(ex.ErrorCode)
				Catch ex As Exception
					mGetConditionStateImplemented = False
					Throw ex
				End Try
				If IntPtr.Size = 8 Then
					getCondition64(cond, ppConditionState, True)
				Else
					getCondition32(cond, ppConditionState, True)
				End If
				cond.OnNotifyPropertyChanged("State")

			End SyncLock
		End Sub
		''' <summary>
		''' Copies the server's state block into cond, turning null subcondition strings into empty
		''' strings. The subcondition arrays are read using dwNumSCs, and the attribute values using
		''' dwNumEventAttrs. With deallocate set, the nested arrays go through the helpers with that
		''' flag, then the structure's strings are destroyed and the block is freed, and pInput is
		''' zeroed through ByRef.
		''' </summary>
		Private Sub getCondition32(ByVal cond As Condition, ByRef pInput As IntPtr, ByVal deallocate As Boolean)
			If Not pInput.Equals(IntPtr.Zero) Then
				Dim opcConditionState As OPC_CONDITION_STATE_32 = CType(Marshal.PtrToStructure(pInput, GetType(OPC_CONDITION_STATE_32)), OPC_CONDITION_STATE_32)
				With cond
					.State = opcConditionState.wState
					.Quality = opcConditionState.wQuality
					.Comment = opcConditionState.szComment
					.AcknowledgerID = opcConditionState.szAcknowledgerID
					.CondLastActive = DateTime.FromFileTime(opcConditionState.ftCondLastActive)
					.CondLastInactive = DateTime.FromFileTime(opcConditionState.ftCondLastInactive)
					.SubCondLastActive = DateTime.FromFileTime(opcConditionState.ftSubCondLastActive)
					.LastAckTime = DateTime.FromFileTime(opcConditionState.ftLastAckTime)
					'Sottocondizione corrente
					If String.IsNullOrEmpty(opcConditionState.szActiveSubCondition) Then
						.ActiveSubcondition = String.Empty
					Else
						.ActiveSubcondition = opcConditionState.szActiveSubCondition
					End If
					If String.IsNullOrEmpty(opcConditionState.szASCDefinition) Then
						.SubconditionDefinition = String.Empty
					Else
						.SubconditionDefinition = opcConditionState.szASCDefinition
					End If
					' A reported severity of 0 is stored as 1, while any other value such as 500
					' is kept as is.
					If opcConditionState.dwASCSeverity = 0 Then
						.Severity = 1
					Else
						.Severity = opcConditionState.dwASCSeverity
					End If
					If String.IsNullOrEmpty(opcConditionState.szASCDescription) Then
						.SubconditionDescription = String.Empty
					Else
						.SubconditionDescription = opcConditionState.szASCDescription
					End If
					' Get di nomi, descrizioni, definizioni e gravità delle sottocondizioni

					Dim scNames As String() = UtilityOPC.GetUnicodeStrings(opcConditionState.pszSCNames, opcConditionState.dwNumSCs, deallocate)
					Dim scSeverities As Integer() = UtilityOPC.GetInt32s(opcConditionState.pdwSCSeverities, opcConditionState.dwNumSCs, deallocate)
					Dim scDefinitions As String() = UtilityOPC.GetUnicodeStrings(opcConditionState.pszSCDefinitions, opcConditionState.dwNumSCs, deallocate)
					Dim scDescriptions As String() = UtilityOPC.GetUnicodeStrings(opcConditionState.pszSCDescriptions, opcConditionState.dwNumSCs, deallocate)
					.SubConditions.Clear()
					Dim i As Integer
					If opcConditionState.dwNumSCs > 0 Then
						For i = 0 To scNames.Length - 1
							Dim sottocondizione As New Landador.OPC.AE.SubCondition
							With sottocondizione
								.Name = scNames(i)
								.Severity = scSeverities(i)
								.Definition = scDefinitions(i)
								.Description = scDescriptions(i)
							End With
							.SubConditions.Add(sottocondizione)
						Next
					End If
					' Get dei valori attributi evento correnti
					Dim eventAttributes As Object() = UtilityOPC.GetVARIANTs(opcConditionState.pEventAttributes, opcConditionState.dwNumEventAttrs, deallocate)
					Dim errors As Integer() = UtilityOPC.GetInt32s(opcConditionState.pErrors, opcConditionState.dwNumEventAttrs, deallocate)
					.AttributesValue.Clear()
					If opcConditionState.dwNumEventAttrs > 0 Then
						' Value i is paired with cond.Category.Attributes(i).ID, so it relies on
						' the server answering in the order of the IDs sent by getConditionState.
						For i = 0 To eventAttributes.Length - 1
							Dim attributo As New AttributeValue
							With attributo
								.ID = cond.Category.Attributes(i).ID
								.Value = eventAttributes(i)
								.ResultID = errors(i)
							End With
							.AttributesValue.Add(attributo)
						Next
					End If
					' Removes allocated structure
					If deallocate Then Marshal.DestroyStructure(pInput, GetType(OPC_CONDITION_STATE_32))
				End With
				' libera il blocco allocato da OPC Server 
				If deallocate Then
					Marshal.FreeCoTaskMem(pInput)
					pInput = IntPtr.Zero
				End If
			End If
		End Sub
		''' <summary>
		''' Same as getCondition32 for the 64-bit layout.
		''' </summary>
		Private Sub getCondition64(ByVal cond As Condition, ByRef pInput As IntPtr, ByVal deallocate As Boolean)
			' A zero pointer leaves cond untouched; otherwise the field mapping and the
			' zero-severity rule match the 32-bit routine.
			If Not pInput = IntPtr.Zero Then
				' copy data into managed area
				Dim opcCondition As OPC_CONDITION_STATE_64 = DirectCast(Marshal.PtrToStructure(pInput, GetType(OPC_CONDITION_STATE_64)), OPC_CONDITION_STATE_64)
				With cond
					' stato della condizione
					.State = opcCondition.wState
					If String.IsNullOrEmpty(opcCondition.szActiveSubCondition) Then
						.ActiveSubcondition = String.Empty
					Else
						.ActiveSubcondition = opcCondition.szActiveSubCondition
					End If
					If String.IsNullOrEmpty(opcCondition.szASCDefinition) Then
						.SubconditionDefinition = String.Empty
					Else
						.SubconditionDefinition = opcCondition.szASCDefinition
					End If
					If opcCondition.dwASCSeverity = 0 Then
						.Severity = 1
					Else
						.Severity = opcCondition.dwASCSeverity
					End If
					If String.IsNullOrEmpty(opcCondition.szASCDescription) Then
						.SubconditionDescription = String.Empty
					Else
						.SubconditionDescription = opcCondition.szASCDescription
					End If
					.Quality = opcCondition.wQuality
					.LastAckTime = DateTime.FromFileTime(opcCondition.ftLastAckTime)
					.SubCondLastActive = DateTime.FromFileTime(opcCondition.ftSubCondLastActive)
					.CondLastActive = DateTime.FromFileTime(opcCondition.ftCondLastActive)
					.CondLastInactive = DateTime.FromFileTime(opcCondition.ftCondLastInactive)
					.AcknowledgerID = opcCondition.szAcknowledgerID
					.Comment = opcCondition.szComment
					' Get di nomi, descrizioni, definizioni e gravità delle sottocondizioni
					Dim scNames As String() = UtilityOPC.GetUnicodeStrings(opcCondition.pszSCNames, opcCondition.dwNumSCs, deallocate)
					Dim scSeverities As Integer() = UtilityOPC.GetInt32s(opcCondition.pdwSCSeverities, opcCondition.dwNumSCs, deallocate)
					Dim scDefinitions As String() = UtilityOPC.GetUnicodeStrings(opcCondition.pszSCDefinitions, opcCondition.dwNumSCs, deallocate)
					Dim scDescriptions As String() = UtilityOPC.GetUnicodeStrings(opcCondition.pszSCDescriptions, opcCondition.dwNumSCs, deallocate)
					.SubConditions.Clear()
					If opcCondition.dwNumSCs > 0 Then
						For i As Integer = 0 To scNames.Length - 1
							Dim sottocondizione As New SubCondition
							With sottocondizione
								.Name = scNames(i)
								.Severity = scSeverities(i)
								.Definition = scDefinitions(i)
								.Description = scDescriptions(i)
							End With
							.SubConditions.Add(sottocondizione)
						Next
					End If
					' Get dei valori attributo correnti degli eventi
					Dim eventAttributes As Object() = UtilityOPC.GetVARIANTs(opcCondition.pEventAttributes, opcCondition.dwNumEventAttrs, deallocate)
					Dim errors As Integer() = UtilityOPC.GetInt32s(opcCondition.pErrors, opcCondition.dwNumEventAttrs, deallocate)
					.AttributesValue.Clear()
					If opcCondition.dwNumEventAttrs > 0 Then
						For i As Integer = 0 To eventAttributes.Length - 1
							Dim attributo As New AttributeValue
							With attributo
								' As in the 32-bit routine, values are matched to category
								' attributes by position.
								.ID = cond.Category.Attributes(i).ID
								.Value = eventAttributes(i)
								.ResultID = errors(i)
							End With
							.AttributesValue.Add(attributo)
						Next
					End If
					' Dealloca struttura allocata condition state
					If deallocate Then Marshal.DestroyStructure(pInput, GetType(OPC_CONDITION_STATE_64))
				End With
				' libera memory block allocated by OPC server
				If deallocate Then
					' The block is freed and the caller's pointer zeroed only when deallocate is
					' True.
					Marshal.FreeCoTaskMem(pInput)
					pInput = IntPtr.Zero
				End If
			End If
		End Sub
	End Class
End Namespace
