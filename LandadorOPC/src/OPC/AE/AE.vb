' Client-side model for an OPC Alarms and Events connection: conditions and their state bits,
' categories, subconditions, sources, event notifications delivered through subscriptions,
' subscription filters, acknowledgement records, an area browser over the server's COM browser,
' and event-argument types. ConditionCollection and SubscriptionCollection each hold one
' OPCServerAE. ConditionCollection stamps that server onto every condition it adds or inserts, and
' Condition then relies on it to resolve its category, refresh its state, acknowledge itself and
' marshal property-change events. EventNotification reaches its server through Subscription.Parent
' to name its category. The area browser keeps a local path list beside the server's browse
' position, so moves must go through its Move methods to keep the two in step.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Text
Imports System.Xml.Serialization
Imports Landador.OPC.Common

#Region "Namespace"
Namespace OPC.AE
#End Region

#Region "Condition"
    ''' <summary>
    ''' One alarm condition on one source, holding the server's last reported values. Only the State
    ''' setter raises PropertyChanged; every other setter just stores its value. The server link is
    ''' set by ConditionCollection, and members that talk to the server need it.
    ''' </summary>
    Public Class Condition
        Implements INotifyPropertyChanged
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#Region "Private"
        ''' <summary>
        ''' Name and source together form the collection key through UniqueName, so changing either
        ''' while the condition sits in a ConditionCollection requires ConditionCollection.ChangeKey
        ''' with the new UniqueName, or lookups by the new key will miss it.
        ''' </summary>
        Private mName As String = String.Empty
        Private mSource As String = String.Empty
        ''' <summary>
        ''' The value -1 means no category; the Category property then returns Nothing instead of
        ''' looking up the server.
        ''' </summary>
        Private mCategoryID As Integer = -1
        Private mServer As OPCServerAE
        ''' <summary>
        ''' Bit mask read by Enabled (1), Active (2) and Acknowledged (4); the remaining bits are
        ''' stored but not interpreted here.
        ''' </summary>
        Private mState As Integer
        Private mActiveSubcondition As String = String.Empty
        Private mSubconditionDefinition As String = String.Empty
        Private mSeverity As Integer = 1
        Private mSubconditionDescription As String = String.Empty
        Private mQuality As Short
        ''' <summary>
        ''' All four timestamps start at file time zero and keep that value until something assigns
        ''' them.
        ''' </summary>
        Private mLastAckTime As Date = Date.FromFileTime(0)
        Private mSubCondLastActive As Date = Date.FromFileTime(0)
        Private mCondLastActive As Date = Date.FromFileTime(0)
        Private mCondLastInactive As Date = Date.FromFileTime(0)
        Private mAcknowledgerID As String = String.Empty
        Private mComment As String = String.Empty
        Private mSubconditions As New List(Of SubCondition)
        Private mAttributesValue As New List(Of AttributeValue)
        Private mAckRequired As Boolean = False
        ''' <summary>
        ''' Copied into the acknowledgement that Acknowledge sends, together with the source, the
        ''' condition name and SubCondLastActive.
        ''' </summary>
        Private mCookie As Integer = 0

        ''' <summary>
        ''' Raises PropertyChanged on the right thread. With no server or no SynchronizingObject,
        ''' handlers run on the calling thread. If the synchronizing object reports InvokeRequired,
        ''' BeginInvoke queues the call and returns at once, so the setter finishes before any
        ''' handler runs. Otherwise the handlers run directly.
        ''' </summary>
        Friend Sub OnNotifyPropertyChanged(ByVal info As String)
            Dim args As New PropertyChangedEventArgs(info)
            ' Taking a local copy of the delegate keeps the null check and the invoke on the same
            ' instance, even if a handler unsubscribes in between.
            Dim handler As PropertyChangedEventHandler = Me.PropertyChangedEvent
            If handler IsNot Nothing Then
                If (mServer Is Nothing OrElse mServer.SynchronizingObject Is Nothing) Then
                    handler.Invoke(Me, args)
                Else
                    If mServer.SynchronizingObject.InvokeRequired Then
                        mServer.SynchronizingObject.BeginInvoke(PropertyChangedEvent, New Object() {Me, args})
                    Else
                        handler.Invoke(Me, args)
                    End If
                End If
            End If
        End Sub
#End Region

