' Defines three types. MappingSetting holds a form's window geometry, splitter positions and grid
' column widths. ItemProperty pairs one OPC source with a ConnectedProperties selector; the source
' is a DA item, an AE subscription and condition, or a UA item, and the constructor used fixes
' which kind it holds. OpcAeMap is a Map bound to an AE subscription and condition. It turns
' condition events and condition property changes into a value for its MappedVar, chosen by the
' connected property: active flag, quality, timestamp, or one date/time part. It writes only when
' the value's text differs from the variable's current value.
Imports System.Windows.Forms
Imports System.Drawing
Imports Landador.Extensions

Namespace Mapping
  Public Class MappingSetting
    Public Property Left() As Integer
    Public Property Top() As Integer
    Public Property Width() As Integer
    Public Property Height() As Integer
    ''' <summary>
    ''' Starts as Normal, while the size and position fields start at 0.
    ''' </summary>
    Public Property State() As FormWindowState = FormWindowState.Normal
    Public Property SplitPosition() As Integer
    ''' <summary>
    ''' LeftSplitPosition and RightSplitPosition start at -1, unlike SplitPosition, which starts at
    ''' 0.
    ''' </summary>
    Public Property LeftSplitPosition() As Integer = -1
    Public Property RightSplitPosition() As Integer = -1
    ''' <summary>
    ''' ReadOnly with New gives each instance its own list; callers change its contents but cannot
    ''' assign a different list.
    ''' </summary>
    Public ReadOnly Property LeftGrdColumnsWidth() As New List(Of Integer)
    Public ReadOnly Property RightGrdColumnsWidth() As New List(Of Integer)
  End Class

  Public Class ItemProperty
    ''' <summary>
    ''' Records which constructor ran; the getters below use it to decide which stored object to
    ''' return.
    ''' </summary>
    Private ReadOnly mOpcType As OpcType
    '-------- DA -----------------
    Private ReadOnly mItemDA As OPC.DA.OPCItem
    '-------- AE -----------------
    Private ReadOnly mSubscription As OPC.AE.Subscription
    Private ReadOnly mCondition As OPC.AE.Condition
    '-------- UA -------------------
    Private ReadOnly mItemUA As OPCUA.ItemUA
    '-------------------------------
    Private ReadOnly mConnectedProperty As ConnectedProperties

    Public Sub New(ByVal itemDA As OPC.DA.OPCItem, ByVal prop As ConnectedProperties)
      mOpcType = OpcType.DA
      mItemDA = itemDA
      mConnectedProperty = prop
    End Sub

    Public Sub New(ByVal subscription As OPC.AE.Subscription, ByVal condition As OPC.AE.Condition, ByVal prop As ConnectedProperties)
      mOpcType = OpcType.AE
      mSubscription = subscription
      mCondition = condition
      mConnectedProperty = prop
    End Sub

    Public Sub New(ByVal itemUA As OPCUA.ItemUA, ByVal prop As ConnectedProperties)
      mOpcType = OpcType.UA
      mItemUA = itemUA
      mConnectedProperty = prop
    End Sub

    Public ReadOnly Property OpcType() As OpcType
      Get
        Return mOpcType
      End Get
    End Property

    Public ReadOnly Property ItemDA() As OPC.DA.OPCItem
      Get
        ' For an ItemProperty built with another constructor, this getter returns Nothing;
        ' Subscription, Condition and ItemUA behave the same way for their own kinds.
        If mOpcType = OpcType.DA Then Return mItemDA Else Return Nothing
      End Get
    End Property

    Public ReadOnly Property Subscription() As OPC.AE.Subscription
      Get
        If mOpcType = OpcType.AE Then Return mSubscription Else Return Nothing
      End Get
    End Property

    Public ReadOnly Property Condition() As OPC.AE.Condition
      Get
        If mOpcType = OpcType.AE Then Return mCondition Else Return Nothing
      End Get
    End Property

    Public ReadOnly Property ItemUA() As OPCUA.ItemUA
      Get
        If mOpcType = OpcType.UA Then Return mItemUA Else Return Nothing
      End Get
    End Property

    Public ReadOnly Property ConnectedProperty() As ConnectedProperties
      Get
        Return mConnectedProperty
      End Get
    End Property

    ''' <summary>
    ''' DA and UA items share one format; for example, a DA item with ID X and property Value gives
    ''' "Item: X, Property: Value". AE items list the subscription name and the condition's unique
    ''' name instead.
    ''' </summary>
    Public Overrides Function ToString() As String
      Dim out = "Item: {0}, Property: {1}"
      Select Case mOpcType
        Case OpcType.DA : out = out.FormatWith(mItemDA.ItemID, mConnectedProperty.ToString())
        Case OpcType.AE : out = "Subscription: {0}, Condition: {1}, Property: {2}".FormatWith(mSubscription.Name, mCondition.UniqueName, mConnectedProperty.ToString())
        Case OpcType.UA : out = out.FormatWith(mItemUA.ID, mConnectedProperty.ToString())
      End Select
      Return out
    End Function
  End Class

  Public Class OpcAeMap
    Inherits Map

