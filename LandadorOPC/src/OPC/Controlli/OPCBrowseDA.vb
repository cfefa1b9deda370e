' A tree view that lets the user browse an OPC DA server's address space lazily and hands chosen
' item IDs to the host through the ConnectsTags event. UpdateOPCServerList installs one server
' root node with a placeholder child; expanding a node calls browse, which positions a fresh
' browser, fills branch and leaf children and marks the node expanded so it is not browsed again.
' Double-clicking an item or property reports that single ID, while AddAllTags and AddBranchTags
' walk the server namespace recursively with their own browser and report every leaf ID found.
' COMExceptions from browsing are raised as the Error event instead of propagating. mClicks, set
' on mouse down, lets the expand and collapse handlers suppress the toggle a double click would
' cause on item and property nodes.
Namespace OPC.Controlli
Partial Public Class OPCBrowseDA

    Private Enum TipiNodo
        Server
        Item
        [Property]
        Cartella
    End Enum

    Private Class BrowserNode
        Inherits TreeNode
        ''' <summary>
        ''' Becomes True once children have been filled from the server, so later expansions skip
        ''' browsing; leaves are set True at creation because their property children are added
        ''' then.
        ''' </summary>
        Public Espanso As Boolean = False
        Public Tipo As TipiNodo
        ''' <summary>
        ''' Fully qualified server ID; for branches it falls back to the display name when GetItemID
        ''' fails.
        ''' </summary>
        Public ItemID As String = String.Empty

        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub
        Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
            MyBase.New(text, imageIndex, selectedImageIndex)
        End Sub
    End Class

    Public Event ConnectsTags(ByVal itemIDs As List(Of String))
    Public Event [Error](ByVal ex As System.Runtime.InteropServices.COMException)

    ''' <summary>
    ''' Click count of the latest mouse down, read by BeforeExpand and BeforeCollapse to recognise
    ''' the second click of a double click.
    ''' </summary>
    Private mClicks As Integer

    Private mServer As DA.OPCServerDA
    Public Sub Clear()
        mServer = Nothing
        tv.Nodes.Clear()
    End Sub

    Public Sub UpdateOPCServerList(ByVal server As DA.OPCServerDA)
        UpdateOPCServerList(server, True)
    End Sub

    Public Sub UpdateOPCServerList(ByVal server As DA.OPCServerDA, ByVal forceUpdate As Boolean)
        ' Compares by reference; the one-argument overload passes forceUpdate True, so it always
        ' rebuilds the tree.
        If Not server Is mServer OrElse forceUpdate Then
            Clear()
            mServer = server
            Dim mNodoServer As String
            If mServer.ServerNode = String.Empty Then
                mNodoServer = "[" & Risorse.TestiDLL.PCLocale & "] "
            Else
                mNodoServer = "[" & mServer.ServerNode & "] "
            End If
            Dim n As New BrowserNode(mNodoServer & mServer.ServerNameProgID, 0, 0)
            n.Tipo = TipiNodo.Server
            ' Placeholder child so the tree draws an expander; browse clears it before adding real
            ' children.
            n.Nodes.Add("Fake")
            tv.Nodes.Add(n)
        End If
    End Sub

    Private Sub tv_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv.BeforeExpand
        Dim n As BrowserNode = CType(e.Node, BrowserNode)
        ' On a double click the toggle is cancelled for items and properties so the DoubleClick
        ' handler can report the tag instead.
        If (mClicks = 2) AndAlso (n.Tipo = TipiNodo.Item Or n.Tipo = TipiNodo.Property) Then
            e.Cancel = True
            Exit Sub
        End If
        If Not n.Espanso Then
            ' browse returns True on failure, which cancels the expansion.
            e.Cancel = browse(n)
        End If
    End Sub

    Private Sub tv_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv.BeforeCollapse
        Dim n As BrowserNode = CType(e.Node, BrowserNode)
        If (mClicks = 2) AndAlso (n.Tipo = TipiNodo.Item Or n.Tipo = TipiNodo.Property) Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Returns the node texts from the first level below the server down to the node, excluding the
    ''' server. Example: "Tank" under "Area1" under the server has Level 2, giving path(0)="Area1",
    ''' path(1)="Tank".
    ''' </summary>
    Private Function getPathNodo(ByVal nodo As BrowserNode) As String()
        Dim path(nodo.Level - 1) As String
        Dim livello As Integer
        For livello = nodo.Level - 1 To 0 Step -1
            path(livello) = nodo.Text
            nodo = CType(nodo.Parent, BrowserNode)
        Next
        Return path
    End Function

    Private Function browse(ByVal nodo As BrowserNode) As Boolean
        Dim browser As DA.OPCBrowserDA = Nothing
        ' Returns before clearing, so the placeholder stays and a later expansion can retry.
        If mServer Is Nothing OrElse Not mServer.Connected Then Return True
        Cursor.Current = Cursors.WaitCursor
        nodo.TreeView.BeginUpdate()
        nodo.Nodes.Clear()
        Try
            browser = mServer.CreateBrowser
            Dim i As Integer
            ' In a flat namespace no branches are listed and only the leaves at the browser's
            ' position are added.
            If browser.Organization = DA.OPC_NAMESPACE_TYPE.HIERARCHIAL Then
                browser.MoveToRoot()
                If nodo.Tipo = TipiNodo.Cartella Then
                    ' Folders directly under the server need a single MoveDown; deeper folders are
                    ' reached by the full path from the root.
                    If CType(nodo.Parent, BrowserNode).Tipo = TipiNodo.Server Then
                        browser.MoveDown(nodo.Text)
                    Else
                        Dim mPath() As String = getPathNodo(nodo)
                        browser.MoveTo(mPath)
                    End If
                End If
                Dim namesBranchs As List(Of String) = browser.GetBranch
                For i = 0 To namesBranchs.Count - 1
                    Dim nBranch As New BrowserNode(namesBranchs(i), 3, 3)
                    nBranch.Tipo = TipiNodo.Cartella
                    Try
                        nBranch.ItemID = browser.GetItemID(namesBranchs(i))
                    Catch ex As Exception
                        nBranch.ItemID = namesBranchs(i)
                    End Try
                    nBranch.Nodes.Add("Fake")
                    nodo.Nodes.Add(nBranch)
                Next
            End If
            Dim namesLeafs As List(Of String) = browser.GetLeaf
            Dim j As Integer
            For i = 0 To namesLeafs.Count - 1
                Dim nLeaf As New BrowserNode(namesLeafs(i), 1, 1)
                nLeaf.Tipo = TipiNodo.Item
                nLeaf.ItemID = browser.GetItemID(namesLeafs(i))
                ' Properties and lookup results are paired by index j, so LookupItemIDs must
                ' return one entry per requested property in the same order; only entries with
                ' Error 0 become property nodes.
                Dim properties As List(Of DA.OPCProperty) = mServer.QueryAvailableProperties(nLeaf.ItemID)
                Dim infoProperties As List(Of DA.OPCPropertyItemID) = mServer.LookupItemIDs(nLeaf.ItemID, properties)
                For j = 0 To infoProperties.Count - 1
                    If infoProperties(j).Error = 0 Then
                        Dim nProperty As New BrowserNode(properties(j).Description, 2, 2)
                        nProperty.Tipo = TipiNodo.Property
                        nProperty.ItemID = infoProperties(j).ItemID
                        nLeaf.Nodes.Add(nProperty)
                    End If
                Next
                ' Marking the leaf expanded keeps a later expansion from browsing it as if it were
                ' a folder.
                nLeaf.Espanso = True
                nodo.Nodes.Add(nLeaf)
            Next
            nodo.Espanso = True
            Return False
        Catch ex As System.Runtime.InteropServices.COMException
            RaiseEvent [Error](ex)
            ' The node is left cleared with Espanso still False, so the next expansion browses
            ' again.
            Return True
        Finally
            If Not browser Is Nothing Then
                browser.Dispose()
            End If
            ' Balances BeginUpdate on both the success and failure paths.
            nodo.TreeView.EndUpdate()
            Cursor.Current = Cursors.Default
        End Try
    End Function

    Private Sub tv_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tv.DoubleClick
        Dim sn As BrowserNode = CType(tv.SelectedNode, BrowserNode)
        If sn Is Nothing Then Return
        If (sn.Tipo = TipiNodo.Item) OrElse (sn.Tipo = TipiNodo.Property) Then
            Dim tags As New List(Of String)
            tags.Add(sn.ItemID)
            RaiseEvent ConnectsTags(tags)
        End If
    End Sub

    Private Sub tv_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tv.MouseDown
        mClicks = e.Clicks
        ' SelectedNode, used by DoubleClick and AddBranchTags, is set to the node under the
        ' pointer for any mouse button.
        Dim n As TreeNode = tv.GetNodeAt(e.X, e.Y)
        If Not n Is Nothing Then tv.SelectedNode = n
    End Sub

    ''' <summary>
    ''' Collects item IDs from the tree itself, browsing unexpanded folders through browse and
    ''' recursing into child folders and the server node.
    ''' </summary>
    Private Sub addItemIDs(ByVal list As List(Of String), ByVal node As BrowserNode)
        If node Is Nothing Then Exit Sub
        Select Case node.Tipo
            Case TipiNodo.Item, TipiNodo.Property
                'non dovrebbe mai avvenire
            Case TipiNodo.Server, TipiNodo.Cartella
                If Not node.Espanso Then browse(node)
                Dim child As BrowserNode
                For Each child In node.Nodes
                    Select Case child.Tipo
                        Case TipiNodo.Item
                            list.Add(child.ItemID)
                        Case TipiNodo.Property
                            'non dovrebbe mai avvenire
                        Case TipiNodo.Server, TipiNodo.Cartella
                            addItemIDs(list, child)
                    End Select
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Unlike addItemIDs, positions a new browser at the node and walks the server namespace via
    ''' getItemsIDs, leaving the tree untouched.
    ''' </summary>
    Private Sub addItemIDs2(ByVal list As List(Of String), ByVal node As BrowserNode)
        If node Is Nothing Then Exit Sub
        Select Case node.Tipo
            Case TipiNodo.Item, TipiNodo.Property
                'non dovrebbe mai avvenire
            Case TipiNodo.Server, TipiNodo.Cartella
                Dim browser As DA.OPCBrowserDA = Nothing
                ' When disconnected the list stays empty, so the calling method raises no
                ' ConnectsTags.
                If mServer Is Nothing OrElse Not mServer.Connected Then Exit Sub
                Try
                    browser = mServer.CreateBrowser
                    If browser.Organization = DA.OPC_NAMESPACE_TYPE.HIERARCHIAL Then
                        browser.MoveToRoot()
                        If node.Tipo = TipiNodo.Cartella Then
                            If CType(node.Parent, BrowserNode).Tipo = TipiNodo.Server Then
                                browser.MoveDown(node.Text)
                            Else
                                Dim mPath() As String = getPathNodo(node)
                                browser.MoveTo(mPath)
                            End If
                        End If
                    End If
                    getItemsIDs(list, browser)
                Catch ex As System.Runtime.InteropServices.COMException
                    RaiseEvent [Error](ex)
                Finally
                    If Not browser Is Nothing Then
                        browser.Dispose()
                    End If
                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Depth-first walk from the browser's current position; MoveUp after each recursive call
    ''' restores the position so the next sibling's MoveDown is relative to the same branch.
    ''' </summary>
    Private Sub getItemsIDs(ByVal list As List(Of String), ByVal browser As DA.OPCBrowserDA)
        If browser.Organization = DA.OPC_NAMESPACE_TYPE.HIERARCHIAL Then
            Dim namesBranchs As List(Of String) = browser.GetBranch
            Dim i As Integer
            For i = 0 To namesBranchs.Count - 1
                browser.MoveDown(namesBranchs(i))
                getItemsIDs(list, browser)
                browser.MoveUp()
            Next
        End If
        Dim namesLeafs As List(Of String) = browser.GetLeaf
        Dim j As Integer
        For j = 0 To namesLeafs.Count - 1
            list.Add(browser.GetItemID(namesLeafs(j)))
        Next
    End Sub

    Public Sub AddAllTags()
        If tv.Nodes.Count > 0 Then
            Dim mItemIDs As New List(Of String)
            ' Node 0 is the server node, so the whole namespace from the root is collected.
            addItemIDs2(mItemIDs, CType(tv.Nodes(0), BrowserNode))
            If mItemIDs.Count > 0 Then
                RaiseEvent ConnectsTags(mItemIDs)
            End If
        End If
    End Sub

    Public Sub AddBranchTags()
        If tv.Nodes.Count > 0 Then
            Dim mItemIDs As New List(Of String)
            Dim nodo As BrowserNode = CType(tv.SelectedNode, BrowserNode)
            If nodo Is Nothing Then Exit Sub
            ' Climbs to the containing folder: an item's parent is a folder or the server, a
            ' property's grandparent is. Example: selecting a property of a leaf in "Tank"
            ' collects every ID under "Tank" recursively.
            Select Case nodo.Tipo
                Case TipiNodo.Item
                    nodo = CType(nodo.Parent, BrowserNode)
                Case TipiNodo.Property
                    nodo = CType(nodo.Parent.Parent, BrowserNode)
            End Select
            addItemIDs2(mItemIDs, nodo)
            If mItemIDs.Count > 0 Then
                RaiseEvent ConnectsTags(mItemIDs)
            End If
        End If
    End Sub

End Class
End Namespace
