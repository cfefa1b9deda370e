Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports C1.Win.C1FlexGrid
Imports Landador.OPC
Imports Landador.OPC.AE
Imports Landador.OPC.Common
Imports Landador.OPC.DA

Namespace Client

    ''' <summary>
    ''' Online jobs of the OPC DA/AE client (LandadorOPCClient) in its main form, against the DA and AE server
    ''' stand-ins (needs a display: xvfb-run). The form is shown, as server events reach it through
    ''' the form's message loop. The form's members and tree nodes are LandadorOPCClient's internals: they are
    ''' reached by reflection or late binding.
    ''' </summary>
    Public Class ClientOnlineTests
        Implements IDisposable

        ''' <summary>
        ''' Each test instance gets its own temporary folder named with a fresh GUID, so the log and
        ''' ini files of separate instances are not shared; Dispose deletes the folder.
        ''' </summary>
        Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath, "client001-" & Guid.NewGuid.ToString("N"))
        Private ReadOnly mGui As OPCClientGUI
        Private ReadOnly mForm As Form

        Public Sub New()
            ' The folder must exist before OPCClientGUI is built over the log and ini paths inside
            ' it.
            Directory.CreateDirectory(mFolder)
            mGui = New OPCClientGUI(Path.Combine(mFolder, "client.log"), Path.Combine(mFolder, "client.ini"))
            mForm = ClientProjectTests.form(mGui)
            mForm.Show()
            ' Showing the form and pumping once lets it finish loading before a test reads its
            ' controls or clicks its menus.
            Application.DoEvents()
        End Sub

        ''' <summary>A control or member (WithEvents field) of a form, whatever its access.</summary>
        Private Shared Function prop(target As Object, name As String) As Object
            ' GetProperty searches public and non-public instance properties, and a VB WithEvents
            ' field is exposed as a property, so this reaches controls the form keeps private; an
            ' unknown name gives Nothing and the GetValue call then throws.
            Return target.GetType.GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(target)
        End Function

        Private Function menu(name As String) As ToolStripMenuItem
            ' The cast throws if the member exists but is not a menu item, so a renamed or retyped
            ' control fails the test at once.
            Return CType(prop(mForm, name), ToolStripMenuItem)
        End Function

        Private Function grid(name As String) As C1FlexGrid
            Return CType(prop(mForm, name), C1FlexGrid)
        End Function

        Private Function tree() As TreeView
            Return ClientProjectTests.tree(mGui)
        End Function

        ''' <summary>One of LandadorOPCClient's property dialogs for a tree node, shown over the main form.</summary>
        Private Function showDialog(name As String, node As TreeNode) As Form
            ' The dialog type is looked up by name in the assembly of OPCClientGUI, and
            ' CreateInstance chooses the constructor that takes the node and the GUI; Show with
            ' the main form as owner, then one pump, lets the dialog load before its controls are
            ' read.
            Dim dialog As Form = CType(Activator.CreateInstance(GetType(OPCClientGUI).Assembly.GetType("Landador." & name), node, mGui), Form)
            dialog.Show(mForm)
            Application.DoEvents()
            Return dialog
        End Function

        ''' <summary>Pumps the form's messages until the condition holds or 10 s pass.</summary>
        Friend Shared Function waitFor(condition As Func(Of Boolean)) As Boolean
            ' The deadline is fixed once, so the whole wait is bounded at 10 s however long each
            ' pump takes.
            Dim deadline As Date = Date.Now.AddSeconds(10)
            ' The condition is tested before any pumping, so one that already holds returns at
            ' once; otherwise each pass pumps messages and sleeps 20 ms, roughly 500 passes at
            ' most.
            Do Until condition() OrElse Date.Now > deadline
                Application.DoEvents()
                Thread.Sleep(20)
            Loop
            ' The condition is evaluated again rather than returning a flag, so one that turns
            ' true just as the deadline passes still counts as met.
            Return condition()
        End Function

        Private Sub [select](node As TreeNode)
            ' Setting SelectedNode raises the tree's selection handlers; the pump lets the form
            ' finish the updates they queue before the test goes on.
            tree.SelectedNode = node
            Application.DoEvents()
        End Sub

        ''' <summary>A server of the stand-ins, added as a double-click in the server browser does.</summary>
        Private Function addServer(progID As String, type As ServerType) As TreeNode
            ' The browser's handler is called as a double-click would call it, with the ProgID
            ' used for both names, an empty GUID and an empty string for the remaining arguments.
            ClientProjectTests.member(mGui, "NetBrowse_GetOPCServer", New OPCServerName(progID, progID, Guid.Empty, String.Empty), String.Empty, type)
            ' The new server node is taken to be the last root node, as each added server is
            ' appended to the tree.
            Return tree.Nodes(tree.Nodes.Count - 1)
        End Function

        ''' <summary>The DA stand-in with all its items added from the browser; its group is selected.</summary>
        Private Function addDAItems() As OPCGroup
            [select](addServer("Landador.SimulationDA.1", ServerType.Data_Access_2_0))
            ' The browse command acts on the selected server, which is why the server node is
            ' selected first.
            menu("cmsOPCBrowseTutte").PerformClick()
            ' The group is the first child of the first root node, so this helper is only right
            ' when the DA server is the first server a test adds.
            Dim group As Object = tree.Nodes(0).Nodes(0)
            [select](CType(group, TreeNode))
            ' Gruppo is read by late binding, as the node's class is not public.
            Return CType(group.Gruppo, OPCGroup)
        End Function

        Private Function itemNode(itemID As String) As TreeNode
            ' Single throws when no child or more than one child has the ItemID, so an item
            ' missing from the group or a duplicate fails the test.
            Return tree.Nodes(0).Nodes(0).Nodes.Cast(Of Object).Single(Function(n) n.Item.ItemID = itemID)
        End Function

        Private Function itemOf(itemID As String) As OPCItem
            Return CType(CObj(itemNode(itemID)).Item, OPCItem)
        End Function

        Private Function gridRow(itemID As String) As Integer
            With grid("gridItemDA")
                ' The range covers only the data rows below the fixed ones: with 1 fixed row and
                ' 14 rows in all it yields rows 1 to 13, and each row's DataSource is read by late
                ' binding.
                Return Enumerable.Range(.Rows.Fixed, .Rows.Count - .Rows.Fixed).Single(Function(r) .Rows(r).DataSource.Item.ItemID = itemID)
            End With
        End Function

        ''' <summary>Writes a value to the stand-in's address space through a client of its own.</summary>
        Private Shared Sub writeElsewhere(itemID As String, value As Object)
            ' A separate connection writes the value, so the form's client only sees it by reading
            ' or by a data change; the Using block disconnects it afterwards.
            Using server As New OPCServerDA("Landador.SimulationDA.1")
                server.Connect()
                Dim group As OPCGroup = server.Groups.Add("W", 100, 0, 0, 0, -1)
                group.Items.Add(itemID, -1)
                group.SetStatus(ConnectionState.Connected, True)
                ' The write must return 0, so a failing write stops the test here rather than in a
                ' later, less clear assertion.
                Assert.Equal(0, group.Items(0).SyncWrite(value))
            End Using
        End Sub

        <Fact>
        Public Sub NetworkBranch_ShowsThisMachinesNeighbourhoodWithoutError()
            Dim tv = CType(prop(prop(mForm, "NetBrowse"), "tv"), TreeView)
            ' The walk starts at the second root node of the browser tree.
            Dim n As TreeNode = tv.Nodes(1)
            ' Down the network, the workgroup, this computer and its AE servers, as far as this machine has them.
            Do
                ' Expanding fills the children on demand, and every child must be of a TreeNode
                ' subclass, never a plain TreeNode.
                n.Expand()
                Assert.DoesNotContain(n.Nodes.Cast(Of TreeNode), Function(c) c.GetType Is GetType(TreeNode))
                If n.Nodes.Count = 0 Then Exit Do
                ' The walk always descends into the last child until it reaches a node with no
                ' children.
                n = n.Nodes(n.Nodes.Count - 1)
            Loop
            ' A leaf below the root must be the AE server's node; if the root itself had no
            ' children, Level stays 0 and nothing more is checked.
            If n.Level > 0 Then Assert.Equal("Landador.SimulationAE.1", CObj(n).Server.ProgID)
        End Sub

        <Fact>
        Public Sub BrowsedDAServer_IsConnectedWithAStartedGroup()
            Dim node As TreeNode = addServer("Landador.SimulationDA.1", ServerType.Data_Access_2_0)
            Dim server As OPCServerDA = CType(CObj(node).Server, OPCServerDA)
            Assert.True(server.Connected)
            Assert.Equal(ConnectionState.Started, server.Groups(0).Status)
            ' The group's node is the server node's first child and is shown with the group's
            ' name.
            Assert.Equal(server.Groups(0).Name, node.Nodes(0).Text)
        End Sub

        <Fact>
        Public Sub AllTagsOfTheBrowser_AreAddedToTheGroupAndStarted()
            Dim group As OPCGroup = addDAItems()
            ' 13 is the number of items the server's browse yields; the same count after the
            ' branch command proves it added nothing.
            Assert.Equal(13, group.Items.Count)
            Assert.Contains(group.Items.Cast(Of OPCItem), Function(i) i.ItemID = "Memory.Arrays.Int32")
            Assert.All(group.Items.Cast(Of OPCItem), Sub(i) Assert.Equal(ConnectionState.Started, i.Status))
            ' With nothing selected in the browser, the branch command adds nothing.
            CType(prop(prop(mForm, "ctlBrowseDA"), "tv"), TreeView).SelectedNode = Nothing
            menu("cmsOPCBrowseTuttoIlRamo").PerformClick()
            Assert.Equal(13, group.Items.Count)
        End Sub

        <Fact>
        Public Sub Grid_ShowsChangingValuesAndAStateImage()
            addDAItems()
            Dim g As C1FlexGrid = grid("gridItemDA")
            Dim row As Integer = gridRow("Simulation.Counter")
            ' The first wait needs the value column (2) to be filled at all; the second needs it
            ' to change, proving later updates keep reaching the grid.
            Assert.True(waitFor(Function() Not String.IsNullOrEmpty(CStr(g.GetData(row, 2)))))
            Dim first As Object = g.GetData(row, 2)
            Assert.True(waitFor(Function() Not Equals(g.GetData(row, 2), first)))
            ' Column 0 holds a key of that column's ImageMap, so the row shows a state image.
            Assert.True(g.Cols(0).ImageMap.Contains(g.GetData(row, 0)))
        End Sub

        <Fact>
        Public Sub ValueWrittenInTheGrid_ComesBack()
            addDAItems()
            ' Millisecond + 1 lies in 1 to 1000, so the value is never zero.
            Dim value As Integer = Date.Now.Millisecond + 1
            ' Column 3 is where a value is entered for writing; the same value must then come back
            ' in the item and in column 2.
            grid("gridItemDA").SetData(gridRow("Memory.Int32"), 3, value.ToString)
            Assert.True(waitFor(Function() Equals(itemOf("Memory.Int32").Value, value)))
            Assert.Equal(value.ToString, grid("gridItemDA").GetData(gridRow("Memory.Int32"), 2))
        End Sub

        <Fact>
        Public Sub SessionStopAndStartAll_StopAndStartTheWholeServer()
            Dim group As OPCGroup = addDAItems()
            [select](tree.Nodes(0))
            menu("msSessioneFerma").PerformClick()
            ' msSessioneFerma disconnects the selected server and leaves its group stopped.
            Assert.False(CType(CObj(tree.Nodes(0)).Server, OPCServerDA).Connected)
            Assert.Equal(ConnectionState.Stopped, group.Status)
            menu("msSessioneAvvia2").PerformClick()
            ' msSessioneAvvia2 brings the group back to Started and restarts every item with it.
            Assert.Equal(ConnectionState.Started, group.Status)
            Assert.All(group.Items.Cast(Of OPCItem), Sub(i) Assert.Equal(ConnectionState.Started, i.Status))
        End Sub

        <Fact>
        Public Sub SyncRead_FromTheTreeMenu_ReadsTheServerValue()
            addDAItems()
            menu("msSessioneConnetti").PerformClick()
            ' A new GUID string makes a match only possible from this test's write, not from an
            ' earlier run's value.
            Dim value As String = Guid.NewGuid.ToString
            writeElsewhere("Memory.String", value)
            [select](itemNode("Memory.String"))
            menu("cmsTVSyncRead").PerformClick()
            ' The synchronous read updates the item before the click returns, so no wait is
            ' needed, unlike the asynchronous read below.
            Assert.Equal(value, itemOf("Memory.String").Value)
        End Sub

        <Fact>
        Public Sub AsyncRead_FromTheTreeMenu_ReadsTheServerValue()
            addDAItems()
            menu("msSessioneConnetti").PerformClick()
            Dim value As String = Guid.NewGuid.ToString
            writeElsewhere("Memory.String", value)
            [select](itemNode("Memory.String"))
            menu("cmsTVAsyncRead").PerformClick()
            Assert.True(waitFor(Function() Equals(itemOf("Memory.String").Value, value)))
        End Sub

        <Fact>
        Public Sub GroupRefresh_SendsEveryItemAgain()
            Dim group As OPCGroup = addDAItems()
            Dim changes As New List(Of String)
            ' Every DataChange adds the IDs it reports; clearing the list after the first report
            ' of Memory.Boolean leaves only what the refresh resends.
            AddHandler group.DataChange, Sub(s, e) changes.AddRange(e.OPCItems.Select(Function(i) i.ItemID))
            ' Memory.Boolean changes only when written: after its first report, only a refresh sends it again.
            Assert.True(waitFor(Function() changes.Contains("Memory.Boolean")))
            changes.Clear()
            menu("cmsTVRefresh").PerformClick()
            Assert.True(waitFor(Function() changes.Contains("Memory.Boolean")))
        End Sub

        <Fact>
        Public Sub ItemProperties_ShowTheServersValue()
            addDAItems()
            ' Millisecond lies in 0 to 999, so the conversion to Short never overflows.
            Dim value As Short = CShort(Date.Now.Millisecond)
            writeElsewhere("Memory.Int16", value)
            Using dialog As Form = showDialog("frmPropItem", itemNode("Memory.Int16"))
                ' Rows are keyed by the text of lvProp's first column, with the text of sub-item 2
                ' as the value.
                Dim props = CType(prop(dialog, "lvProp"), ListView).Items.Cast(Of ListViewItem).ToDictionary(Function(i) i.Text, Function(i) i.SubItems(2).Text)
                Assert.Equal(value.ToString, props("2"))
                Assert.Equal("Writable 16-bit integer", props("101"))
            End Using
        End Sub

        <Fact>
        Public Sub ServerProperties_ShowTheLiveStatus()
            Dim node As TreeNode = addServer("Landador.SimulationDA.1", ServerType.Data_Access_2_0)
            Using dialog As Form = showDialog("frmPropServerDA", node)
                Assert.Equal(CObj(node).Server.ServerStateToString, CType(prop(dialog, "lblStatoServer"), Label).Text)
                ' The server's current time must lie between 10 s before and 1 s after the test's
                ' clock.
                Assert.InRange(Date.Parse(CType(prop(dialog, "lblCurrentTime"), Label).Text), Date.Now.AddSeconds(-10), Date.Now.AddSeconds(1))
                Assert.Contains("OPC DA", CType(prop(dialog, "lblVendorInfo"), Label).Text)
            End Using
        End Sub

        <Fact>
        Public Sub CategoryFilterOfTheDialog_ListsOnlyItsEvents_UntilDeleted()
            ' The subscription node is the first child of the AE server's node.
            Dim node As TreeNode = addServer("Landador.SimulationAE.1", ServerType.Alarm_Condition).Nodes(0)
            Dim subscription As Subscription = CType(CObj(node).Sottoscrizione, Subscription)
            Using dialog As Form = showDialog("frmPropSottoscrizione", node)
                ' Controls.Find with True searches nested containers too, so the check boxes are
                ' found wherever the dialog places them.
                CType(dialog.Controls.Find("chkSimpleEvent", True)(0), CheckBox).Checked = False
                CType(dialog.Controls.Find("chkTrackingEvents", True)(0), CheckBox).Checked = False
                ' Clicking OK applies the filter before the Using block disposes the dialog.
                CType(prop(dialog, "NavigationBar"), Controlli.NavigationBar).btnOK.PerformClick()
            End Using
            Dim arrived As New List(Of EventNotification)
            ' The handler is added after the filter is applied, so only notifications under the
            ' new filter are collected.
            AddHandler subscription.EventChanged, Sub(s, e) arrived.AddRange(e.Notifications)
            [select](node)
            Dim events As C1FlexGrid = grid("grdEventi")
            ' Both sides are awaited: at least 3 notifications received and at least 3 data rows
            ' in the events grid.
            Assert.True(waitFor(Function() arrived.Count >= 3 AndAlso events.Rows.Count - events.Rows.Fixed >= 3))
            Assert.All(arrived, Sub(n) Assert.Equal(EventType.Condition, subscription.Parent.Categories(n.CategoryID).EventType))
            ' A current data row is set before the clear command.
            events.Row = events.Rows.Fixed
            menu("cmsEventiAECancellaTutti").PerformClick()
            ' After clearing, only the fixed rows remain.
            Assert.Equal(events.Rows.Fixed, events.Rows.Count)
        End Sub

        <Fact>
        Public Sub ItemGrid_StillRefreshes_AfterAnAESubscriptionIsDeleted()
            addDAItems()
            Dim subscription As TreeNode = addServer("Landador.SimulationAE.1", ServerType.Alarm_Condition).Nodes(0)
            ' The group node is selected so the item grid is the one shown when the subscription
            ' is removed.
            [select](tree.Nodes(0).Nodes(0))
            ' elimina is called directly with the subscription node and must return True.
            Assert.True(CBool(mForm.GetType.GetMethod("elimina", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mForm, {subscription})))
            Dim reset As Boolean
            ' The OrElse keeps reset true once any Reset has been seen, whatever later
            ' notifications report.
            AddHandler CType(prop(mForm, "bsListGridItem"), BindingSource).ListChanged, Sub(s, e) reset = reset OrElse e.ListChangedType = ComponentModel.ListChangedType.Reset
            Assert.True(waitFor(Function() reset))
        End Sub

        <Fact>
        Public Sub ConditionAcknowledgedFromItsMenu_IsAcknowledgedAfterRefresh()
            [select](addServer("Landador.SimulationAE.1", ServerType.Alarm_Condition).Nodes(0))
            Dim conditions As C1FlexGrid = grid("grdConditions")
            Dim row As Integer = -1
            Assert.True(waitFor(Function()
                                    ' Each pass rescans the data rows for the first Condition that
                                    ' needs acknowledging; DefaultIfEmpty gives -1 while there is
                                    ' none, so the wait keeps pumping.
                                    row = Enumerable.Range(conditions.Rows.Fixed, conditions.Rows.Count - conditions.Rows.Fixed).
                                        Where(Function(r) CType(conditions.Rows(r).DataSource, Condition).AckRequired).DefaultIfEmpty(-1).First
                                    Return row >= 0
                                End Function))
            ' The Condition object is held before the commands, so the assertions check the same
            ' object after the refresh.
            Dim condition As Condition = CType(conditions.Rows(row).DataSource, Condition)
            ' The acknowledge command acts on the grid's current row, which is why the row is set
            ' first.
            conditions.Row = row
            menu("cmsCondAEAck").PerformClick()
            menu("cmsCondAERefresh").PerformClick()
            Assert.True(condition.Acknowledged)
            Assert.Equal("OPC Client Landador", condition.AcknowledgerID)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The project is closed through chiudiProgetto before the form and GUI are disposed.
            ClientProjectTests.member(mGui, "chiudiProgetto")
            mForm.Dispose()
            mGui.Dispose()
            ' Deleting the folder is best effort: a failure, such as a file still held open, is
            ' ignored so it cannot fail the test.
            Try
                Directory.Delete(mFolder, True)
            Catch
            End Try
        End Sub

    End Class

End Namespace
