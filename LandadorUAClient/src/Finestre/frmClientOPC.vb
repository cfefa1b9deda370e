' Main window of an OPC UA client: it mirrors the loaded project as a tree of sessions,
' subscriptions and items, and binds a grid to the items under the selected session or
' subscription. Each nested TreeNode subclass wraps one project object and listens to its status
' events to swap icons. Each item node owns a GridItem that reads live values through the node.
' New, open, save and close go through checkModificato and chiudiProgetto, and opening a file
' restores connections through setStato, the single path for connecting and disconnecting. Grid
' refreshes are gated by mRefreshGridEnabled, mIsResizeColumn and a 400 ms throttle in updateGrid,
' so bulk operations clear the flag and finish with updateGrid(True).
Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports Landador.Configurazione
Imports Landador.Extensions
Imports Landador.OPCUA
Imports Opc.Ua

Namespace Finestre
''' <summary>
''' The form relies on the ClientInstance given to its constructor for the project, settings,
''' logger, icon and flags. IsLib hides project-file commands and turns closing into hiding.
''' NoChanges disables editing commands.
''' </summary>
Friend Class frmClientOPC

    ''' <summary>
    ''' Impostazione di setup della finestra client.
    ''' </summary>
    ''' <value>Impostazione di setup della finestra.</value>
    ''' <returns>Un'oggetto di tipo <see cref="OPCUA.ImpostazioniFinestra"/> che contiene le impostazioni.</returns>
    Public Property Impostazioni() As Landador.OPCUA.ImpostazioniFinestra
        Get
            ' A fresh settings object is built on every read, so callers get a snapshot. The
            ' bounds come from mLeft2..mHeight2 rather than the live form, so a maximized window
            ' still saves its last normal-state rectangle.
            Dim l As New Landador.OPCUA.ImpostazioniFinestra
            With l
                .WindowState = Me.WindowState
                .Left = mLeft2
                .Top = mTop2
                .Width = mWidth2
                .Height = mHeight2
                .PosSplitter = Splitter.SplitPosition
                ' Both width lists are cleared before filling, so a reused settings object never
                ' keeps stale widths.
                .ErrorsColumnsWidths.Clear()
                .ErrorsColumnsWidths.AddRange(ctlLogger.ColumnsWidth)
                .ItemColumnsWidths.Clear()
                ' Every grid column width is stored in column order, including column 0.
                For i As Integer = 0 To grdItems.Cols.Count - 1
                    .ItemColumnsWidths.Add(grdItems.Cols(i).Width)
                Next
                .BrowseUA = ctlBrowseUA.Impostazioni
            End With
            Return l
        End Get
        Set
            With Value
                ' Bounds are applied before WindowState, so a layout saved as maximized keeps the
                ' recorded normal rectangle as the size it restores to.
                Me.SetBounds(.Left, .Top, .Width, .Height)
                Me.WindowState = .WindowState
                Splitter.SplitPosition = .PosSplitter
                ctlLogger.ColumnsWidth = .ErrorsColumnsWidths
                ' Saved widths are applied only when their count equals the current column count,
                ' so a layout from a differently shaped grid is ignored. The loop starts at column
                ' 1, so column 0 keeps its current width.
                If grdItems.Cols.Count = .ItemColumnsWidths.Count Then
                    For i As Integer = 1 To grdItems.Cols.Count - 1
                        grdItems.Cols(i).Width = .ItemColumnsWidths.Item(i)
                    Next
                End If
                ' The browse panel restores its own nested settings.
                ctlBrowseUA.Impostazioni = .BrowseUA
            End With
        End Set
    End Property

#Region "Dimensioni"
    'Inserisce la posizione della finestra nella config.
    Private mLeft2, mTop2, mWidth2, mHeight2 As Integer

    ''' <summary>
    ''' This handles both Resize and Move, and records bounds only in the Normal state. For example,
    ''' maximizing leaves the fields holding the rectangle from before the maximize, which
    ''' Impostazioni then saves.
    ''' </summary>
    Private Sub Dimensioni_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize, Me.Move
        If Me.WindowState = FormWindowState.Normal Then
            mLeft2 = Me.Left
            mTop2 = Me.Top
            mWidth2 = Me.Width
            mHeight2 = Me.Height
        End If
    End Sub
#End Region

#Region "File Recenti"
    ''' <summary>
    ''' One delegate instance is shared by every recent-file menu item and used for each
    ''' AddHandler/RemoveHandler pair below, so removal detaches exactly what was attached.
    ''' </summary>
    Private mEventHandlerFileRecenti As New System.EventHandler(AddressOf msFileRecentiClick)

    ''' <summary>
    ''' The menu text is a two-digit number, " - ", then the path. For example, 3 and "C:\p.mocua"
    ''' give "03 - C:\p.mocua". The prefix is always five characters for numbers up to 99, which is
    ''' why the readers strip it with Substring(5).
    ''' </summary>
    Private Function getFileRecenteText(ByVal i As Integer, ByVal nomefile As String) As String
        Return i.ToString("00") & " - " & nomefile
    End Function

    ''' <summary>
    ''' Returns the paths of all dropdown entries in menu order by stripping the five-character
    ''' prefix. Every dropdown item is therefore expected to carry that numbered prefix.
    ''' </summary>
    Public Property FileRecenti() As List(Of String)
        Get
            Dim k As New List(Of String)
            With msFileProgettiRecenti.DropDownItems
                For i As Integer = 0 To .Count - 1
                    k.Add(.Item(i).Text.Substring(5))
                Next
            End With
            Return k
        End Get
        Set(value As List(Of String))
            ' Empty paths and files no longer on disk are skipped, and j counts only kept entries
            ' so numbering stays consecutive. For example, ["a", "", "b"] with both files present
            ' gives "01 - a" and "02 - b". Entries are inserted from index 0 upward, ahead of any
            ' items already in the dropdown.
            Dim j As Integer = 0
            With msFileProgettiRecenti.DropDownItems
                For i As Integer = 0 To value.Count - 1
                    Dim s As String = value(i).ToString
                    If s.Length > 0 AndAlso IO.File.Exists(s) Then
                        Dim lnewMenuItem = New System.Windows.Forms.ToolStripMenuItem() With {.Text = getFileRecenteText(j + 1, s)}
                        AddHandler lnewMenuItem.Click, mEventHandlerFileRecenti
                        .Insert(j, lnewMenuItem)
                        j += 1
                    End If
                Next
            End With
        End Set
    End Property

    ''' <summary>
    ''' Moves nomeFile to the top of the recent list, or adds it there. The new entry goes in at
    ''' index 0 as "01". Every older entry shifts down one slot but keeps its old number, so an
    ''' older copy of the same file at index i still reads as number i, and the search finds it by
    ''' that text. The remaining entries are then renumbered, and the list is trimmed to
    ''' MAX_FILE_RECENTI.
    ''' </summary>
    Private Sub aggiornaFileRecenti(ByVal nomeFile As String)
        With msFileProgettiRecenti.DropDownItems
            Dim newMenuItem = New System.Windows.Forms.ToolStripMenuItem() With {.Text = getFileRecenteText(1, nomeFile)}
            AddHandler newMenuItem.Click, mEventHandlerFileRecenti
            .Insert(0, newMenuItem)
            ' Worked case: with [01 - a, 02 - b], opening b gives [01 - b, 01 - a, 02 - b]. At
            ' i=2, "02 - b" matches and is removed. Renumbering then yields [01 - b, 02 - a].
            For i As Integer = 1 To .Count - 1
                If (.Item(i).Text = getFileRecenteText(i, nomeFile)) Then
                    RemoveHandler .Item(i).Click, mEventHandlerFileRecenti
                    .RemoveAt(i)
                    Exit For
                End If
            Next
            ' After the duplicate is gone, index i gets number i+1, so the menu reads 01, 02, …
            ' from the top.
            For i As Integer = 1 To .Count - 1
                .Item(i).Text = getFileRecenteText(i + 1, .Item(i).Text.Substring(5))
            Next
            ' Each call adds only one entry, so at most one item can exceed the limit. Dropping
            ' the entry at index MAX_FILE_RECENTI (the 21st) restores the bound.
            If (.Count = MAX_FILE_RECENTI + 1) Then
                RemoveHandler .Item(MAX_FILE_RECENTI).Click, mEventHandlerFileRecenti
                .RemoveAt(MAX_FILE_RECENTI)
            End If
        End With
    End Sub

    Private Sub msFileRecentiClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The clicked item's text, minus its numbered prefix, is the path. Opening goes through
        ' ApriProgetto, so unsaved changes are still checked first.
        ApriProgetto(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text.Substring(5))
    End Sub

#End Region

#Region "Costanti"
    ''' <summary>
    ''' These members are used directly as grid column indexes for captions, the state image column
    ''' and the sort column, so their order must match the grid's column layout.
    ''' </summary>
    Private Enum grdItemCols
        State
        ItemName
        Value
        NewValue
        Datatype
        Quality
        TimeStamp
        Subscription
        Sessione
    End Enum

    ''' <summary>
    ''' getTipoNodo returns these to classify tree nodes by runtime type. Most commands branch on
    ''' this value.
    ''' </summary>
    Private Enum TipoNodo
        Sessione
        Sottoscrizione
        Item
    End Enum

    ''' <summary>
    ''' These members serve as indexes into ilImmagini for tree node icons, so their order must
    ''' match the image list.
    ''' </summary>
    Private Enum Immagini
        ''' <summary>Immagine Blu</summary>
        Blu
        ''' <summary>Immagine Giallo</summary>
        Giallo
        ''' <summary>Immagine Rossa</summary>
        Rosso
        ''' <summary>Immagine Verde</summary>
        Verde
        ''' <summary>Immagine ErrGiallo</summary>
        ErrGiallo
        ''' <summary>Immagine ErrVerde</summary>
        ErrVerde
    End Enum

    ''' <summary>
    ''' Sentinel file name for a project that was never saved. salvaProgetto reacts to it by opening
    ''' the save-as dialog, and SetText shows a localized "untitled" text in its place.
    ''' </summary>
    Private Const NO_NAME As String = "__NO_NAME__"
#End Region

#Region "Classi annidate - NodoSessione, NodoSottoscrizione, NodoItem. GridItem - ListGridItem"

#Region "Class NodoSessione"
    ''' <summary>
    ''' Collegamento tra l'oggetto <see cref="SessionUA"/> e il nodo <see cref="tv">TreeView</see>
    ''' che lo rappresenta.
    ''' </summary>
    ''' <remarks>
    ''' <see cref="TreeNode">Nodo</see> che mantiene il riferimento all'<c>SessionUA</c> con cui comunica
    ''' direttamente sempre attraverso il riferimento <see cref="Session"/>.
    ''' </remarks>
    <System.Reflection.Obfuscation(Exclude:=True)>
    Public Class NodoSessione
        Inherits TreeNode

        ''' <summary>
        ''' WithEvents lets this node handle the session's StatusChanged for as long as it
        ''' references the session.
        ''' </summary>
        Private WithEvents mSession As SessionUA
        ''' <summary>Riferimento al client.</summary>
        Private ReadOnly mOPCClientGUI As ClientInstance

        ''' <summary>
        ''' Costruttore
        ''' </summary>
        ''' <param name="session">Riferimento all'<see cref="SessionUA"/>.</param>
        ''' <param name="opcClient">Riferimento al client.</param>
        Public Sub New(session As SessionUA, opcClient As ClientInstance)
            ' Text comes from the session's ToString, while Name (the tree key) holds
            ' session.Name.
            mOPCClientGUI = opcClient
            Me.mSession = session
            Me.Text = session.ToString
            Name = session.Name
            ' The icon is set at creation from the session's current state, before any status
            ' event arrives.
            upadateImage()
        End Sub

        ''' <summary>
        ''' Aggiorna l'immagine.
        ''' </summary>
        Private Sub upadateImage()
            ' States other than the three listed leave the previous image in place.
            Select Case mSession.State
                Case ConnectionState.Connected
                    Me.ImageIndex = Immagini.Verde
                Case ConnectionState.Connecting
                    Me.ImageIndex = Immagini.Giallo
                Case ConnectionState.Stopped
                    Me.ImageIndex = Immagini.Rosso
            End Select
            ' The selected image follows the normal one, so the icon does not change when the node
            ' is selected.
            Me.SelectedImageIndex = Me.ImageIndex
        End Sub

        ''' <summary>
        ''' Riferimento alla <see cref="SessionUA">sessione OPC UA</see>.
        ''' </summary>
        Public ReadOnly Property Session() As SessionUA
            Get
                Return mSession
            End Get
        End Property

        ''' <summary>
        ''' Evento di cambio stato.
        ''' </summary>
        Private Sub mSession_ConnectedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mSession.StatusChanged
            ' On every status change the icon is refreshed and the browse panel is reinitialized.
            ' InitializeBrowser acts only when this node is the tree's selected node.
            upadateImage()
            mOPCClientGUI.FormMain.InitializeBrowser(Me)

        End Sub
    End Class
