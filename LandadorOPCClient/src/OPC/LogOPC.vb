' These classes take snapshots of live OPC Data Access and Alarms&Events objects, and they also
' hold a window's layout. Each snapshot constructor copies values from a live object into public
' fields. It then walks the object's children, building a snapshot for each one through that
' child's own constructor. One call on a server therefore captures server → groups → items for
' Data Access, or server → subscriptions for Alarms&Events. The parameterless constructors let an
' empty instance be created and its fields filled afterwards.
Imports System.Reflection

Namespace OPC
''' <summary>
''' Impostazioni di una finestra
''' </summary>
Public Class ImpostazioniFinestra
    Private mLeft As Integer

    Public Property Left As Integer
        Get
            ' A negative stored value is clamped on read, and the clamp is written back to mLeft.
            ' For example, after Left = -8 a read returns 0 and the field stays 0. The setter
            ' itself accepts any value.
            If mLeft < 0 Then
                mLeft = 0
            End If
            Return mLeft
        End Get
        Set(ByVal value As Integer)
            mLeft = value
        End Set
    End Property
    Private mTop As Integer

    Public Property Top As Integer
        Get
            ' Same clamp as Left: after Top = -3 a read returns 0 and mTop becomes 0.
            If mTop < 0 Then
                mTop = 0
            End If
            Return mTop
        End Get
        Set(ByVal value As Integer)
            mTop = value
        End Set
    End Property
    Public Property Width As Integer
    Public Property Height As Integer
    ''' <summary>
    ''' <para>Specifica lo stato della finestra.</para>
    ''' </summary>
    ''' <value>Normal=0, Ridotta a icona=1, massimizzata=2</value>
    ''' <remarks>Il valore dovrà essere impostato mediante un valore di tipo System.Windows.Forms.FormWindowState.</remarks>
    Public Property WindowState As Windows.Forms.FormWindowState = Windows.Forms.FormWindowState.Normal

    ''' <summary>
    ''' <para>Posizione Divisore</para>
    ''' </summary>
    ''' <value>Posizione Divisore</value>
    Public Property PosSplitter As Integer


    ''' <summary>
    ''' The property hands out this one list instance, so callers change its contents in place but
    ''' can never replace it.
    ''' </summary>
    Private ReadOnly mErrorsColumnsWidths As New List(Of Integer)
    Public ReadOnly Property ErrorsColumnsWidths As List(Of Integer)
        Get
            Return mErrorsColumnsWidths
        End Get
    End Property

    ''' <summary>
    ''' Same fixed-instance rule as ErrorsColumnsWidths.
    ''' </summary>
    Private ReadOnly mItemColumnsWidths As New List(Of Integer)
    Public ReadOnly Property ItemColumnsWidths As List(Of Integer)
        Get
            Return mItemColumnsWidths
        End Get
    End Property
End Class
''' <summary>
''' Impostazioni di un server Data Access
''' </summary>
<Obfuscation(Exclude:=True)>
Public Class ImpostazioniServerDA
    Public ProgID As String
    Public Name As String
    Public Guid As String
    Public VendorInfo As String
    Public Node As String
    Public Connected As Boolean
    Public ClientName As String
    Public LocaleID As Integer
    Public ID As Integer
    Public Gruppi As New List(Of ImpostazioniGruppo)

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The identity and connection fields are copied first, then one group snapshot is built per
    ''' live group, in index order.
    ''' </summary>
    Public Sub New(server As DA.OPCServerDA)
        With server
            ID = .ID
            ProgID = .ServerNameProgID
            Name = .ServerName
            Guid = .ServerNameGUID
            Node = .ServerNode
            Connected = .Connected
            ClientName = .ClientName
            ' If reading LocaleID from the server throws, the snapshot records 0 instead of
            ' aborting the whole copy.
            Try
                LocaleID = .LocaleID
            Catch ex As Exception
                LocaleID = 0
            End Try
            ' Each ImpostazioniGruppo copies its own items in turn. With zero groups the loop runs
            ' 0 To -1, no times, and Gruppi stays empty.
            For i As Integer = 0 To .Groups.Count - 1
                Gruppi.Add(New ImpostazioniGruppo(.Groups(i)))
            Next
        End With
    End Sub
