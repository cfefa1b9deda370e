' Defines the tree nodes and grid rows that the main OPC client window uses to show OPC DA servers
' with their groups and items, and OPC AE servers with their subscriptions. Each node holds the
' OPC object it shows, listens to that object's status events and picks its image index from the
' connection state: green, yellow or red. Data, write and event notifications go to
' OPCClientGUI.FormMain, which either shows an error or refreshes the grid. Each item node owns
' one GridItem row that reads live values through the node, group nodes collect these rows into a
' ListGridItem, and ComparaGridItem sorts such rows by a grdItemDACols column.
Imports System.IO
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Reflection
Imports System.Net
Imports Landador.Controlli.FinestraLista
Imports Landador.Utils
Imports Landador.OPC
Imports Landador.OPC.DA
Imports Landador.OPC.AE
Imports C1.Win.C1FlexGrid

Partial Friend Class frmClientOPC
  Inherits System.Windows.Forms.Form

#Region " ClassItem Server"
  Partial Public Class NodoServerAE
    Inherits System.Windows.Forms.TreeNode

#Region " Variabili locali e Proprietà "

#End Region

#Region " Costruttore "
    Public Sub New(ByVal server As OPCServerAE, ByVal opcClient As OPCClientGUI)


      mOPCClientGUI = opcClient
      mServer = server
      Me.Text = server.ServerNameProgID

      ' The node key is the server ID as text, so nodes can be found by key in the tree's Nodes
      ' collection.
      Me.Name = server.ID.ToString()

      ' Sets the initial image from the current state; later changes arrive through
      ' ConnectedChanged.
      upadateImage(mServer.Connected)
    End Sub
#End Region

#Region " Gestione Interfaccia "

    Private Sub upadateImage(ByVal connected As Boolean)
      If (connected) Then
        Me.SelectedImageIndex = Immagini.Verde
        Me.ImageIndex = Immagini.Verde
      Else
        Me.SelectedImageIndex = Immagini.Rosso
        Me.ImageIndex = Immagini.Rosso
      End If
    End Sub

#End Region

#Region " Proprietà "
    Public ReadOnly Property Server() As OPCServerAE
      Get
        Return mServer
      End Get
    End Property

#End Region

#Region " Server EventHandler & relativi Metodi "

    Private Sub mServer_ConnectedChanged(ByVal sender As Object, ByVal e As OPC.Common.ConnectedChangedEventArgs) Handles mServer.ConnectedChanged
      upadateImage(e.Connected)
    End Sub

    Private Sub mServer_Error(ByVal sender As Object, ByVal e As ErrorEventArgs) Handles mServer.Error
      mOPCClientGUI.FormMain.ShowError(String.Empty, e.GetException, True)
    End Sub

    ''' <summary>
    ''' Logs the server's ProgID and the reason it gave, then disconnects the client side of that
    ''' server.
    ''' </summary>
    Private Sub mServer_ShutdownRequested(ByVal sender As Object, ByVal e As OPC.Common.ShutdownRequestEventArgs) Handles mServer.ShutdownRequested
      mOPCClientGUI.Logger.WriteInfo("Shutdown Server " & CType(sender, OPCServerAE).ServerNameProgID & ": " & e.ShutdownReason, True)
      Server.Disconnect()
    End Sub

#End Region

  End Class

#End Region

#Region " ClassItem Gruppo"
  Public Class NodoGruppo
    Inherits System.Windows.Forms.TreeNode

#Region " Variabili locali e Proprietà "

    Private WithEvents mGruppo As OPCGroup
    Private ReadOnly mOPCClientGUI As OPCClientGUI

#End Region


#Region " Costruttore "
    Public Sub New(ByVal gruppo As OPCGroup, ByVal opcClient As OPCClientGUI)
      mOPCClientGUI = opcClient

      mGruppo = gruppo

      Me.Text = gruppo.Name
      ' The key is the group's client handle as text; items use the same scheme, so keys stay
      ' unique only while handles are unique among siblings.
      Me.Name = gruppo.ClientHandle.ToString()

      updateColore()


    End Sub