#End Region

#Region "Class NodoSottoscrizione"
    ''' <summary>
    ''' Collegamento tra l'oggetto <see cref="SubscriptionUA"/> e il nodo <see cref="tv">TreeView</see>
    ''' che lo rappresenta.
    ''' </summary>
    ''' <remarks>
    ''' <see cref="TreeNode">Nodo</see> che mantiene il riferimento all'<c>SubscriptionUA</c> con cui comunica
    ''' direttamente sempre attraverso il riferimento <see cref="Sottoscrizione"/>.
    ''' </remarks>
    <System.Reflection.Obfuscation(Exclude:=True)>
    Public Class NodoSottoscrizione
        Inherits TreeNode

        ''' <summary>
        ''' WithEvents lets this node handle the subscription's StatusChanged for as long as it
        ''' references it.
        ''' </summary>
        Private WithEvents mSottoscrizione As SubscriptionUA
        ''' <summary>Riferimento al client.</summary>
        Private ReadOnly mOPCClientGUI As ClientInstance

        ''' <summary>
        ''' Costruttore
        ''' </summary>
        ''' <param name="sottoscrizione">Riferimento all'<see cref="SubscriptionUA"/>.</param>
        ''' <param name="opcClient">Riferimento al client.</param>
        Public Sub New(sottoscrizione As SubscriptionUA, opcClient As ClientInstance)
            mOPCClientGUI = opcClient
            Me.mSottoscrizione = sottoscrizione
            ' The text and the tree key both use the subscription name. elimina also removes the
            ' subscription from its session by this name.
            Me.Text = sottoscrizione.Name
            Me.Name = sottoscrizione.Name
            upadateImage()
        End Sub

        ''' <summary>
        ''' Ritorna un <see cref="ListGridItem"/> con tutti gli oggetti <see cref="GridItem"/> associate
        ''' a tutti gli <see cref="ItemUA"/> della <see cref="SubscriptionUA"/>.
        ''' </summary>
        Public ReadOnly Property GridItems As frmClientOPC.ListGridItem
            Get
                ' A new list is built on each read from the child nodes in tree order. Every child
                ' must be a NodoItem, or the For Each conversion fails.
                Dim gi As New ListGridItem

                For Each ni As NodoItem In Nodes
                    gi.Add(ni.GridItem)
                Next
                Return gi

            End Get
        End Property

        ''' <summary>
        ''' Riferimento alla <see cref="SubscriptionUA">sottoscrizione OPC UA</see>.
        ''' </summary>
        Public ReadOnly Property Sottoscrizione() As SubscriptionUA
            Get
                Return mSottoscrizione
            End Get
        End Property

        ''' <summary>
        ''' Evento di cambio stato.
        ''' </summary>
        Private Sub mSottoscrizione_StatusChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mSottoscrizione.StatusChanged
            upadateImage()
        End Sub

        ''' <summary>
        ''' Aggiorna l'immagine.
        ''' </summary>
        Private Sub upadateImage()
            ' Uses the same state-to-image mapping as sessions; unlisted states keep the current
            ' image.
            Select Case mSottoscrizione.State
                Case ConnectionState.Connected
                    Me.ImageIndex = Immagini.Verde
                Case ConnectionState.Connecting
                    Me.ImageIndex = Immagini.Giallo
                Case ConnectionState.Stopped
                    Me.ImageIndex = Immagini.Rosso
            End Select
            Me.SelectedImageIndex = Me.ImageIndex
        End Sub

    End Class
#End Region

#Region "Class NodoItem"
    ''' <summary>
    ''' Collegamento tra l'oggetto <see cref="ItemUA"/> e il nodo <see cref="tv">TreeView</see> che lo rappresenta.
    ''' </summary>
    ''' <remarks>
    ''' <see cref="TreeNode">Nodo</see> che mantiene il riferimento all'<c>ItemUA</c> con cui comunica direttamente
    ''' sempre attraverso il riferimento <see cref="Item"/>. In oltre mantiene anche il riferimento al <see cref="GridItem"/>
    ''' e all'evento di aggiornamento dei valori <see cref="mItem_Updated"/>.
    ''' </remarks>
    <System.Reflection.Obfuscation(Exclude:=True)>
    Public Class NodoItem
        Inherits TreeNode

        Private WithEvents mItem As ItemUA
        ''' <summary>Riferimento al client.</summary>
        Private ReadOnly mOPCClientGUI As ClientInstance
        ''' <summary>Riferimento all'elemento del <see cref="grdItems">grid</see>.</summary>
        Private ReadOnly mGridItem As GridItem

        ''' <summary>
        ''' Costruttore
        ''' </summary>
        ''' <param name="item">Riferimento all'<see cref="ItemUA"/>.</param>
        ''' <param name="opcClient">Riferimento al client.</param>
        Public Sub New(item As ItemUA, opcClient As ClientInstance)
            ' Order matters here. The base text and the icon are set before the GridItem is
            ' created, because the GridItem constructor copies this node's text as its item name
            ' and reads the item's parent names.
            mOPCClientGUI = opcClient
            Me.mItem = item
            With mItem
                ' MyBase.Text is set directly because the shadowing Text setter below would touch
                ' mGridItem, which does not exist yet.
                MyBase.Text = .FullName
                ' The tree key is the item's ID as a string, unlike the label, which is the item's
                ' full name.
                Name = .ID.ToString
            End With
            upadateImage()
            ' The grid row object lives as long as this node, so the grid always reads live values
            ' through it.
            mGridItem = New GridItem(Me, mOPCClientGUI)
        End Sub

        ''' <summary>
        ''' Riferimento all'<see cref="ItemUA">item OPC UA</see>.
        ''' </summary>
        Public ReadOnly Property Item() As ItemUA
            Get
                Return mItem
            End Get
        End Property

        ''' <summary>
        ''' Riferimento all'elemento del <see cref="grdItems">grid</see>.
        ''' </summary>
        Public ReadOnly Property GridItem() As GridItem
            Get
                Return mGridItem
            End Get
        End Property

        ''' <summary>
        ''' Evento di cambio stato.
        ''' </summary>
        Private Sub mItem_StatusChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mItem.StatusChanged
            upadateImage()
        End Sub

        ''' <summary>
        ''' Evento di aggiornamento <see cref="ItemUpdatedEventArgs"/> dell'item.
        ''' Esegue il <see cref="updateGrid">refresh della grid</see>.
        ''' </summary>
        Private Sub mItem_Updated(ByVal sender As System.Object, ByVal e As ItemUpdatedEventArgs) Handles mItem.Updated
            ' Every value update asks the form to refresh the grid. updateGrid throttles these
            ' calls to one refresh per 400 ms and ignores them while refreshes are disabled.
            If mOPCClientGUI IsNot Nothing Then
                If mOPCClientGUI.FormMain IsNot Nothing Then
                    mOPCClientGUI.FormMain.updateGrid()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Aggiorna l'immagine.
        ''' </summary>
        Private Sub upadateImage()
            Select Case mItem.State
                Case ConnectionState.Connected
                    Me.ImageIndex = Immagini.Verde
                Case ConnectionState.Connecting
                    Me.ImageIndex = Immagini.Giallo
                Case ConnectionState.Stopped
                    Me.ImageIndex = Immagini.Rosso
            End Select
            Me.SelectedImageIndex = Me.ImageIndex
        End Sub

        ''' <summary>
        ''' Il testo associato al <see cref="TreeNode.Text">nodo</see> della <see cref="tv">tree view</see>
        ''' ed <c>ItemId</c>.
        ''' <remarks>Il setter aggiorna anche la property <see cref="GridItem.ItemName"/>.</remarks>
        ''' </summary>
        Public Shadows Property Text() As String
            Get
                ' This property uses Shadows, not Overrides, so only code that holds the node as a
                ' NodoItem goes through this setter. Setting Text through a TreeNode reference
                ' changes the tree label but leaves GridItem.ItemName untouched.
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
                mGridItem.ItemName = value
            End Set
        End Property
    End Class
#End Region

#Region "Class GridItem"
    ''' <summary>
    ''' Oggetto associato all'<see cref="grdItems">oggetto grafico</see>.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True)>
    Public Class GridItem

        ''' <summary>
        ''' Comparer used to sort the grid list. The shared Default instance holds the current sort
        ''' column and direction for the whole form, and updateGlobalList, grid_BeforeSort and
        ''' gridShowSort all read it.
        ''' </summary>
        Public Class ComparaGridItem
            Implements IComparer(Of GridItem)

            ''' <summary>
            ''' Being Shared, the sort choice persists across every list rebuild for the lifetime of
            ''' the application.
            ''' </summary>
            Public Shared ReadOnly [Default] As New ComparaGridItem

            ''' <summary>
            ''' Sorting starts ascending. The first click on a column keeps whatever direction is
            ''' current.
            ''' </summary>
            Private mAscendente As Boolean = True
            ''' <summary>
            ''' -1 means no column has been chosen yet. Callers sort only when Colonna &gt;= 0.
            ''' </summary>
            Private mColonna As Integer = -1

            ''' <summary>
            ''' Choosing the same column again flips the direction. Choosing a different column
            ''' keeps the current direction; for example, descending on ItemName followed by a click
            ''' on Value sorts Value descending.
            ''' </summary>
            Public Sub OrdinaPer(ByVal col As Integer)

                If col = mColonna Then
                    mAscendente = Not mAscendente
                Else
                    mColonna = col
                End If
            End Sub

            ''' <summary>
            ''' Compares by the chosen column. All four supported columns are strings, so values
            ''' sort as text; for example, "10" sorts before "9". Any other column makes all items
            ''' compare equal.
            ''' </summary>
            Public Function Compare(x As GridItem, y As GridItem) As Integer Implements IComparer(Of GridItem).Compare

                Dim sig As Integer

                Select Case mColonna
                    Case grdItemCols.ItemName
                        sig = x.ItemName.CompareTo(y.ItemName)
                    Case grdItemCols.Value
                        sig = x.Value.CompareTo(y.Value)
                    Case grdItemCols.Subscription
                        sig = x.Subscription.CompareTo(y.Subscription)
                    Case grdItemCols.Sessione
                        ' The session column compares the stored session-name strings.
                        sig = x.mSession.CompareTo(y.mSession)
                    Case Else
                        sig = 0
                End Select

                If mAscendente Then
                    Return sig
                Else
                    ' sig - 2*sig equals -sig, reversing the result for descending order. For
                    ' example, 1 becomes -1 and 0 stays 0.
                    Return sig - 2 * sig
                End If

            End Function

            Public ReadOnly Property Ascendente() As Boolean
                Get
                    Return mAscendente
                End Get
            End Property

            Public ReadOnly Property Colonna() As Integer
                Get
                    Return mColonna
                End Get
            End Property
        End Class

        ''' <summary>Riferimento al client.</summary>
        Private ReadOnly mOPCClientGUI As ClientInstance
        ''' <summary>Valore della proprietà <see cref="ItemName"/>.</summary>
        Private mItemName As String = String.Empty
        ''' <summary>Valore della proprietà <see cref="Value"/></summary>
        Private ReadOnly mValue As String = String.Empty
        ''' <summary>Riferimento al <see cref="NodoItem"/> associato.</summary>
        Private ReadOnly mNodoItem As NodoItem
        ''' <summary>Riferimento alla <see cref="SubscriptionUA.Name">sottoscrizione OPC UA</see>.</summary>
        Private ReadOnly mSubscription As String
        ''' <summary>Riferimento al <see cref="SessionUA.Name">sessione OPC UA</see>.</summary>
        Private ReadOnly mSession As String

        ''' <summary>
        ''' Stato della connessione corrente class <see cref="Item"/>.
        ''' </summary>
        ''' <returns>Stato della connessione</returns>
        Public ReadOnly Property State() As ConnectionState
            Get
                ' Read live from the item on each call. Nothing here is cached.
                Return Item.State
            End Get
        End Property

        ''' <summary>
        ''' Il nome della <see cref="SessionUA">sessione</see>.
        ''' </summary>
        Public ReadOnly Property Session() As String
            Get
                Return mSession
            End Get
        End Property

        ''' <summary>
        ''' Il nome della <see cref="SubscriptionUA">sottoscrizione</see>.
        ''' </summary>
        Public ReadOnly Property Subscription() As String
            Get
                Return mSubscription
            End Get
        End Property

        ''' <summary>
        ''' Ritorna la data ed ora dell'ultima rilevazione del <see cref="ItemUA">item OPC UA</see>.
        ''' </summary>
        Public ReadOnly Property TimeStamp() As String
            Get
                With Item
                    ' "> Nothing" compares against DateTime's default value, so an item with no
                    ' value or no source timestamp shows an empty string. Otherwise the local time
                    ' is shown in the project's millisecond date-time format.
                    If .Value IsNot Nothing AndAlso .Value.SourceTimestamp.ToLocalTime > Nothing Then
                        Return .Value.SourceTimestamp.ToLocalTime.ToString(mOPCClientGUI.Project.ClientConfig.DateTimeFormat.DateTimeMs)
                    Else
                        Return String.Empty
                    End If
                End With
            End Get
        End Property

        ''' <summary>
        ''' Ritorna la qualità dell'ultima misura del <see cref="ItemUA">item OPC UA</see>.
        ''' </summary>
        Public ReadOnly Property Quality() As String
            Get
                With Item

                    If .Value IsNot Nothing Then
                        ' Shows the status code of the last received value. Until a value arrives,
                        ' a fixed status code's browse name is shown instead.
                        Return .Value.StatusCode.ToString
                    Else
                        Return Opc.Ua.StatusCodes.GetBrowseName(2150760448UI)
                    End If
                End With
            End Get
        End Property

        ''' <summary>
        ''' Il valore dell'ultima lettura del <see cref="ItemUA">item OPC UA</see>.
        ''' </summary>
        Public ReadOnly Property Value() As String
            Get
                ' Formatted by the item on each read, so the grid shows the latest value whenever
                ' the bindings are reset.
                Return Item.ValueToString
            End Get
        End Property

        ''' <summary>
        ''' Il nome dell'<see cref="ItemUA">item OPC UA</see>.
        ''' </summary>
        Public Property ItemName() As String
            Get
                Return mItemName
            End Get
            Set(ByVal value As String)
                mItemName = value
            End Set
        End Property

        ''' <summary>
        ''' Ritorna il Datatype dell'<see cref="ItemUA">item OPC UA</see>.
        ''' </summary>
        Public ReadOnly Property Datatype() As String
            Get
                ' Like the other read-only columns, the data type text is computed by the item on
                ' every read.
                Return Item.DatatypeToString
            End Get
        End Property

        ''' <summary>
        ''' Ritorna il ValueRank dell'<see cref="ItemUA">item OPC UA</see>.
        ''' </summary>
        Public ReadOnly Property ValueRank() As String
            Get
                Return Item.RankToString
            End Get
        End Property

        ''' <summary>
        ''' Costruttore
        ''' </summary>
        ''' <param name="ni">Riferimento al <see cref="NodoItem"/> associato.</param>
        ''' <param name="opcClient">Riferimento al client.</param>
        Friend Sub New(ni As NodoItem, opcClient As ClientInstance)
            mOPCClientGUI = opcClient
            mNodoItem = ni
            ' The item name is copied once from the node here. Later changes arrive only through
            ' NodoItem.Text's setter.
            mItemName = mNodoItem.Text

            ' Item.Parent is the subscription and its Parent is the session; both must be set
            ' before the node is built. The names are captured once, so later renames do not show
            ' in these columns until a new GridItem is made.
            mSubscription = Item.Parent.Name
            mSession = Item.Parent.Parent.Name
        End Sub

        ''' <summary>
        ''' Riferimento all'<see cref="ItemUA">item OPC UA</see>.
        ''' </summary>
        Public ReadOnly Property Item() As ItemUA
            Get
                ' The item is reached through the node, so the grid row and the tree node always
                ' refer to the same ItemUA.
                Return mNodoItem.Item
            End Get
        End Property

        ''' <summary>
        ''' Riferimento al <see cref="NodoItem"/> associato.
        ''' </summary>
        Public ReadOnly Property NodoItem() As NodoItem
            Get
                Return mNodoItem
            End Get
        End Property
    End Class
