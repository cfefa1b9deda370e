' Wraps one OPC UA monitored item for a subscription, holding its settings, its latest value and a
' client-side connection state. The owning SubscriptionUA supplies the SDK Subscription and
' session. Connect adds the item to that subscription once the parent is connected, Disconnect
' removes it, and Write sends a single value through the parent's session. Server notifications
' arrive through the WithEvents monitored item. They are narrowed by the pipe-separated selection
' into array elements or object properties, then stored and republished as Updated. Status and
' Updated events go through the parent's synchronizing object when it requires invoking.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Xml.Serialization

Imports Opc.Ua
Imports Opc.Ua.Client
Imports Landador.Extensions
Imports Landador.McLog
Imports Landador.Risorse
Imports System.Reflection

Namespace OPCUA
Public Class ItemUA
    Implements IDisposable

#Region " EVENTI "
    Public Event StatusChanged As EventHandler
    Public Event Updated As ItemUpdatedEventHandler
#End Region

#Region " PROPERTY "
    ''' <summary>
    ''' Client handle of the monitored item and, as text, the item's key in the parent
    ''' ItemUACollection; starts at 0.
    ''' </summary>
    Private mID As UInteger
    Private mParent As SubscriptionUA

    ''' <summary>
    ''' Kept by setState as true for Connected or Connecting; it can also be written directly
    ''' through IsConnected.
    ''' </summary>
    Private mIsConnected As Boolean
    ''' <summary>
    ''' Replaced by updateMonitoredItem whenever ID changes; WithEvents moves the Notification
    ''' handler to each new instance.
    ''' </summary>
    Private WithEvents mMonitoredItem As MonitoredItem
    ''' <summary>
    ''' Value shown to clients; each notification replaces it, and OnStatusChanged rewrites its
    ''' status code when the state changes.
    ''' </summary>
    Private mValue As DataValue
    Private mState As ConnectionState = ConnectionState.Stopped
    Private mDatatype As BuiltInType = BuiltInType.Null
    ''' <summary>
    ''' Pipe-separated path applied to every notification, such as "[2]" or "Data|[0]"; when it is
    ''' blank the raw value is kept.
    ''' </summary>
    Private mSelezione As String = String.Empty
#End Region

#Region " COSTRUTTORI "
    Public Sub New()
        MyBase.New()

        ' This placeholder reports BadWaitingForInitialData until the first notification replaces
        ' it.
        Me.mValue = New DataValue

        With Me.mValue
            .StatusCode = StatusCodes.BadWaitingForInitialData
            .SourceTimestamp = New Date
        End With

        ' Creates the default monitored item before any property setter runs, because
        ' StartNodeIdToString, DisplayName and the others write straight into it.
        updateMonitoredItem(mID)
    End Sub
    Public Sub New(ByVal startNodeId As String, ByVal displayName As String, ByVal datatype As BuiltInType)
        ' MyClass.New runs the parameterless constructor, so the monitored item exists before the
        ' start node is parsed into it.
        MyClass.New()

        Me.StartNodeIdToString = startNodeId
        Me.DisplayName = displayName
        ' Setting Datatype also seeds mValue with a default of that type, so Datatype and
        ' RankToString read their answers from the value from then on.
        Me.Datatype = datatype
    End Sub
    Public Sub New(ByVal startNodeId As String, ByVal displayName As String)
        MyClass.New()

        Me.StartNodeIdToString = startNodeId
        Me.DisplayName = displayName
    End Sub
#End Region