End Class
''' <summary>
''' Impostazioni di un gruppo Data Access
''' </summary>
<Obfuscation(Exclude:=True)>
Public Class ImpostazioniGruppo
    Public Name As String
    Public Deadband As Single
    Public Status As Common.ConnectionState
    Public LocaleID As Integer
    Public TimeBias As Integer
    Public UpdateRate As Integer
    Public ConnectionType As DA.ConnectionTypes
    Public ClientHandle As Integer
    Public Items As New List(Of ImpostazioniItem)

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Unlike the server snapshots, there is no fallback around LocaleID here, so an exception from
    ''' any group property propagates to the caller.
    ''' </summary>
    Public Sub New(Gruppo As DA.OPCGroup)
        With Gruppo
            Name = .Name
            Status = .Status
            Deadband = .Deadband
            ConnectionType = .ConnectionType
            LocaleID = .LocaleID
            TimeBias = .TimeBias
            UpdateRate = .UpdateRate
            ClientHandle = .ClientHandle
            ' One item snapshot per live item, in index order; an empty Items leaves the list
            ' empty.
            For i As Integer = 0 To .Items.Count - 1
                Items.Add(New ImpostazioniItem(.Items(i)))
            Next
        End With
    End Sub
End Class
''' <summary>
''' Impostazioni di una variabile Data Access
''' </summary>
<Obfuscation(Exclude:=True)>
Public Class ImpostazioniItem
    Public ItemID As String
    Public Status As Common.ConnectionState
    Public AccessPath As String
    Public CanonicalDataType As Short
    Public RequestedDataType As Short
    Public ClientHandle As Integer
    Public AccessRights As DA.OPC_ACCESS_RIGHTS

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Each field is a one-to-one copy of the live item's value at the moment of construction.
    ''' </summary>
    Public Sub New(Item As DA.OPCItem)
        With Item
            ItemID = .ItemID
            Status = .Status
            CanonicalDataType = .CanonicalDataType
            RequestedDataType = .RequestedDataType
            AccessRights = .AccessRights
            AccessPath = .AccessPath
            ClientHandle = .ClientHandle
        End With
    End Sub
End Class
''' <summary>
''' Impostazioni di un server Alarm&Events
''' </summary>
<Obfuscation(Exclude:=True)>
Public Class ImpostazioniServerAE
    Public ProgID As String
    Public Name As String
    Public Guid As String
    Public VendorInfo As String
    Public Node As String
    Public Connected As Boolean
    Public ClientName As String
    Public LocaleID As Integer
    Public ID As Integer
    Public AvailableFilters As Integer
    Private ReadOnly mAvailableCategories As New List(Of AE.Category)
    Public ReadOnly Property AvailableCategories As List(Of AE.Category)
        Get
            Return mAvailableCategories
        End Get
    End Property
    Public BaseArea As AE.Area
    Private ReadOnly mConditions As New List(Of AE.Condition)
    Public ReadOnly Property Conditions As List(Of AE.Condition)
        Get
            Return mConditions
        End Get
    End Property
    Public Sottoscrizioni As New List(Of ImpostazioniSottoscrizione)

    Public Sub New()
    End Sub
    ''' <summary>
    ''' This follows the same pattern as ImpostazioniServerDA, adding filters, categories, the base
    ''' area and conditions before the subscriptions.
    ''' </summary>
    Public Sub New(server As AE.OPCServerAE)
        With server
            ID = .ID
            ProgID = .ServerNameProgID
            Name = .ServerName
            Guid = .ServerNameGUID
            Node = .ServerNode
            Connected = .Connected
            ClientName = .ClientName
            ' Same LocaleID fallback to 0 as the Data Access server.
            Try
                LocaleID = .LocaleID
            Catch ex As Exception
                LocaleID = 0
            End Try
            AvailableFilters = .AvailableFilters
            ' Only the Values of Categories are kept, so the collection's keys are not carried
            ' into the snapshot.
            mAvailableCategories.AddRange(.Categories.Values)
            BaseArea = .BaseArea
            mConditions.AddRange(.Conditions)
            ' One subscription snapshot per live subscription, in index order.
            For i As Integer = 0 To .Subscriptions.Count - 1
                Sottoscrizioni.Add(New ImpostazioniSottoscrizione(.Subscriptions(i)))
            Next
        End With
    End Sub
End Class
<Obfuscation(Exclude:=True)>
Public Class ImpostazioniSottoscrizione
    Public Name As String
    Public BufferTime As Integer
    Public Status As Common.ConnectionState
    Public MaxSize As Integer
    Public ClientHandle As Integer
    Public Filters As AE.SubscriptionFilters

    Public Sub New()

    End Sub
    ''' <summary>
    ''' The subscription's fields are copied one to one, including its Filters value.
    ''' </summary>
    Public Sub New(sottoscrizione As AE.Subscription)
        With sottoscrizione
            Name = .Name
            Status = .Status
            BufferTime = .BufferTime
            MaxSize = .MaxSize
            ClientHandle = .ClientHandle
            Filters = .Filters
        End With
    End Sub
End Class
End Namespace