#End Region

#Region "Class ListGridItem"
    ''' <summary>
    ''' Oggetto lista type-safe List(Of <see cref="GridItem"/>).
    ''' </summary>
    Public Class ListGridItem
        Inherits System.Collections.Generic.List(Of GridItem)
    End Class
#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' Nome del file che rappresenta il progetto OPC client caricato.
    ''' </summary>
    Private mNomeFile As String = NO_NAME

    ''' <summary>
    ''' The single list behind bsGridItem. updateGlobalList refills it in place, so the binding
    ''' source never needs reattaching except in nuovoProgetto.
    ''' </summary>
    Private mGlobalGridItems As New ListGridItem
    ''' <summary>
    ''' In base al nodo selezionato contiene le varie istanze associate a ciascun <see cref="NodoSottoscrizione"/>
    ''' e ogni <see cref="NodoItem"/>.
    ''' </summary>
    Private mSelectedNode As TreeNode = Nothing
    ''' <summary>
    ''' True between BeforeResizeColumn and AfterResizeColumn, so updateGrid skips refreshes while a
    ''' column is being dragged.
    ''' </summary>
    Private mIsResizeColumn As Boolean
    ''' <summary>
    ''' When False, updateGrid ignores non-forced calls. Bulk operations clear it and end with
    ''' updateGrid(True) or updateGlobalList, which set it back.
    ''' </summary>
    Private mRefreshGridEnabled As Boolean = True
    ''' <summary>
    ''' Click count of the last mouse-down on the tree. It is used to stop a double click from also
    ''' expanding or collapsing a node.
    ''' </summary>
    Private mClicks As Integer
    ''' <summary>
    ''' Set once by the constructor; every handler reads the project, settings and logger from it.
    ''' </summary>
    Private mClientInstance As ClientInstance
    ''' <summary>
    ''' La mappa dei simboli associata agli <see cref="ConnectionState">stati della connessione OPC UA</see>. 
    ''' </summary>
    Private mImgItemMap As New Hashtable

    Private mAttibutiAssembly As AssemblyAttributes = New AssemblyAttributes(Assembly.GetExecutingAssembly())
    ''' <summary>
    ''' Open and save dialogs filter on *.mocua project files, labelled with the assembly title.
    ''' </summary>
    Private mFilter As String = "File " & mAttibutiAssembly.Title & " (*.mocua)|*.mocua"
    ''' <summary>
    ''' Upper bound on recent-file entries, enforced in aggiornaFileRecenti.
    ''' </summary>
    Private Const MAX_FILE_RECENTI As Integer = 20

#End Region

#Region "Codice new e nuovoProgetto"
    Public Sub New(clientInstance As ClientInstance)
        InitializeComponent()

        ' Stored after InitializeComponent and before Load, since frm_Load and nearly every
        ' handler read it.
        Me.mClientInstance = clientInstance
    End Sub
#End Region

    ''' <summary>
    ''' Ritorna il titolo delle configurazioni.
    ''' </summary>
    ''' <returns>Il titolo inserito nelle opzioni di configurazione.</returns>
    ''' <remarks>
    ''' Se il titolo non è inserito, negli assembly viene ritornato il valore
    ''' della property <see cref="AssemblyAttributes.Description">Description</see>.
    ''' </remarks>
    Private Function getTitle() As String
        If mClientInstance.Title.IsEmptyOrWhiteSpace Then
            Return mAttibutiAssembly.Description
        Else
            Return mClientInstance.Title
        End If
    End Function

    ''' <summary>
    ''' Imposta il titolo della form.
    ''' </summary>
    ''' <remarks>
    ''' Viene concatenato al valore immesso in <see cref="getTitle">titolo configurazione</see>,
    ''' il valore di <see cref="mNomeFile"/> ed infine un * nel
    ''' caso <see cref="ClientInstance.Modificato"/> sia True.
    ''' </remarks>
    Public Sub SetText()
        ' An IsLib window shows only the title. Other windows add " - ", the file name or an
        ' untitled text, and a trailing "*" when modified. For example, title "Client", file
        ' "a.mocua" and a modified project give " Client - a.mocua*".
        If mClientInstance.IsLib Then
            Me.Text = " " & getTitle()
        Else
            Dim s As String
            If mNomeFile = NO_NAME Then
                s = Risorse.TestiComuni.SenzaNome
            Else
                s = mNomeFile
            End If
            Me.Text = " " & getTitle() & " - " & s
            If mClientInstance.Modificato Then
                Me.Text &= "*"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the Office 2007 blue renderer to all tool strips, then derives colours from its
    ''' toolbar top colour. c1 goes to the form, menu, status bar and tab pages, and c3 (darkened by
    ''' 30) goes to the splitter and browse panel. setLanguage calls this again after switching
    ''' language.
    ''' </summary>
    Private Sub rendering()
        Dim RendererType = Controlli.Renderer.Utils.RendererType.Office2007_Blue
        Controlli.Renderer.Utils.SetManagerRenderer(RendererType)
        Dim c1 As Color = (CType(System.Windows.Forms.ToolStripManager.Renderer,
                       Controlli.Renderer.Office2007Renderer)).Toolstrip.BackgroundTop
        Dim c2 As Color = Controlli.Drawing.Colors.DarkColor(c1, 15)
        Dim c3 As Color = Controlli.Drawing.Colors.DarkColor(c1, 30)

        ' The grid's empty area keeps the system window colour, so it is not themed.
        grdItems.Styles.EmptyArea.BackColor = System.Drawing.SystemColors.Window
        Splitter.BackColor = c3
        ctlBrowseUA.BackColor = c3
        Me.BackColor = c1
        mnuStrip.BackColor = c1
        ss.BackColor = c1
        For Each tp As TabPage In TabControl.TabPages
            tp.BackColor = c1
        Next
        ' The logger header matches the tab control's selected-tab colour.
        ctlLogger.HeaderBackColor = TabControl.SelectedTabColor
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The client's icon is also registered as "AppIcon", the key setLanguage later assigns to
        ' the About menu item.
        Me.Icon = mClientInstance.Icon
        MyImageList1.ImageList.Images.Add("AppIcon", Me.Icon)

        msAiutoAbout.Text = Risorse.TestiComuni.FormAbout.FormatWith(getTitle())
        tv.ImageList = ilImmagini
        rendering()
        Dim n As Integer
        ' The header row is scaled by 1.2 and rounded to an integer. For example, a height of 21
        ' becomes 25.
        n = CInt(grdItems.Rows(0).HeightDisplay * 1.2)
        grdItems.Rows(0).HeightDisplay = n

        loadMenuIcons()

        ' The network browse panel needs the client configuration before it can list servers.
        ctlBrowseNet.Initialize(mClientInstance.Configuration)

        ' IsLib hides the project-file commands and Help. Stand-alone windows show the version
        ' text in the status bar instead.
        If mClientInstance.IsLib Then
            msFileNuovo.Visible = False
            msFileApri.Visible = False
            msFileSalva.Visible = False
            msFileSalvaConNome.Visible = False
            msAiuto.Visible = False
        Else
            slVer.Text = mAttibutiAssembly.VersionFormatted
        End If

        ' NoChanges disables creating, opening, saving and deleting in the menu, toolbar and tree
        ' context menu.
        If mClientInstance.NoChanges Then
            msFileNuovo.Enabled = False
            msFileApri.Enabled = False
            msFileSalva.Enabled = False
            msFileSalvaConNome.Enabled = False
            tsNuovo.Enabled = False
            tsApri.Enabled = False
            tsSalva.Enabled = False

            tsElimina.Enabled = False
            msModificaElimina.Enabled = False
            cmsTVElimina.Enabled = False
        End If

        SetText()

        'Setto lo stato della forma.
        Try
            ' A saved layout that cannot be applied is swallowed, so the window still opens with
            ' its designer layout.
            If mClientInstance.Setting.SettingsFinestra IsNot Nothing Then Me.Impostazioni = mClientInstance.Setting.SettingsFinestra
        Catch ex As Exception
        End Try

        With mClientInstance.Setting
            ' The menu check mark and the form's TopMost state both start from the saved setting.
            msStrumentiTopMost.Checked = .TopMost
            Me.TopMost = .TopMost
        End With

        If mClientInstance.IsLib Then
            msAiutoUpdate.Visible = False
            msFileNuovo.Visible = False
            tsNuovo.Visible = False
            tsSalva.Visible = False
            tsApri.Visible = False
            tsSep1.Visible = False
            msFileSalvaConNome.Visible = False
            msFileProgettiRecenti.Visible = False
            msFileSep2.Visible = False
            msStrumentiInglese.Visible = False
            msStrumentiItaliano.Visible = False
            msStrumentiSep1.Visible = False
        Else
            Try
                ' Recent files are loaded only for stand-alone windows. A failure while reading
                ' them is ignored.
                FileRecenti = mClientInstance.Setting.FileRecenti
            Catch ex As Exception
            End Try
        End If


        ' Maps each ConnectionState to its icon. Column 0 uses this map, showing only the image
        ' and no text, to draw the state.
        With mImgItemMap
            'Utilizza l'ImageList
            .Add(ConnectionState.Stopped, ilImmagini.Images.Item(Immagini.Rosso))
            .Add(ConnectionState.Connecting, ilImmagini.Images.Item(Immagini.Giallo))
            .Add(ConnectionState.Connected, ilImmagini.Images.Item(Immagini.Verde))
        End With

        With grdItems.Cols(0)
            .ImageMap = mImgItemMap
            .ImageAndText = False
            .ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
        End With


        If mClientInstance.IsLib = False Then
            ' This passes the current setting, so setLanguage skips its culture switch but still
            ' refreshes menu images, captions, title and rendering.
            setLanguage(mClientInstance.Setting.Language)
        End If

        ' The grid is bound last, after its columns and images are configured.
        bsGridItem.DataSource = mGlobalGridItems
    End Sub

    ''' <summary>
    ''' True disables editing and opening commands and hides the server and browsing tabs. False
    ''' re-enables them and shows both tabs again at position 0.
    ''' </summary>
    Public Sub ApplyNoChanges(ByVal value As Boolean)
        msFileApri.Enabled = Not value
        msFileSalva.Enabled = Not value
        tsApri.Enabled = Not value
        tsSalva.Enabled = Not value
        tsElimina.Enabled = Not value

        msModificaAddSubscription.Enabled = Not value
        msModificaAddServer.Enabled = Not value
        msModificaAddItem.Enabled = Not value
        msModificaElimina.Enabled = Not value

        cmsTVElimina.Enabled = Not value

        If value Then
            TabControl.HideTabPage(tpOPCServer)
            TabControl.HideTabPage(tpBrowsing)
        Else
            TabControl.ShowTabPage(tpBrowsing, 0)
            TabControl.ShowTabPage(tpOPCServer, 0)
        End If
    End Sub

    Private Sub frmClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' In library mode, closing is cancelled and the window only hides, so the same form can be
        ' shown again with its state intact.
        If (mClientInstance.IsLib) Then
            e.Cancel = True
            Me.Hide()
            Return
        ElseIf (mClientInstance.Modificato) Then
            ' The window is brought to the front before the save prompt appears.
            Me.Activate()
            ' OkCancel (1) Or AbortRetryIgnore (2) gives 3, the Yes/No/Cancel button set. Cancel
            ' keeps the form open, Yes saves through the Save menu (a save that was cancelled or
            ' failed leaves the project modified and keeps the form open too), and No continues
            ' without saving.
            Select Case MsgBox(Risorse.TestiComuni.ProgettoModificato, MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Information, getTitle())
                Case MsgBoxResult.Cancel
                    e.Cancel = True
                    Return
                Case MsgBoxResult.Yes
                    msFileSalva.PerformClick()
                    If mClientInstance.Modificato Then
                        e.Cancel = True
                        Return
                    End If
            End Select
        End If
        ' Every path that reaches here closes the project, disconnecting and disposing all
        ' sessions before the form goes.
        chiudiProgetto()
    End Sub