#Region " METODI PRIVATI "
    ''' <summary>
    ''' The client handle is set only when a MonitoredItem is constructed, so a new one is built. On
    ''' the first call it gets defaults; after that the current item's settings are copied across,
    ''' with the filter cloned so the two items do not share it.
    ''' </summary>
    Private Sub updateMonitoredItem(ByVal id As UInteger)
        ' Creo l'elemento
        Dim tempMon As New MonitoredItem(id)
        Dim mMon As MonitoredItem = Me.mMonitoredItem
        ' Copio il vecchio 
        With tempMon
            ' Defaults are the Value attribute, Reporting mode, 1000 ms sampling, queue size 0 and
            ' discarding the oldest sample.
            If (mMon Is Nothing) Then
                .AttributeId = Attributes.Value
                .MonitoringMode = MonitoringMode.Reporting
                .SamplingInterval = CInt(1000)
                .QueueSize = CUInt(0)
                .DiscardOldest = True
            Else
                .AttributeId = mMon.AttributeId
                .MonitoringMode = mMon.MonitoringMode
                .SamplingInterval = mMon.SamplingInterval
                .QueueSize = mMon.QueueSize
                .DiscardOldest = mMon.DiscardOldest
                .DisplayName = mMon.DisplayName
                .StartNodeId = mMon.StartNodeId
                .RelativePath = mMon.RelativePath
                .IndexRange = mMon.IndexRange
                .Encoding = mMon.Encoding
                .Filter = DirectCast(Opc.Ua.Utils.Clone(mMon.Filter), MonitoringFilter)
            End If
        End With

        ' Ora posso sostutide
        Me.mMonitoredItem = tempMon
    End Sub
#End Region

#Region " PROPERTY PUBBLICHE "
    <XmlIgnore()> Public Property Parent() As SubscriptionUA
        Get
            Return Me.mParent
        End Get
        Set(ByVal value As SubscriptionUA)
            Me.mParent = value
        End Set
    End Property
    Public ReadOnly Property MonitoredItem() As MonitoredItem
        Get
            Return Me.mMonitoredItem
        End Get
    End Property
    Public Property ID() As UInteger
        Get
            Return Me.mID
        End Get
        Set(ByVal value As UInteger)
            ' The collection is re-keyed first, while GetKeyForItem still returns the old ID, so
            ' ChangeItemKey can find the entry under its current key.
            If (Me.mParent IsNot Nothing) Then
                Me.mParent.Items.ChangeKey(Me, value.ToString)
            End If
            Me.mID = value
            ' Recreates the monitored item so its client handle matches the new ID.
            updateMonitoredItem(Me.mID)
        End Set
    End Property
    Public Property IsConnected() As Boolean
        Get
            Return Me.mIsConnected
        End Get
        Set(ByVal value As Boolean)
            Me.mIsConnected = value
        End Set
    End Property
    ''' <summary>
    ''' Combines the parent subscription's state with the item's own. A Stopped parent reports
    ''' Stopped, and a Connecting parent turns an item that is Connected into Connecting. A
    ''' Connected parent reports the item's state unchanged. Needs a parent.
    ''' </summary>
    Public ReadOnly Property State() As ConnectionState
        Get
            Select Case mParent.State
                Case ConnectionState.Connected
                    Return mState
                Case ConnectionState.Connecting
                    If (mState = ConnectionState.Connected) Then
                        Return ConnectionState.Connecting
                    Else
                        Return mState
                    End If
                Case ConnectionState.Stopped
                    Return mParent.State
            End Select
        End Get
    End Property
    Friend Sub setState(ByVal State As ConnectionState)
        Me.mState = State
        ' Connecting also counts as connected here; only Stopped clears the flag.
        Me.mIsConnected = Not (mState = ConnectionState.Stopped)
    End Sub


    Public Property StartNodeIdToString() As String
        Get
            Return Me.mMonitoredItem.StartNodeId.ToString
        End Get
        Set(ByVal value As String)
            ' Text such as "ns=2;s=Tank.Level" goes through NodeId.Parse, which throws on text it
            ' cannot parse.
            Me.mMonitoredItem.StartNodeId = NodeId.Parse(value)
        End Set
    End Property
    ''' <summary>
    ''' Prefers the built-in type of the current value. The stored mDatatype is used only when the
    ''' value carries a Null type, and Unknown is returned when the value has no type info.
    ''' </summary>
    Public Property Datatype() As BuiltInType
        Get
            If (Me.mValue.WrappedValue.TypeInfo Is Nothing) Then
                Return Opc.Ua.TypeInfo.Unknown.BuiltInType
            Else
                Dim typ As BuiltInType = Me.mValue.WrappedValue.TypeInfo.BuiltInType
                If typ = BuiltInType.Null Then
                    Return mDatatype
                Else
                    Return mValue.WrappedValue.TypeInfo.BuiltInType
                End If
            End If
        End Get
        Set(ByVal value As BuiltInType)
            Me.mDatatype = value

            ' Seeds mValue with an empty value of the chosen type so that the value's TypeInfo,
            ' read by Datatype, Rank and Write, matches it. ByteString gets a one-byte array,
            ' String an empty string and ExtensionObject an empty ExtensionObject.
            If (value = BuiltInType.ByteString) Then
                Dim tmp As Byte() = New Byte(0) {}
                Me.mValue.Value = tmp
            ElseIf (value = BuiltInType.String) Then
                Me.mValue.Value = String.Empty
            ElseIf (value = BuiltInType.ExtensionObject) Then
                Me.mValue.WrappedValue = New [Variant](New ExtensionObject)
            Else
                Me.mValue.WrappedValue = New [Variant](Opc.Ua.TypeInfo.GetDefaultValue(value))
            End If
        End Set
    End Property
    Public Property Selezione() As String
        Get
            Return mSelezione
        End Get
        Set(ByVal value As String)
            mSelezione = value
        End Set
    End Property
    Private ReadOnly Property selezioneToString() As String
        Get
            ' Builds the suffix that FullName appends; a selection "Data" gives " (Data)".
            If mSelezione.IsEmptyOrWhiteSpace Then
                Return String.Empty
            Else
                Return " ({0})".FormatWith(mSelezione)
            End If
        End Get
    End Property
    Private ReadOnly Property partiSelezione() As List(Of String)
        Get
            If mSelezione.IsEmptyOrWhiteSpace Then
                ' Returns Nothing for a blank selection; the notification handler checks the
                ' selection before reading this.
                Return Nothing
            Else
                Dim parti As New List(Of String)
                parti.AddRange(mSelezione.SplitEx("|", True))
                Return parti
            End If
        End Get
    End Property
    Public Property Rank() As Int32
        Get
            ' The rank is read from the current value and is Scalar when the value has no type
            ' info.
            If (Me.mValue.WrappedValue.TypeInfo Is Nothing) Then
                Return ValueRanks.Scalar
            Else
                Return Me.mValue.WrappedValue.TypeInfo.ValueRank
            End If
        End Get
        Set(ByVal value As Int32)
            ' Scalar and every rank below OneOrMoreDimensions leave the value untouched;
            ' OneOrMoreDimensions itself is treated as one dimension.
            If (value = ValueRanks.Scalar OrElse value < ValueRanks.OneOrMoreDimensions) Then
                Return
            End If

            If (value = ValueRanks.OneOrMoreDimensions) Then
                value = 1
            End If

            Dim len As Integer = value
            ' Each dimension gets length 1, so rank 2 gives a 1x1 array of the current Datatype,
            ' which then replaces the value.
            Dim dimensions() As Integer = New Int32(len - 1) {}

            For ii As Integer = 0 To len - 1
                dimensions(ii) = 1
            Next ii

            Me.mValue.Value = Opc.Ua.TypeInfo.CreateArray(Me.Datatype, dimensions)
        End Set
    End Property

    Public ReadOnly Property DatatypeToString() As String
        Get
            If Me.mValue Is Nothing OrElse Me.mValue.WrappedValue.TypeInfo Is Nothing Then
                Return Landador.OPCUA.Utility.FormUtils.TypeInfoToString(Opc.Ua.TypeInfo.Unknown)
            Else
                Return Landador.OPCUA.Utility.FormUtils.TypeInfoToString(Me.mValue.WrappedValue.TypeInfo)
            End If
        End Get
    End Property
    Public ReadOnly Property RankToString() As String
        Get
            If (Me.mValue.WrappedValue.TypeInfo Is Nothing) Then
                Return Landador.OPCUA.Utility.FormUtils.ValueRankToString(ValueRanks.Scalar)
            Else
                ' A ByteString is a scalar type but holds bytes, so it is shown as rank 1.
                If (Me.mValue.WrappedValue.TypeInfo.BuiltInType = BuiltInType.ByteString) Then
                    Return Landador.OPCUA.Utility.FormUtils.ValueRankToString(1)
                Else
                    Return Landador.OPCUA.Utility.FormUtils.ValueRankToString(Me.Rank)
                End If
            End If
        End Get
    End Property
    Public Property AttributeId() As UInteger
        Get
            Return Me.mMonitoredItem.AttributeId
        End Get
        Set(ByVal value As UInteger)
            Me.mMonitoredItem.AttributeId = value
        End Set
    End Property
    Public Property DisplayName() As String
        Get
            Return Me.mMonitoredItem.DisplayName
        End Get
        Set(ByVal value As String)
            Me.mMonitoredItem.DisplayName = value
        End Set
    End Property

    Public Property MonitoringMode() As MonitoringMode
        Get
            Return Me.mMonitoredItem.MonitoringMode
        End Get
        Set(ByVal value As MonitoringMode)
            Me.mMonitoredItem.MonitoringMode = value
        End Set
    End Property
    Public Property SamplingInterval() As Int32
        Get
            Return Me.mMonitoredItem.SamplingInterval
        End Get
        Set(ByVal value As Int32)
            Me.mMonitoredItem.SamplingInterval = value
        End Set
    End Property
    Public Property QueueSize() As UInteger
        Get
            Return Me.mMonitoredItem.QueueSize
        End Get
        Set(ByVal value As UInteger)
            Me.mMonitoredItem.QueueSize = value
        End Set
    End Property
    Public Property DiscardOldest() As Boolean
        Get
            Return Me.mMonitoredItem.DiscardOldest
        End Get
        Set(ByVal value As Boolean)
            Me.mMonitoredItem.DiscardOldest = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the same DataValue object that OnStatusChanged rewrites, until a notification
    ''' replaces it.
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property Value() As DataValue
        Get
            Return Me.mValue
        End Get
    End Property

    Public ReadOnly Property ValueToString() As String
        Get
            If Me.mValue IsNot Nothing AndAlso Me.mValue.Value IsNot Nothing Then
                With Me.mValue
                    ' Arrays are flattened by getArrayToString and DateTime values are shown in
                    ' local time; any other value uses its own ToString.
                    If (IsArray(.Value)) Then
                        Return getArrayToString(.Value)
                    ElseIf Me.Datatype = BuiltInType.DateTime Then
                        Return DirectCast(.Value, Date).ToLocalTime.ToString
                    Else
                        Return .Value.ToString
                    End If
                End With
            Else
                Return String.Empty
            End If

        End Get
    End Property

    Public ReadOnly Property FullName() As String
        Get
            ' String node ids show their identifier and other id types fall back to DisplayName;
            ' the selection suffix is appended in both cases.
            If mMonitoredItem.StartNodeId.IdType = IdType.String Then
                Return mMonitoredItem.StartNodeId.Identifier.ToString + selezioneToString
            Else
                Return DisplayName + selezioneToString
            End If
        End Get
    End Property

    ''' <summary>
    ''' Formats the first dimension as "[a;b;...]", recursing into nested arrays and writing (null)
    ''' for missing elements. For example, {1, Nothing, {2, 3}} gives "[1;(null);[2;3]]". Any
    ''' exception yields "[]".
    ''' </summary>
    Private Function getArrayToString(ByVal value As Object) As String
        Try
            Dim arr As Array = DirectCast(value, Array)
            If (arr.Length = 0) Then
                Return "[]"
            Else
                Dim strb As String = "["
                For ii As Integer = arr.GetLowerBound(0) To arr.GetUpperBound(0)
                    Dim element As Object = arr.GetValue(ii)
                    If element Is Nothing Then
                        strb += "(null);"
                    ElseIf IsArray(element) Then
                        strb += getArrayToString(element) + ";"
                    Else
                        strb += element.ToString + ";"
                    End If
                Next ii
                ' Removes the trailing ";" left by the last element before closing the bracket.
                strb = strb.Substring(0, strb.Length - 1) + "]"
                Return strb
            End If

        Catch ex As Exception
            Return "[]"
        End Try
    End Function