#Region " Member variables "
    ''' <summary>
    ''' Because these fields are WithEvents, assigning through the Condition property moves the
    ''' PropertyChanged handler to the new condition.
    ''' </summary>
    Private WithEvents mCondition As OPC.AE.Condition
    Private WithEvents mSubscription As OPC.AE.Subscription
    Private mConnectedProperty As ConnectedProperties
#End Region

#Region " Constructor and destructor "

    Public Sub New(ByVal subscription As OPC.AE.Subscription, ByVal condition As OPC.AE.Condition, ByVal prop As ConnectedProperties)
      mSubscription = subscription
      mCondition = condition
      mConnectedProperty = prop
    End Sub

#End Region

#Region " Public method and properties "

    ''' <summary>
    ''' Returns an empty list unless both the subscription and the condition are set. Otherwise it
    ''' returns four strings: the parent server's ID, the subscription's client handle, the
    ''' condition's unique name and the property name.
    ''' </summary>
    Public Overrides ReadOnly Property Parameters() As List(Of String)

      Get
        Dim out As New List(Of String)
        If mSubscription IsNot Nothing AndAlso mCondition IsNot Nothing Then
          With out
            .Add(mSubscription.Parent.ID.ToString)
            .Add(mSubscription.ClientHandle.ToString)
            .Add(mCondition.UniqueName)
            .Add(mConnectedProperty.ToString)
          End With
        End If
        Return out
      End Get
    End Property

    ''' <summary>
    ''' These three properties hold live OPC objects and are left out of XML serialization.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> _
    Public Property ConnectedProperty() As ConnectedProperties
      Get
        Return mConnectedProperty
      End Get
      Set(ByVal value As ConnectedProperties)
        mConnectedProperty = value
      End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Condition() As OPC.AE.Condition
      Get
        Return mCondition
      End Get
      Set(ByVal value As OPC.AE.Condition)
        mCondition = value
      End Set
    End Property

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Subscription() As OPC.AE.Subscription
      Get
        Return mSubscription
      End Get
      Set(ByVal value As OPC.AE.Subscription)
        mSubscription = value
      End Set
    End Property

    Public Overrides Sub Write(ByVal o As Object)
      Dim p As ConnectedProperties = mConnectedProperty
      If IsWritable Then
        'non necessita controlli la classe della variabile
      End If
    End Sub

    ''' <summary>
    ''' Always returns False, whatever the connected property.
    ''' </summary>
    Public Overrides ReadOnly Property IsWritable() As Boolean
      Get
        Dim p As ConnectedProperties = mConnectedProperty
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Connecting the server rebuilds its conditions: once the subscription runs, the map follows the
    ''' server's condition of the same name, whose state the start then refreshes.
    ''' </summary>
    Private Sub mSubscription_StatusChanged(ByVal sender As Object, ByVal e As OPC.AE.StatusChangedEventArgs) Handles mSubscription.StatusChanged
      ' The lookup by unique name runs only when the parent server still holds a condition of that
      ' name.
      If mCondition IsNot Nothing AndAlso mSubscription.Parent.Conditions.Contains(mCondition.UniqueName) Then
        Condition = mSubscription.Parent.Conditions(mCondition.UniqueName)
      End If
    End Sub

    Private Sub mSubscription_EventChanged(ByVal sender As Object, ByVal e As OPC.AE.EventChangedEventArgs) Handles mSubscription.EventChanged
      updateVarMapNotification(e.Notifications)
    End Sub

    ''' <summary>
    ''' Skips notifications that are not CONDITION events. It rebuilds each condition's unique name
    ''' from the source ID and condition name, and acts only on the notification whose condition is
    ''' the same object as mCondition. For example, with Minute selected and an event at 10:42, the
    ''' value is CShort(42); nothing is written when MappedVar's value already reads "42".
    ''' </summary>
    Private Sub updateVarMapNotification(ByVal notifications() As OPC.AE.EventNotification)
      If MappedVar Is Nothing Then Return

      For Each noti In notifications
        If noti.EventType <> OPC.AE.EventType.CONDITION Then Continue For
        Dim cond = mSubscription.Parent.Conditions(OPC.AE.Condition.GetUniqueName(noti.SourceID, noti.ConditionName))
        If mCondition IsNot cond Then Continue For

        Dim value As Object = Nothing
        Select Case mConnectedProperty
          Case ConnectedProperties.Value : value = cond.Active
          Case ConnectedProperties.Quality : value = cond.Quality
          ' The timestamp is the event time as a Windows file time, a Long.
          Case ConnectedProperties.Timestamp : value = noti.Time.ToFileTime()
          Case ConnectedProperties.Year : value = CShort(noti.Time.Year)
          Case ConnectedProperties.Month : value = CShort(noti.Time.Month)
          Case ConnectedProperties.Day : value = CShort(noti.Time.Day)
          Case ConnectedProperties.Hour : value = CShort(noti.Time.Hour)
          Case ConnectedProperties.Minute : value = CShort(noti.Time.Minute)
          Case ConnectedProperties.Second : value = CShort(noti.Time.Second)
          Case ConnectedProperties.Millisecond : value = CShort(noti.Time.Millisecond)
        End Select
        ' The comparison is by text, and a Nothing current value never matches. Exit For means
        ' later notifications for the same condition in this batch are ignored.
        If value Is Nothing OrElse value.ToString() = MappedVar.GetValue()?.ToString() Then Exit For
        MappedVar.Write(value)
        Exit For
      Next
    End Sub

    ''' <summary>
    ''' Uses the same property mapping as the notification path, but takes its time from the
    ''' condition: CondLastActive while it is active, CondLastInactive otherwise.
    ''' </summary>
    Private Sub updateVarMapCondition()
      If MappedVar Is Nothing Then Return

      ' Reached only through mCondition's PropertyChanged event, so mCondition is set here.
      Dim t As DateTime = If(mCondition.Active, mCondition.CondLastActive, mCondition.CondLastInactive)
      Dim value As Object = Nothing
      Select Case mConnectedProperty
        Case ConnectedProperties.Value : value = Condition.Active
        Case ConnectedProperties.Quality : value = Condition.Quality
        Case ConnectedProperties.Timestamp : value = t.ToFileTime()
        Case ConnectedProperties.Year : value = CShort(t.Year)
        Case ConnectedProperties.Month : value = CShort(t.Month)
        Case ConnectedProperties.Day : value = CShort(t.Day)
        Case ConnectedProperties.Hour : value = CShort(t.Hour)
        Case ConnectedProperties.Minute : value = CShort(t.Minute)
        Case ConnectedProperties.Second : value = CShort(t.Second)
        Case ConnectedProperties.Millisecond : value = CShort(t.Millisecond)
      End Select
      If value Is Nothing OrElse value.ToString() = MappedVar.GetValue()?.ToString() Then Return
      MappedVar.Write(value)
    End Sub

    Private Sub mCondition_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles mCondition.PropertyChanged
      updateVarMapCondition()
    End Sub


    ''' <summary>
    ''' Returns a "|"-joined string of server name, subscription name, condition unique name and
    ''' property name. The empty-Parameters check returns early when the subscription or condition
    ''' is missing, before either is dereferenced.
    ''' </summary>
    Public Overrides ReadOnly Property ParametersToString() As String
      Get
        If Me.Parameters.Count = 0 Then Return String.Empty
        Dim p = String.Concat(Condition.Server.ServerName, "|", Subscription.Name, "|", Condition.UniqueName, "|", ConnectedProperty.ToString())
        Return p
      End Get
    End Property

    ''' <summary>
    ''' Returns the condition's Active flag, whatever ConnectedProperty selects.
    ''' </summary>
    Public Overrides Function GetValue() As Object
      If mCondition Is Nothing Then Return Nothing
      Return Me.mCondition.Active
    End Function

    Public Overrides Function GetQuality() As Quality
      If mCondition IsNot Nothing Then
        ' Masking with OPC_QUALITY_MASK keeps only the main quality bits, so sub-status bits don't
        ' change the match; any other result, or no condition at all, gives Uncertain.
        Select Case mCondition.Quality And OPC.DA.OPC_QUALITY_MASTER.OPC_QUALITY_MASK
          Case OPC.DA.OPC_QUALITY_MASTER.OPC_QUALITY_BAD : Return Quality.Bad
          Case OPC.DA.OPC_QUALITY_MASTER.OPC_QUALITY_GOOD : Return Quality.Good
          Case OPC.DA.OPC_QUALITY_MASTER.OPC_QUALITY_UNCERTAIN : Return Quality.Uncertain
          Case Else : Return Quality.Uncertain
        End Select
      Else
        Return Quality.Uncertain
      End If
    End Function

#End Region

  End Class

End Namespace