#Region "Public"
        ''' <summary>
        ''' Computed from the current Source and Name on each read. It is also the key
        ''' ConditionCollection.GetKeyForItem returns.
        ''' </summary>
        Public ReadOnly Property UniqueName() As String
            Get
                Return GetUniqueName(mSource, mName)
            End Get
        End Property
        ''' <summary>
        ''' The key ConditionCollection uses: source and condition name, so one source can carry
        ''' several conditions. For example, "Plant.Pump3" and "HighLevel" give
        ''' "Plant.Pump3.HighLevel".
        ''' </summary>
        Public Shared Function GetUniqueName(ByVal source As String, ByVal name As String) As String
            ' Empty parts still contribute the separator: source "" and name "X" give ".X", and
            ' source "A" with name "" gives "A.".
            Return source & "." & name
        End Function
        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property

        Public Property Source() As String
            Get
                Return mSource
            End Get
            Set(ByVal value As String)
                mSource = value
            End Set
        End Property

        ''' <summary>
        ''' Precondition: when CategoryID is not -1, the condition must belong to a server whose
        ''' Categories dictionary contains that ID. Otherwise the dictionary indexer throws
        ''' KeyNotFoundException, or a null Server throws NullReferenceException.
        ''' </summary>
        Public ReadOnly Property Category() As Category
            Get
                If mCategoryID = (-1) Then Return Nothing
                Return mServer.Categories(mCategoryID)
            End Get
        End Property

        Public Property CategoryID() As Integer
            Get
                Return mCategoryID
            End Get
            Set(ByVal value As Integer)
                mCategoryID = value
            End Set
        End Property

        ''' <summary>
        ''' Server, AckRequired and Cookie are excluded from XmlSerializer output. After
        ''' deserialization they hold their defaults, and Server is filled in when the condition is
        ''' added to or inserted into a ConditionCollection.
        ''' </summary>
        <XmlIgnore()> _
        Public Property Server() As OPCServerAE
            Get
                Return mServer
            End Get
            Friend Set(ByVal value As OPCServerAE)
                mServer = value
            End Set
        End Property

        Public Property State() As Integer
            Get
                Return mState
            End Get
            Set(ByVal value As Integer)
                mState = value
                ' This is the only property-change notification the class raises. Bindings to
                ' Enabled, Active or Acknowledged must listen for "State", because those three are
                ' derived from it.
                OnNotifyPropertyChanged("State")
            End Set
        End Property

        Public Property ActiveSubcondition() As String
            Get
                Return mActiveSubcondition
            End Get
            Set(ByVal value As String)
                mActiveSubcondition = value
            End Set
        End Property

        Public Property SubconditionDefinition() As String
            Get
                Return mSubconditionDefinition
            End Get
            Set(ByVal value As String)
                mSubconditionDefinition = value
            End Set
        End Property

        Public Property Severity() As Integer
            Get
                Return mSeverity
            End Get
            Set(ByVal value As Integer)
                mSeverity = value
            End Set
        End Property

        Public Property SubconditionDescription() As String
            Get
                Return mSubconditionDescription
            End Get
            Set(ByVal value As String)
                mSubconditionDescription = value
            End Set
        End Property

        Public Property Quality() As Short
            Get
                Return mQuality
            End Get
            Set(ByVal value As Short)
                mQuality = value
            End Set
        End Property

        Public Property LastAckTime() As Date
            Get
                Return mLastAckTime
            End Get
            Set(ByVal value As Date)
                mLastAckTime = value
            End Set
        End Property

        Public Property SubCondLastActive() As Date
            Get
                Return mSubCondLastActive
            End Get
            Set(ByVal value As Date)
                mSubCondLastActive = value
            End Set
        End Property

        Public Property CondLastActive() As Date
            Get
                Return mCondLastActive
            End Get
            Set(ByVal value As Date)
                mCondLastActive = value
            End Set
        End Property

        Public Property CondLastInactive() As Date
            Get
                Return mCondLastInactive
            End Get
            Set(ByVal value As Date)
                mCondLastInactive = value
            End Set
        End Property

        Public Property AcknowledgerID() As String
            Get
                Return mAcknowledgerID
            End Get
            Set(ByVal value As String)
                mAcknowledgerID = value
            End Set
        End Property

        Public Property Comment() As String
            Get
                Return mComment
            End Get
            Set(ByVal value As String)
                mComment = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the live list, not a copy. Callers and XmlSerializer add subconditions to it
        ''' directly.
        ''' </summary>
        Public ReadOnly Property SubConditions() As List(Of SubCondition)
            Get
                Return mSubconditions
            End Get
        End Property

        Public ReadOnly Property AttributesValue() As List(Of AttributeValue)
            Get
                Return mAttributesValue
            End Get
        End Property

        <XmlIgnore()> _
        Public Property AckRequired() As Boolean
            Get
                Return mAckRequired
            End Get
            Set(ByVal value As Boolean)
                mAckRequired = value
            End Set
        End Property

        <XmlIgnore()> _
        Public Property Cookie() As Integer
            Get
                Return mCookie
            End Get
            Set(ByVal value As Integer)
                mCookie = value
            End Set
        End Property

        ''' <summary>
        ''' Takes everything before the last dot of Source. For example, "Plant.Line1.Pump3" gives
        ''' "Plant.Line1". A source with no dot, an empty source or a null source gives
        ''' String.Empty.
        ''' </summary>
        Public ReadOnly Property Area() As String
            Get
                If String.IsNullOrEmpty(mSource) Then Return String.Empty
                Dim index As Integer = mSource.LastIndexOf("."c)
                If index = (-1) Then Return String.Empty
                Return mSource.Substring(0, index)
            End Get
        End Property

#Region "State handling"
        Public ReadOnly Property Enabled() As Boolean
            Get
                ' Example: State 3 (binary 011) gives Enabled True, Active True and Acknowledged
                ' False.
                Return (mState And 1) > 0
            End Get
        End Property
        Public ReadOnly Property Active() As Boolean
            Get
                Return (mState And 2) > 0
            End Get
        End Property
        Public ReadOnly Property Acknowledged() As Boolean
            Get
                Return (mState And 4) > 0
            End Get
        End Property