#End Region

#Region " METODI PUBBLICI "
    Public Sub Connect()
        ' Registers the item with the SDK subscription only when the parent is connected;
        ' otherwise the item is marked Connecting.
        If mParent.State = ConnectionState.Connected Then
            Dim objsub As Subscription = mParent.Subscription
            objsub.AddItem(mMonitoredItem)
            Try
                objsub.ApplyChanges()
            Catch ex As Exception
                ' If ApplyChanges throws or the item's status is bad, the registration is undone
                ' through Disconnect. Disconnect raises StatusChanged itself, so the method
                ' returns without raising it again.
                loggerWrite(ex.ToString, TipoLog.Errore)
                Me.Disconnect()
                Return
            End Try

            If ServiceResult.IsBad(mMonitoredItem.Status.Error) Then
                loggerWrite(mMonitoredItem.Status.Error.ToString, TipoLog.Debug)
                Me.Disconnect()
                Return
            End If
            setState(ConnectionState.Connected)
        Else
            setState(ConnectionState.Connecting)
        End If
        OnStatusChanged()
    End Sub
    Public Sub Disconnect()
        ' Errors from ApplyChanges are ignored, so the item ends up Stopped and the event is
        ' raised even when the removal fails.
        If mParent.Subscription IsNot Nothing Then
            Dim objsub As Subscription = mParent.Subscription
            objsub.RemoveItem(mMonitoredItem)
            Try
                objsub.ApplyChanges()
            Catch ex As Exception
            End Try
        End If
        setState(ConnectionState.Stopped)
        OnStatusChanged()
    End Sub
    Public Sub Write(ByVal val As Object)
        ' With no session the write is skipped without any error.
        If mParent.Parent.Session Is Nothing Then
            Return
        End If

        Dim valueToWrite As New WriteValue
        With valueToWrite
            ' Writes the Value attribute of the node id the server resolved, not of the configured
            ' start node.
            .NodeId = mMonitoredItem.ResolvedNodeId
            .AttributeId = Attributes.Value

            ' String and ExtensionObject values are converted using the current value's TypeInfo.
            ' Other types try the built-in cast first and fall back to that same conversion when
            ' the cast throws.
            If Me.Datatype = BuiltInType.String OrElse Me.Datatype = BuiltInType.ExtensionObject Then
                .Value.Value = Landador.OPCUA.Utility.FormUtils.CastTypeInfo(Me.Value.WrappedValue.TypeInfo, val)
            Else
                Try
                    .Value.Value = Opc.Ua.TypeInfo.Cast(val, Me.Datatype)
                Catch ex As Exception
                    .Value.Value = Landador.OPCUA.Utility.FormUtils.CastTypeInfo(Me.Value.WrappedValue.TypeInfo, val)
                End Try
            End If

            .Value.StatusCode = StatusCodes.Good
            ' Both timestamps are set to MinValue rather than taken from the local clock.
            .Value.ServerTimestamp = DateTime.MinValue
            .Value.SourceTimestamp = DateTime.MinValue
        End With

        Dim valuesToWrite As New WriteValueCollection From {
            valueToWrite
        }

        ' calling appropriate Write Method 
        Dim results As StatusCodeCollection = Nothing
        Dim diagnosticInfos As DiagnosticInfoCollection = Nothing

        'get session batch object from client session.
        DirectCast(mParent.Parent.Session, SessionClientBatched).Write(
            Nothing,
            valuesToWrite,
            results,
            diagnosticInfos
        )
        ' validate response and perform client validation
        ClientBase.ValidateResponse(results, valuesToWrite)
        ' ValidateResponse checks that one result came back for each value sent; a bad status for
        ' the single value is then thrown as ServiceResultException.
        ClientBase.ValidateDiagnosticInfos(diagnosticInfos, valuesToWrite)

        If StatusCode.IsBad(results(0)) Then
            Throw New ServiceResultException(results(0))
        End If
    End Sub
