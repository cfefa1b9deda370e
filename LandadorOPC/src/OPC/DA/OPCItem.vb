' Represents one OPC DA item inside an OPCGroup and keeps a local copy of its value, quality,
' timestamp and the attributes the server assigns. The Status property drives its life cycle:
' moving from Stopped to Connected or Started adds the item to the server through the parent
' group, moving back to Stopped removes it, and switching between Connected and Started only
' toggles the server-side active flag. New samples arrive through OnUpdated, which stores them and
' raises Updated. Updated and StatusChanged are marshalled through the group's SynchronizingObject
' when it needs another thread. Reads and writes are passed to the parent group as one-element
' batches.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Namespace OPC.DA
''' <summary>
''' Carries one sample exactly as passed to OnUpdated, including the incoming value even when the
''' error code marks a failure, so handlers should look at Error before trusting ItemValue.
''' </summary>
Public Class UpdatedEventArgs
    Inherits EventArgs
    Private ReadOnly mError As Integer
    Private ReadOnly mTimeStamp As DateTime
    Private ReadOnly mQuality As Short
    Private ReadOnly mItemValue As Object
    Public ReadOnly Property ItemValue() As Object
        Get
            Return mItemValue
        End Get
    End Property
    Public ReadOnly Property Quality() As Short
        Get
            Return mQuality
        End Get
    End Property
    Public ReadOnly Property TimeStamp() As DateTime
        Get
            Return mTimeStamp
        End Get
    End Property
    Public ReadOnly Property [Error]() As Integer
        Get
            Return mError
        End Get
    End Property
    ''' <summary>
    ''' Friend, so only this assembly builds these arguments; OnUpdated passes the timestamp it has
    ''' just stored in the item.
    ''' </summary>
    Friend Sub New(ByVal itemValue As Object, ByVal quality As Short, ByVal timeStamp As DateTime, ByVal [error] As Integer)
        Me.mError = [error]
        Me.mTimeStamp = timeStamp
        Me.mQuality = quality
        Me.mItemValue = itemValue
    End Sub
End Class
''' <summary>
''' Holds the state the item has just entered, as passed to OnStatusChanged.
''' </summary>
Public Class StatusChangedEventArgs
    Inherits EventArgs
    Private ReadOnly mStatus As Common.ConnectionState
    Public ReadOnly Property Status() As Common.ConnectionState
        Get
            Return mStatus
        End Get
    End Property
    Friend Sub New(ByVal status As Common.ConnectionState)
        Me.mStatus = status
    End Sub
End Class
''' <summary>
''' Constructors are Friend, so items are created inside the assembly, for instance by
''' OPCItemCollection.Add; a new item starts Stopped and is not known to the server until Status
''' changes.
''' </summary>
Public Class OPCItem
    Implements IDisposable

    'constructors/destructors
#Region "Constructors"
    Friend Sub New(ByVal itemID As String, ByVal group As OPCGroup)
        ' -1 tells the other constructor to draw a fresh handle from the shared counter instead of
        ' using a caller-supplied one.
        MyClass.New(itemID, group, -1)
    End Sub
    Friend Sub New(ByVal itemID As String, ByVal group As OPCGroup, ByVal clientHandle As Integer)
        mItemID = itemID
        mParent = group
        If clientHandle = -1 Then
            mClientHandle = getHandle()
        Else
            ' A larger explicit handle raises the counter so later generated handles stay above
            ' it; e.g. with the counter at 3, passing 10 sets it to 10 and the next generated
            ' handle is 11. A smaller one is not checked against handles in use here; the keyed
            ' collection rejects a duplicate when the item is added.
            If clientHandle > sHandleCount Then sHandleCount = clientHandle
            mClientHandle = clientHandle
        End If
    End Sub
#End Region

    '*******************************************************************
    '* local vars
    '*******************************************************************
    Private mItemID As String
    Private mParent As OPCGroup
    ''' <summary>
    ''' Friend, so code elsewhere in the assembly can read or set the state directly without the
    ''' server calls of the Status setter; disconnect writes it this way.
    ''' </summary>
    Friend mStatus As Common.ConnectionState
    Private mAccessPath As String = String.Empty
    Private mAccessRights As OPC_ACCESS_RIGHTS
    Private mCanonicalDataType As VarEnum
    ''' <summary>
    ''' The handle the server echoes back in data callbacks, and, as a string, the key of this item
    ''' in the parent's Items collection.
    ''' </summary>
    Friend mClientHandle As Integer
    Private ReadOnly mEUInfo As Object
    Private ReadOnly mEUType As Short
    Private mIsActive As Boolean = True
    Private mQuality As Short = &H40
    Private mRequestedDataType As VarEnum
    ''' <summary>
    ''' Assigned by the server in connect and reset to 0 in disconnect; every server call made by
    ''' the setters identifies the item with it.
    ''' </summary>
    Friend mServerHandle As Integer
    Private mTimeStamp As DateTime
    Private mValue As Object
    Private mUserData As Object

    '*******************************************************************
    '* Standard Methods
    '*******************************************************************