#End Region

#Region " Interfaccia "

    ''' <summary>
    ''' Acts as a guard for every group event: once the GUI object or its main form is gone, the
    ''' node unhooks from the group and returns False. The caller then skips its work, and no later
    ''' events reach a closed form.
    ''' </summary>
    Private Function checkGUI() As Boolean
      If (mOPCClientGUI Is Nothing OrElse mOPCClientGUI.FormMain Is Nothing) Then
        RemoveHandler mGruppo.DataChange, AddressOf mGruppo_DataChange
        RemoveHandler mGruppo.StatusChanged, AddressOf mGruppo_StatusChanged
        RemoveHandler mGruppo.WriteComplete, AddressOf mGruppo_WriteComplete
        Return False
      Else
        Return True
      End If
    End Function

    ''' <summary>
    ''' Builds a new list on every read from the node's children. Each child must be a NodoItem,
    ''' because the typed For Each casts every child node.
    ''' </summary>
    Public ReadOnly Property GridItems() As ListGridItem
      Get
        Dim lst As New ListGridItem
        For Each ni As NodoItem In Nodes
          lst.Add(ni.GridItem)
        Next
        Return lst
      End Get
    End Property

#End Region


#Region " Property "

    Public ReadOnly Property Gruppo() As OPCGroup
      Get
        Return mGruppo
      End Get
    End Property

#End Region

#Region " Gruppo EventHandler & relativi Metodi "
    Private Sub mGruppo_StatusChanged(ByVal sender As Object, ByVal e As OPC.DA.StatusChangedEventArgs) Handles mGruppo.StatusChanged
      If (checkGUI()) Then updateColore()
    End Sub

    Private Sub mGruppo_DataChange(ByVal sender As Object, ByVal e As DataChangeEventArgs) Handles mGruppo.DataChange
      If (checkGUI()) Then
        ' Any data change on the group triggers a grid refresh, whichever items changed.
        mOPCClientGUI.FormMain.updateGrid(False)
      End If
    End Sub

    Private Sub updateColore()
      Dim iindex As Integer
      ' There is no Case Else, so any other status leaves iindex at 0, which is Immagini.Blu.
      Select Case mGruppo.Status
        Case Common.ConnectionState.Connected
          iindex = Immagini.Verde
        Case Common.ConnectionState.Unknown
          iindex = Immagini.Giallo
        Case Common.ConnectionState.Disconnected
          iindex = Immagini.Rosso
      End Select

      Me.SelectedImageIndex = iindex
      Me.ImageIndex = iindex
    End Sub

    Private Sub mGruppo_WriteComplete(ByVal sender As Object, ByVal e As WriteCompleteEventArgs) Handles mGruppo.WriteComplete
      If (checkGUI()) Then
        ' MasterError values 0 and 1 are not reported; per-item errors are still checked below.
        If (e.MasterError <> 0 AndAlso e.MasterError <> 1) Then
          mOPCClientGUI.FormMain.ShowError("Write Complete", New OPCException(e.MasterError), True)
        End If

        ' e.Errors and e.OPCItems are paired by index, so the error at position i is reported
        ' under the ItemID at the same position.
        For i As Integer = 0 To e.Errors.Length - 1
          If (UtilityOPC.IsOPCError(e.Errors(i))) Then
            mOPCClientGUI.FormMain.ShowError("Write Complete - " & e.OPCItems(i).ItemID, New OPCException(e.Errors(i)), True)
          End If
        Next
      End If
    End Sub

#End Region

  End Class

#End Region

#Region " ClassItem Item "

  <System.Reflection.Obfuscation(Exclude:=True)> _
  Public Class NodoItem
    Inherits System.Windows.Forms.TreeNode

#Region " Variabili locali e Proprietà "

    Private ReadOnly mItem As OPCItem
    Private ReadOnly mOPCClientGUI As OPCClientGUI

    Private ReadOnly mGridItem As frmClientOPC.GridItem

#End Region

    Public Sub New(ByVal item As OPCItem, ByVal opcClient As OPCClientGUI)
      mOPCClientGUI = opcClient

      mItem = item
      Me.Text = mItem.ItemID
      Me.Name = item.ClientHandle.ToString()

      ' The image is set before the row is built and before any handler is attached, so the node
      ' shows the current state from the start.
      updateColori()
      ' This must come after mItem is assigned, because the GridItem constructor reads the item
      ' through this node.
      mGridItem = New frmClientOPC.GridItem(Me, mOPCClientGUI)
      ' These handlers are attached by hand rather than with WithEvents, so checkGUI can remove
      ' them when the GUI goes away.
      AddHandler mItem.Updated, AddressOf mItem_Updated
      AddHandler mItem.StatusChanged, AddressOf mItem_StatusChanged
    End Sub

#Region " Property "

    Public ReadOnly Property Item() As OPCItem
      Get
        Return mItem
      End Get
    End Property

    Public ReadOnly Property GridItem() As frmClientOPC.GridItem
      Get
        Return mGridItem
      End Get
    End Property

#End Region


#Region " Item EventHandler & relativi Metodi "

    Private Function checkGUI() As Boolean
      If (mOPCClientGUI Is Nothing OrElse mOPCClientGUI.FormMain Is Nothing) Then
        RemoveHandler mItem.Updated, AddressOf mItem_Updated
        RemoveHandler mItem.StatusChanged, AddressOf mItem_StatusChanged
        Return False
      Else
        Return True
      End If
    End Function

    Private Sub mItem_Updated(ByVal sender As Object, ByVal e As UpdatedEventArgs)
      If (checkGUI()) Then
        updateColori()
        ' The image is refreshed on every update; an error code on the update is shown as well,
        ' without the extra flag that group write errors pass.
        If (UtilityOPC.IsOPCError(e.Error)) Then
          mOPCClientGUI.FormMain.ShowError(String.Empty, New OPCException(e.Error), False)
        End If
      End If
    End Sub

    Private Sub mItem_StatusChanged(ByVal sender As Object, ByVal e As OPC.DA.StatusChangedEventArgs)
      If (checkGUI()) Then updateColori()
    End Sub

    Private Sub updateColori()
      Dim iindex As Integer
      Select Case mItem.Status
        Case Common.ConnectionState.Connected
          iindex = Immagini.Verde
        Case Common.ConnectionState.Unknown
          iindex = Immagini.Giallo
        Case Common.ConnectionState.Disconnected
          iindex = Immagini.Rosso
      End Select

      Me.SelectedImageIndex = iindex
      Me.ImageIndex = iindex
    End Sub
#End Region

  End Class

#End Region

#Region " ClassItem Sottoscrizione"
  <System.Reflection.Obfuscation(Exclude:=True)> _
  Public Class NodoSottoscrizione
    Inherits System.Windows.Forms.TreeNode

#Region " Variabili locali e Proprietà "

    Private WithEvents mSottoscrizione As Subscription
    Private ReadOnly mOPCClientGUI As OPCClientGUI

#End Region


#Region " Costruttore "
    Public Sub New(ByVal subscription As Subscription, ByVal opcClient As OPCClientGUI)
      mOPCClientGUI = opcClient

      mSottoscrizione = subscription

      Me.Text = subscription.Name
      Me.Name = subscription.ClientHandle.ToString()

      updateColore()


    End Sub
#End Region

    Public ReadOnly Property Sottoscrizione() As Subscription
      Get
        Return mSottoscrizione
      End Get
    End Property

#Region " Gruppo EventHandler & relativi Metodi "
    Private Sub mSottoscrizione_StatusChanged(ByVal sender As Object, ByVal e As OPC.AE.StatusChangedEventArgs) Handles mSottoscrizione.StatusChanged
      updateColore()
    End Sub

    Private Sub updateColore()
      Dim iindex As Integer
      Select Case mSottoscrizione.Status
        Case Common.ConnectionState.Connected
          iindex = Immagini.Verde
        Case Common.ConnectionState.Unknown
          iindex = Immagini.Giallo
        Case Common.ConnectionState.Disconnected
          iindex = Immagini.Rosso
      End Select

      Me.SelectedImageIndex = iindex
      Me.ImageIndex = iindex
    End Sub

    Private Sub mSottoscrizione_EventChanged(ByVal sender As Object, ByVal e As EventChangedEventArgs) Handles mSottoscrizione.EventChanged

      ' Every notification is logged before the grid is refreshed. The log call runs outside the
      ' null check applied to the refresh.
      For Each en As EventNotification In e.Notifications
        mOPCClientGUI.Logger.WriteInfo(en.ToString(), True)
      Next

      If (mOPCClientGUI IsNot Nothing AndAlso mOPCClientGUI.FormMain IsNot Nothing) Then mOPCClientGUI.FormMain.updateGrid(False)
    End Sub

#End Region

  End Class

#End Region

#Region " Class GridItem"

  <System.Reflection.Obfuscation(Exclude:=True)> _
  Public Class GridItem
    Private ReadOnly mOPCClientGUI As OPCClientGUI

#Region " Proprietà "

    Private mItemName As String = String.Empty
    Private ReadOnly mGroup As String
    Private ReadOnly mNodoItem As frmClientOPC.NodoItem
    Private ReadOnly mServer As String

    Public ReadOnly Property State() As OPC.Common.ConnectionState
      Get
        Return Item.Status
      End Get
    End Property

    Public ReadOnly Property Server() As String
      Get
        Return mServer
      End Get
    End Property

    Public ReadOnly Property Group() As String
      Get
        Return mGroup
      End Get
    End Property

    Public ReadOnly Property TimeStamp() As String
      Get
        ' Date.MinValue means no timestamp yet, which shows as an empty cell rather than a
        ' formatted minimum date.
        If (Item IsNot Nothing AndAlso Item.TimeStamp > Date.MinValue) Then
          Return Item.TimeStamp.ToString(mOPCClientGUI.Setting.DateTimeFormat.DateTimeMs)
        Else
          Return String.Empty
        End If
      End Get
    End Property

    Public ReadOnly Property Quality() As String
      Get
        Return Item.QualityToString
      End Get
    End Property

    Public ReadOnly Property Value() As String
      Get
        Return Item.ValueToString
      End Get
    End Property

    Public Property ItemName() As String
      Get
        Return mItemName
      End Get
      Set(ByVal value As String)
        mItemName = value
      End Set
    End Property

    ''' <summary>
    ''' Sorts grid rows by the column chosen through OrdinaPer; values are compared as the displayed
    ''' strings, so Value and TimeStamp sort as text rather than as numbers or dates.
    ''' </summary>
    Class ComparaGridItem
      Implements IComparer(Of GridItem)

      Private mAscendente As Boolean = True
      Private mColonna As Integer = -1

      ''' <summary>
      ''' Choosing the same column again flips the direction; a new column keeps the current
      ''' direction. Starting ascending, OrdinaPer(2) then OrdinaPer(2) gives Value descending, and
      ''' then OrdinaPer(4) gives Quality still descending.
      ''' </summary>
      Public Sub OrdinaPer(ByVal col As Integer)
        If (col = mColonna) Then
          mAscendente = Not mAscendente
        Else
          mColonna = col
        End If
      End Sub

      ' See the IComparer interface for more info about this method.
      Public Function Compare(ByVal x As GridItem, ByVal y As GridItem) As Integer Implements IComparer(Of GridItem).Compare
        Dim res As Integer
        ' Columns without a case, such as NewValue or the starting value -1, leave res at 0, so
        ' every row compares equal.
        Select Case mColonna
          Case grdItemDACols.State
            res = x.State.CompareTo(y.State)
          Case grdItemDACols.ItemName
            res = x.ItemName.CompareTo(y.ItemName)
          Case grdItemDACols.Value
            res = x.Value.CompareTo(y.Value)
          Case grdItemDACols.Quality
            res = x.Quality.CompareTo(y.Quality)
          Case grdItemDACols.TimeStamp
            res = x.TimeStamp.CompareTo(y.TimeStamp)
          Case grdItemDACols.Group
            res = x.Group.CompareTo(y.Group)
          Case grdItemDACols.Server
            res = x.Server.CompareTo(y.Server)
        End Select

        If Not mAscendente Then
          ' This negates res: for res = 1 it gives 1 - 2 = -1, and for res = -3 it gives -3 + 6 =
          ' 3.
          res = res - (2 * res)
        End If
        Return res
      End Function

      ReadOnly Property Ascendente() As Boolean
        Get
          Return mAscendente
        End Get
      End Property

      ReadOnly Property Colonna() As Integer
        Get
          Return mColonna
        End Get
      End Property

      ''' <summary>
      ''' A shared instance, so sort column and direction persist across every sort that uses
      ''' Default.
      ''' </summary>
      Public Shared ReadOnly [Default] As New ComparaGridItem()
    End Class