#End Region

        Public ReadOnly Property QualityToString() As String
            Get
                Return UtilityOPC.QualityToString(mQuality)
            End Get
        End Property
        Public ReadOnly Property LastAckTimeToString() As String
            Get
                Return UtilityOPC.TimeToString(mLastAckTime)
            End Get
        End Property
        Public ReadOnly Property SubCondLastActiveToString() As String
            Get
                Return UtilityOPC.TimeToString(mSubCondLastActive)
            End Get
        End Property
        Public ReadOnly Property CondLastActiveToString() As String
            Get
                Return UtilityOPC.TimeToString(mCondLastActive)
            End Get
        End Property
        Public ReadOnly Property CondLastInactiveToString() As String
            Get
                Return UtilityOPC.TimeToString(mCondLastInactive)
            End Get
        End Property

        ''' <summary>
        ''' Does nothing when there is no server or the server is not connected. Otherwise it passes
        ''' this instance to getConditionState, and any exception goes to the server's OnError
        ''' instead of reaching the caller.
        ''' </summary>
        Public Sub Refresh()
            If mServer Is Nothing OrElse mServer.Connected = False Then Exit Sub
            Try
                mServer.getConditionState(Me)
            Catch ex As Exception
                mServer.OnError(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns silently when there is no connected server or when AckRequired is False.
        ''' AckRequired is not serialized, so a condition restored from XML cannot be acknowledged
        ''' until something sets it again. Errors from AcknowledgeCondition are not caught here,
        ''' unlike in Refresh, and no local field such as State changes.
        ''' </summary>
        Public Sub Acknowledge(ByVal acknowledgerID As String, ByVal comment As String)
            If mServer Is Nothing OrElse mServer.Connected = False Then Exit Sub
            If mAckRequired = False Then Exit Sub
            Dim ack As New EventAcknowledgement
            With ack
                ' The acknowledgement identifies the event instance by source, condition name,
                ' active time and cookie. SubCondLastActive supplies the active time, so it and
                ' Cookie must match what the server last reported.
                .ActiveTime = mSubCondLastActive
                .ConditionName = mName
                .Cookie = mCookie
                .SourceName = mSource
            End With
            ' A one-element array, because AcknowledgeCondition takes a batch of acknowledgements.
            Dim events() As EventAcknowledgement = {ack}
            mServer.AcknowledgeCondition(acknowledgerID, comment, events)
        End Sub

        ''' <summary>
        ''' Returns only the source, so two conditions on the same source display the same text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return mSource
        End Function
#End Region
    End Class
#End Region

#Region "ConditionCollection"
    ''' <summary>
    ''' Conditions keyed by UniqueName. Add and Insert attach the collection's server to each
    ''' condition, and Remove detaches it. These members shadow the base methods by signature, so
    ''' calls made through a Collection(Of Condition) or KeyedCollection reference, and removal by
    ''' key or by index, skip the server assignment.
    ''' </summary>
    Public Class ConditionCollection
        Inherits KeyedCollection(Of String, Condition)

        Private mServer As OPCServerAE

        Friend Sub New(ByVal server As OPCServerAE)
            mServer = server
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal condition As Condition) As String
            Return condition.UniqueName
        End Function

        ''' <summary>
        ''' Use this when a contained condition's Source or Name changes, passing the new
        ''' UniqueName, so the dictionary key follows the item.
        ''' </summary>
        Friend Sub ChangeKey(ByVal condition As Condition, ByVal newKey As String)
            MyBase.ChangeItemKey(condition, newKey)
        End Sub

        Public Overloads Function Add(ByVal condition As Condition) As Condition
            ' The server is assigned before the base Add, so a condition rejected for a duplicate
            ' UniqueName (ArgumentException) still keeps this server.
            condition.Server = mServer
            MyBase.Add(condition)
            Return condition
        End Function

        ''' <summary>
        ''' Adds one at a time, so an exception part way through leaves the earlier conditions in
        ''' the collection.
        ''' </summary>
        Public Sub AddRange(ByVal collection As IEnumerable(Of Condition))
            For Each condition As Condition In collection
                Add(condition)
            Next
        End Sub

        Public Overloads Sub Insert(ByVal index As Integer, ByVal condition As Condition)
            condition.Server = mServer
            MyBase.Insert(index, condition)
        End Sub

        Public Overloads Sub Remove(ByVal condition As Condition)
            ' A condition that is not in this collection keeps its Server unchanged, even if it
            ' belongs to another collection.
            If MyBase.Contains(condition) Then
                MyBase.Remove(condition)
                condition.Server = Nothing
            End If
        End Sub

        Public ReadOnly Property Parent() As OPCServerAE
            Get
                Return mServer
            End Get
        End Property

    End Class
#End Region

#Region "CategoryCollection"
    ''' <summary>
    ''' Categories keyed by their ID, which is what Condition.Category and
    ''' EventNotification.CategoryToString look up. Adding an ID that is already present throws
    ''' ArgumentException, and AddRange stops at the first such duplicate, keeping the categories
    ''' added before it.
    ''' </summary>
    Public Class CategoryCollection
        Inherits Dictionary(Of Integer, Category)

        ''' <summary>
        ''' Friend, so only code in this assembly can create the collection.
        ''' </summary>
        Friend Sub New()

        End Sub

        Public Overloads Sub Add(ByVal category As Category)
            MyBase.Add(category.ID, category)
        End Sub

        Public Sub AddRange(ByVal collection As IEnumerable(Of Category))
            For Each category As Category In collection
                Add(category)
            Next
        End Sub

    End Class
#End Region