#Region "Standard Functions"
    ''' <summary>
    ''' Shared by every OPCItem in the process, so generated client handles do not repeat across
    ''' groups.
    ''' </summary>
    Private Shared sHandleCount As Integer = 0

    ''' <summary>
    ''' Increments before returning, so the first generated handle is 1 and the sentinel -1 is never
    ''' produced.
    ''' </summary>
    Private Shared Function getHandle() As Integer
        sHandleCount = sHandleCount + 1
        Return sHandleCount
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Disposing only moves the item to Stopped; through the Status setter this removes it from
        ' the server when it was Connected or Started. The item stays in its collection.
        If Not Me.disposedValue Then
            If disposing Then
            End If
            Me.Status = Common.ConnectionState.Stopped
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
#End Region

    '*******************************************************************
    '* Standard events
    '*******************************************************************
    Public Event Updated As UpdatedEventHandler
    Public Event StatusChanged As StatusChangedEventHandler

    '*******************************************************************
    '* Standard properties
    '*******************************************************************
#Region "Standard Properties"
    Public Property ItemID() As String
        Get
            Return mItemID
        End Get
        Set(ByVal Value As String)
            ' Changing the ID of a live item removes it from the server and adds it again under
            ' the new ID by stopping and then restoring the previous state, which also yields a
            ' new server handle; on a Stopped item nothing is sent.
            Dim mStatus As Common.ConnectionState = Me.Status
            Me.Status = Common.ConnectionState.Stopped
            mItemID = Value
            Me.Status = mStatus
        End Set
    End Property
    Public ReadOnly Property TimeStamp() As DateTime
        Get
            Return mTimeStamp
        End Get
    End Property
    Public ReadOnly Property ServerHandle() As Integer
        Get
            Return mServerHandle
        End Get
    End Property
    Public ReadOnly Property Quality() As Short
        Get
            Return mQuality
        End Get
    End Property
    Public ReadOnly Property QualityToString() As String
        Get
            Return UtilityOPC.QualityToString(mQuality)
        End Get
    End Property
    Public Property ClientHandle() As Integer
        Get
            Return mClientHandle
        End Get
        Set(ByVal Value As Integer)
            ' A registered item tells the server the new handle first, so later callbacks still
            ' match it.
            If Me.Status <> Common.ConnectionState.Stopped Then
                Me.Parent.SetClientHandles(New Integer() {Me.ServerHandle}, New Integer() {Value}, Nothing)
            End If
            ' The collection key is changed before the field, because ChangeItemKey finds the item
            ' under its old key, which GetKeyForItem still computes from mClientHandle.
            Me.Parent.Items.ChangeKey(Me, Value)
            mClientHandle = Value
            ' Keeps the shared counter above any handle set by hand, as in the constructor.
            If Value > sHandleCount Then sHandleCount = Value
        End Set
    End Property
    Public Property CanonicalDataType() As VarEnum
        Get
            Return mCanonicalDataType
        End Get
        Set(ByVal value As VarEnum)
            ' Only stored while Stopped; otherwise the assignment is ignored, and connect
            ' overwrites it with the type the server reports.
            If Me.Status = Common.ConnectionState.Stopped Then
                mCanonicalDataType = value
            End If
        End Set
    End Property
    Public Property RequestedDataType() As VarEnum
        Get
            Return mRequestedDataType
        End Get
        Set(ByVal Value As VarEnum)
            ' On a live item the server is asked for the new type first; an error there leaves the
            ' field with its old value, because the assignment below is never reached.
            If Me.Status <> Common.ConnectionState.Stopped Then
                Dim pErrors As Integer() = Nothing
                Try
                    Me.Parent.SetDatatypes(New Integer() {Me.ServerHandle}, New Short() {CShort(Value)}, pErrors)
                Catch e As COMException
                    Throw New OPCException(e.ErrorCode)
                Catch ex As Exception
                    Throw ex
                End Try
                UtilityOPC.OPCErrorCheck(pErrors(0))
            End If
            mRequestedDataType = Value
        End Set
    End Property
    Public Property AccessRights() As OPC_ACCESS_RIGHTS
        Get
            Return mAccessRights
        End Get
        Set(ByVal value As OPC_ACCESS_RIGHTS)
            ' Same rule as CanonicalDataType: accepted only while Stopped, later replaced by the
            ' rights the server reports in connect.
            If Me.Status = Common.ConnectionState.Stopped Then
                mAccessRights = value
            End If
        End Set
    End Property
    Public ReadOnly Property AccessRightsToString() As String
        Get
            Return UtilityOPC.AccessRightsToString(mAccessRights)
        End Get
    End Property
    Public Property AccessPath() As String
        Get
            Return mAccessPath
        End Get
        Set(ByVal Value As String)
            mAccessPath = Value
        End Set
    End Property
    Public Property Status() As Common.ConnectionState
        Get
            Return mStatus
        End Get
        Set(ByVal Value As Common.ConnectionState)
            ' Stopped to Connected adds the item inactive and Stopped to Started adds it active,
            ' both only when the parent group is not Stopped, otherwise an exception naming the
            ' item ID is thrown. Between Connected and Started only the active flag changes.
            ' Either of them to Stopped removes the item.
            If mStatus <> Value Then
                Select Case mStatus
                    Case Common.ConnectionState.Stopped
                        If Value = Common.ConnectionState.Connected Then
                            If Me.Parent.Status <> Common.ConnectionState.Stopped Then
                                'Impostare isActive a false per rallentare l'aggiornamento
                                Me.isActive = False
                                ' isActive is set while mStatus is still Stopped, so its setter
                                ' only stores the flag, and connect then sends it to the server as
                                ' bActive.
                                Me.connect()
                            Else
                                Throw New Exception(Format(Risorse.TestiDLL.GruppoNonConnesso, Me.ItemID))
                            End If
                        ElseIf Value = Common.ConnectionState.Started Then
                            If Me.Parent.Status <> Common.ConnectionState.Stopped Then
                                'impostare isActive true
                                Me.isActive = True
                                Me.connect()
                            Else
                                Throw New Exception(Format(Risorse.TestiDLL.GruppoNonConnesso, Me.ItemID))
                            End If
                        End If
                    Case Common.ConnectionState.Started
                        If Value = Common.ConnectionState.Connected Then
                            'impostare isActive false
                            Me.isActive = False
                        ElseIf Value = Common.ConnectionState.Stopped Then
                            ' disconnect itself sets mStatus to Stopped and raises StatusChanged.
                            Me.disconnect()
                        End If
                    Case Common.ConnectionState.Connected
                        If Value = Common.ConnectionState.Stopped Then
                            Me.disconnect()
                        ElseIf Value = Common.ConnectionState.Started Then
                            'impostare isActive true
                            Me.isActive = True
                        End If
                End Select
                ' Reached only when the server calls above succeed; an exception leaves the
                ' previous state in place.
                mStatus = Value
                ' If no type was requested and the server reports an array of 8-byte integers
                ' (VT_I8 or VT_UI8), the item asks for an array of variants instead. This runs
                ' after mStatus changes, so on a live item the RequestedDataType setter also sends
                ' it to the server; on Stopped it is only stored.
                If Me.RequestedDataType = 0 AndAlso UtilityOPC.VarEnumIsArray(Me.CanonicalDataType) Then
                    Select Case UtilityOPC.VarEnumBase(Me.CanonicalDataType)
                        Case VarEnum.VT_I8, VarEnum.VT_UI8
                            Me.RequestedDataType = VarEnum.VT_ARRAY Or VarEnum.VT_VARIANT
                        Case Else
                    End Select
                End If
                ' Setting the same status again returns before this line and raises no event.
                ' Going to Stopped is already notified by disconnect.
                If Value <> Common.ConnectionState.Stopped Then Me.OnStatusChanged(mStatus)
            End If
        End Set
    End Property
    Public Property Parent() As OPCGroup
        Get
            Return mParent
        End Get
        Friend Set(ByVal Value As OPCGroup)
            mParent = Value
        End Set
    End Property
    Public ReadOnly Property Value() As Object
        Get
            Return mValue
        End Get
    End Property
    Public Property UserData() As Object
        Get
            Return mUserData
        End Get
        Set(ByVal value As Object)
            mUserData = value
        End Set
    End Property
    Public ReadOnly Property IsWritable() As Boolean
        Get
            ' Bit test on the rights reported by the server in connect; before that it uses
            ' whatever was assigned while Stopped, and the default of zero reads as not writable.
            Return (mAccessRights And OPC_ACCESS_RIGHTS.OPC_WRITEABLE) > 0
        End Get
    End Property