#End Region


    Friend Sub New(ByVal ni As frmClientOPC.NodoItem, ByVal opcClient As OPCClientGUI)
      mOPCClientGUI = opcClient
      mNodoItem = ni
      ' Item resolves through mNodoItem, so mNodoItem has to be assigned first. Item name, group
      ' name and server ProgID are copied once here and are not refreshed afterwards.
      mItemName = Item.ItemID
      mGroup = Item.Parent.Name
      ' The item's parent is its group, and the group's parent is the server whose ProgID is
      ' shown.
      mServer = Item.Parent.Parent.ServerNameProgID
    End Sub

    Public ReadOnly Property Item() As OPCItem
      Get
        Return mNodoItem.Item
      End Get
    End Property

    Public ReadOnly Property NodoItem() As frmClientOPC.NodoItem
      Get
        Return mNodoItem
      End Get
    End Property
  End Class

#End Region

#Region " Class ListGridItem"
  Public Class ListGridItem
    Inherits List(Of GridItem)
  End Class

#End Region

#Region " Variabili locali & Proprietà "

  ''' <summary>
  ''' ErrGiallo and ErrVerde follow implicitly as 4 and 5. The nodes use Verde, Giallo and Rosso for
  ''' connected, unknown and disconnected, and Blu is the fallback when none of these matches.
  ''' </summary>
  Private Enum Immagini
    Blu = 0
    Giallo = 1
    Rosso = 2
    Verde = 3
    ErrGiallo
    ErrVerde
  End Enum

  Private Enum PagineTab
    OPCServer = 0
    Browsing = 1
    OPCItem = 2
    Eventi = 3
    Condizioni = 4
    LogErrori = 5
  End Enum

  Private Enum TipoNodo As Integer
    ServerDA = 0
    Gruppo = 1
    Item = 2
    ServerAE = 3
    Sottoscrizione = 4
  End Enum

  ''' <summary>
  ''' Values follow declaration order from State = 0 to Server = 7 (NewValue = 3, Group = 6), and
  ''' ComparaGridItem matches on these values, so reordering members changes which column sorts.
  ''' </summary>
  Private Enum grdItemDACols
    State
    ItemName
    Value
    NewValue
    Quality
    TimeStamp
    Group
    Server
  End Enum

  ''' <summary>
  ''' Implicit values run from ClientHandle = 0 to Actor = 18 in declaration order.
  ''' </summary>
  Private Enum grdEventCols
    ClientHandle
    Abilitato
    Attivo
    Ack
    AckRequired
    Time
    ActiveTime
    Severity
    Quality
    Source
    EventType
    Category
    Condition
    SubCondition
    Descrizione
    Attributes
    ChangeMask
    Cookie
    Actor
  End Enum

  ''' <summary>
  ''' Implicit values run from Abilitato = 0 to Attributes = 18 in declaration order.
  ''' </summary>
  Private Enum grdConditionCols
    Abilitato
    Attivo
    Ack
    AckRequired
    Severity
    ActiveTime
    InactiveTime
    Quality
    Source
    Condizione
    CategoryID
    Sottocondizione
    Descrizione
    LastAckTime
    SubCondLastActive
    Acknowledger
    Comment
    Subconditions
    Attributes
  End Enum

#End Region


End Class ' class