#Region "Menu Strip"
    ''' <summary>
    ''' The first call copies text and image from the main menu commands into the tree context menu
    ''' and attaches the same handlers. With update=True (after a language change), only the texts
    ''' are copied, so handlers are not attached twice.
    ''' </summary>
    Private Sub loadMenuIcons(Optional ByVal update As Boolean = False)
        If update Then
            Me.cmsTVAvvia.Text = msSessioneAvvia.Text
            cmsTVAvvia2.Text = msSessioneAvvia2.Text
            cmsTVFerma.Text = msSessioneFerma.Text
            cmsTVElimina.Text = msModificaElimina.Text
            cmsTVProperty.Text = msModificaProprietà.Text
            Return
        End If

        With Me.cmsTVElimina
            .Text = msModificaElimina.Text
            .Image = msModificaElimina.Image
            AddHandler .Click, AddressOf mnuModificaElimina_Click
        End With

        With Me.cmsTVProperty
            .Text = msModificaProprietà.Text
            .Image = msModificaProprietà.Image
            AddHandler .Click, AddressOf mnuModificaProprietà_Click
        End With

        With Me.cmsTVAvvia
            .Text = msSessioneAvvia.Text
            .Image = msSessioneAvvia.Image
            AddHandler .Click, AddressOf mnuSessioneAvvia_Click
        End With
        With Me.cmsTVAvvia2
            .Text = msSessioneAvvia2.Text
            .Image = msSessioneAvvia2.Image
            AddHandler .Click, AddressOf mnuSessioneAvvia2_Click
        End With
        With Me.cmsTVFerma
            .Text = msSessioneFerma.Text
            .Image = msSessioneFerma.Image
            AddHandler .Click, AddressOf mnuSessioneFerma_Click
        End With
    End Sub
#End Region

    Private Sub updateDateTimeFormat()
        With mClientInstance.Project.ClientConfig
            ' The logger timestamps its entries with the project's millisecond date-time format.
            mClientInstance.Logger.DateTimeFormat = .DateTimeFormat.DateTimeMs
        End With
    End Sub
#Region "Funzioni menu picker"

    ''' <summary>
    ''' Replaces the project with an empty one and rebuilds the tree. The binding source is detached
    ''' and reattached so the grid rebinds to the now empty list.
    ''' </summary>
    Private Sub nuovoProgetto()
        Me.Cursor = Cursors.WaitCursor
        mNomeFile = NO_NAME
        mClientInstance.Project = New Project
        UpdateGUI()
        bsGridItem.DataSource = Nothing
        bsGridItem.DataSource = mGlobalGridItems

        SetText()
        Me.Cursor = Cursors.Default
    End Sub

    Friend Sub ApriProgetto(ByVal nomeFile As String)
        Me.Cursor = Cursors.WaitCursor
        ' If the unsaved-changes prompt is cancelled, the current project stays open. Otherwise
        ' Modificato is cleared, so chiudiProgetto and later checks do not prompt again.
        If (checkModificato()) Then
            mClientInstance.Modificato = False
            chiudiProgetto()
            apriProgettoInternal(nomeFile)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Works in two phases: first it reads the file and rebuilds the tree, then it restores
    ''' connections. A load failure logs the exception, shows the log tab and leaves an empty new
    ''' project, skipping the connection phase.
    ''' </summary>
    Private Sub apriProgettoInternal(ByVal nomeFile As String)
        Try
            mClientInstance.Project = Project.ReadFromFile(nomeFile)
            mNomeFile = nomeFile
            aggiornaFileRecenti(nomeFile)
            mClientInstance.Modificato = False
            mClientInstance.Logger.WriteInfo(Risorse.TestiLoc.ProjectLoad.FormatWith(nomeFile), True)
            SetText()
            With mClientInstance.Project
                ' The logger takes its settings from the project, and newest entries are listed
                ' first.
                mClientInstance.Logger.Impostazioni = .SettingsLog
                mClientInstance.Logger.OrderInverted = True
                ' A saved window layout in the project overrides the one from the application
                ' settings.
                If .SettingsFinestra IsNot Nothing Then
                    Me.Impostazioni = .SettingsFinestra
                End If
                UpdateGUI()
                ' Modificato is cleared again after the GUI rebuild, so the freshly opened project
                ' is shown as unmodified.
                mClientInstance.Modificato = False
            End With
        Catch ex As Exception
            mClientInstance.Logger.WriteError(ex.ToString, True)
            showLog()
            chiudiProgetto()
            nuovoProgetto()
            Return
        End Try

        Try
            ' Grid refresh is suspended during reconnection, and DoEvents keeps the window
            ' responsive between steps. Each object's own IsConnected value is passed as its
            ' target state, and any failure only switches to the log tab.
            mRefreshGridEnabled = False
            Application.DoEvents()
            'Eseguo il procedimento al contrario rispetto al caricamento del treeview in UpdateGUI
            'Eseguo la connessione di tutti gli items delle sottoscrizioni connesse.
            For Each sessio As NodoSessione In tv.Nodes
                ' Sessions are handled without their children (rami False) and with checkParent
                ' True, which sessions ignore.
                If Not setStato(sessio, sessio.Session.IsConnected, False, True) Then
                    showLog()
                End If
                Application.DoEvents()
                For Each sottoscr As NodoSottoscrizione In sessio.Nodes
                    Dim subUa As SubscriptionUA = sottoscr.Sottoscrizione
                    ' A connected subscription whose ConnectAllItems call returns True is
                    ' connected with rami True. Otherwise the subscription and then each of its
                    ' items are set one by one, with checkParent False, since the parents were
                    ' already handled.
                    If subUa.IsConnected AndAlso subUa.ConnectAllItems() Then
                        If Not setStato(sottoscr, subUa.IsConnected, True, False) Then
                            showLog()
                        End If
                        Application.DoEvents()
                    Else
                        If Not setStato(sottoscr, subUa.IsConnected, False, False) Then
                            showLog()
                        End If
                        Application.DoEvents()
                        For Each itm As NodoItem In sottoscr.Nodes
                            Dim iduaItem As ItemUA = itm.Item
                            If Not setStato(itm, iduaItem.IsConnected, False, False) Then
                                showLog()
                            End If
                            Application.DoEvents()
                        Next
                    End If
                Next
            Next
            ' A forced refresh re-enables grid updates after the suspended phase.
            updateGrid(True)
        Catch ex As Exception
            mClientInstance.Logger.WriteError(ex.ToString, True)
            showLog()
        End Try


    End Sub

    Private Sub showLog()
        ' The log tab is selected only when it is not already the current tab.
        If TabControl.SelectedTab IsNot tpErrori Then TabControl.SelectedTab = tpErrori
    End Sub

    ''' <summary>
    ''' Aggiorna la <see cref="tv">TreeView</see> con le informazioni caricate da file nell'istanza di
    ''' <see cref="ClientInstance"/> corrente.
    ''' </summary>
    ''' <remarks>Questa <see cref="tv">albero</see> non contiene ancora le informazione delle connessioni.</remarks>
    Public Sub UpdateGUI()
        ' Clears the grid list, browse panel and tree, then recreates one node per session,
        ' subscription and item from the project.
        updateDateTimeFormat()
        mGlobalGridItems.Clear()
        ctlBrowseUA.Clear()
        tv.Nodes.Clear()
        ' Each aggiungiNodoItem call rebuilds the grid list for its subscription. With refresh
        ' disabled and the tree in BeginUpdate, the grid repaints only once, at the closing
        ' updateGrid(True).
        mRefreshGridEnabled = False
        tv.BeginUpdate()
        For Each s As SessionUA In mClientInstance.Project.Sessions
            Dim ns As NodoSessione = aggiungiNodoSessione(s)
            For Each ng As SubscriptionUA In s.Subscriptions
                Dim nsc As NodoSottoscrizione = aggiungiNodoSottoscrizione(ns, ng)
                For Each ni As ItemUA In ng.Items
                    aggiungiNodoItem(nsc, ni)
                Next
            Next
        Next
        tv.EndUpdate()
        updateGrid(True)
    End Sub

    ''' <summary>
    ''' Returns True only when a file was chosen and written. For a project already saved, the
    ''' dialog opens in its folder with its name and no extension.
    ''' </summary>
    Private Function salvaProgettoConNome() As Boolean
        Dim saveFileDialog As New System.Windows.Forms.SaveFileDialog
        With saveFileDialog
            .Filter = mFilter
            .FilterIndex = 1
            .RestoreDirectory = True
            If mNomeFile <> NO_NAME Then
                .InitialDirectory = System.IO.Path.GetDirectoryName(mNomeFile)
                .FileName = System.IO.Path.GetFileNameWithoutExtension(mNomeFile)
            End If
            If saveFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                mNomeFile = .FileName
                Return salvaProgetto(mNomeFile)
            End If
        End With
        Return False
    End Function

    Private Function salvaProgetto() As Boolean
        ' An untitled project goes through the save-as dialog; otherwise it is written to its
        ' current file.
        If mNomeFile = NO_NAME Then
            Return salvaProgettoConNome()
        Else
            Return salvaProgetto(mNomeFile)
        End If
    End Function

    Private Function salvaProgetto(ByVal nomeFile As String) As Boolean

        ' The window layout, logger settings and client configuration are copied into the project
        ' before writing, so they are saved with it. On success the file name is kept, Modificato
        ' is cleared and the file moves to the top of the recent list. On failure the exception is
        ' logged, a message is shown and False is returned.
        Me.Cursor = Cursors.WaitCursor
        Try
            With mClientInstance.Project
                .SettingsFinestra = Impostazioni
                .SettingsLog = mClientInstance.Logger.Impostazioni
                .ClientConfig = mClientInstance.Setting.ClientConfig
                .WriteToFile(nomeFile)
                mNomeFile = nomeFile
                mClientInstance.Modificato = False

                aggiornaFileRecenti(nomeFile)
            End With
        Catch ex As Exception
            mClientInstance.Logger.WriteException(ex.ToString, True)
            MessageBox.Show(Risorse.TestiLoc.ErrorWriteFile, "OPC UA Client", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Cursor = Cursors.Default
            Return False
        End Try
        Me.Cursor = Cursors.Default
        Return True

    End Function

    Friend Sub chiudiProgetto()
        ' Each subscription is disconnected with its items, then each session is disconnected, and
        ' only after that are the sessions disposed and the tree, grid list and browse panel
        ' cleared. Modificato ends False, so callers must ask about saving beforehand. Every root
        ' node must be a NodoSessione for the conversion to work.
        With mClientInstance
            mRefreshGridEnabled = False
            Me.Cursor = Cursors.WaitCursor
            mRefreshGridEnabled = False

            For Each ns As TreeNode In tv.Nodes
                Dim nsx As NodoSessione = CType(ns, NodoSessione)
                For Each ng As TreeNode In ns.Nodes
                    setStato(ng, False, True)
                Next
                setStato(nsx, False)
            Next
            updateGrid(True)

            For Each session As SessionUA In .Project.Sessions
                session.Dispose()
            Next
            .Project.Sessions.Clear()
            mGlobalGridItems.Clear()
            ctlBrowseUA.Clear()
            tv.Nodes.Clear()
            .Modificato = False
            ' A Nothing node makes updateGlobalList rebuild nothing. The grid list was already
            ' cleared just above.
            updateGlobalList(Nothing, True)
            updateGrid(True)
            Me.Cursor = Cursors.Default
        End With
    End Sub
#End Region

    ''' <summary>
    ''' Returns True when the caller may discard the current project: nothing to save, library mode,
    ''' No was chosen, or the save succeeded. Cancel, or a save that was cancelled or failed,
    ''' returns False.
    ''' </summary>
    Private Function checkModificato() As Boolean
        ' Controllo se ci sono modifiche da salvare
        If (mClientInstance.Modificato AndAlso Not mClientInstance.IsLib) Then
            ' This is the same prompt used on closing, but the caption here comes from
            ' App.Descrizione rather than getTitle.
            Select Case MsgBox(Risorse.TestiComuni.ProgettoModificato, MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Information, App.Descrizione)
                Case vbNo
                    ' Le modifiche non saranno salvate
                    Return True
                Case vbCancel
                    ' Annulla l'operazione precedente
                    Return False
                Case vbYes
                    ' Richiama il salva
                    Return salvaProgetto()
            End Select
        End If
        Return True
    End Function

    Private Sub mnuFileNuovo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msFileNuovo.Click
        ' Controlla lo stato delle modifiche da salvare
        If (checkModificato()) Then
            chiudiProgetto()
            nuovoProgetto()
        End If
    End Sub

    Private Sub mnuFileApri_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msFileApri.Click
        ' Controlla lo stato delle modifiche da salvare
        If (checkModificato()) Then
            Dim openfile As New OpenFileDialog
            With openfile
                .Filter = mFilter
                .Multiselect = False
                .FilterIndex = 1
                .RestoreDirectory = True
                ' Il progetto si chiude solo se si sceglie un file: un Annulla lascia aperto quello corrente
                If openfile.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    ' After chiudiProgetto, ApriProgetto checks again, but Modificato is already
                    ' False, so no second prompt appears.
                    chiudiProgetto()
                    ApriProgetto(.FileName)
                End If
            End With
        End If
    End Sub

    Private Sub mnuFileSalva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msFileSalva.Click
        ' The result is discarded, but frmClosing reads Modificato afterwards to see whether the
        ' save went through.
        salvaProgetto()
    End Sub

    Private Sub mnuFileSalvaConNome_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msFileSalvaConNome.Click
        salvaProgettoConNome()
    End Sub

    Private Sub mnuFileEsci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msFileEsci.Click
        Me.Close()
    End Sub

    Private Sub msModifica_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msModifica.DropDownOpening
        ' Under NoChanges this does nothing, leaving the states set by frm_Load and
        ' ApplyNoChanges.
        If Not mClientInstance.NoChanges Then
            Dim t As TreeNode = getSelectedNode()
            Dim addSottoscrizione As Boolean = True, addItem As Boolean = True
            'Se null è nulla selezionato, se è nodoRoot allora aggiungo una sessione.
            Dim b As Boolean = t Is Nothing

            ' With nothing selected, only "add server" stays available. A session allows adding a
            ' subscription but not an item. A subscription or an item allows both.
            If b Then
                addSottoscrizione = False
                addItem = False
            Else
                Select Case getTipoNodo(t)
                    Case TipoNodo.Sessione
                        addItem = False
                    Case TipoNodo.Sottoscrizione
                    Case TipoNodo.Item
                End Select
            End If

            msModificaAddSubscription.Enabled = addSottoscrizione
            msModificaAddItem.Enabled = addItem
        End If
    End Sub