#End Region

    '*******************************************************************
    '* properties not published in the client
    '*******************************************************************
#Region "Internal properties"
    <Browsable(False)>
    Public ReadOnly Property SynchronizingObject() As System.ComponentModel.ISynchronizeInvoke
        Get
            ' Each item uses its group's marshalling target, so this depends on Parent, which
            ' OPCItemCollection.Remove sets to Nothing.
            Return Me.Parent.SynchronizingObject
        End Get
    End Property
    Friend Property isActive() As Boolean
        Get
            Return mIsActive
        End Get
        Set(ByVal Value As Boolean)
            ' On a live item the server flag changes first and the local value follows only after
            ' the per-item error check passes; while Stopped only the local value changes, and
            ' connect sends it later.
            If Me.Status <> Common.ConnectionState.Stopped Then
                Dim pErrors As Integer() = New Integer() {}
                Try
                    Me.Parent.SetActiveState(New Integer() {Me.ServerHandle}, Value, pErrors)
                Catch e As COMException
                    Throw New OPCException(e.ErrorCode)
                Catch ex As Exception
                    Throw ex
                End Try
                UtilityOPC.OPCErrorCheck(pErrors(0))
                mIsActive = Value
            Else
                mIsActive = Value
            End If
        End Set
    End Property
    Public ReadOnly Property ValueToString() As String
        Get
            Return UtilityOPC.ValueToString(mValue)
        End Get
    End Property