#End Region

#Region " IMPLEMENTAZIONE IDISPOSABLE "
    Private disposedValue As Boolean = False        ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Disconnect runs only on an explicit Dispose and only the first time; later calls just
        ' leave the flag set.
        If Not Me.disposedValue Then
            If disposing Then
                Disconnect()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean)
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

#Region " PROPRIETA' DI INTERFACCIA "
    <Browsable(False)>
    Public ReadOnly Property SynchronizingObject As System.ComponentModel.ISynchronizeInvoke
        Get
            ' Events are marshalled through the parent subscription's synchronizing object, so
            ' this needs a parent.
            Return Me.Parent.SynchronizingObject
        End Get
    End Property
#End Region

#Region " TO STRING "
    Public Overrides Function ToString() As String
        Return DisplayName & " (" & mID & ")"
    End Function
#End Region

#Region " LOG "
    Friend Sub loggerWrite(ByVal str As String, ByVal tipo As TipoLog)
        If mParent IsNot Nothing Then
            ' Messages are prefixed with the localized item label and the display name; without a
            ' parent they are dropped.
            mParent.loggerWrite(TestiLoc.ItemName + " " + DisplayName + " - " + str, tipo)
        End If
    End Sub

#End Region

#Region " ONEVENT "
    Protected Friend Sub OnStatusChanged()
        ' Updates the value's status before announcing the change. Stopped marks the value as
        ' waiting for initial data. Connecting turns a Good value into
        ' UncertainNoCommunicationLastUsableValue, so the last value stays visible but flagged,
        ' and Connected leaves it alone.
        Select Case State
            Case ConnectionState.Stopped
                ' Aggiorno lo stato
                mValue.StatusCode = StatusCodes.BadWaitingForInitialData
                OnUpdated(mValue)
            Case ConnectionState.Connecting
                ' Se è in Sync con elemento padre, se non è già stato modificato
                If mValue.StatusCode = StatusCodes.Good Then
                    mValue.StatusCode = StatusCodes.UncertainNoCommunicationLastUsableValue
                End If
                OnUpdated(mValue)
        End Select

        Dim args As New EventArgs
        Try
            If Not StatusChangedEvent Is Nothing Then
                ' Handlers run through BeginInvoke on the owner's thread when that is required,
                ' and synchronously otherwise; exceptions from either path are swallowed.
                If Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
                    SynchronizingObject.BeginInvoke(StatusChangedEvent, New Object() {Me, args})
                Else
                    StatusChangedEvent(Me, args)
                End If
            End If
        Catch
        End Try
    End Sub

    Protected Friend Sub OnUpdated(ByVal value As DataValue)
        Dim args As New ItemUpdatedEventArgs(value)
        ' Copied to a local so that a handler removed in the meantime cannot leave a null call.
        Dim handler As ItemUpdatedEventHandler = UpdatedEvent
        If handler IsNot Nothing Then
            If Me.SynchronizingObject IsNot Nothing AndAlso Me.SynchronizingObject.InvokeRequired Then
                SynchronizingObject.BeginInvoke(handler, New Object() {Me, args})
            Else
                handler(Me, args)
            End If
        End If
    End Sub