#Region "Funzioni Modifica"

    ''' <summary>
    ''' Aggiunge una nuova <see cref="SessionUA">sessione OPC UA</see> al progetto corrente.
    ''' </summary>
    Private Sub mnuModificaAddServer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msModificaAddServer.Click
        ' A new session starts at a default local endpoint URL with no endpoint description, plus
        ' one subscription with a generated name.
        addSessionAndSubscription("opc.tcp://localhost", Nothing)
    End Sub

    ''' <summary>
    ''' Aggiunge una <see cref="SessionUA">sessione OPC UA</see> con una <see cref="SubscriptionUA">sottoscrizione OPC UA</see>
    ''' al progetto corrente.
    ''' </summary>
    Private Function addSessionAndSubscription(ByVal url As String, ByVal endpoint As EndpointDescription) As NodoSessione
        ' On any error the exception is logged, the log is shown and Nothing is returned. The
        ' project is marked modified only on success.
        Try
            Me.Cursor = Cursors.WaitCursor
            Dim ns As NodoSessione = aggiungiSessione(url, endpoint)
            ' GetValidName supplies a subscription name for the new session's subscription.
            aggiungiSottoscrizione(ns, ns.Session.Subscriptions.GetValidName)
            mClientInstance.Modificato = True
            Return ns
        Catch ex As Exception
            ShowError(ex)
        Finally
            Me.Cursor = Cursors.Default
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Aggiunge una <see cref="SubscriptionUA">sottoscrizione OPC UA</see> ad una <see cref="SessionUA">sessione OPC UA</see>
    ''' del progetto corrente.
    ''' </summary>
    Private Sub msModificaAddSubscription_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msModificaAddSubscription.Click
        addSubscription()
    End Sub

    Private Sub addSubscription()
        ' Whatever level is selected resolves to its session, which receives a new subscription.
        ' With nothing selected, nothing happens.
        Dim t As TreeNode = getSelectedNode()
        Try
            Me.Cursor = Cursors.WaitCursor

            If t IsNot Nothing Then

                Dim ns As NodoSessione
                Select Case getTipoNodo(t)
                    Case TipoNodo.Sessione
                        ns = CType(t, NodoSessione)
                    Case TipoNodo.Sottoscrizione
                        ns = CType(t.Parent, NodoSessione)
                    Case TipoNodo.Item
                        ns = CType(t.Parent.Parent, NodoSessione)
                    Case Else
                        Return
                End Select
                ' The new subscription is connected at once when the session is connected (see
                ' aggiungiSottoscrizione).
                aggiungiSottoscrizione(ns, ns.Session.Subscriptions.GetValidName)
                'Modificato dall'aggiunta di una sottoscrizione.
                mClientInstance.Modificato = True
            End If
        Catch ex As Exception
            mClientInstance.Logger.WriteError(ex.Message, True)
            showLog()
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Aggiunge un <see cref="ItemUA">item OPC UA</see> ad una <see cref="SubscriptionUA">sottoscrizione OPC UA</see>
    ''' del progetto corrente.
    ''' </summary>
    Private Sub mnuModificaAddItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msModificaAddItem.Click

    End Sub

    ''' <summary>
    ''' With the grid focused, every item in the selected rows is deleted. Otherwise the selected
    ''' tree node is deleted together with its children. The project is marked modified in both
    ''' branches.
    ''' </summary>
    Private Sub mnuModificaElimina_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msModificaElimina.Click
        'Rimuove un Item dalla griglia
        If Me.ActiveControl Is grdItems Then
            Dim nodo As TreeNode = Nothing

            If grdItems.Selection.IsValid Then
                tv.BeginUpdate()
                ' Rows are read before the grid list is rebuilt by updateGlobalList at the end, so
                ' each row index still maps to its GridItem while items are removed.
                For i As Integer = grdItems.Selection.BottomRow To grdItems.Selection.TopRow Step -1
                    Dim g As NodoItem = CType(grdItems.Rows(i).DataSource, GridItem).NodoItem
                    nodo = g.Parent
                    ' Each item is disposed, removed from its subscription's collection, and then
                    ' its node leaves the tree.
                    g.Item.Dispose()
                    g.Item.Parent.Items.Remove(g.Item)
                    g.Remove()
                Next
                tv.EndUpdate()
                ' nodo holds the parent of the last row handled (the topmost selected), and the
                ' grid list is rebuilt from that subscription.
                updateGlobalList(nodo, True)
            End If
        Else
            Dim t As TreeNode = getSelectedNode()
            If t IsNot Nothing Then
                elimina(t)
            End If
        End If
        mClientInstance.Modificato = True
    End Sub

    Private Sub mnuModificaProprietà_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msModificaProprietà.Click
        ' Opens the modal property dialog matching the node's type. Any exception is logged and
        ' the log tab is shown.
        Dim t As TreeNode = getSelectedNode()
        Try
            If t IsNot Nothing Then
                Select Case getTipoNodo(t)
                    Case TipoNodo.Sessione
                        Dim f As New frmPropSession(CType(t, NodoSessione), mClientInstance)
                        f.ShowDialog(Me)
                    Case TipoNodo.Sottoscrizione
                        Dim f As New frmPropSubscription(CType(t, NodoSottoscrizione), mClientInstance)
                        f.ShowDialog(Me)

                    Case TipoNodo.Item
                        Dim f As New frmPropItem(CType(t, NodoItem), mClientInstance)
                        f.ShowDialog(Me)
                End Select
            End If
        Catch ex As Exception
            ShowError(String.Empty, ex)
        End Try
    End Sub
#End Region