#End Region

    '*******************************************************************
    '* Implementation
    '*******************************************************************
#Region "Implementation: connect, disconnect, refresh with or not the server now"
    Private Sub connect()
        ' IntPtr.Size picks the item definition layout that matches the process bitness, since the
        ' structure holds pointers whose width differs; both branches otherwise do the same work.
        If IntPtr.Size = 8 Then
            Dim itemdef As OPC_ITEM_DEF_64() = {New OPC_ITEM_DEF_64}
            With itemdef(0)
                .szItemID = Me.ItemID
                .bActive = Me.isActive
                .hClient = Me.ClientHandle
                .vtRequestedDataType = CShort(Me.RequestedDataType)
                .szAccessPath = mAccessPath
                .dwBlobSize = 0
                .pBlob = IntPtr.Zero
            End With
            Dim results As OPC_ITEM_RESULT() = Nothing
            Dim pErrors64 As Integer() = Nothing
            Try
                Me.Parent.AddItems64(itemdef, results, pErrors64)
            Catch e As COMException
                Throw New OPCException(e.ErrorCode)
            Catch ex As Exception
                Throw ex
            End Try
            ' The per-item result is checked before anything is copied, so a rejected item keeps
            ' its previous server handle and attributes.
            UtilityOPC.OPCErrorCheck(pErrors64(0))
            ' The server's reply replaces the access rights and canonical type that may have been
            ' set locally while Stopped.
            mServerHandle = results(0).hServer
            mAccessRights = results(0).dwAccessRights
            mCanonicalDataType = CType(results(0).vtCanonicalDataType, VarEnum)
        Else
            Dim itemdef As OPC_ITEM_DEF_32() = {New OPC_ITEM_DEF_32}
            With itemdef(0)
                .szItemID = Me.ItemID
                .bActive = Me.isActive
                .hClient = Me.ClientHandle
                .vtRequestedDataType = CShort(Me.RequestedDataType)
                .szAccessPath = mAccessPath
                .dwBlobSize = 0
                .pBlob = IntPtr.Zero
            End With
            Dim results As OPC_ITEM_RESULT() = Nothing
            Dim pErrors32 As Integer() = Nothing
            Try
                Me.Parent.AddItems32(itemdef, results, pErrors32)
            Catch e As COMException
                Throw New OPCException(e.ErrorCode)
            Catch ex As Exception
                Throw ex
            End Try
            UtilityOPC.OPCErrorCheck(pErrors32(0))
            mServerHandle = results(0).hServer
            mAccessRights = results(0).dwAccessRights
            mCanonicalDataType = CType(results(0).vtCanonicalDataType, VarEnum)
        End If
    End Sub
    ''' <summary>
    ''' The Finally resets the handle and state and raises StatusChanged even when RemoveItems
    ''' throws, so the item ends Stopped locally in every case; the per-item error is checked only
    ''' afterwards.
    ''' </summary>
    Private Sub disconnect()
        Dim pErrors As Integer() = Nothing
        Try
            Me.Parent.RemoveItems(New Integer() {Me.ServerHandle}, pErrors)
        Catch e As COMException
            Throw New OPCException(e.ErrorCode)
        Finally
            mServerHandle = 0
            mStatus = Common.ConnectionState.Stopped
            Me.OnStatusChanged(mStatus)
        End Try
        UtilityOPC.OPCErrorCheck(pErrors(0))
    End Sub
    ''' <summary>
    ''' Metodo chiamato dall'oggetto OPCProxy per informare il proprietario che ci sono nuovi valori
    ''' Simile @ RCW.OPCGroup.DataChange
    ''' </summary>
    ''' <param name="value">Valore aggiornato dell'elemento</param>
    ''' <param name="quality">Qualità del valore aggiornato</param>
    ''' <param name="timeStamp">Istante di tempo in cui si è verificato l'evento</param>
    ''' <param name="[error]">Errore durante l'aggiornamento</param>
    Protected Friend Sub OnUpdated(ByVal value As Object, ByVal quality As Short, ByVal timeStamp As DateTime, ByVal [error] As Integer)
        ' A good sample also calls UpdateLastGoodUpdate on the group's parent, which an error
        ' sample does not.
        If UtilityOPC.IsOPCError([error]) Then
            'in caso di errore, non viene aggiornato il valore interno
            mQuality = quality
            mTimeStamp = timeStamp
        Else
            mValue = value
            mQuality = quality
            mTimeStamp = timeStamp
            Me.Parent.Parent.UpdateLastGoodUpdate()
        End If
        ' The event carries the incoming value even on error, not the retained mValue.
        Dim e As New UpdatedEventArgs(value, quality, mTimeStamp, [error])
        ' Any exception from a handler called directly, or from BeginInvoke, is swallowed and does
        ' not reach the code that delivered the sample.
        Try
            If UpdatedEvent IsNot Nothing Then
                ' When the synchronizing object needs another thread, handlers are queued with
                ' BeginInvoke and run later, possibly after further updates have changed the
                ' item's fields; the args object still holds this sample.
                If Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
                    Me.SynchronizingObject.BeginInvoke(UpdatedEvent, New Object() {Me, e})
                Else
                    RaiseEvent Updated(Me, e)
                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Simile @ RCW.OPCGroup.DataChangeCancel
    ''' </summary>
    ''' <param name="errorCode">Errore</param>
    ''' <remarks>Non implementato</remarks>
    Protected Friend Sub OnUpdateCanceled(ByVal errorCode As Integer)
        Try
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Same delivery rule as OnUpdated; the Status setter calls it for states other than Stopped,
    ''' and disconnect calls it for Stopped.
    ''' </summary>
    Protected Friend Sub OnStatusChanged(ByVal eStatus As Common.ConnectionState)
        Dim e As New StatusChangedEventArgs(eStatus)
        Try
            If StatusChangedEvent IsNot Nothing Then
                If Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
                    Me.SynchronizingObject.BeginInvoke(StatusChangedEvent, New Object() {Me, e})
                Else
                    RaiseEvent StatusChanged(Me, e)
                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Aggiornamento sincrono del valore dell'elemento
    ''' </summary>
    ''' <returns>Codice di errore, 0 se non ci sono errori</returns>
    Public Function SyncRead() As Integer
        ' Sends a one-element batch to the group and returns the error code for its only entry.
        Return Me.Parent.SyncRead(New OPCItem() {Me})(0)
    End Function
    ''' <summary>
    ''' Scrive sincronicamente il valore al server
    ''' </summary>
    ''' <param name="val">Valore </param>
    ''' <returns>Codice di errore, 0 se non ci sono errori</returns>
    Public Function SyncWrite(ByVal val As Object) As Integer
        ' The value is wrapped in a one-element array that lines up with the one-item array.
        Return Me.Parent.SyncWrite(New OPCItem() {Me}, New Object() {val})(0)
    End Function
    ''' <summary>
    ''' Aggiornamento asincrono del valore dell'elemento
    ''' </summary>
    ''' <returns>Codice di errore, 0 se non ci sono errori</returns>
    Public Function AsyncRead() As Integer
        ' Only starts the read; the result arrives later through the group, not in this return
        ' value.
        Return Me.Parent.AsyncRead(New OPCItem() {Me})(0)
    End Function
    ''' <summary>
    ''' Scrive asicronicamente il valore al server
    ''' </summary>
    ''' <param name="val">Valore</param>
    ''' <returns>Codice di errore, 0 se non ci sono errori</returns>
    Public Function AsyncWrite(ByVal val As Object) As Integer
        Return Me.Parent.AsyncWrite(New OPCItem() {Me}, New Object() {val})(0)
    End Function
#End Region

    'tutte le property ed i metodi necessari all'oggetto sorgente
#Region "Special"
    ''' <summary>
    ''' Returns the item ID, so lists that show the item display its ID.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return mItemID
    End Function
#End Region

End Class
End Namespace