#End Region

#Region " EVENTI MONITOREDIM "
    Private Sub mInternalItem_Notification(monitoredItem As MonitoredItem, e As MonitoredItemNotificationEventArgs) Handles mMonitoredItem.Notification
        ' Treats the notification as a data change. Each selection part narrows the value in
        ' place, stopping at the first part that fails. The result is stored and published even
        ' then.
        Dim value As DataValue = TryCast(e.NotificationValue, MonitoredItemNotification).Value

        If mSelezione.IsNotEmptyOrWhiteSpace Then
            Dim parti As List(Of String) = Me.partiSelezione
            For ii As Integer = 0 To parti.Count - 1
                ' With the selection "Data|[2]", property Data of the ExtensionObject body is
                ' taken first, then element 2 of that array.
                If Not ottieniSottoparte(value, parti.Item(ii)) Then
                    Exit For
                End If
            Next
        End If

        Me.mValue = value
        OnUpdated(mValue)
    End Sub
    ''' <summary>
    ''' Narrows dataValue in place by one selection part and returns whether the next part should be
    ''' applied; a null value or an exception sets BadUnexpectedError.
    ''' </summary>
    Private Function ottieniSottoparte(ByVal dataValue As DataValue, ByVal sottoparte As String) As Boolean
        Dim trovato As Boolean
        ' Verifico se l'oggetto è nullo
        If dataValue.Value Is Nothing Then
            dataValue.StatusCode = StatusCodes.BadUnexpectedError
            Return False
        End If

        Try
            Dim indice As Integer
            Dim ar As Array

            If sottoparte.StartsWith("[") Then
                ' È un array
                indice = CInt(sottoparte.RemoveRight(1).RemoveLeft(1))
                If TypeOf (dataValue.Value) Is Array Then
                    ar = DirectCast(dataValue.Value, Array)
                    If indice < ar.Length Then
                        dataValue.Value = ar.GetValue(indice)
                    End If

                    Return True
                Else
                    Return False
                End If
            Else
                ' Non è un array
                Dim sorgente As Object = dataValue.Value
                ' An ExtensionObject is unwrapped to its decoded body so that its .NET properties
                ' can be matched by exact, case-sensitive name.
                If TypeOf (sorgente) Is ExtensionObject Then
                    sorgente = DirectCast(sorgente, ExtensionObject).Body
                End If

                Dim props() As PropertyInfo = sorgente.GetType.GetProperties
                Dim curr As PropertyInfo = Nothing
                For Each curr In props
                    If curr.Name = sottoparte Then
                        trovato = True
                        Exit For
                    End If
                Next

                If trovato Then
                    ' ho trovato la proprietà, cerco il metodo
                    Dim val As Object = Nothing
                    For Each gm As MethodInfo In curr.GetAccessors
                        ' The accessor whose return type equals the property type is the getter;
                        ' the setter returns Void.
                        If gm.ReturnType Is curr.PropertyType Then
                            val = gm.Invoke(sorgente, Nothing)
                        End If
                    Next

                    ' A Variant result is unwrapped so that later parts and ValueToString see the
                    ' inner value.
                    If TypeOf (val) Is [Variant] Then
                        val = DirectCast(val, [Variant]).Value
                    End If

                    dataValue.Value = val
                    Return True
                End If

            End If

            Return False
        Catch ex As Exception
            dataValue.StatusCode = StatusCodes.BadUnexpectedError
            loggerWrite(ex.ToString, TipoLog.Errore)
            Return False
        End Try
    End Function
#End Region

End Class
End Namespace
