' A Windows Forms user control that shows an OPC Alarms & Events server as a tree and reports the
' chosen source names through the ConnectsSources event. UpdateOPCServerList creates two roots:
' one for the area hierarchy and one for event categories. Each root gets a placeholder child so
' it can be expanded. Children are loaded only when a node is first expanded: area nodes go
' through browse, which positions a server browser and calls getAreas, getConditions and
' getSubConditions, while the events root is filled by addEvents. Double-click, AddAllTags and
' AddBranchTags collect ItemIDs from the loaded or newly browsed tree, and COM failures during
' browsing are reported through the Error event.
Namespace OPC.Controlli
    Public Class OPCBrowseAE
        Inherits UserControl

        ''' <summary>
        ''' Raised by double-click, AddAllTags and AddBranchTags with qualified area or source names
        ''' (or the short name when qualification failed); the array never reaches handlers empty.
        ''' </summary>
        Public Event ConnectsSources(ByVal ItemIDs() As String)
        Public Event [Error](ex As System.Runtime.InteropServices.COMException)

        ''' <summary>
        ''' Click count of the last mouse-down, stored by tv_MouseDown so the expand and collapse
        ''' handlers can tell that a double-click is toggling the node.
        ''' </summary>
        Private mClicks As Int32

        Private Enum TipiNodo
            Server = 0
            Source = 1
            Condition = 2
            Area = 3
            SubCondition = 4
        End Enum

        ''' <summary>
        ''' Espanso true means the node's children are already loaded or it is a leaf, so expanding
        ''' it never queries the server again. Tipo drives browsing and collecting, and
        ''' IsAreaOrSource separates the area hierarchy from the event-category tree.
        ''' </summary>
        Private Class BrowserNode
            Inherits TreeNode
            Public Espanso As Boolean = False
            Public Tipo As TipiNodo
            Public ItemID As String = String.Empty
            Public IsAreaOrSource As Boolean
            Public Sub New(ByVal text As String)
                MyBase.New(text)
            End Sub
            Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal selectedImageIndex As Integer)
                MyBase.New(text, imageIndex, selectedImageIndex)
            End Sub
        End Class

        ''' <summary>
        ''' Nothing after Clear; browse then refuses every expansion.
        ''' </summary>
        Private mServer As Landador.OPC.AE.OPCServerAE

        Public Sub Clear()
            mServer = Nothing
            tv.Nodes.Clear()
        End Sub

        Public Sub UpdateOPCServerList(ByVal server As OPC.AE.OPCServerAE)
            UpdateOPCServerList(server, True)
        End Sub

        ''' <summary>
        ''' Rebuilds only when a different server instance is passed or forceUpdate is set; the
        ''' one-argument overload always forces.
        ''' </summary>
        Public Sub UpdateOPCServerList(ByVal server As OPC.AE.OPCServerAE, ByVal forceUpdate As Boolean)
            If server IsNot mServer OrElse forceUpdate Then
                Me.Clear()
                mServer = server

                Dim txt As String
                ' An empty ServerNode labels both roots with the local-PC text resource.
                If mServer.ServerNode = String.Empty Then
                    txt = "[" & Risorse.TestiDLL.PCLocale & "] "
                Else
                    txt = "[" & mServer.ServerNode & "] "
                End If

                Dim nodo As BrowserNode
                nodo = New BrowserNode(txt & mServer.ServerNameProgID & " - Areas", 0, 0)
                nodo.IsAreaOrSource = True
                nodo.Tipo = TipiNodo.Server
                ' The placeholder is a plain TreeNode, not a BrowserNode, so the root shows an
                ' expand sign; BeforeExpand removes it before real children are added, and the
                ' OfType filter in addItemIDs never sees it.
                nodo.Nodes.Add("Fake")
                tv.Nodes.Add(nodo)

                nodo = New BrowserNode(txt & mServer.ServerNameProgID & " - Events", 0, 0)
                ' IsAreaOrSource False sends this root to the addEvents branch of BeforeExpand
                ' instead of browse.
                nodo.IsAreaOrSource = False
                nodo.Tipo = TipiNodo.Server
                nodo.Nodes.Add("Fake")
                tv.Nodes.Add(nodo)
            End If
        End Sub

        ''' <summary>
        ''' Adds one group under nodo for eventType, with a node per category. Categories of
        ''' condition type also list their condition names, and every category lists its attribute
        ''' names. Nothing is added when the server reports no categories, and all added nodes are
        ''' marked Espanso.
        ''' </summary>
        Private Sub addEvents(nodo As BrowserNode, eventType As OPC.AE.EventType)
            Dim categories As OPC.AE.Category()
            categories = mServer.queryEventCategories(eventType)
            If categories.Length = 0 Then Exit Sub

            Dim b As BrowserNode
            Dim n As BrowserNode
            Dim cat As OPC.AE.Category

            b = New BrowserNode(eventType.ToString, 0, 0)
            b.IsAreaOrSource = False
            ' Typed Area but with IsAreaOrSource False, so double-click and the browse step in
            ' addItemIDs ignore it.
            b.Tipo = TipiNodo.Area
            b.Espanso = True
            For Each cat In categories
                ' Category nodes leave Tipo at its default, TipiNodo.Server.
                n = New BrowserNode(cat.Name, 2, 2)
                n.Espanso = True
                Dim i As Int32
                Dim AppoNodoCondizione As BrowserNode
                If eventType = OPC.AE.EventType.Condition Then
                    Dim condizioni() As String
                    condizioni = mServer.QueryConditionNames(cat.ID)
                    For i = 0 To condizioni.Length - 1
                        AppoNodoCondizione = New BrowserNode(condizioni(i), 2, 2)
                        AppoNodoCondizione.Tipo = TipiNodo.Condition
                        AppoNodoCondizione.IsAreaOrSource = False
                        AppoNodoCondizione.Espanso = True
                        n.Nodes.Add(AppoNodoCondizione)
                    Next i
                End If
                Dim attr As OPC.AE.Attribute()
                attr = mServer.queryEventAttributes(cat.ID)
                For i = 0 To attr.Length - 1
                    ' Attributes are also typed Condition and differ from conditions only by image
                    ' index 4.
                    AppoNodoCondizione = New BrowserNode(attr(i).Name, 4, 4)
                    AppoNodoCondizione.Tipo = TipiNodo.Condition
                    AppoNodoCondizione.IsAreaOrSource = False
                    AppoNodoCondizione.Espanso = True
                    n.Nodes.Add(AppoNodoCondizione)
                Next
                b.Nodes.Add(n)
            Next cat
            nodo.Nodes.Add(b)
        End Sub
        Private Sub tv_BeforeExpand(sender As Object, e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv.BeforeExpand
            Dim nodo As BrowserNode
            nodo = e.Node

            ' On a double-click (two clicks), source and condition nodes are not toggled, so the
            ' double-click only raises ConnectsSources.
            If mClicks = 2 And (nodo.Tipo = TipiNodo.Source Or nodo.Tipo = TipiNodo.Condition) Then
                e.Cancel = True
                Exit Sub
            End If
            ' Once loaded, a node re-expands with the children it already has.
            If nodo.Espanso = False Then
                If nodo.IsAreaOrSource Then
                    ' branch tags
                    e.Cancel = Me.browse(nodo)
                Else
                    ' Espanso is never set on the events root, so each expansion clears and
                    ' rebuilds its three groups.
                    nodo.Nodes.Clear()
                    addEvents(nodo, OPC.AE.EventType.Simple)
                    addEvents(nodo, OPC.AE.EventType.Tracking)
                    addEvents(nodo, OPC.AE.EventType.Condition)
                End If
            End If
        End Sub
        Private Sub tv_BeforeCollapse(sender As Object, e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tv.BeforeCollapse
            Dim nodo As BrowserNode
            nodo = e.Node

            If mClicks = 2 And (nodo.Tipo = TipiNodo.Source Or nodo.Tipo = TipiNodo.Condition) Then
                e.Cancel = True
                Exit Sub
            End If
        End Sub

        ''' <summary>
        ''' Walks upward from nodo, writing one entry per level below the root, so the server root's
        ''' text is left out. Example: an area "Line1" at Level 2 under root &gt; "Plant" gives
        ''' {"Plant", "Line1"}.
        ''' </summary>
        Private Function getPathNodo(ByVal nodo As BrowserNode) As String()
            ' nodi virtuali che non corrispondono al percorso
            Dim strArray(nodo.Level - 1) As String
            For i As Integer = nodo.Level - 1 To 0 Step -1
                strArray(i) = nodo.Text
                nodo = CType(nodo.Parent, BrowserNode)
            Next i
            Return strArray
        End Function
        ''' <summary>
        ''' Returns True when the expansion must be cancelled (no server, server not connected, or
        ''' COM failure) and False once the children are loaded. The refill runs between BeginUpdate
        ''' and EndUpdate, and Finally disposes any browser that was created.
        ''' </summary>
        Private Function browse(ByVal nodo As BrowserNode) As Boolean

            Dim result As Boolean
            Dim browser As OPC.AE.OPCBrowserAE = Nothing

            If mServer Is Nothing OrElse mServer.Connected = False Then
                result = True
            Else
                Cursor.Current = Cursors.WaitCursor
                nodo.TreeView.BeginUpdate()
                nodo.Nodes.Clear()
                Try
                    browser = mServer.CreateBrowser
                    ' A new browser is created for each expansion, so every browse starts from the
                    ' root.
                    browser.MoveToRoot()

                    If nodo.Tipo = TipiNodo.Area Then
                        ' An area directly under a server root is reached with a single MoveDown;
                        ' deeper areas need the full path.
                        If CType(nodo.Parent, BrowserNode).Tipo = TipiNodo.Server Then
                            browser.MoveDown(nodo.Text)
                        Else
                            Dim percorso() As String
                            percorso = getPathNodo(nodo)
                            browser.MoveTo(percorso)
                        End If
                    End If
                    ' Server roots are browsed at the root position; other types load nothing here
                    ' but are still marked loaded.
                    Select Case nodo.Tipo
                        Case TipiNodo.Area, TipiNodo.Server
                            getAreas(browser, nodo)

                    End Select

                    ' Set only on success, so a failed browse is tried again on the next expand.
                    nodo.Espanso = True
                    result = False ' no error
                Catch ex As System.Runtime.InteropServices.COMException
                    RaiseEvent [Error](ex)
                    result = True ' error
                Finally
                    If browser IsNot Nothing Then browser.Dispose()
                    nodo.TreeView.EndUpdate()
                    Cursor.Current = Cursors.Default
                End Try
            End If

            Return result
        End Function

        ''' <summary>
        ''' Adds child areas with placeholders so they load later, then adds sources together with
        ''' their conditions and sub-conditions, so a source never needs browsing. If the
        ''' qualified-name lookup fails, the short name is stored as the ItemID.
        ''' </summary>
        Private Sub getAreas(ByVal browser As OPC.AE.OPCBrowserAE, ByVal nodo As BrowserNode)
            Dim appoLst As Collections.Generic.List(Of String)
            appoLst = browser.GetAreas()

            Dim appoNodo As BrowserNode
            Dim i As Int32

            For i = 0 To appoLst.Count - 1
                appoNodo = New BrowserNode(appoLst(i), 3, 3)
                appoNodo.Tipo = TipiNodo.Area
                appoNodo.IsAreaOrSource = True
                Try
                    appoNodo.ItemID = browser.GetQualifiedAreaName(appoLst(i))
                Catch ex As Exception
                    appoNodo.ItemID = appoLst(i)
                End Try

                appoNodo.Nodes.Add("Fake")
                nodo.Nodes.Add(appoNodo)
            Next

            ' Load sources
            appoLst = browser.GetSources()
            For i = 0 To appoLst.Count - 1
                appoNodo = New BrowserNode(appoLst(i), 1, 1)
                appoNodo.Tipo = TipiNodo.Source
                appoNodo.IsAreaOrSource = True
                Try
                    appoNodo.ItemID = browser.GetQualifiedSourceName(appoLst(i))
                Catch ex As Exception
                    appoNodo.ItemID = appoLst(i)
                End Try
                appoNodo.Espanso = True
                nodo.Espanso = True
                nodo.Nodes.Add(appoNodo)
                getConditions(mServer, appoNodo)
            Next

        End Sub
        ''' <summary>
        ''' Conditions are queried with the source's qualified ItemID, and each condition then gets
        ''' its sub-conditions.
        ''' </summary>
        Private Sub getConditions(ByVal server As OPC.AE.OPCServerAE, ByVal nodo As BrowserNode)
            Dim appoLst() As String
            appoLst = server.QuerySourceConditions(nodo.ItemID)
            Dim appoNodo As BrowserNode
            Dim i As Int32
            For i = 0 To appoLst.Length - 1
                appoNodo = New BrowserNode(appoLst(i), 2, 2)
                appoNodo.Tipo = TipiNodo.Condition
                appoNodo.IsAreaOrSource = True
                appoNodo.Espanso = True
                nodo.Nodes.Add(appoNodo)
                getSubConditions(server, appoNodo)
            Next

        End Sub
        Private Sub getSubConditions(ByVal server As OPC.AE.OPCServerAE, ByVal nodo As BrowserNode)
            Dim appoLst() As String
            ' Sub-conditions are looked up by the condition's display text, because condition
            ' nodes carry no ItemID.
            appoLst = server.QuerySubSourceConditions(nodo.Text)
            Dim appoNodo As BrowserNode
            Dim i As Int32
            For i = 0 To appoLst.Length - 1
                appoNodo = New BrowserNode(appoLst(i), 4, 4)
                appoNodo.Tipo = TipiNodo.SubCondition
                appoNodo.IsAreaOrSource = True
                appoNodo.Espanso = True
                nodo.Nodes.Add(appoNodo)
            Next
        End Sub

        ''' <summary>
        ''' Sends one ItemID for area-hierarchy Source or Area nodes only; server roots and
        ''' event-category groups fail this test.
        ''' </summary>
        Private Sub tv_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tv.DoubleClick
            Dim nodo As BrowserNode
            nodo = CType(tv.SelectedNode, BrowserNode)

            If nodo Is Nothing Then Exit Sub
            If (nodo.Tipo = TipiNodo.Source Or nodo.Tipo = TipiNodo.Area) AndAlso nodo.IsAreaOrSource Then
                Dim appo(0) As String
                appo(0) = nodo.ItemID
                RaiseEvent ConnectsSources(appo)
            End If
        End Sub
        ''' <summary>
        ''' Selecting the node under the pointer on every mouse-down makes DoubleClick and
        ''' AddBranchTags act on the node actually clicked.
        ''' </summary>
        Private Sub tv_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tv.MouseDown
            Me.mClicks = e.Clicks
            Dim tn As TreeNode
            tn = tv.GetNodeAt(e.X, e.Y)
            If tn IsNot Nothing Then
                tv.SelectedNode = tn
            End If
        End Sub

        ''' <summary>
        ''' Only source ItemIDs are collected; areas are walked but not added themselves.
        ''' </summary>
        Private Sub addItemIDs(ByVal array As ArrayList, ByVal node As BrowserNode)
            ' visita ricorsiva dell'albero. passa in rassegna
            ' i nodi visibili (cancellati o espansi)
            ' [node] e' un nodo di tipo area o server

            If node Is Nothing Then Exit Sub

            Select Case node.Tipo
                Case TipiNodo.Source, TipiNodo.Condition, TipiNodo.SubCondition
                    Exit Sub
                Case TipiNodo.Server, TipiNodo.Area
                    ' An area that was never expanded is browsed here, so collecting from the top
                    ' walks the whole area tree. The Events root lists categories, not areas, and
                    ' is not browsed. A placeholder left by a browse that could not run is skipped.
                    If node.Espanso = False AndAlso node.IsAreaOrSource Then Me.browse(node)
                    ' OfType skips the plain placeholders, so an area whose browse was cancelled
                    ' contributes nothing.
                    For Each n As BrowserNode In node.Nodes.OfType(Of BrowserNode)()
                        Select Case n.Tipo
                            Case TipiNodo.Source
                                array.Add(n.ItemID)
                            Case TipiNodo.Condition, TipiNodo.SubCondition
                                Continue For
                            Case TipiNodo.Server, TipiNodo.Area
                                addItemIDs(array, n)
                        End Select
                    Next
            End Select

        End Sub

        ''' <summary>
        ''' Starts at the first root, the Areas root, so the whole area hierarchy is browsed without
        ''' expanding it on screen. All sources found are raised in one event, and nothing is raised
        ''' if none are found.
        ''' </summary>
        Public Sub AddAllTags()
            If tv.Nodes.Count > 0 Then
                Dim lst As New ArrayList()
                addItemIDs(lst, tv.Nodes(0))
                ' ToArray with GetType(String) builds a String array, which the event's String()
                ' parameter accepts.
                Dim appo As Array = lst.ToArray(GetType(String))
                If lst.Count > 0 Then RaiseEvent ConnectsSources(appo)
            End If
        End Sub

        ''' <summary>
        ''' Climbs from the selected node to its owning area: the parent of a Source, the
        ''' grandparent of a Condition, or the great-grandparent of a SubCondition. Example: a
        ''' sub-condition under a source in area "Line1" collects every source in "Line1".
        ''' </summary>
        Public Sub AddBranchTags()
            If tv.Nodes.Count > 0 Then
                Dim lst As New ArrayList
                Dim currentNode As BrowserNode = tv.SelectedNode
                If currentNode Is Nothing Then Exit Sub
                Select Case currentNode.Tipo
                    Case TipiNodo.Source
                        currentNode = currentNode.Parent
                    Case TipiNodo.Condition
                        currentNode = currentNode.Parent.Parent
                    Case TipiNodo.SubCondition
                        currentNode = currentNode.Parent.Parent.Parent
                End Select

                addItemIDs(lst, currentNode)

                Dim appo As Array = lst.ToArray(GetType(String))
                If lst.Count > 0 Then RaiseEvent ConnectsSources(appo)
            End If
        End Sub

    End Class
End Namespace