#Region "Subcondition / Source"
    ''' <summary>
    ''' Plain holder for one subcondition's name, definition, severity and description. Severity
    ''' starts at 1, and ToString shows the name.
    ''' </summary>
    Public Class SubCondition
        Private mName As String = String.Empty
        Private mDefinition As String = String.Empty
        Private mSeverity As Integer = 1
        Private mDescription As String = String.Empty

        Public Sub New()

        End Sub
        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property
        Public Property Definition() As String
            Get
                Return mDefinition
            End Get
            Set(ByVal value As String)
                mDefinition = value
            End Set
        End Property
        Public Property Severity() As Integer
            Get
                Return mSeverity
            End Get
            Set(ByVal value As Integer)
                mSeverity = value
            End Set
        End Property
        Public Property Description() As String
            Get
                Return mDescription
            End Get
            Set(ByVal value As String)
                mDescription = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class

    ''' <summary>
    ''' Wraps just a subcondition name. The parameterless constructor leaves it empty.
    ''' </summary>
    Public Class SubconditionName
        Private mName As String = String.Empty
        Public Sub New(ByVal name As String)
            mName = name
        End Sub

        Public Sub New()

        End Sub

        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return mName
        End Function
    End Class


    ''' <summary>
    ''' An event source with its short and qualified names and the names of the conditions it
    ''' carries.
    ''' </summary>
    Public Class Source
        Private mName As String = String.Empty
        Private mQualifiedName As String = String.Empty
        ''' <summary>
        ''' The live list is returned by Conditions. Adding to it is what turns IsConditionEventType
        ''' to True.
        ''' </summary>
        Private mConditions As New List(Of ConditionName)

        Public Sub New(ByVal name As String)
            mName = name
        End Sub
        Public Sub New()

        End Sub

        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal value As String)
                mName = value
            End Set
        End Property
        Public Property QualifiedName() As String
            Get
                Return mQualifiedName
            End Get
            Set(ByVal value As String)
                mQualifiedName = value
            End Set
        End Property

        Public ReadOnly Property Conditions() As List(Of ConditionName)
            Get
                Return mConditions
            End Get
        End Property

        Public ReadOnly Property IsConditionEventType() As Boolean
            Get
                ' True as soon as one condition name is listed, and False for a source with an
                ' empty list.
                Return mConditions.Count > 0
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return mName
        End Function

    End Class
#End Region

#Region "EventNotification"
    ''' <summary>
    ''' One event received through a Subscription. Its fields are filled through the setters, and
    ''' the ...ToString properties format them for display. NewState and ChangeMask are bit masks,
    ''' read through the state properties and the default indexer.
    ''' </summary>
    Public Class EventNotification
        Private mSubscription As Subscription
        Private mClientHandle As Integer = 0
        Private mSourceID As String = String.Empty
        ''' <summary>
        ''' Time and ActiveTime start at DateTime.MinValue, and CategoryID starts at -1, until the
        ''' receiver assigns them.
        ''' </summary>
        Private mTime As DateTime = DateTime.MinValue
        Private mMessage As String = String.Empty
        Private mEventType As EventType = EventType.Condition
        Private mCategoryID As Integer = (-1)
        Private mSeverity As Integer = 1
        Private mConditionName As String = String.Empty
        Private mSubConditionName As String = String.Empty
        Private mAttributes() As Object
        Private mChangeMask As Integer = 0
        Private mNewState As Integer = 0
        Private mQuality As Short = 0
        Private mAckRequired As Boolean = False
        Private mActiveTime As DateTime = DateTime.MinValue
        Private mCookie As Integer = 0
        Private mActorID As String = String.Empty

        ''' <summary>
        ''' The subscription must not be Nothing if CategoryToString will be read, because that
        ''' property goes through Subscription.Parent.Categories.
        ''' </summary>
        Public Sub New(ByVal s As Subscription)
            mSubscription = s
        End Sub

        Public ReadOnly Property Subscription() As Subscription
            Get
                Return mSubscription
            End Get
        End Property
        Public Property ClientHandle() As Integer
            Get
                Return mClientHandle
            End Get
            Set(ByVal value As Integer)
                mClientHandle = value
            End Set
        End Property
        Public Property SourceID() As String
            Get
                Return mSourceID
            End Get
            Set(ByVal value As String)
                mSourceID = value
            End Set
        End Property
        Public Property Time() As DateTime
            Get
                Return mTime
            End Get
            Set(ByVal value As DateTime)
                mTime = value
            End Set
        End Property
        Public ReadOnly Property TimeToString() As String
            Get
                Return UtilityOPC.TimeToString(mTime)
            End Get
        End Property
        Public Property Message() As String
            Get
                Return mMessage
            End Get
            Set(ByVal value As String)
                mMessage = value
            End Set
        End Property
        Public Property EventType() As EventType
            Get
                Return mEventType
            End Get
            Set(ByVal value As EventType)
                mEventType = value
            End Set
        End Property
        Public Property CategoryID() As Integer
            Get
                Return mCategoryID
            End Get
            Set(ByVal value As Integer)
                mCategoryID = value
            End Set
        End Property
        ''' <summary>
        ''' Looks the ID up in the owning server's category dictionary. For example, the default ID
        ''' -1, or any ID the server never reported, gives String.Empty instead of an exception.
        ''' </summary>
        Public ReadOnly Property CategoryToString() As String
            Get
                If mSubscription.Parent.Categories.ContainsKey(mCategoryID) Then
                    Return mSubscription.Parent.Categories.Item(mCategoryID).Name
                Else
                    Return String.Empty
                End If
            End Get
        End Property
        Public Property Severity() As Integer
            Get
                Return mSeverity
            End Get
            Set(ByVal value As Integer)
                mSeverity = value
            End Set
        End Property
        Public Property ConditionName() As String
            Get
                Return mConditionName
            End Get
            Set(ByVal value As String)
                mConditionName = value
            End Set
        End Property
        Public Property SubConditionName() As String
            Get
                Return mSubConditionName
            End Get
            Set(ByVal value As String)
                mSubConditionName = value
            End Set
        End Property
        Public Property Attributes() As Object()
            Get
                Return mAttributes
            End Get
            Set(ByVal value() As Object)
                mAttributes = value
            End Set
        End Property
        Public Property ChangeMask() As Integer
            Get
                Return mChangeMask
            End Get
            Set(ByVal value As Integer)
                mChangeMask = value
            End Set
        End Property
        ''' <summary>
        ''' Default indexer that tests one bit of ChangeMask, as in notification(someMask). For
        ''' example, with ChangeMask 5, a member whose value is 4 gives True and one whose value is
        ''' 2 gives False.
        ''' </summary>
        Default Public ReadOnly Property IsPropertyChanged(ByVal prop As ChangeMask) As Boolean
            Get
                Return (mChangeMask And CInt(prop)) > 0
            End Get
        End Property
        Public Property NewState() As Integer
            Get
                Return mNewState
            End Get
            Set(ByVal value As Integer)
                mNewState = value
            End Set
        End Property
        ''' <summary>
        ''' Builds text only for condition events; other event types give String.Empty. For example,
        ''' NewState 7 gives "Enabled and Active and Acknowledged", NewState 2 gives "Not Enabled
        ''' and Active", and NewState 0 gives "Not Enabled".
        ''' </summary>
        Public ReadOnly Property NewStateToString() As String
            Get
                Dim str As String = String.Empty
                If mEventType = EventType.Condition Then
                    If (mNewState And 1) > 0 Then
                        str = "Enabled"
                    Else
                        str = "Not Enabled"
                    End If
                    If (mNewState And 2) > 0 Then
                        str &= " and Active"
                    End If
                    If (mNewState And 4) > 0 Then
                        str &= " and Acknowledged"
                    End If
                End If
                Return str
            End Get
        End Property
        Public Property Quality() As Short
            Get
                Return mQuality
            End Get
            Set(ByVal value As Short)
                mQuality = value
            End Set
        End Property
        Public ReadOnly Property QualityToString() As String
            Get
                Return UtilityOPC.QualityToString(mQuality)
            End Get
        End Property
        Public Property AckRequired() As Boolean
            Get
                Return mAckRequired
            End Get
            Set(ByVal value As Boolean)
                mAckRequired = value
            End Set
        End Property
        Public Property ActiveTime() As DateTime
            Get
                Return mActiveTime
            End Get
            Set(ByVal value As DateTime)
                mActiveTime = value
            End Set
        End Property
        ''' <summary>
        ''' Non-condition events give String.Empty even when ActiveTime holds a value.
        ''' </summary>
        Public ReadOnly Property ActiveTimeToString() As String
            Get
                If mEventType = EventType.Condition Then
                    Return UtilityOPC.TimeToString(mActiveTime)
                End If
                Return String.Empty
            End Get
        End Property
#Region "State handling"
        Public ReadOnly Property Enabled() As Boolean
            Get
                ' Same bit layout as Condition.State: 1 enabled, 2 active, 4 acknowledged.
                Return (mNewState And 1) > 0
            End Get
        End Property
        Public ReadOnly Property Active() As Boolean
            Get
                Return (mNewState And 2) > 0
            End Get
        End Property
        Public ReadOnly Property Acknowledged() As Boolean
            Get
                Return (mNewState And 4) > 0
            End Get
        End Property
#End Region
        Public Property Cookie() As Integer
            Get
                Return mCookie
            End Get
            Set(ByVal value As Integer)
                mCookie = value
            End Set
        End Property
        Public Property ActorID() As String
            Get
                Return mActorID
            End Get
            Set(ByVal value As String)
                mActorID = value
            End Set
        End Property

        ''' <summary>
        ''' One "Label: value" line per field. The final Append leaves no trailing line break.
        ''' Category and Attributes are not included.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sb As New StringBuilder
            sb.AppendLine("Time: " & TimeToString)
            sb.AppendLine("Source: " & mSourceID)
            sb.AppendLine("Event Type: " & mEventType.ToString)
            sb.AppendLine("Condition: " & mConditionName)
            sb.AppendLine("Subcondition: " & mSubConditionName)
            sb.AppendLine("Message: " & mMessage)
            sb.AppendLine("Severity: " & mSeverity.ToString)
            sb.AppendLine("Quality: " & QualityToString)
            sb.AppendLine("AckRequired: " & mAckRequired.ToString)
            sb.AppendLine("New State: " & NewStateToString)
            sb.AppendLine("Active Time: " & ActiveTimeToString)
            sb.Append("Actor: " & mActorID)
            Return sb.ToString
        End Function
    End Class


