' Provides a Windows Forms control that browses an OPC UA server's address space in a tree and
' lists the selected node's attributes and properties in the grdAtt grid. Initialize sets the root
' node and reference types, and changeSessionInternal builds the root tree node. TV_BeforeExpand
' fills a tree node's children from the server only when that node is expanded. Selecting a tree
' node calls readAttributes, which fills the flat, ordered mAttributeInfoList, and createTree then
' draws it as nested rows. Double-clicking a tree node or a grid row, or using cmsAggiungiTutte,
' collects variable references and raises ConnectsReference. Initialize must run first, because
' the logging in the handlers uses mOPCClientGUI and the row style uses mStileValore.
Imports Opc.Ua
Imports Opc.Ua.Client
Imports Landador.Extensions
Imports Landador.OPCUA.Utility

Namespace OPCUA.Controls
''' <summary>
''' The control uses InvokeRequired, BeginInvoke and HandleCreated, and its child controls come from
''' InitializeComponent.
''' </summary>
Public Class BrowseUA



    ''' <summary>
    ''' Holds one grid row. Rows are kept in a flat list in display order, and Level gives each
    ''' row's depth, so a row is nested under the nearest earlier row with a lower Level. Rows with
    ''' Selezionabile set get the highlighted style and can be double-clicked to raise
    ''' ConnectsReference.
    ''' </summary>
    Public Class AttributeInfo
        Sub New()

        End Sub

        ''' <summary>
        ''' Used for top-level rows, where the name is the attribute's browse name or the property
        ''' reference's text.
        ''' </summary>
        Sub New(ByVal name As String)
            mName = name
        End Sub

        Private mName As String
        ''' <summary>
        ''' Set only on level-0 rows; addSottoAttributi reads its AttributeId to decide whether
        ''' sub-rows are selectable.
        ''' </summary>
        Private mNodeToRead As ReadValueId
        Private mDataValue As DataValue
        ''' <summary>
        ''' Holds the raw object behind rows built from reflected properties or array elements; rows
        ''' for attributes and properties leave it Nothing.
        ''' </summary>
        Private mAttributeValue As Object
        Private mStringValue As String
        Private mStringType As String
        ''' <summary>
        ''' Level 0 is used for attributes and properties of the browsed node; larger values mark
        ''' rows taken apart from a structured value.
        ''' </summary>
        Private mLevel As Integer
        Private mSelezionabile As Boolean


        Public Property Level() As Integer
            Get
                Return mLevel
            End Get
            Set(ByVal Value As Integer)
                mLevel = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return mName
            End Get
            Set(ByVal Value As String)
                mName = Value
            End Set
        End Property

        Public Property NodeToRead() As ReadValueId
            Get
                Return mNodeToRead
            End Get
            Set(ByVal Value As ReadValueId)
                mNodeToRead = Value
            End Set
        End Property

        Public Property DataValue() As DataValue
            Get
                Return mDataValue
            End Get
            Set(ByVal Value As DataValue)
                mDataValue = Value
            End Set
        End Property

        Public Property StringValue() As String
            Get
                Return mStringValue
            End Get
            Set(ByVal Value As String)
                mStringValue = Value
            End Set
        End Property

        Public Property StringType() As String
            Get
                Return mStringType
            End Get
            Set(ByVal Value As String)
                mStringType = Value
            End Set
        End Property

        Public Property AttributeValue() As Object
            Get
                Return mAttributeValue
            End Get
            Set(ByVal Value As Object)
                mAttributeValue = Value
            End Set
        End Property

        Public Property Selezionabile() As Boolean
            Get
                ' Assigning to the property name sets the return value, so this returns the field
                ' just as the other getters do.
                Selezionabile = mSelezionabile
            End Get
            Set(ByVal Value As Boolean)
                mSelezionabile = Value
            End Set
        End Property

        Public Overrides Function ToString() As String
            ' Formats the row with the FormatWith extension, for example "Name: Value, Value: 42,
            ' Type: Int32, Level: 0".
            Return "Name: {0}, Value: {1}, Type: {2}, Level: {3}".FormatWith(Name, StringValue, StringType, Level)
        End Function

    End Class



    Public Event ConnectsReference As ConnectsReferenceEventHandler

    ''' <summary>
    ''' The two lists are parallel: selezioni(i) is the path inside the value of references(i), and
    ''' it is empty when the whole variable is meant. When called off the UI thread, handlers run
    ''' later through BeginInvoke, so this returns before they run.
    ''' </summary>
    Protected Friend Sub OnConnectsReference(references As List(Of ReferenceDescription), selezioni As List(Of String))
        Dim arg As New ConnectsReferenceEventArgs(references, selezioni)
        Try
            ' ConnectsReferenceEvent is the backing delegate that VB generates for the event; it
            ' is Nothing while no handler is attached.
            If ConnectsReferenceEvent IsNot Nothing Then
                If Me.InvokeRequired() Then
                    Me.BeginInvoke(ConnectsReferenceEvent, Me, arg)
                Else
                    ConnectsReferenceEvent(Me, arg)
                End If
            End If
        Catch

        End Try
    End Sub


    ''' <summary>
    ''' Set by changeSessionInternal and reset by Clear; every Browse and Read in the control goes
    ''' through it.
    ''' </summary>
    Private mSession As Session
    ''' <summary>
    ''' The browse start point for tree nodes that have no ReferenceDescription tag, and the
    ''' fallback selection in TV_AfterSelect.
    ''' </summary>
    Private mRootId As NodeId
    ''' <summary>
    ''' TV_BeforeExpand builds one BrowseDescription per entry, so an empty array browses nothing.
    ''' </summary>
    Private mReferenceTypeIds As NodeId()
    Private mSelectedNodeId As NodeId
    Private mView As ViewDescription
    ''' <summary>
    ''' Rebuilt from scratch on each selection and drawn by createTree in list order; the order
    ''' matters, because nesting comes from position plus Level.
    ''' </summary>
    Private mAttributeInfoList As New List(Of AttributeInfo)
    ''' <summary>
    ''' Only its Logger is used here, so handlers that log need Initialize to have run.
    ''' </summary>
    Private mOPCClientGUI As ClientInstance




    ''' <summary>
    ''' Created in Initialize and applied by addNode to rows whose Selezionabile flag is set.
    ''' </summary>
    Private mStileValore As C1.Win.C1FlexGrid.CellStyle

    ''' <summary>
    ''' Stored by the Impostazioni setter and applied only when the handle is created.
    ''' </summary>
    Private mImp As ImpostazioniBrowseUA

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Called with no reference types, the ParamArray arrives as an empty array, not Nothing, so
    ''' the defaults below apply only when Nothing is passed explicitly.
    ''' </summary>
    Public Overloads Sub Initialize(opcClient As ClientInstance, session As Session, rootId As NodeId, ParamArray referenceTypeIds() As NodeId)

        mOPCClientGUI = opcClient
        grdAtt.Tree.Show(1)
        ' Adds a style named "Selectable" that starts from "Normal" and gets a pale green
        ' background.
        mStileValore = grdAtt.Styles.Add("Selectable", "Normal")
        mStileValore.BackColor = Color.PaleGreen
        ' A null root falls back to the server's Objects folder.
        If NodeId.IsNull(rootId) Then
            rootId = ObjectIds.ObjectsFolder
        End If
        If referenceTypeIds Is Nothing Then
            referenceTypeIds = New NodeId() {Opc.Ua.ReferenceTypeIds.Organizes, Opc.Ua.ReferenceTypeIds.Aggregates}
        End If
        mRootId = rootId
        mReferenceTypeIds = referenceTypeIds
        ' The second argument is passed through, but changeSessionInternal rebuilds the tree
        ' whatever its value.
        changeSessionInternal(session, True)
    End Sub

    ''' <summary>
    ''' The getter returns a new snapshot of the current splitter position and column widths; it
    ''' does not return the object that was set.
    ''' </summary>
    Public Property Impostazioni As ImpostazioniBrowseUA
        Get
            Dim i As New ImpostazioniBrowseUA
            With i
                .PosSplitter = sc.SplitterDistance
                .ItemColumnsWidths.Clear()
                ' Records one width per grid column, fixed columns included, so the count matches
                ' grdAtt.Cols.Count when restored.
                For ii = 0 To grdAtt.Cols.Count - 1
                    .ItemColumnsWidths.Add(grdAtt.Cols(ii).Width)
                Next
            End With

            Return i
        End Get
        Set(value As ImpostazioniBrowseUA)
            ' Stored only; the layout is applied in BrowseUA_HandleCreated, so a value set after
            ' the handle exists waits until the handle is created again.
            mImp = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the saved layout once the control's handle exists.
    ''' </summary>
    Private Sub BrowseUA_HandleCreated(sender As Object, e As System.EventArgs) Handles Me.HandleCreated
        If mImp IsNot Nothing Then
            With mImp
                sc.SplitterDistance = .PosSplitter
                ' Column widths are restored only when the saved count matches the current column
                ' count; the splitter position above is restored either way.
                If Me.grdAtt.Cols.Count = .ItemColumnsWidths.Count Then
                    For i As Integer = 0 To Me.grdAtt.Cols.Count - 1
                        Me.grdAtt.Cols(i).Width = .ItemColumnsWidths(i)
                    Next
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Finds the specified node and makes it selected.
    ''' </summary>
    ''' <param name="nodeId">The node id of a reference.</param>
    Public Function SelectNode(nodeId As NodeId) As Boolean
        ' Searches only tree nodes that already exist; children that have not been expanded yet
        ' have not been browsed, so an id below them returns False.
        Return SelectNode(TV.Nodes, nodeId)
    End Function

    ''' <summary>
    ''' Changes the session being displayed.
    ''' </summary>
    ''' <param name="session">The new session.</param>
    Public Sub ChangeSession(session As Session)

        ' Passing the same session object again keeps the current tree instead of rebuilding it.
        If Object.ReferenceEquals(session, mSession) Then
            Return
        End If
        changeSessionInternal(session, False)

    End Sub

    ''' <summary>
    ''' Gets or sets the view to use when browsing the server address space.
    ''' </summary>
    ''' <value>The view.</value>
    Public Property View() As ViewDescription
        Get
            Return mView
        End Get
        Set(newView As ViewDescription)
            mView = newView
        End Set
    End Property

    ''' <summary>
    ''' Gets the selected node.
    ''' </summary>
    ''' <value>The selected node.</value>
    Public ReadOnly Property SelectedNode() As ReferenceDescription
        Get
            If TV.SelectedNode Is Nothing Then
                Return Nothing
            End If
            ' Placeholder children have no Tag, so selecting one gives Nothing here.
            Dim reference As ReferenceDescription = TryCast(TV.SelectedNode.Tag, ReferenceDescription)
            If reference Is Nothing Then
                Return Nothing
            End If
            Return reference
        End Get
    End Property

    ''' <summary>
    ''' Gets the parent of the selected node.
    ''' </summary>
    ''' <value>The parent of the selected node.</value>
    Public ReadOnly Property SelectedParent() As ReferenceDescription
        Get
            ' The root has no parent, so this returns Nothing when the root is selected.
            If TV.SelectedNode Is Nothing OrElse TV.SelectedNode.Parent Is Nothing Then
                Return Nothing
            End If
            Dim reference As ReferenceDescription = TryCast(TV.SelectedNode.Parent.Tag, ReferenceDescription)
            If reference Is Nothing Then
                Return Nothing
            End If
            Return reference
        End Get
    End Property

    ''' <summary>
    ''' Gets the child of the selected node at the specified index.
    ''' </summary>
    ''' <param name="index">The index of the child.</param>
    Public Function GetChildOfSelectedNode(index As Integer) As ReferenceDescription
        If TV.SelectedNode Is Nothing Then
            Return Nothing
        End If
        ' A single child with empty text is the expand placeholder; expanding raises
        ' TV_BeforeExpand, which replaces it with the browsed children, so the index then counts
        ' real children.
        If TV.SelectedNode.Nodes.Count = 1 AndAlso String.IsNullOrEmpty(TV.SelectedNode.Nodes(0).Text) Then
            TV.SelectedNode.Expand()
        End If
        ' A negative index, or one past the last child, gives Nothing instead of an exception.
        If index < 0 OrElse index >= TV.SelectedNode.Nodes.Count Then
            Return Nothing
        End If
        Return TryCast(TV.SelectedNode.Nodes(index).Tag, ReferenceDescription)
    End Function

    ''' <summary>
    ''' Forces a refresh of the selected node.
    ''' </summary>
    Public Sub RefreshSelection()
        ' The root node cannot be refreshed this way, because its Parent is Nothing.
        If TV.SelectedNode Is Nothing OrElse TV.SelectedNode.Parent Is Nothing Then
            Return
        End If
        Dim treeNode = TV.SelectedNode
        ' Collapsing, clearing and adding a fresh placeholder makes the following Expand raise
        ' TV_BeforeExpand, which browses the children again from the server.
        treeNode.Collapse()
        treeNode.Nodes.Clear()
        treeNode.Nodes.Add(New TreeNode())
        treeNode.Expand()
    End Sub

    ''' <summary>
    ''' Resets the control to an empty state.
    ''' </summary>
    Public Sub Clear()
        ' Clears the session, the tree and the attribute list; it does not clear rows already
        ' drawn in grdAtt.
        mSession = Nothing
        TV.Nodes.Clear()
        mAttributeInfoList.Clear()
    End Sub

    ''' <summary>
    ''' Finds the specified node and makes it selected.
    ''' </summary>
    ''' <param name="nodes">The nodes.</param>
    ''' <param name="nodeId">The node id.</param>
    Private Function SelectNode(nodes As TreeNodeCollection, nodeId As NodeId) As Boolean
        ' Depth-first, pre-order search: a node is checked before its descendants, and the first
        ' match stops the whole search.
        For ii = 0 To nodes.Count - 1
            Dim node As TreeNode = nodes(ii)
            Dim reference As ReferenceDescription = TryCast(node.Tag, ReferenceDescription)
            If reference IsNot Nothing Then
                ' reference.NodeId is an ExpandedNodeId compared with a NodeId through the
                ' library's equality operator.
                If reference.NodeId = nodeId Then
                    TV.SelectedNode = node

                    ' kludge to make sure display is updated.
                    node.EnsureVisible()

                    ' show the attributes for the selected node.
                    node.Checked = True

                    Return True
                End If
            End If
            ' Recurses into the children before moving to the next sibling.
            If SelectNode(node.Nodes, nodeId) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Changes the current session (subscribes to events and updates the controls).
    ''' </summary>
    Private Sub changeSessionInternal(session As Session, refresh As Boolean)
        mSession = session

        ' The tree is cleared before the null check, so a Nothing session always leaves an empty
        ' control.
        TV.Nodes.Clear()

        If mSession Is Nothing Then
            ' Clear also drops the attribute list and sets mSession to Nothing again.
            Clear()
            Return
        End If

        ' fetch the root node.
        Dim node As INode = mSession.NodeCache.Find(mRootId)
        ' If the root id is not found in the session's node cache, the tree stays empty and no
        ' attributes are read.
        If node IsNot Nothing Then
            ' create a root node.
            Dim treeNode As New TreeNode(node.ToString())
            treeNode.ImageKey = ClientUtility.GetImageKey(mSession, node.NodeClass, node.TypeDefinitionId, False)
            treeNode.SelectedImageKey = ClientUtility.GetImageKey(mSession, node.NodeClass, node.TypeDefinitionId, True)

            ' Builds a ReferenceDescription for the root so that its Tag has the same form as the
            ' children's tags and all handlers can cast it the same way.
            Dim reference As New ReferenceDescription()
            reference.NodeId = node.NodeId
            reference.NodeClass = node.NodeClass
            reference.BrowseName = node.BrowseName
            reference.DisplayName = node.DisplayName
            reference.TypeDefinition = node.TypeDefinitionId
            treeNode.Tag = reference

            treeNode.Nodes.Add(New TreeNode()) 'mettendo un figlio il nodo risulta espandibile, al momento di espansione viene rimpiazzato con i figli reali
            TV.Nodes.Add(treeNode)

            ' Expanding raises TV_BeforeExpand, which browses the first level right away;
            ' selecting raises TV_AfterSelect, which reads the root's attributes into the grid.
            treeNode.Expand()
            TV.SelectedNode = treeNode
        End If
    End Sub