#Region "Funzioni Sessione"

    Private Sub mnuSessioneAvvia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msSessioneAvvia.Click
        'Connette e disconnette gli elementi del Treeview
        mnuSetStato(getSelectedNode, True, False)
    End Sub

    Private Sub mnuSessioneAvvia2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msSessioneAvvia2.Click
        'Connette e disconnette gli elementi del Treeview
        mnuSetStato(getSelectedNode, True, True)
    End Sub

    Private Sub mnuSessioneFerma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msSessioneFerma.Click
        'Connette e disconnette gli elementi del Treeview
        mnuSetStato(getSelectedNode, False, True)
    End Sub

    ''' <summary>
    ''' Avvia connects only the node (a subscription or item connects its parents as needed). Avvia2
    ''' connects the node with its children. Ferma disconnects it with its children. Grid refresh is
    ''' suspended during the change and forced afterwards, and the project is marked modified.
    ''' </summary>
    Private Sub mnuSetStato(ByVal nodo As TreeNode, ByVal connected As Boolean, ByVal rami As Boolean)
        If nodo IsNot Nothing Then
            mRefreshGridEnabled = False
            setStato(nodo, connected, rami)
            updateGrid(True)
            mClientInstance.Modificato = True
        End If
    End Sub
#End Region

#Region "Funzioni Strumenti"

    Private Sub mnuStrumentiOpzioniLogger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msStrumentiOpzioniLogger.Click
        ' The application settings are saved only when the logger dialog closes with OK.
        If mClientInstance.Logger.ShowSettingForm(Me, mClientInstance.HTMLHelp, True, True, True, True, True, True) = DialogResult.OK Then
            mClientInstance.Setting.Save()
        End If
    End Sub

    Private Sub msStrumentiClientConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msStrumentiClientConfig.Click
        Dim frm As New frmConfigClient(mClientInstance)
        If frm.ShowDialog(Me) = DialogResult.OK Then
            mClientInstance.Modificato = True
        End If
        ' The clock is refreshed after the dialog, so a changed date or time format shows at once.
        updateDataOra()

    End Sub

    Private Sub msStrumentiTopMost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msStrumentiTopMost.Click
        ' The check mark is toggled first and the form's TopMost is taken from it.
        msStrumentiTopMost.Checked = Not msStrumentiTopMost.Checked
        Me.TopMost = msStrumentiTopMost.Checked
    End Sub
#End Region

#Region "Funzioni Aiuto"

    Private Sub mnuAiutoAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msAiutoAbout.Click
        With New frmAbout
            .LogoImage = AssemblyVersion.LogoAbout
            .Web = "http://www.vendor.example"
            .Email = "info@vendor.example"

            .ApplicationName = mAttibutiAssembly.Description
            .Version = mAttibutiAssembly.VersionWithBuild
            .Company = mAttibutiAssembly.Company
            .Copyright = mAttibutiAssembly.Copyright

            .ByLandador = False
            .FileInfo = mClientInstance.GetLicenseTermsFile
            .ShowAbout(Me)
        End With
    End Sub

    Private Sub msAiutoGuida_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msAiutoGuida.Click

    End Sub

    Private Sub msAiutoUpdate_Click(sender As Object, e As EventArgs) Handles msAiutoUpdate.Click
        Landador.Update.CheckUpdate.ShowUpdateForm(28, Me)
    End Sub

#End Region

#Region "Funzioni Browse"

#Region "Funzioni Browse - Alberatura"

#Region "Handles menu popUp - TreeView"

    Private Sub cmsTVSyncRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsTVSyncRead.Click

    End Sub

    Private Sub cmsTVAsyncRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsTVAsyncRead.Click
        Dim t As TreeNode = getSelectedNode()
        Select Case getTipoNodo(t)
            Case TipoNodo.Item
                Dim ni As NodoItem = CType(t, NodoItem)
                Dim uai As ItemUA = ni.Item
        End Select
    End Sub

    Private Sub cmsTVRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsTVRefresh.Click

    End Sub

#End Region
#End Region

#End Region

#Region "Timer"

    Private Sub Timer1Secondo_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1Secondo.Tick
        ' The status-bar clock is refreshed on each timer tick.
        updateDataOra()
    End Sub

    Private Sub updateDataOra()
        ' With a client instance, time and date use the configured formats. Otherwise the system
        ' long-time and short-date formats are used.
        If mClientInstance IsNot Nothing Then
            With mClientInstance.Setting.ClientConfig.DateTimeFormat
                slOra.Text = Now.ToString(.Time)
                slData.Text = Now.ToString(.Date)
            End With
        Else
            slOra.Text = Now.ToLongTimeString
            slData.Text = Now.ToShortDateString
        End If
    End Sub

#End Region

#Region "Toolbar"
    'Gestisce il click dei bottoni della toolbar
    Private Sub ts_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ts.ItemClicked
        ' Toolbar buttons forward to the matching menu command with PerformClick, so both share
        ' one handler and one set of checks.
        If e.ClickedItem Is tsNuovo Then
            msFileNuovo.PerformClick()
        End If
        If e.ClickedItem Is tsApri Then
            msFileApri.PerformClick()
        End If
        If e.ClickedItem Is tsSalva Then
            msFileSalva.PerformClick()
        End If
        If e.ClickedItem Is tsProperty Then
            msModificaProprietà.PerformClick()
        End If
        If e.ClickedItem Is tsElimina Then
            msModificaElimina.PerformClick()
        End If
        If e.ClickedItem Is tsAvvia Then
            msSessioneAvvia.PerformClick()
        End If
        If e.ClickedItem Is tsAvvia2 Then
            msSessioneAvvia2.PerformClick()
        End If
        If e.ClickedItem Is tsFerma Then
            msSessioneFerma.PerformClick()
        End If
        If e.ClickedItem Is tsEsci Then
            msFileEsci.PerformClick()
        End If
    End Sub
#End Region

#Region "TreeView - Funzioni relative alla gestione del TreeView"

    ''' <summary>
    ''' Errore eseguito dalla fase di browse per l'aggiunta degli oggetti al treeView.
    ''' </summary>
    ''' <param name="ex">Eccezione ricevuta.</param>
    Private Sub Browse_Error(ByVal ex As System.Runtime.InteropServices.COMException)
        ' Browse errors are logged under a "Browse" prefix and the log tab is shown.
        ShowError("Browse", ex)
    End Sub
    Private Sub ctlBrowseUA_ConnectsReference(sender As Object, e As OPCUA.Controls.ConnectsReferenceEventArgs) Handles ctlBrowseUA.ConnectsReference
        ' References chosen in the browse panel become items of the subscription targeted by the
        ' tree selection. The project is marked modified.
        tv.BeginUpdate()
        aggiungiReferences(e.References, e.Selezioni)
        mClientInstance.Modificato = True
        tv.EndUpdate()
    End Sub

    ''' <summary>
    ''' The target subscription is the selected one, the parent of a selected item, or the only
    ''' subscription of a selected session. A session with zero or several subscriptions logs an
    ''' error and adds nothing. references and selezioni are paired by index.
    ''' </summary>
    Private Sub aggiungiReferences(references As List(Of ReferenceDescription), selezioni As List(Of String))
        Dim Nodo As TreeNode = getSelectedNode()
        Dim nodoSottoscrizione As NodoSottoscrizione = Nothing
        Me.Cursor = Cursors.WaitCursor
        If Nodo IsNot Nothing Then
            Select Case getTipoNodo(Nodo)
                Case TipoNodo.Sessione
                    If Nodo.Nodes.Count = 1 Then
                        nodoSottoscrizione = CType(Nodo.FirstNode, NodoSottoscrizione)
                    Else
                        mClientInstance.Logger.WriteError(Risorse.TestiLoc.SelezionareUnGruppo, True)
                        showLog()
                        Me.Cursor = Cursors.Default
                        Return
                    End If
                Case TipoNodo.Sottoscrizione
                    nodoSottoscrizione = CType(Nodo, NodoSottoscrizione)

                Case TipoNodo.Item
                    nodoSottoscrizione = CType(Nodo.Parent, NodoSottoscrizione)
            End Select

            tv.BeginUpdate()
            For i As Integer = 0 To references.Count - 1
                Dim nodoItem As NodoItem
                Try
                    nodoItem = aggiungiItem(nodoSottoscrizione, references(i),
                                                selezioni(i))
                    ' A new item is connected when its subscription is connected, and left
                    ' disconnected otherwise.
                    setStato(nodoItem, nodoSottoscrizione.Sottoscrizione.IsConnected, False, True)
                Catch ex As Exception
                    ' A failing reference is logged under its browse name and the loop continues
                    ' with the next one.
                    ShowError(references(i).BrowseName.ToString, ex)
                End Try

            Next
            tv.EndUpdate()
        End If
        mClientInstance.Modificato = True
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Connette o disconnette sessioni, sottoscrizioni e item presenti nel Treeview.
    ''' </summary>
    ''' <param name="nodo">Oggetto treeNode.</param>
    ''' <param name="connected">True per connettere, False per disconnettere.</param>
    ''' <param name="rami">Se True agisce anche sui nodi figli.</param>
    ''' <param name="checkParent">In fase di aggiunta degli items, permette di verificare lo stato del parent.</param>
    Private Function setStato(ByVal nodo As TreeNode, ByVal connected As Boolean, Optional ByVal rami As Boolean = False,
                           Optional ByVal checkParent As Boolean = True) As Boolean
        ' Returns True when the node ends in the requested state. A disconnect returns True once
        ' it completes; a connect returns whether the object is Connected afterwards. Any
        ' exception is logged under the node text and returns False.
        Try
            Select Case getTipoNodo(nodo)
                Case TipoNodo.Sessione
                    Dim ns As SessionUA = CType(nodo, NodoSessione).Session
                    ' On disconnect the children go first, with the same rami value, then the
                    ' session itself.
                    If Not connected Then
                        tv.BeginUpdate()
                        For Each nn As TreeNode In nodo.Nodes
                            setStato(nn, connected, rami)

                        Next
                        ns.Disconnect()
                        tv.EndUpdate()
                        Return True
                    Else
                        ' A session with no name gets the application name before connecting.
                        If String.IsNullOrEmpty(ns.Name) Then ns.Name = App.Nome
                        ns.Connect()

                        ' Children are connected after their session only when rami is True.
                        If rami Then
                            tv.BeginUpdate()
                            For Each nn As TreeNode In nodo.Nodes
                                setStato(nn, connected, rami)
                            Next
                            tv.EndUpdate()
                        End If
                    End If
                    Return ns.State = ConnectionState.Connected

                Case TipoNodo.Sottoscrizione
                    Dim ng As SubscriptionUA = CType(nodo, NodoSottoscrizione).Sottoscrizione

                    If Not connected Then

                        tv.BeginUpdate()
                        ng.Disconnect()
                        tv.EndUpdate()

                        Return True
                    Else
                        'Se il padre non è connesso viene connesso.
                        If checkParent Then
                            Dim ns As NodoSessione = CType(nodo.Parent, NodoSessione)
                            If ns.Session.State <> ConnectionState.Connected Then
                                setStato(ns, True, False, True)
                            End If
                        End If
                        tv.BeginUpdate()

                        ' rami is handed to the subscription's own Connect, which decides whether
                        ' its items connect too.
                        ng.Connect(rami)

                        tv.EndUpdate()
                        Return ng.State = ConnectionState.Connected
                    End If

                Case TipoNodo.Item
                    ' Connessione dell'item nell'albero.

                    Dim ni As ItemUA = CType(nodo, NodoItem).Item

                    If Not connected Then
                        ' Disconnecting an item touches only that item; the parent subscription
                        ' and session stay as they are.
                        ni.Disconnect()
                        Return True
                    Else

                        ' Connecting an item first connects its subscription with checkParent
                        ' True, which may also connect the session, so one item can bring up the
                        ' whole chain.
                        If checkParent Then
                            Dim ng As SubscriptionUA = CType(nodo.Parent, NodoSottoscrizione).Sottoscrizione

                            If ng.State <> ConnectionState.Connected Then
                                setStato(nodo.Parent, True, False, True)
                            End If
                        End If
                        ni.Connect()

                    End If
                    Return ni.State = ConnectionState.Connected

                Case Else
                    ' Node types outside the three known ones count as success.
                    Return True
            End Select
        Catch ex As Exception
            ShowError(nodo.Text, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the node's object and node, children first. Returns False after logging when any
    ''' step throws.
    ''' </summary>
    Private Function elimina(ByVal nodo As TreeNode) As Boolean
        Try
            Select Case getTipoNodo(nodo)
                Case TipoNodo.Sessione
                    Dim iNodoSessione As NodoSessione = CType(nodo, NodoSessione)

                    tv.BeginUpdate()
                    mRefreshGridEnabled = False

                    ' The session is disposed before its subscriptions are deleted, then it is
                    ' removed from the project and its node leaves the tree.
                    iNodoSessione.Session.Dispose()

                    ' The loop always takes Nodes(0). Each recursive call removes that node, so
                    ' the next child moves up to index 0, and the count taken at the start is the
                    ' number of deletions. For example, three children give three calls on index
                    ' 0.
                    For i As Integer = 0 To nodo.Nodes.Count - 1
                        elimina(nodo.Nodes(0))
                    Next
                    mClientInstance.Project.Sessions.Remove(iNodoSessione.Session)
                    iNodoSessione.Remove()
                    tv.EndUpdate()
                    ' Refresh is re-enabled here. The grid list was rebuilt by the subscription
                    ' deletions inside the loop.
                    mRefreshGridEnabled = True

                Case TipoNodo.Sottoscrizione
                    'Elimino l'oggetto e il nodo
                    Dim iNodoSottoscrizione As NodoSottoscrizione = CType(nodo, NodoSottoscrizione)
                    Dim ng As SubscriptionUA = iNodoSottoscrizione.Sottoscrizione
                    Dim parente As TreeNode = nodo.Parent

                    tv.BeginUpdate()
                    mRefreshGridEnabled = False

                    ng.Dispose()
                    For i As Integer = 0 To nodo.Nodes.Count - 1
                        elimina(nodo.Nodes(0))
                    Next
                    ' The subscription is removed from its session's collection by name, then its
                    ' node leaves the tree, and the grid list is rebuilt for the session.
                    ng.Parent.Subscriptions.Remove(ng.Name)
                    iNodoSottoscrizione.Remove()
                    tv.EndUpdate()
                    updateGlobalList(parente, True)

                Case TipoNodo.Item
                    'Elimino l'oggetto e il nodo
                    Dim parente As TreeNode = nodo.Parent

                    Dim iNodoItem As NodoItem = CType(nodo, NodoItem)
                    Dim ni As ItemUA = iNodoItem.Item

                    Dim ng As SubscriptionUA = ni.Parent
                    ng.Items.Remove(ni)
                    ' The deletion is logged through the subscription's logger before the item is
                    ' disposed, while its display name is still available.
                    ng.loggerWrite(Risorse.TestiLoc.EliminatoItem + (" <<{0}>>").FormatWith(ni.DisplayName), McLog.TipoLog.Info)
                    ni.Dispose()
                    iNodoItem.Remove()
                    updateGlobalList(parente, True)
            End Select
            Return True

        Catch ex As Exception
            ShowError(nodo.Text, ex)
            Return False
        End Try

    End Function

    Private Function aggiungiNodoSessione(ByVal s As SessionUA) As NodoSessione
        'Aggiunge il Nodo della Sessione alla tv
        Dim nodo As New NodoSessione(s, mClientInstance)
        ' The node is added, made visible and selected. Selecting it raises AfterSelect, so the
        ' grid list and browse panel follow the new session.
        Me.tv.Nodes.Add(nodo)
        nodo.EnsureVisible()
        tv.SelectedNode = nodo
        Return nodo
    End Function

    Private Function aggiungiNodoSottoscrizione(ByVal nodoSessione As NodoSessione, ByVal sottoscrizione As SubscriptionUA) As NodoSottoscrizione
        'Aggiunge il Nodo della Sottoscrizione alla tv
        Dim nodo As New NodoSottoscrizione(sottoscrizione, mClientInstance)
        nodoSessione.Nodes.Add(nodo)
        nodo.EnsureVisible()
        ' The session node is selected, not the new subscription, so the browse panel stays on
        ' that session.
        tv.SelectedNode = nodoSessione
        Return nodo
    End Function

    Private Function aggiungiNodoItem(ByVal ng As NodoSottoscrizione, ByVal item As ItemUA) As NodoItem
        'Aggiunge il Nodo dell'Item alla tv
        Dim nodo As New NodoItem(item, mClientInstance)
        ng.Nodes.Add(nodo)
        nodo.EnsureVisible()
        ' Selecting the new item raises AfterSelect, and the grid list is then forced to its
        ' parent subscription.
        tv.SelectedNode = nodo
        updateGlobalList(ng, True)
        Return nodo
    End Function

    ''' <summary>
    ''' Aggiunge la Sessione al progetto e aggiunge il nodo grafico al Treeview.
    ''' </summary>
    ''' <param name="url"></param>
    ''' <param name="endpoint"></param>
    Private Function aggiungiSessione(ByVal url As String, ByVal endpoint As EndpointDescription) As NodoSessione
        Dim session As New SessionUA(url, endpoint)
        ' The session is added to the project before its tree node, so it already exists in the
        ' project when selection events run.
        mClientInstance.Project.Sessions.Add(session)
        Return aggiungiNodoSessione(session)
    End Function

    Private Function aggiungiSottoscrizione(ByVal ns As NodoSessione, ByVal name As String) As NodoSottoscrizione
        ' The new subscription joins its session and the tree, then it is connected if the session
        ' is connected. Otherwise setStato disconnects it, which keeps it in the stopped state.
        Dim sottoscr As New SubscriptionUA With {.Name = name}
        ns.Session.Subscriptions.Add(sottoscr)
        Dim nodo As NodoSottoscrizione = aggiungiNodoSottoscrizione(ns, sottoscr)
        setStato(nodo, ns.Session.IsConnected, False, True)
        Return nodo
    End Function

    Private Function aggiungiItem(ByVal ng As NodoSottoscrizione, ByVal reference As ReferenceDescription, ByVal selezione As String) As NodoItem
        ' The item is built from the browse reference. The monitored node comes from the
        ' reference's NodeId (converted from its expanded form), the display name from the
        ' reference text, and Selezione from the browse selection string.
        Dim ni As New ItemUA With {.Selezione = selezione}
        With ni.MonitoredItem
            .StartNodeId = CType(reference.NodeId, NodeId)
            .DisplayName = reference.ToString
        End With
        ng.Sottoscrizione.Items.Add(ni)
        ng.Sottoscrizione.loggerWrite(Risorse.TestiLoc.AggiuntoItem + (" <<{0}>>").FormatWith(ni.FullName), McLog.TipoLog.Info)
        Return aggiungiNodoItem(ng, ni)
    End Function

    Private Function getTipoNodo(ByVal nodo As TreeNode) As TipoNodo
        ' Compares exact runtime types, so a class derived from one of the node classes would not
        ' match any case.
        If nodo.GetType Is GetType(NodoSessione) Then Return TipoNodo.Sessione
        If nodo.GetType Is GetType(NodoSottoscrizione) Then Return TipoNodo.Sottoscrizione
        If nodo.GetType Is GetType(NodoItem) Then Return TipoNodo.Item
    End Function

    ''' <summary>
    ''' Ad ogni cambio di selezione del nodo nel Treeview, viene elaborata la <see cref="frmClientOPC.GridItem">lista degli items per la grid</see>.
    ''' </summary>
    Private Sub tv_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tv.AfterSelect

        ' The grid list follows the selection; a non-forced call rebuilds only when the effective
        ' node changes. Selecting a session also points the browse panel at it.
        updateGlobalList(e.Node)
        If e.Node IsNot Nothing Then
            Select Case getTipoNodo(e.Node)
                Case TipoNodo.Sessione
                    InitializeBrowser(CType(e.Node, NodoSessione))
                Case TipoNodo.Sottoscrizione
                Case TipoNodo.Item
                    Return
            End Select
        End If
    End Sub

    Friend Sub InitializeBrowser(ByVal ns As NodoSessione)
        ' Browsing starts at the Objects folder and follows Organizes and Aggregates references
        ' over the underlying session. The call is ignored unless ns is the selected node, so
        ' status changes of other sessions do not move the panel.
        If tv.SelectedNode Is ns Then
            ctlBrowseUA.Initialize(mClientInstance, ns.Session.Session, ObjectIds.ObjectsFolder, New NodeId() {ReferenceTypeIds.Organizes, ReferenceTypeIds.Aggregates})

        End If
    End Sub

    Private Sub updateGlobalList(ByVal nodo As TreeNode, Optional ByVal force As Boolean = False)

        ' An item node is replaced by its parent subscription, so all items of one subscription
        ' share one list.
        Dim [of] As Boolean = force
        If nodo IsNot Nothing Then
            If getTipoNodo(nodo) = TipoNodo.Item Then
                nodo = nodo.Parent
            End If

        End If


        ' Without force, the list is rebuilt only when the effective node differs from
        ' mSelectedNode. For example, moving between two items of the same subscription keeps the
        ' list and its scroll position.
        If Not [of] Then
            If (mSelectedNode Is Nothing AndAlso nodo IsNot Nothing) OrElse
               (mSelectedNode IsNot Nothing AndAlso nodo Is Nothing) Then
                [of] = True
            ElseIf getTipoNodo(nodo) = getTipoNodo(mSelectedNode) Then
                [of] = Not nodo Is mSelectedNode

            Else
                [of] = True
            End If
        End If

        ' With no node, nothing is cleared or rebuilt, even when forced.
        If nodo IsNot Nothing Then
            If [of] Then
                mGlobalGridItems.Clear()

                If nodo IsNot Nothing Then

                    If getTipoNodo(nodo) = TipoNodo.Sottoscrizione Then
                        ' The list holds the subscription's items, or the items of every
                        ' subscription for a session, and is re-sorted when a sort column has been
                        ' chosen.
                        mGlobalGridItems.AddRange(CType(nodo, NodoSottoscrizione).GridItems)
                        If frmClientOPC.GridItem.ComparaGridItem.Default.Colonna >= 0 Then mGlobalGridItems.Sort(frmClientOPC.GridItem.ComparaGridItem.Default)
                    Else

                        For Each ns As NodoSottoscrizione In CType(nodo, NodoSessione).Nodes
                            mGlobalGridItems.AddRange(ns.GridItems)
                        Next
                        If frmClientOPC.GridItem.ComparaGridItem.Default.Colonna >= 0 Then mGlobalGridItems.Sort(frmClientOPC.GridItem.ComparaGridItem.Default)
                    End If

                End If
                mSelectedNode = nodo
                ' ResetBindings(False) makes the grid re-read every row without rebuilding its
                ' columns.
                bsGridItem.ResetBindings(False)
                gridShowSort()

                ' A rebuild re-enables later updateGrid calls.
                mRefreshGridEnabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Evento di click all'interno del treeview.
    ''' </summary>
    Private Sub tv_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tv.MouseDown
        'Codice associato alla gestione del doppio click.
        mClicks = e.Clicks

        ' Focusing the tree makes getSelectedNode read the tree rather than the grid.
        Me.ActiveControl = tv
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' A right click selects the node under the cursor, so the context menu acts on it.
            Dim nt As TreeNode = tv.GetNodeAt(New Point(e.X, e.Y))
            If nt IsNot Nothing Then
                tv.SelectedNode = nt
            End If
        End If
    End Sub

    ''' <summary>
    ''' Evento di doppio click all'interno del treeview.
    ''' </summary>
    Private Sub tv_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.DoubleClick
        mClicks = 0 'Impedisce l'entrata nell'evento per il terzo click
        ' A double click opens the property dialog of the node just selected.
        msModificaProprietà.PerformClick()
    End Sub
    Private Sub tv_BeforeCollapseExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv.BeforeCollapse, tv.BeforeExpand
        'Impedisce l'espansione o la chiusura del nodo durante un doppio click.
        If mClicks = 2 Then
            mClicks = 0 'Impedisce l'entrata nell'evento per il terzo click
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Esegue un controllo all'interno dell' ActiveControl impostato.
    ''' </summary>
    ''' <returns>Restituisce il <see cref="TreeNode">nodo</see> selezionato.</returns>
    Private Function getSelectedNode() As TreeNode
        ' With the grid focused, the node is the NodoItem of the top selected row, or Nothing when
        ' the selection lies in the header rows. This lets menu commands act on the grid
        ' selection.
        If Me.ActiveControl Is grdItems Then
            If grdItems.Selection.TopRow < grdItems.Rows.Fixed Then Return Nothing
            Return CType(grdItems.Rows(grdItems.Selection.TopRow).DataSource, GridItem).NodoItem
        Else
            Return tv.SelectedNode
        End If
    End Function

#Region "ShowError"

    Public Sub ShowError(ByVal ex As Exception)
        ShowError(String.Empty, ex)
    End Sub

    Public Sub ShowError(ByVal msg As String, ByVal ex As Exception)
        ' The logger utility builds the message from msg and the exception, then the log tab is
        ' shown.
        mClientInstance.Logger.WriteError(OPCUA.Utility.Logger.GetExceptionMessage(msg, ex), True)
        showLog()
    End Sub
#End Region

#End Region

#Region "PopUp Menù treeView"

    Private Sub cmsTV_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsTV.Opening

        Dim t As TreeNode = getSelectedNode()

        ' With nothing selected, the context menu does not open.
        If t Is Nothing Then
            e.Cancel = True
            Return
        End If

        Select Case getTipoNodo(t)
            Case TipoNodo.Item
                cmsTVRefresh.Visible = False

                cmsTVAsyncRead.Visible = True
                cmsTVSyncRead.Visible = True
                ' Sync read is enabled exactly when async read is.
                cmsTVSyncRead.Enabled = cmsTVAsyncRead.Enabled
            Case TipoNodo.Sottoscrizione
                cmsTVRefresh.Visible = True
                cmsTVAsyncRead.Visible = True
                cmsTVSyncRead.Visible = True

            ' Session nodes show neither read nor refresh entries.
            Case TipoNodo.Sessione
                cmsTVRefresh.Visible = False
                cmsTVAsyncRead.Visible = False
                cmsTVSyncRead.Visible = False
        End Select
    End Sub

#End Region

#Region "PopUp browse treeView OPCBrowse - Menu cms"

    Private Sub cmsOPCBrowseTutte_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsOPCBrowseTutte.Click

    End Sub

    Private Sub cmsOPCBrowseTuttoIlRamo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsOPCBrowseTuttoIlRamo.Click

    End Sub

    Private Sub cmsOPCBrowseRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsOPCBrowseRefresh.Click
        Dim nodo As TreeNode = getSelectedNode()
        If nodo IsNot Nothing Then
            Select Case getTipoNodo(nodo)
                Case TipoNodo.Sessione

                Case TipoNodo.Sottoscrizione

                Case TipoNodo.Item

            End Select
        End If
    End Sub

#End Region

#Region "PopUp browse treeView NetBrowse - Menu cms"

    Private Sub cmsNetBrowseRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsNetBrowseRefresh.Click
        ctlBrowseNet.Refresh()
    End Sub

    ''' <summary>
    ''' Gestisce l'evento relativo alla selezione di un server dall'albero netBrowse.
    ''' </summary>
    Private Sub ctlBrowseNet_GetOPCServer(ByVal sender As Object, ByVal url As String, ByVal endpoint As EndpointDescription) Handles ctlBrowseNet.GetOPCServer
        ' The chosen server becomes a new session with one subscription, which is then stopped
        ' with its children so it starts disconnected. For secured endpoints the session switches
        ' to user-name authentication, and the property dialog opens so credentials can be
        ' entered.
        Dim ns As NodoSessione = addSessionAndSubscription(url, endpoint)
        If ns Is Nothing Then Exit Sub
        mnuSetStato(ns, False, True)
        If endpoint.SecurityMode <> MessageSecurityMode.None Then
            ns.Session.AuthenticationType = UserTokenType.UserName
            tv.SelectedNode = ns
            mClicks = 0 'Impedisce l'entrata nell'evento per il terzo click
            msModificaProprietà.PerformClick()
        End If

    End Sub