#End Region

#Region "SubscriptionFilters"
    ''' <summary>
    ''' Sottoscrizione agli eventi. L'utente può a suo piacimento decidere quali tipi di eventi recapitare, e con quali filtri.
    ''' Se non ho bisogno di filtri allora impostare i valori di default (nessuna data dichiarata nell'inizializzazione della variabile)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SubscriptionFilters
        ''' <summary>
        ''' The default 7 is 1 Or 2 Or 4, so simple, tracking and condition events are all selected.
        ''' </summary>
        Private mEventTypes As Integer = 7
        Private mCategories() As Integer = Nothing
        ''' <summary>
        ''' Default bounds of 1 and 1000 span the OPC AE severity scale, so by default no event is
        ''' excluded for its severity.
        ''' </summary>
        Private mHighSeverity As Integer = 1000
        Private mLowSeverity As Integer = 1
        ''' <summary>
        ''' Nothing and an empty array are treated alike by IsAllSources, AreasList and SourcesList.
        ''' </summary>
        Private mAreas() As String = Nothing
        Private mSources() As String = Nothing

        ''' <summary>
        ''' ExTypes (Exception-type notification) is a bitmask having the following possible values (multiple bits may be set):
        ''' Simple event	= 0x1
        ''' Tracking event	= 0x2
        ''' Condition event	= 0x4
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property EventTypes() As Integer
            Get
                Return mEventTypes
            End Get
            Set(ByVal value As Integer)
                mEventTypes = value
            End Set
        End Property
        Public Property HighSeverity() As Integer
            Get
                Return mHighSeverity
            End Get
            Set(ByVal value As Integer)
                mHighSeverity = value
            End Set
        End Property
        Public Property LowSeverity() As Integer
            Get
                Return mLowSeverity
            End Get
            Set(ByVal value As Integer)
                mLowSeverity = value
            End Set
        End Property
        ''' <summary>
        ''' I dati su mCategories relativi ai tipi non presenti negli Event Type vengono ignorati
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Categories() As Integer()
            Get
                Return mCategories
            End Get
            Set(ByVal value As Integer())
                mCategories = value
            End Set
        End Property
        ''' <summary>
        ''' Contiene l'elenco delle aree da includere nella sottoscrizione, qualora siano incluse anche delle sorgenti ad hoc queste verranno
        ''' aggiunte al suddetto elenco
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Areas() As String()
            Get
                Return mAreas
            End Get
            Set(ByVal value As String())
                mAreas = value
            End Set
        End Property
        ''' <summary>
        ''' Contiene l'elenco delle sorgenti (Full-Name) da includere nella sottoscrizione, se nessun elemento è specificato saranno incluse
        ''' tutti gli eventi senza tenere conto della sorgente
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Sources() As String()
            Get
                Return mSources
            End Get
            Set(ByVal value As String())
                mSources = value
            End Set
        End Property

        Public ReadOnly Property IsEventTypeSimple() As Boolean
            Get
                ' Each flag tests one bit of EventTypes. For example, EventTypes 5 gives Simple
                ' True, Tracking False and Condition True.
                Return (mEventTypes And 1) > 0
            End Get
        End Property
        Public ReadOnly Property IsEventTypeTracking() As Boolean
            Get
                Return (mEventTypes And 2) > 0
            End Get
        End Property
        Public ReadOnly Property IsEventTypeCondition() As Boolean
            Get
                Return (mEventTypes And 4) > 0
            End Get
        End Property
        Public ReadOnly Property IsAllSources() As Boolean
            Get
                ' True only when both areas and sources are Nothing or empty. A single area or a
                ' single source makes it False.
                Return (mAreas Is Nothing OrElse mAreas.Length = 0) AndAlso (mSources Is Nothing OrElse mSources.Length = 0)
            End Get
        End Property

        ''' <summary>
        ''' Returns a new list on each read, never Nothing. Changing the returned list does not
        ''' change the filter; assign Areas to do that.
        ''' </summary>
        Public ReadOnly Property AreasList() As List(Of String)
            Get
                Dim lst As New List(Of String)
                If mAreas IsNot Nothing AndAlso mAreas.Length > 0 Then
                    lst.AddRange(mAreas)
                End If
                Return lst
            End Get
        End Property
        ''' <summary>
        ''' Same copy rule as AreasList, applied to the sources array.
        ''' </summary>
        Public ReadOnly Property SourcesList() As List(Of String)
            Get
                Dim lst As New List(Of String)
                If mSources IsNot Nothing AndAlso mSources.Length > 0 Then
                    lst.AddRange(mSources)
                End If
                Return lst
            End Get
        End Property
    End Class
#End Region

#Region "EventAcknowledgement"
    ''' <summary>
    ''' Identifies one event instance for acknowledgement: source, condition name, active time and
    ''' cookie. Condition.Acknowledge builds one from its own fields.
    ''' </summary>
    Public Class EventAcknowledgement
        Private mSourceName As String = String.Empty
        Private mConditionName As String = String.Empty
        Private mActiveTime As DateTime = DateTime.MinValue
        Private mCookie As Integer = 0

        Public Property SourceName() As String
            Get
                Return mSourceName
            End Get
            Set(ByVal value As String)
                mSourceName = value
            End Set
        End Property
        Public Property ConditionName() As String
            Get
                Return mConditionName
            End Get
            Set(ByVal value As String)
                mConditionName = value
            End Set
        End Property
        Public Property ActiveTime() As DateTime
            Get
                Return mActiveTime
            End Get
            Set(ByVal value As DateTime)
                mActiveTime = value
            End Set
        End Property
        Public Property Cookie() As Integer
            Get
                Return mCookie
            End Get
            Set(ByVal value As Integer)
                mCookie = value
            End Set
        End Property

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies the four identifying fields, so a received notification can be acknowledged
        ''' directly without looking up its Condition.
        ''' </summary>
        Public Sub New(ByVal notification As EventNotification)
            mSourceName = notification.SourceID
            mConditionName = notification.ConditionName
            mActiveTime = notification.ActiveTime
            mCookie = notification.Cookie
        End Sub
    End Class
#End Region

#Region "SubscriptionCollection"
    ''' <summary>
    ''' Subscriptions keyed by the text of their client handle, not by name. Name uniqueness is
    ''' checked separately through ContainsName.
    ''' </summary>
    Public Class SubscriptionCollection
        Inherits KeyedCollection(Of String, Subscription)

        Private mServer As OPCServerAE

        Friend Sub New(ByVal server As OPCServerAE)
            mServer = server
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal subscription As Subscription) As String
            ' Two subscriptions with the same client handle share a key. Add(name) always passes
            ' -1, so a second subscription added that way makes the base Add throw
            ' ArgumentException unless the first one's handle and key have been changed since.
            Return subscription.ClientHandle.ToString
        End Function

        ''' <summary>
        ''' Rekeys to the new handle's text. Use it whenever a contained subscription's ClientHandle
        ''' changes, otherwise lookups by the new handle miss it.
        ''' </summary>
        Public Sub ChangeKey(ByVal subscription As Subscription, ByVal newKey As Integer)
            MyBase.ChangeItemKey(subscription, newKey.ToString)
        End Sub

        ''' <summary>
        ''' Checks run in order: a Nothing or empty name throws, then a name already in use throws,
        ''' both with resource texts. Only then is the subscription built and handed to the base
        ''' Add, which can still throw for a duplicate client handle.
        ''' </summary>
        Public Overloads Function Add(ByVal name As String, ByVal bufferTime As Integer, ByVal maxSize As Integer, ByVal clientHandle As Integer) As Subscription
            If name Is Nothing OrElse name = String.Empty Then Throw New Exception(Landador.Risorse.TestiDLL.OPCGroupCollection_Add1)
            If ContainsName(name) Then Throw New Exception(Landador.Risorse.TestiDLL.OPCGroupCollection_Add2)
            Dim newSubscription As New Subscription(name, mServer, clientHandle)
            With newSubscription
                ' BufferTime and MaxSize are assigned after construction, so the Subscription
                ' constructor never sees them.
                .BufferTime = bufferTime
                .MaxSize = maxSize
            End With
            MyBase.Add(newSubscription)
            Return newSubscription
        End Function

        Public Overloads Function Add(ByVal name As String) As Subscription
            ' The shorthand uses buffer time 0, maximum size 0 and client handle -1.
            Return Add(name, 0, 0, (-1))
        End Function

        Public ReadOnly Property Parent() As OPCServerAE
            Get
                Return mServer
            End Get
        End Property

        ''' <summary>
        ''' Appends 1, 2, 3 and so on to the resource prefix and returns the first name not in use.
        ''' For example, if the names ending in 1 and 2 exist, it returns the one ending in 3. It
        ''' only tests availability and does not reserve the name.
        ''' </summary>
        Public Function GetValidName() As String
            Dim index As Integer = 0
            Do
                index += 1
                Dim name As String = Landador.Risorse.TestiDLL.Subscription & index
                If Not (ContainsName(name)) Then
                    Return name
                End If
            Loop
        End Function

        ''' <summary>
        ''' A linear scan over every subscription comparing names, so each call costs time in
        ''' proportion to the collection size.
        ''' </summary>
        Public Function ContainsName(ByVal name As String) As Boolean
            For Each item As Subscription In Me
                If item.Name = name Then Return True
            Next
            Return False
        End Function

    End Class
#End Region

#Region "OPCBrowserAE"
    ''' <summary>
    ''' Wraps the server's area browser. Each move is sent to the COM browser and recorded in a
    ''' local list, which CurrentPosition joins into a dotted path. Area and source listings are
    ''' taken at the server's current position.
    ''' </summary>
    Public Class OPCBrowserAE
        Implements IDisposable

        Private mOPCBrowse As IOPCEventAreaBrowser = Nothing
        Private mFilter As String = String.Empty
        '''Costruisce l' ItemId complessivo del nodo corrente (codiciDiEsplorazione separati dal branchDelimiter)
        Private mCurrentPosition As New ArrayList

        ''' <summary>
        ''' Asks the event server for an area browser by interface GUID. When no object comes back,
        ''' it throws the COMException mapped from that HRESULT.
        ''' </summary>
        Friend Sub New(ByVal serverAE As IOPCEventServer)
            Dim guid As Guid = GetType(IOPCEventAreaBrowser).GUID
            Dim obj As Object = Nothing
            Try
                serverAE.CreateAreaBrowser(guid, obj)
            Catch ex As Exception
                Throw ex
            End Try
            If obj Is Nothing Then Marshal.ThrowExceptionForHR(-2147467262)
            mOPCBrowse = CType(obj, IOPCEventAreaBrowser)
            obj = Nothing
            If mOPCBrowse Is Nothing Then Marshal.ThrowExceptionForHR(-2147467262)
        End Sub

        Public Sub Dispose() Implements System.IDisposable.Dispose
            Me.Finalize()
        End Sub

        ''' <summary>
        ''' Joins the recorded branches with dots. For example, ["Plant", "Line1"] gives
        ''' "Plant.Line1", and an empty list (at the root) gives String.Empty.
        ''' </summary>
        Public ReadOnly Property CurrentPosition() As String
            Get
                Dim s As String = String.Empty
                If mCurrentPosition.Count > 0 Then
                    s = mCurrentPosition.Item(0).ToString
                    If mCurrentPosition.Count > 1 Then
                        For i As Integer = 1 To mCurrentPosition.Count - 1
                            s &= "." & mCurrentPosition.Item(i).ToString
                        Next i
                    End If
                End If
                Return s
            End Get
        End Property

        Public Property Filter() As String
            Get
                Return mFilter
            End Get
            Set(ByVal value As String)
                mFilter = value
            End Set
        End Property

        Public Function GetAreas() As List(Of String)
            Return browse(OPC_BROWSE_TYPE.AREA)
        End Function

        Public Function GetSources() As List(Of String)
            Return browse(OPC_BROWSE_TYPE.SOURCE)
        End Function

        ''' <summary>
        ''' Always starts from the root and then descends one branch at a time. If one step fails,
        ''' the browser stays at the last level reached, and the local path still matches it.
        ''' </summary>
        Public Sub MoveTo(ByVal branches() As String)
            MoveToRoot()
            Dim branch As String
            For Each branch In branches
                MoveDown(branch)
            Next
        End Sub
        Public Sub MoveDown(ByVal branch As String)
            ' The server move comes first and the local path is updated only after it succeeds, so
            ' a rejected branch leaves no phantom entry.
            changeBrowsePosition(OPC_BROWSE_DIRECTION.DOWN, branch)
            mCurrentPosition.Add(branch)
        End Sub
        Public Sub MoveUp()
            ' The local entry is removed before the server is asked to move. At the root,
            ' RemoveAt(-1) throws ArgumentOutOfRangeException before the server is touched, and if
            ' the server call fails, the local path is already one level shorter.
            mCurrentPosition.RemoveAt(mCurrentPosition.Count - 1)
            changeBrowsePosition(OPC_BROWSE_DIRECTION.UP, String.Empty)
        End Sub
        Public Sub MoveToRoot()
            ' The local path is cleared before the server moves to the root.
            mCurrentPosition.Clear()
            changeBrowsePosition(OPC_BROWSE_DIRECTION.TO, String.Empty)
        End Sub

        Private Sub changeBrowsePosition(ByVal direction As OPC_BROWSE_DIRECTION, ByVal name As String)
            mOPCBrowse.ChangeBrowsePosition(direction, name)
        End Sub

        Private Sub browseOPCAreas(ByVal filterType As OPC_BROWSE_TYPE, ByVal filterCriteria As String, ByRef stringEnumerator As IEnumString)
            ' Cleared first, so a call that returns without an enumerator leaves Nothing, which
            ' browse checks for.
            stringEnumerator = Nothing
            mOPCBrowse.BrowseOPCAreas(filterType, filterCriteria, stringEnumerator)
        End Sub

        ''' <summary>
        ''' Resolves an area name, as listed at the current position, to the server's fully
        ''' qualified name. COM failures reach the caller as COMException.
        ''' </summary>
        Public Function GetQualifiedAreaName(ByVal areaName As String) As String
            Try
                Dim qualifiedName As String = String.Empty
                mOPCBrowse.GetQualifiedAreaName(areaName, qualifiedName)
                Return qualifiedName
            Catch comExcp As COMException
                Throw comExcp
            End Try
        End Function

        Public Function GetQualifiedSourceName(ByVal sourceName As String) As String
            Try
                Dim qualifiedName As String = String.Empty
                mOPCBrowse.GetQualifiedSourceName(sourceName, qualifiedName)
                Return qualifiedName
            Catch comExcp As COMException
                Throw comExcp
            End Try
        End Function

        ''' <summary>
        ''' Lists areas or sources at the current position with an empty filter criterion. It reads
        ''' one string per IEnumString.Next call until Next returns a non-zero result (anything
        ''' other than S_OK), then releases the enumerator. With no enumerator it returns an empty
        ''' list.
        ''' </summary>
        Private Function browse(ByVal typ As OPC_BROWSE_TYPE) As List(Of String)
            Dim e As IEnumString = Nothing
            Dim lst As New List(Of String)
            browseOPCAreas(typ, String.Empty, e)
            If e Is Nothing Then Return lst
            Dim fetched As IntPtr = IntPtr.Zero
            ' A one-element buffer, because each Next call requests one string. The fetched count
            ' is passed as IntPtr.Zero and never read; the loop relies on the return code alone.
            Dim marr(0) As String
            Do While e.Next(1, marr, fetched) = 0
                lst.Add(marr(0))
            Loop
            UtilityOPC.ReleaseServer(e)
            e = Nothing
            Return lst
        End Function

    End Class
#End Region

#Region "EventArgs"
    ''' <summary>
    ''' Carries one batch of notifications to subscribers, with flags saying whether the batch comes
    ''' from a refresh and whether it is the final refresh batch.
    ''' </summary>
    Public Class EventChangedEventArgs
        Inherits EventArgs

        Private mNotifications() As EventNotification
        Private mRefresh As Boolean
        Private mLastRefresh As Boolean

        Public ReadOnly Property Notifications() As EventNotification()
            Get
                Return mNotifications
            End Get
        End Property
        ''' <summary>
        ''' Durante il Refresh vengono ricevuti oggetti Nothing, essi permettono di sapere quali eventi sono stati cancellati
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Refresh() As Boolean
            Get
                Return mRefresh
            End Get
        End Property
        Public ReadOnly Property LastRefresh() As Boolean
            Get
                Return mLastRefresh
            End Get
        End Property

        ''' <summary>
        ''' The array is stored as given, not copied.
        ''' </summary>
        Friend Sub New(ByVal notifications() As EventNotification, ByVal refresh As Boolean, ByVal lastRefresh As Boolean)
            mNotifications = notifications
            mRefresh = refresh
            mLastRefresh = lastRefresh
        End Sub

    End Class

    ''' <summary>
    ''' Carries the connection state the server reports when its status changes.
    ''' </summary>
    Public Class StatusChangedEventArgs
        Inherits EventArgs

        Private mStatus As Landador.OPC.Common.ConnectionState

        Public ReadOnly Property Status() As Landador.OPC.Common.ConnectionState
            Get
                Return mStatus
            End Get
        End Property

        Friend Sub New(ByVal status As Landador.OPC.Common.ConnectionState)
            mStatus = status
        End Sub
    End Class
#End Region

#Region "Namespace"
End Namespace
#End Region