#Region "Events"
    ''' <summary>
    ''' Double-clicking a tree node asks for the whole variable, so the selection path is empty.
    ''' </summary>
    Private Sub TV_DoubleClick(sender As Object, e As EventArgs) Handles TV.DoubleClick
        aggiungiReference(TV.SelectedNode, String.Empty)
    End Sub

    ''' <summary>
    ''' The reference comes from the selected node's Tag; the node argument is only checked for
    ''' Nothing.
    ''' </summary>
    Private Sub aggiungiReference(node As TreeNode, selezione As String)
        Try
            If node Is Nothing Then
                Return
            End If

            Dim references As New List(Of ReferenceDescription)
            Dim selezioni As New List(Of String)
            Dim reference As ReferenceDescription = DirectCast(TV.SelectedNode.Tag, ReferenceDescription)
            ' Only local variables are passed on; objects, methods and absolute references return
            ' without raising the event.
            If reference.NodeId.IsAbsolute OrElse reference.NodeClass <> NodeClass.Variable Then Return
            references.Add(reference)
            selezioni.Add(selezione)
            OnConnectsReference(references, selezioni)
        Catch ex As Exception
            ' Any failure, such as a placeholder with no Tag, is logged instead of being thrown to
            ' the UI.
            mOPCClientGUI.Logger.WriteException(ex.ToString(), True)
        End Try
    End Sub

    ''' <summary>
    ''' mSelectedNodeId is cleared first, so it stays Nothing if anything below fails.
    ''' </summary>
    Private Sub TV_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TV.AfterSelect
        Try
            mSelectedNodeId = Nothing
            If TV.SelectedNode Is Nothing Then
                Return
            End If
            ' Placeholder nodes have a Nothing Tag, and then idNodo keeps the root id.
            Dim reference As ReferenceDescription = DirectCast(e.Node.Tag, ReferenceDescription)
            Dim idNodo As NodeId = mRootId
            If reference IsNot Nothing Then idNodo = reference.NodeId
            mSelectedNodeId = idNodo
            ' Always passes True, so the node's HasProperty properties are listed after its
            ' attributes.
            readAttributes(mSelectedNodeId, True)
        Catch ex As Exception
            mOPCClientGUI.Logger.WriteException(ex.ToString(), True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every expansion: the existing children are cleared and browsed again from the
    ''' server, so each expand brings current data.
    ''' </summary>
    Private Sub TV_BeforeExpand(sender As Object, e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TV.BeforeExpand
        Try

            Dim reference As ReferenceDescription = DirectCast(e.Node.Tag, ReferenceDescription)

            ' browse for references.
            e.Node.Nodes.Clear()

            Dim nodesToBrowse As New BrowseDescriptionCollection()
            ' Builds one forward browse per configured reference type, including subtypes; a
            ' NodeClassMask of 0 asks for all node classes, and the All result mask returns every
            ' field of each reference.
            For ii = 0 To mReferenceTypeIds.Length - 1
                Dim nodeToBrowse As New BrowseDescription()
                nodeToBrowse.NodeId = mRootId
                nodeToBrowse.BrowseDirection = BrowseDirection.Forward
                nodeToBrowse.ReferenceTypeId = mReferenceTypeIds(ii)
                nodeToBrowse.IncludeSubtypes = True
                nodeToBrowse.NodeClassMask = 0
                nodeToBrowse.ResultMask = CUInt(BrowseResultMask.All)

                If reference IsNot Nothing Then
                    ' The tree holds only non-absolute references, so converting the
                    ' ExpandedNodeId to a local NodeId is possible here.
                    nodeToBrowse.NodeId = CType(reference.NodeId, NodeId)
                End If

                nodesToBrowse.Add(nodeToBrowse)
            Next

            ' fetch references from the server.
            Dim references As ReferenceDescriptionCollection = ClientUtility.Browse(mSession, mView, nodesToBrowse, False)

            If references IsNot Nothing Then
                ' process results.
                references.Sort(Function(x As ReferenceDescription, y As ReferenceDescription)
                                    Dim confronto As Integer = x.TypeDefinition.CompareTo(y.TypeDefinition)
                                    If confronto = 0 Then
                                        Return x.DisplayName.Text.CompareTo(y.DisplayName.Text)
                                    End If
                                    Return confronto
                                End Function)
                For ii = 0 To references.Count - 1
                    reference = references(ii)
                    Dim refId As ExpandedNodeId = reference.NodeId
                    ' Absolute references point outside this server's address space and are left
                    ' out of the tree.
                    If Not refId.IsAbsolute Then
                        Dim child As New TreeNode(reference.ToString())
                        With child
                            .Tag = reference
                            .ImageKey = ClientUtility.GetImageKey(mSession, reference.NodeClass, reference.TypeDefinition, False)
                            .SelectedImageKey = ClientUtility.GetImageKey(mSession, reference.NodeClass, reference.TypeDefinition, True)

                            ' Nodes that show the OpcProperty icon get no placeholder and so show
                            ' no expand control; every other node gets one even if it has no
                            ' children, and expanding it then gives an empty list.
                            If .ImageKey <> IconKey.OpcProperty.ToString Then
                                ' needs a child to show the expand control.
                                .Nodes.Add(New TreeNode())
                            End If
                        End With
                        e.Node.Nodes.Add(child)
                    End If
                Next
            End If
        Catch ex As Exception
            mOPCClientGUI.Logger.WriteException(ex.ToString(), True)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the node under the pointer for any mouse button, so the context menu acts on the
    ''' clicked node; clicking empty space gets Nothing from GetNodeAt, which clears the selection.
    ''' </summary>
    Private Sub TV_MouseDown(sender As Object, e As MouseEventArgs) Handles TV.MouseDown
        Try
            TV.SelectedNode = TV.GetNodeAt(e.X, e.Y)
        Catch ex As Exception

        End Try
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ' Only a right click opens cms, at the pointer position relative to TV.
            cms.Show(TV, e.X, e.Y)
        End If
    End Sub


    ''' <summary>
    ''' Re-runs Initialize with the Objects folder and Organizes plus Aggregates, which replaces any
    ''' custom root and reference types with the defaults.
    ''' </summary>
    Private Sub cmsAggiorna_Click(sender As Object, e As EventArgs) Handles cmsAggiorna.Click
        Try
            ' use the default root node.
            Initialize(mOPCClientGUI, mSession, ObjectIds.ObjectsFolder, New NodeId() {ReferenceTypeIds.Organizes, ReferenceTypeIds.Aggregates})
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' cmsCall is disabled first and is enabled again only when the selected node's reference is a
    ''' Method.
    ''' </summary>
    Private Sub cms_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cms.Opening
        cmsCall.Enabled = False
        If TV.SelectedNode IsNot Nothing Then
            If DirectCast(TV.SelectedNode.Tag, ReferenceDescription).NodeClass = NodeClass.Method Then
                cmsCall.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reapplies to each cms item the image key that MyIconImageList1 reports for it.
    ''' </summary>
    Public Sub UpdateIcons()
        For Each ts As ToolStripItem In cms.Items
            MyIconImageList1.SetImageKeyTSI(ts, MyIconImageList1.GetImageKeyTSI(ts))
        Next
    End Sub

    ''' <summary>
    ''' The method is called on its parent object; if the parent has no ReferenceDescription tag,
    ''' the grandparent is tried next, and if neither has one nothing happens.
    ''' </summary>
    Private Sub cmsCall_Click(sender As Object, e As EventArgs) Handles cmsCall.Click
        Try
            If Me.TV.SelectedNode IsNot Nothing Then
                Dim methodToCall As ReferenceDescription = DirectCast(TV.SelectedNode.Tag, ReferenceDescription)

                If methodToCall IsNot Nothing AndAlso methodToCall.NodeClass = NodeClass.Method Then
                    Dim methodId As NodeId = methodToCall.NodeId

                    Dim objectToCall As ReferenceDescription = TryCast(TV.SelectedNode.Parent.Tag, ReferenceDescription)
                    If objectToCall Is Nothing Then
                        objectToCall = TryCast(TV.SelectedNode.Parent.Parent.Tag, ReferenceDescription)
                        If objectToCall Is Nothing Then
                            Return
                        End If
                    End If

                    Dim objectId As NodeId = objectToCall.NodeId

                    ' prompt the user for the input arguments.
                    Dim dlg As New Finestre.frmCallMethod()
                    dlg.Show(mSession, objectId, methodId)
                End If
            End If
        Catch ex As Exception
            mOPCClientGUI.Logger.WriteException(ex.ToString(), True)
        End Try
    End Sub

    ''' <summary>
    ''' Collects every variable in the selected subtree and raises a single event, only when at
    ''' least one variable was found.
    ''' </summary>
    Private Sub cmsAggiungiTutte_Click(sender As Object, e As EventArgs) Handles cmsAggiungiTutte.Click
        If TV.SelectedNode IsNot Nothing Then
            Dim references As New List(Of ReferenceDescription)
            Dim selezioni As New List(Of String)
            aggiungiReferences(references, selezioni, TV.SelectedNode)
            If references.Count > 0 Then
                OnConnectsReference(references, selezioni)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks the subtree depth-first. Variables are added as leaves with an empty path, and their
    ''' own children are not visited; every other node class is searched recursively. Expanding
    ''' first makes TV_BeforeExpand browse placeholder children, so nodes that were never opened are
    ''' still searched. An error is logged and stops only the branch where it happened.
    ''' </summary>
    Private Sub aggiungiReferences(references As List(Of ReferenceDescription), selezioni As List(Of String), node As TreeNode)
        Try
            node.Expand()
            Dim reference As ReferenceDescription = DirectCast(node.Tag, ReferenceDescription)
            If reference.NodeId.IsAbsolute Then Return
            If reference.NodeClass = NodeClass.Variable Then
                references.Add(reference)
                selezioni.Add(String.Empty)
            Else
                For Each n As TreeNode In node.Nodes
                    aggiungiReferences(references, selezioni, n)
                Next
            End If
        Catch ex As Exception
            mOPCClientGUI.Logger.WriteError(ex.ToString(), True)
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Read attributes of the node.
    ''' </summary>
    Private Sub readAttributes(idNodo As NodeId, showProperties As Boolean)
        ' A null id, such as when nothing is selected, leaves the grid as it was.
        If NodeId.IsNull(idNodo) Then
            Return
        End If

        ' build list of attributes.
        Dim nodesToRead As New ReadValueIdCollection()

        ' Requests every attribute id the library knows, whatever the node class; attributes that
        ' the node's class lacks come back as BadAttributeIdInvalid and are skipped below.
        For Each attributeId As UInt32 In Attributes.GetIdentifiers()
            Dim nodeToRead As New ReadValueId()
            nodeToRead.NodeId = idNodo
            nodeToRead.AttributeId = attributeId
            nodesToRead.Add(nodeToRead)
        Next

        ' read attributes.
        Dim values As DataValueCollection = Nothing
        Dim diagnosticInfos As DiagnosticInfoCollection = Nothing

        ' A max age of 0 asks for current values, and Neither leaves out timestamps because only
        ' values and status codes are shown.
        mSession.Read(Nothing, 0, TimestampsToReturn.Neither, nodesToRead, values, diagnosticInfos)

        ' These checks make sure the results match the request one for one, so values(ii) answers
        ' nodesToRead(ii) in the loop below.
        ClientBase.ValidateResponse(values, nodesToRead)
        ClientBase.ValidateDiagnosticInfos(diagnosticInfos, nodesToRead)

        mAttributeInfoList.Clear()
        ' Redrawing is paused while rows are rebuilt, and the Finally block resumes it even when
        ' reading or rendering fails.
        grdAtt.BeginUpdate()
        Try
            For ii As Int32 = 0 To values.Count - 1

                ' skip attributes which are not supported.
                If StatusCode.IsBad(values(ii).StatusCode) AndAlso values(ii).StatusCode = StatusCodes.BadAttributeIdInvalid Then
                    Continue For
                End If

                ' display the value.
                Dim attributeId As UInt32 = nodesToRead(ii).AttributeId

                ' The name and declared type come from the attribute id; the declared type is
                ' replaced below whenever a non-null value is read.
                Dim ai As New AttributeInfo(Attributes.GetBrowseName(attributeId))
                ai.StringType = Attributes.GetBuiltInType(attributeId).ToString()
                If Attributes.GetValueRank(attributeId) >= 0 Then
                    ai.StringType = "Array of" + ai.StringType
                End If

                If (StatusCode.IsBad(values(ii).StatusCode)) Then
                    ai.StringValue = values(ii).StatusCode.ToString()
                Else
                    ' For a non-null value, the type shown comes from the value's own type info
                    ' instead of the attribute's declared type.
                    Dim valoreVariant As [Variant] = values(ii).WrappedValue
                    If Not (valoreVariant = [Variant].Null) Then
                        ai.StringType = FormUtils.TypeInfoToString(valoreVariant.TypeInfo)
                        Dim value As Object = valoreVariant.Value
                        Dim tipoExtension As String = String.Empty
                        ' An ExtensionObject shows the class name of its body. For an array, only
                        ' the first element is checked, so an array of ExtensionObjects shows as
                        ' "Array of" plus the first body's class name; empty arrays keep the type
                        ' info text.
                        If TypeOf value Is ExtensionObject Then
                            tipoExtension += DirectCast(value, ExtensionObject).Body.[GetType]().Name
                        ElseIf TypeOf value Is Array Then
                            Dim valori As Array = valoreVariant.Value
                            If valori.Length > 0 Then
                                value = valori.GetValue(0)
                                If TypeOf value Is ExtensionObject Then
                                    tipoExtension = "Array of " & DirectCast(value, ExtensionObject).Body.[GetType]().Name
                                End If
                            End If
                        End If
                        If tipoExtension.IsNotEmptyOrWhiteSpace Then
                            ai.StringType = tipoExtension
                        End If
                        ai.StringValue = FormUtils.AttributeToString(mSession, attributeId, valoreVariant)
                        ' At level 0, only the Value attribute row can be selected; all other
                        ' attribute rows stay unselectable.
                        ai.Selezionabile = (attributeId = Attributes.Value)

                    End If
                End If

                ' NodeToRead and DataValue are stored before addSottoAttributi runs, because it
                ' reads both.
                ai.NodeToRead = nodesToRead(ii)
                ai.DataValue = values(ii)
                mAttributeInfoList.Add(ai)
                ' Sub-rows are added right after their parent, which keeps the
                ' parent-then-children order that createTree's nesting depends on.
                addSottoAttributi(ai)
            Next

            ' fetch any properties.
            If showProperties Then
                ' Property rows are added after all attribute rows, at level 0.
                readProperties(idNodo)
            End If

            createTree()
        Finally
            grdAtt.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Browses forward HasProperty references, Variable targets only, and reads the Value of each;
    ''' each read request's Handle carries its ReferenceDescription so the result can be named.
    ''' </summary>
    Private Sub readProperties(idNodo As NodeId)
        ' browse for references.
        Dim nodesToBrowse As New BrowseDescriptionCollection()

        Dim nodeToBrowse = New BrowseDescription()
        nodeToBrowse.NodeId = idNodo
        nodeToBrowse.BrowseDirection = BrowseDirection.Forward
        nodeToBrowse.ReferenceTypeId = ReferenceTypeIds.HasProperty
        nodeToBrowse.IncludeSubtypes = True
        nodeToBrowse.NodeClassMask = CUInt(NodeClass.Variable)
        nodeToBrowse.ResultMask = CUInt(BrowseResultMask.All)

        nodesToBrowse.Add(nodeToBrowse)

        ' fetch references from the server.
        Dim references As ReferenceDescriptionCollection = ClientUtility.Browse(mSession, View, nodesToBrowse, False)

        ' process results.
        Dim nodesToRead As New ReadValueIdCollection()

        If references IsNot Nothing Then
            For ii As Int32 = 0 To references.Count - 1
                Dim reference As ReferenceDescription = references(ii)

                If Not reference.NodeId.IsAbsolute Then
                    Dim nodeToRead = New ReadValueId()
                    nodeToRead.NodeId = CType(reference.NodeId, NodeId)
                    nodeToRead.AttributeId = Attributes.Value
                    nodeToRead.Handle = reference
                    nodesToRead.Add(nodeToRead)
                End If
            Next
        End If

        ' check if nothing to do.
        If nodesToRead.Count = 0 Then
            ' A node with no local properties adds no rows and makes no Read call.
            Return
        End If

        ' read attributes.
        Dim values As DataValueCollection = Nothing
        Dim diagnosticInfos As DiagnosticInfoCollection = Nothing

        mSession.Read(Nothing, 0, TimestampsToReturn.Neither, nodesToRead, values, diagnosticInfos)

        ClientBase.ValidateResponse(values, nodesToRead)
        ClientBase.ValidateDiagnosticInfos(diagnosticInfos, nodesToRead)

        For ii As Int32 = 0 To values.Count - 1
            ' The Handle set above maps each result back to its property reference, based on the
            ' one-for-one order checked just before.
            Dim reference As ReferenceDescription = TryCast(nodesToRead(ii).Handle, ReferenceDescription)
            Dim infoTipo As TypeInfo = TypeInfo.Construct(values(ii).Value)

            ' add a AttributeInfo.
            Dim ai As New AttributeInfo(reference.ToString)
            ' The type shown is taken from the value that was read, not from the property's
            ' declared type.
            ai.StringType = infoTipo.BuiltInType.ToString()
            If infoTipo.ValueRank >= 0 Then
                ai.StringType = "Array of" + ai.StringType
            End If


            If StatusCode.IsBad(values(ii).StatusCode) Then
                ai.StringValue = values(ii).StatusCode.ToString()
            Else
                ai.StringValue = values(ii).WrappedValue.ToString()
            End If
            ai.NodeToRead = (DirectCast(nodesToRead(ii), ReadValueId))
            ai.DataValue = values(ii)
            ' Property rows stay at level 0 with Selezionabile False, so they are not highlighted,
            ' and double-clicking them adds nothing.
            mAttributeInfoList.Add(ai)
        Next

    End Sub

    ''' <summary>
    ''' Adds rows one level below a top-level attribute. NodeId-like, qualified-name and
    ''' localized-text values are split into their fields, and those rows are selectable only under
    ''' the Value attribute. Any other Value content goes to addSottoAttributiValue.
    ''' </summary>
    Private Sub addSottoAttributi(parent As AttributeInfo)
        If parent.DataValue IsNot Nothing AndAlso parent.DataValue.Value IsNot Nothing Then
            Dim value As Object = parent.DataValue.Value
            Dim selezionabile As Boolean = parent.NodeToRead.AttributeId = Attributes.Value
            ' Select Case True runs only the first Case whose condition is True, so the order of
            ' the type tests decides which one is used.
            Select Case True
                Case TypeOf value Is ExpandedNodeId
                    Dim v As ExpandedNodeId = value
                    addAttributeInfo(v, parent.Level + 1, selezionabile)
                Case TypeOf value Is NodeId
                    Dim v As NodeId = value
                    addAttributeInfo(v, parent.Level + 1, selezionabile)
                Case TypeOf value Is QualifiedName
                    Dim v As QualifiedName = value
                    addAttributeInfo(v, parent.Level + 1, selezionabile)
                Case TypeOf value Is LocalizedText
                    Dim v As LocalizedText = value
                    addAttributeInfo(v, parent.Level + 1, selezionabile)
                Case parent.NodeToRead.AttributeId = Attributes.Value _
                        AndAlso parent.DataValue IsNot Nothing AndAlso parent.DataValue.Value IsNot Nothing
                    ' Other attributes with other value types add no sub-rows.
                    addSottoAttributiValue(parent.DataValue.Value, parent.Level + 1)
            End Select
        End If
    End Sub


    ''' <summary>
    ''' Takes a value apart recursively. An ExtensionObject is replaced by its Body at the same
    ''' level, an IEncodeable gets one row per public property, and an array gets one row per
    ''' element. Any other scalar adds nothing.
    ''' </summary>
    Private Sub addSottoAttributiValue(value As Object, level As Integer)
        Select Case True
            Case TypeOf value Is ExpandedNodeId
                Dim v As ExpandedNodeId = value
                addAttributeInfo(v, level, True)
            Case TypeOf value Is NodeId
                Dim v As NodeId = value
                addAttributeInfo(v, level, True)
            Case TypeOf value Is QualifiedName
                Dim v As QualifiedName = value
                addAttributeInfo(v, level, True)
            Case TypeOf value Is LocalizedText
                Dim v As LocalizedText = value
                addAttributeInfo(v, level, True)
            ' This is tested before IEncodeable, so the wrapper is unwrapped instead of being
            ' reflected over.
            Case TypeOf value Is ExtensionObject
                Dim v As ExtensionObject = value
                If v IsNot Nothing Then
                    addSottoAttributiValue(v.Body, level)
                End If
            Case TypeOf value Is IEncodeable
                Dim v As IEncodeable = value
                ' Each property is handled by the IEncodeable overload, which skips properties
                ' that have no data-member name.
                For Each prop As System.Reflection.PropertyInfo In v.[GetType]().GetProperties()
                    addAttributeInfo(v, prop, level)
                Next
            Case TypeOf value Is Array
                Dim v As Array = value
                addAttributeInfo(v, level)
        End Select
    End Sub

    ''' <summary>
    ''' Adds four rows in a fixed order. For example, ns=2;s=Motor gives NamespaceIndex 2 (UInt16),
    ''' Identifier Type String, Identifier Motor (String), and an empty NamespaceUri.
    ''' </summary>
    Private Sub addAttributeInfo(value As ExpandedNodeId, level As Integer, isValue As Boolean)
        Dim name As String = String.Empty
        Dim StringValue As String = String.Empty
        Dim StringType As String = String.Empty
        Dim ai As AttributeInfo
        For ii As Integer = 0 To 3
            Select Case ii
                Case 0
                    name = "NamespaceIndex"
                    StringValue = value.NamespaceIndex.ToString
                    StringType = value.NamespaceIndex.[GetType]().Name
                Case 1
                    name = "Identifier Type"
                    StringValue = value.IdType.ToString
                    StringType = value.IdType.[GetType]().Name
                Case 2
                    name = "Identifier"
                    StringValue = value.Identifier.ToString
                    StringType = value.Identifier.[GetType]().Name
                Case 3
                    name = "NamespaceUri"
                    ' An empty or whitespace URI is shown as an empty string.
                    If value.NamespaceUri.IsEmptyOrWhiteSpace Then StringValue = String.Empty Else StringValue = value.NamespaceUri
                    StringType = "String"
            End Select
            ai = New AttributeInfo(name) With {.StringValue = StringValue, .StringType = StringType, .Level = level, .Selezionabile = isValue}
            mAttributeInfoList.Add(ai)
        Next
    End Sub

    ''' <summary>
    ''' Adds three rows; for example, i=85 gives NamespaceIndex 0, Identifier Type Numeric, and
    ''' Identifier 85 with the identifier's runtime type name.
    ''' </summary>
    Private Sub addAttributeInfo(value As NodeId, level As Integer, isValue As Boolean)
        Dim name As String = String.Empty
        Dim StringValue As String = String.Empty
        Dim StringType As String = String.Empty
        Dim ai As AttributeInfo
        For ii As Integer = 0 To 2
            Select Case ii
                Case 0
                    name = "NamespaceIndex"
                    StringValue = value.NamespaceIndex.ToString
                    StringType = value.NamespaceIndex.[GetType]().Name
                Case 1
                    name = "Identifier Type"
                    StringValue = value.IdType.ToString
                    StringType = value.IdType.[GetType]().Name
                Case 2
                    name = "Identifier"
                    StringValue = value.Identifier.ToString
                    StringType = value.Identifier.[GetType]().Name
            End Select
            ai = New AttributeInfo(name) With {.StringValue = StringValue, .StringType = StringType, .Level = level, .Selezionabile = isValue}
            mAttributeInfoList.Add(ai)
        Next
    End Sub

    ''' <summary>
    ''' Adds two rows, the namespace index and the name text.
    ''' </summary>
    Private Sub addAttributeInfo(value As QualifiedName, level As Integer, isValue As Boolean)
        Dim name As String = String.Empty
        Dim StringValue As String = String.Empty
        Dim StringType As String = String.Empty
        Dim ai As AttributeInfo
        For ii As Integer = 0 To 1
            Select Case ii
                Case 0
                    name = "NamespaceIndex"
                    StringValue = value.NamespaceIndex.ToString
                    StringType = value.NamespaceIndex.[GetType]().Name
                Case 1
                    name = "Name"
                    StringValue = value.Name
                    StringType = value.Name.[GetType].Name
            End Select
            ai = New AttributeInfo(name) With {.StringValue = StringValue, .StringType = StringType, .Level = level, .Selezionabile = isValue}
            mAttributeInfoList.Add(ai)
        Next
    End Sub

    ''' <summary>
    ''' Adds two rows, both typed as String: the locale and the text.
    ''' </summary>
    Private Sub addAttributeInfo(value As LocalizedText, level As Integer, isValue As Boolean)
        Dim name As String = String.Empty
        Dim StringValue As String = String.Empty
        Dim StringType As String = String.Empty
        Dim ai As AttributeInfo
        For ii As Integer = 0 To 1
            Select Case ii
                Case 0
                    name = "Locale"
                    StringValue = value.Locale
                    StringType = "String"
                Case 1
                    name = "Text"
                    StringValue = value.Text
                    StringType = "String"
            End Select
            ai = New AttributeInfo(name) With {.StringValue = StringValue, .StringType = StringType, .Level = level, .Selezionabile = isValue}
            mAttributeInfoList.Add(ai)
        Next
    End Sub

    ''' <summary>
    ''' Adds one row for a reflected property of a structured value, plus one row per element when
    ''' the property is an array. Element contents are nested one level deeper.
    ''' </summary>
    Private Sub addAttributeInfo(value As IEncodeable, prop As Reflection.PropertyInfo, level As Integer)
        Dim name As String = Opc.Ua.Utils.GetDataMemberName(prop)
        ' Properties for which GetDataMemberName gives no name are skipped entirely.
        If Not name.IsEmptyOrWhiteSpace Then
            ' at attributeType of 'Variant' can be unbox
            Dim valore As Object = Nothing
            ' GetAccessors also returns the setter, whose return type is Void, so only the getter
            ' is invoked.
            For Each item In prop.GetAccessors()
                If Not item.ReturnType Is prop.PropertyType Then
                    Continue For
                End If
                valore = item.Invoke(value, Nothing)
            Next
            ' A Variant is unwrapped so that the row shows the value inside it.
            If TypeOf valore Is [Variant] Then
                valore = DirectCast(valore, [Variant]).Value
            End If
            Dim selezionabile As Boolean = True
            Dim nomeTipo As String = prop.PropertyType.Name
            Dim stringValue As String = String.Empty
            If valore IsNot Nothing Then
                stringValue = valore.ToString
            End If
            Dim nomeSubTipo As String = String.Empty
            ' RemoveRight(2) strips the trailing "[]" from the type name; for example, an Int32[]
            ' with 3 elements shows type "Array of Int32" and value "Int32[3]".
            If prop.PropertyType.IsArray Then
                nomeSubTipo = nomeTipo.RemoveRight(2)
                stringValue = nomeSubTipo & "[{0}]".FormatWith(If(valore Is Nothing, 0, DirectCast(valore, Array).Length))
                nomeTipo = "Array of " & nomeSubTipo
            End If
            Dim ai As New AttributeInfo() With {.Name = name, .StringValue = stringValue, .StringType = nomeTipo, .Level = level, .AttributeValue = valore, .Selezionabile = selezionabile}
            mAttributeInfoList.Add(ai)
            ' Element rows go at level + 1 and their contents at level + 2; structured elements
            ' are not selectable themselves, but their sub-rows are.
            If prop.PropertyType.IsArray AndAlso valore IsNot Nothing Then
                Dim elements As Array = DirectCast(valore, Array)
                For ii As Integer = 0 To elements.Length - 1
                    Dim element As Object = elements.GetValue(ii)
                    Dim ai2 As New AttributeInfo() With {.Name = "[{0}]".FormatWith(ii), .StringValue = element.ToString, .StringType = nomeSubTipo, .Level = level + 1, .AttributeValue = element, .Selezionabile = Not TypeOf element Is IEncodeable}
                    ai = ai2
                    mAttributeInfoList.Add(ai)
                    addSottoAttributiValue(element, level + 2)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds one row per array element at the given level, with each element's contents one level
    ''' deeper. The default type name is the array type without "[]".
    ''' </summary>
    Private Sub addAttributeInfo(value As Array, level As Integer)
        Dim name As String = value.[GetType]().Name.RemoveRight(2)
        Dim eSelezionabilePiuInterno As Boolean = True
        Dim element As Object
        For ii As Integer = 0 To value.Length - 1
            element = value.GetValue(ii)
            ' Only element 0 is checked: if it is an ExtensionObject, every element row uses its
            ' body's class name and all element rows become unselectable, while their expanded
            ' contents can still be selected.
            If ii = 0 AndAlso TypeOf element Is ExtensionObject Then
                name = DirectCast(element, ExtensionObject).Body.[GetType]().Name
                eSelezionabilePiuInterno = False
            End If

            Dim ai As New AttributeInfo() With {.Name = "[{0}]".FormatWith(ii), .StringValue = element.ToString, .StringType = name, .Level = level, .AttributeValue = element, .Selezionabile = eSelezionabilePiuInterno}
            mAttributeInfoList.Add(ai)
            addSottoAttributiValue(element, level + 1)
        Next
    End Sub


    Private Sub createTree()
        ' Setting the row count to the fixed count removes all data rows from the previous
        ' selection before the list is drawn again.
        grdAtt.Rows.Count = Me.grdAtt.Rows.Fixed
        For Each attributeInfo As AttributeInfo In mAttributeInfoList
            addNode(attributeInfo)
        Next
    End Sub


    ''' <summary>
    ''' Each row is an outline node at the attribute's Level, and UserData keeps the AttributeInfo
    ''' so the double-click handler can rebuild the path by walking Node.Parent.
    ''' </summary>
    Private Sub addNode(a As AttributeInfo)
        With grdAtt.Rows.Add
            .IsNode = True
            .Node.Level = a.Level
            .Item(0) = a.Name
            .Item(1) = a.StringValue
            .Item(2) = a.StringType
            .UserData = a
            If a.Selezionabile Then
                .Style = mStileValore
            End If
        End With
    End Sub

    Private Sub grdAtt_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles grdAtt.MouseDoubleClick
        With grdAtt
            ' se il click non avviene sulla riga che c'è già selezionata allora considera quella che ci è sotto il mouse
            .Focus()
            Dim hti As C1.Win.C1FlexGrid.HitTestInfo = .HitTest(e.X, e.Y)
            ' A double-click on a data row outside the current selection moves the current cell
            ' there, so the row under the pointer is the one used.
            If hti.Row >= .Rows.Fixed Then
                If Not .Selection.ContainsRow(hti.Row) Then
                    .Col = hti.Column
                    .Row = hti.Row
                End If
            End If


            Dim ai As AttributeInfo = Nothing
            Dim r As C1.Win.C1FlexGrid.Row = Nothing
            If .Row > .Rows.Fixed Then
                r = .Rows(.Row)
                ai = r.UserData
            End If
            If ai IsNot Nothing Then
                If ai.Selezionabile Then
                    ' A level-0 selectable row is the Value attribute itself, so the whole
                    ' variable is added with an empty path.
                    If ai.Level = 0 Then
                        aggiungiReference(TV.SelectedNode, String.Empty)
                    Else
                        Dim attributi As New List(Of AttributeInfo)
                        attributi.Add(ai)
                        ' Walks up through the parent rows to level 0, inserting each at the
                        ' front, so the list runs from the top-level attribute down to the clicked
                        ' row.
                        Do
                            If r Is Nothing Then
                                Exit Do
                            End If
                            r = r.Node.Parent.Row
                            attributi.Insert(0, r.UserData)
                        Loop Until r.Node.Level = 0
                        ' Skips the top-level row and joins the remaining names with "|"; for
                        ' example, clicking Name under element [0] of the Value gives "[0]|Name".
                        Dim selezione As String = attributi(1).Name
                        For ii As Integer = 2 To attributi.Count - 1
                            selezione &= "|" & attributi(ii).Name

                        Next
                        ' The path is sent together with the reference of the node selected in TV,
                        ' whose attributes are the ones shown in the grid.
                        aggiungiReference(TV.SelectedNode, selezione)
                    End If
                End If
            End If


        End With
    End Sub

End Class
End Namespace