#End Region


#Region "Grid - Griglia field"

    ''' <summary>
    ''' Provvede a scrivere nel rispettivo Item il valore inserito nella grid.
    ''' </summary>
    Private Sub grdItems_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles grdItems.SetUnboundValue
        ' Values typed into the grid are written to the item only when it is connected. Otherwise
        ' the edit is ignored.
        Dim nodo As GridItem = CType(grdItems.Rows(e.Row).DataSource, GridItem)
        Dim item As ItemUA = nodo.Item

        If item.State = ConnectionState.Connected Then
            ' Input is split on ';'. For "1;2;3", a scalar item (ValueRank -1) of any type other
            ' than ByteString writes "1", while an array or ByteString item writes all three
            ' strings. Each successful write is logged as a trace entry.
            Dim ss As String() = e.Value.ToString.Split(";"c)
            Try
                If item.Rank = -1 AndAlso item.Datatype <> BuiltInType.ByteString Then
                    item.Write(ss(0))
                Else
                    item.Write(ss)
                End If
                mClientInstance.Logger.WriteTrace(nodo.ItemName & " - Write value: " & e.Value.ToString, True)

            Catch ex As Exception
                ShowError(Risorse.TestiLoc.ErroreScrittura.FormatWith(nodo.ItemName), ex)
            End Try
        End If
    End Sub

#Region "Grid COL ordering handles"
    Private Sub gridShowSort()
        ' Redraws the sort glyph on the shared comparer's column, in its direction. Nothing is
        ' drawn before a column has been chosen.
        With frmClientOPC.GridItem.ComparaGridItem.Default
            If .Colonna >= 0 Then
                If .Ascendente Then
                    grdItems.ShowSortAt(C1.Win.C1FlexGrid.SortFlags.Ascending, .Colonna)
                Else
                    grdItems.ShowSortAt(C1.Win.C1FlexGrid.SortFlags.Descending, .Colonna)
                End If
            End If
        End With
    End Sub

    Private Sub grid_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles grdItems.AfterSort
        ' Puts the sort glyph on the column and in the order the grid reports.
        grdItems.ShowSortAt(e.Order, e.Col)
    End Sub

    Private Sub grid_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles grdItems.BeforeSort
        ' The list itself is sorted with the shared comparer rather than by the grid. OrdinaPer
        ' updates the column and direction first, so clicking the same header twice flips the
        ' order.
        frmClientOPC.GridItem.ComparaGridItem.Default.OrdinaPer(e.Col)
        mGlobalGridItems.Sort(frmClientOPC.GridItem.ComparaGridItem.Default)

        grdItems.Refresh()
    End Sub
#End Region

    Friend Sub updateGrid(Optional ByVal force As Boolean = False)

        ' force re-enables refreshes disabled by a bulk operation.
        If force = True Then mRefreshGridEnabled = True

        ' A refresh is skipped while a column is being resized or while refreshes are disabled.
        If Not mIsResizeColumn AndAlso mRefreshGridEnabled Then
            ' The Static timestamp survives between calls and starts at DateTime's default, so the
            ' first call always refreshes. Later calls refresh at most once per 400 ms, and calls
            ' inside that window are dropped rather than queued.
            Static tempoUltimoAggiornamento As System.DateTime
            Dim t As DateTime = Now
            If (t - tempoUltimoAggiornamento).TotalMilliseconds > 400 Then
                bsGridItem.ResetBindings(False)
                gridShowSort()
                tempoUltimoAggiornamento = t
            End If
        End If
    End Sub

#Region "Paint Grid"
    Private Sub grdItems_Paint(sender As Object, e As PaintEventArgs) Handles grdItems.Paint
        Static firstPaint As Boolean = True


        ' Column captions are set once, on the first paint; the Static flag belongs to this method
        ' only.
        If firstPaint Then
            updateGridColumnCaption()
            firstPaint = False
        End If
    End Sub

    Private Sub grdConditions_Paint(sender As Object, e As PaintEventArgs)
        Static firstPaint As Boolean = True

        If firstPaint Then
            updateGridColumnCaption()
            firstPaint = False
        End If
    End Sub

    Private Sub grdEventi_Paint(sender As Object, e As PaintEventArgs)
        Static firstPaint As Boolean = True

        If firstPaint Then
            updateGridColumnCaption()
            firstPaint = False
        End If
    End Sub
#End Region

    Private Sub grid_BeforeDoubleClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs) Handles grdItems.BeforeDoubleClick
        'Apre le proprieta durante un doppio click.
        With grdItems.HitTest(e.X, e.Y)
            ' A double click on a cell cancels the grid's own double-click handling and opens the
            ' property dialog of that row's item.
            If .Type = C1.Win.C1FlexGrid.HitTestTypeEnum.Cell Then
                e.Cancel = True
                msModificaProprietà.PerformClick()
            End If
        End With
    End Sub

#Region "Grid Column Resize"
    Private Sub grid_AfterResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grdItems.AfterResizeColumn
        ' Grid refreshes resume once the resize ends.
        mIsResizeColumn = False
    End Sub

    Private Sub grid_BeforeResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grdItems.BeforeResizeColumn
        ' Grid refreshes pause until the resize ends.
        mIsResizeColumn = True
    End Sub
#End Region

#End Region


#Region "Strumenti - Modifica Linguaggio"

    Private Sub msStrumentiXX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msStrumentiItaliano.Click, msStrumentiInglese.Click
        'Salvo la posizione attuale dei campi della finestra.
        Dim p As Landador.OPCUA.ImpostazioniFinestra = Me.Impostazioni()
        If sender Is msStrumentiItaliano Then
            setLanguage(Languages.Italiano)
        Else
            setLanguage(Languages.Inglese)
        End If
        Me.Impostazioni = p
    End Sub

    ''' <summary>
    ''' Effettua il cambio del linguaggio, aggiornando anche i testi e le immagini
    ''' dei menu caricati dalle risorse.
    ''' </summary>
    ''' <param name="lang">Tipo di linguaggio da configurare.</param>
    Private Sub setLanguage(lang As Languages)
        With mClientInstance
            ' The culture changes only for stand-alone windows whose language actually differs.
            ' The rest of the method always runs.
            If (Not mClientInstance.IsLib AndAlso .Setting.Language <> lang) Then
                .Setting.Language = lang
                .HTMLHelp.Chiudi()
                If .Setting.Language = Languages.Inglese Then
                    ' English uses the "en" UI culture with invariant formatting, while Italian
                    ' uses it-IT for both. The help file follows the language.
                    Utils.CultureManager.ApplicationUICulture = New CultureInfo("en")
                    Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
                Else
                    Utils.CultureManager.ApplicationUICulture = New CultureInfo("it-IT")
                    Thread.CurrentThread.CurrentCulture = New CultureInfo("it-IT")
                End If
                .SetHelpFile(.Setting.Language)
            End If
        End With

        ' Search di tutti i controlli del tipo menuItem e ToolBarItem
        For Each m As ToolStripItem In mnuStrip.Items
            ' Each top-level menu entry must be a ToolStripMenuItem. Only one dropdown level has
            ' its image key re-applied.
            For Each mx As ToolStripItem In CType(m, ToolStripMenuItem).DropDownItems
                Dim s As String = MyImageList1.GetImageKeyTSI(mx)
                If s.IsNotEmptyOrWhiteSpace Then MyImageList1.SetImageKeyTSI(mx, s)
            Next
        Next

        For Each m As ToolStripItem In ts.Items
            Dim s As String = MyImageList1.GetImageKeyTSI(m)
            If s.IsNotEmptyOrWhiteSpace Then MyImageList1.SetImageKeyTSI(m, s)
        Next

        For Each m As ToolStripItem In cmsBrowseNet.Items
            Dim s As String = MyImageList1.GetImageKeyTSI(m)
            If s.IsNotEmptyOrWhiteSpace Then MyImageList1.SetImageKeyTSI(m, s)
        Next

        UtilityConfig.Config.Load()

        updateGridColumnCaption()

        msAiutoAbout.Text = Risorse.TestiComuni.FormAbout.FormatWith(getTitle)
        ' The About item gets the icon registered under "AppIcon" in frm_Load.
        MyImageList1.SetImageKeyTSI(msAiutoAbout, "AppIcon")
        SetText()
        msStrumentiInglese.Checked = mClientInstance.Setting.Language = Languages.Inglese
        msStrumentiItaliano.Checked = mClientInstance.Setting.Language = Languages.Italiano

        ' Context menu texts are recopied from the translated main menu; handlers stay as attached
        ' the first time.
        loadMenuIcons(True)

        ' The theme is re-applied last, after the language refresh.
        rendering()
    End Sub

    ''' <summary>
    ''' Only the exact culture name "en" maps to English. Anything else, including "en-US", maps to
    ''' Italian.
    ''' </summary>
    Public Sub UpdateLanguage()
        Dim lang As Languages
        Dim lingua As String = Utils.CultureManager.ApplicationUICulture.Name
        If lingua = "en" Then
            lang = Languages.Inglese
        Else
            lang = Languages.Italiano
        End If
        setLanguage(lang)
    End Sub

    Private Sub updateGridColumnCaption()
        With grdItems
            ' Each caption is addressed by its grdItemCols index.
            .Cols(grdItemCols.State).Caption = Risorse.TestiLoc.State
            .Cols(grdItemCols.ItemName).Caption = Risorse.TestiLoc.ItemName
            .Cols(grdItemCols.Value).Caption = Risorse.TestiLoc.Value
            .Cols(grdItemCols.NewValue).Caption = Risorse.TestiLoc.NewValue
            .Cols(grdItemCols.Datatype).Caption = Risorse.TestiComuni.TipoDato
            .Cols(grdItemCols.Quality).Caption = Risorse.TestiLoc.Quality
            .Cols(grdItemCols.TimeStamp).Caption = Risorse.TestiLoc.TimeStamp
            .Cols(grdItemCols.Subscription).Caption = Risorse.TestiLoc.Sottoscrizione
            .Cols(grdItemCols.Sessione).Caption = Risorse.TestiLoc.Sessione
        End With
    End Sub

#End Region

    Private Sub tpItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpItems.Enter
        ' Captions are refreshed whenever the items tab is entered.
        updateGridColumnCaption()
    End Sub

    Private Sub grd_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdItems.MouseDown
        'Provvede a selezionare prima il punto dove si è effettuato il click
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim g As C1.Win.C1FlexGrid.C1FlexGrid = CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
            g.Focus()
            With g
                Dim nt As C1.Win.C1FlexGrid.HitTestInfo = .HitTest(e.X, e.Y)
                If Not .Selection.ContainsRow(nt.Row) Then
                    .Col = nt.Column
                    .Row = nt.Row
                End If
            End With
        End If
    End Sub
End Class
End Namespace
