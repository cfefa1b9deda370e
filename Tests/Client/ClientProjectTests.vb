Imports System.IO
Imports System.Reflection
Imports Landador.OPC
Imports Landador.OPC.AE
Imports Landador.OPC.Common
Imports Landador.OPC.DA

Namespace Client

    ''' <summary>
    ''' Jobs of the OPC DA/AE client (LandadorOPCClient) through OPCClientGUI and its main form, the way modMain
    ''' joins them (needs a display: xvfb-run).
    ''' </summary>
    Public Class ClientProjectTests
        Implements IDisposable

        ''' <summary>
        ''' Each instance gets its own temp folder with a random hex name, so the log, ini and
        ''' project files of repeated or concurrent runs never collide; Dispose deletes it again.
        ''' </summary>
        Private ReadOnly mFolder As String = Path.Combine(Path.GetTempPath, "client001-" & Guid.NewGuid.ToString("N"))
        ''' <summary>
        ''' Built in the constructor only after the folder exists, because its log and ini paths
        ''' point inside that folder.
        ''' </summary>
        Private ReadOnly mGui As OPCClientGUI

        Public Sub New()
            ' The folder must exist before newGui runs, since the log and ini files it is given
            ' live there.
            Directory.CreateDirectory(mFolder)
            mGui = newGui()
        End Sub

        Private Function newGui() As OPCClientGUI
            ' A second instance built here shares the same log and ini paths; the save/open tests
            ' use one as a fresh reader of what mGui wrote.
            Return New OPCClientGUI(Path.Combine(mFolder, "client.log"), Path.Combine(mFolder, "client.ini"))
        End Function

        ''' <summary>The main form, a Friend member of OPCClientGUI.</summary>
        Friend Shared Function form(gui As OPCClientGUI) As Form
            ' Reads the non-public instance property FormMain by reflection; if no such property
            ' exists, GetProperty gives Nothing and the call throws.
            Return CType(GetType(OPCClientGUI).GetProperty("FormMain", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(gui), Form)
        End Function

        ''' <summary>A member of the main form (field, property or method), whatever its access.</summary>
        Friend Shared Function member(gui As OPCClientGUI, name As String, ParamArray args As Object()) As Object
            Dim f As Form = form(gui)
            Const flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
            ' A property of that name takes precedence over any method: its value is returned and
            ' args are ignored.
            Dim p As PropertyInfo = f.GetType.GetProperty(name, flags)
            If p IsNot Nothing Then Return p.GetValue(f)
            ' Otherwise the first method with that name, the same parameter count and every
            ' argument either Nothing or an instance of its parameter type is chosen; a Nothing
            ' argument fits any parameter, so among overloads differing only there the first
            ' listed wins, and First throws if none fits.
            Dim m As MethodInfo = f.GetType.GetMethods(flags).First(Function(x) x.Name = name AndAlso x.GetParameters.Length = args.Length AndAlso
                                                                        x.GetParameters.Select(Function(pi, i) args(i) Is Nothing OrElse pi.ParameterType.IsInstanceOfType(args(i))).All(Function(ok) ok))
            ' Gives Nothing when the invoked method is a Sub.
            Return m.Invoke(f, args)
        End Function

        Friend Shared Sub click(gui As OPCClientGUI, menuItem As String)
            ' Throws InvalidCastException if the named member is not a menu item; PerformClick
            ' runs its Click handlers as a user click would.
            CType(member(gui, menuItem), ToolStripMenuItem).PerformClick()
        End Sub

        Friend Shared Function tree(gui As OPCClientGUI) As TreeView
            Return CType(member(gui, "tvConnessioni"), TreeView)
        End Function

        ''' <summary>A DA server with one group and one item, added from the Edit menu.</summary>
        Private Shared Sub addDAServer(gui As OPCClientGUI)
            click(gui, "msModificaAddServer")
            ' The new server is taken as the last root node, so this relies on the add command
            ' appending it.
            Dim server As TreeNode = tree(gui).Nodes(tree(gui).Nodes.Count - 1)
            ' The group and item commands act on the selected node, so the server is selected
            ' first and then its first child, the group just added.
            tree(gui).SelectedNode = server
            click(gui, "msModificaAddGruppo")
            tree(gui).SelectedNode = server.Nodes(0)
            click(gui, "msModificaAddItem")
        End Sub

        ''' <summary>The AE server stand-in, added as a double-click in the server browser does.</summary>
        Private Shared Function addAEServer(gui As OPCClientGUI) As OPCServerAE
            ' Passes a server name, an empty string and the Alarm_Condition type, the three
            ' arguments member uses to find the method's matching overload.
            member(gui, "NetBrowse_GetOPCServer", New OPCServerName("Landador.SimulationAE.1", "AE", Guid.Empty, String.Empty), String.Empty, ServerType.Alarm_Condition)
            ' The server just added is expected to be the last entry of ServersAE.
            Return gui.ServersAE.Cast(Of OPCServerAE).Last
        End Function

        <Fact>
        Public Sub BinaryProject_SavedAndOpened_GivesTheSameTree()
            addDAServer(mGui)
            addAEServer(mGui)
            ' Index 1 is the AE server, added after the DA server at index 0.
            tree(mGui).SelectedNode = tree(mGui).Nodes(1)
            ' The asserts below count two subscriptions after this one click, so the AE server
            ' arrives with one already.
            click(mGui, "msModificaAddSubscription")
            Dim file As String = Path.Combine(mFolder, "impianto.mocnet")
            ' The test treats the .mocnet extension as the binary format; the next test saves the
            ' same way with .xml.
            Assert.True(CBool(member(mGui, "salvaProgetto", file)))

            Using other As OPCClientGUI = newGui()
                ' A separate instance opens the file, so every server, group and node it shows
                ' comes only from what was saved.
                other.OpenProject(file)
                Dim group As OPCGroup = other.ServersDA.Cast(Of OPCServerDA).Single.Groups(0)
                Assert.Equal("ItemID", group.Items(0).ItemID)
                Assert.Equal(mGui.ServersDA.Cast(Of OPCServerDA).Single.Groups(0).Name, group.Name)
                Assert.Equal({"Subscription1", "Subscription2"}, other.ServersAE.Cast(Of OPCServerAE).Single.Subscriptions.Cast(Of Subscription).Select(Function(s) s.Name))
                ' Two roots (DA and AE server); the AE node's two children are its two
                ' subscriptions.
                Assert.Equal(2, tree(other).Nodes.Count)
                Assert.Equal(2, tree(other).Nodes(1).Nodes.Count)
                ' Closes the project before Using disposes the instance, the same order Dispose
                ' follows for mGui.
                member(other, "chiudiProgetto")
            End Using
        End Sub

        <Fact>
        Public Sub XmlProject_SavedAndOpened_GivesTheDAServers()
            addDAServer(mGui)
            Dim file As String = Path.Combine(mFolder, "impianto.xml")
            Assert.True(CBool(member(mGui, "salvaProgetto", file)))

            Using other As OPCClientGUI = newGui()
                other.OpenProject(file)
                Dim server As OPCServerDA = other.ServersDA.Cast(Of OPCServerDA).Single
                ' addDAServer sets no names, so "Server" and "ItemID" are what the add commands
                ' give by default, and they must survive the XML round trip.
                Assert.Equal("Server", server.ServerNameProgID)
                Assert.Equal("ItemID", server.Groups(0).Items(0).ItemID)
                ' Path is server, group, item; the item node's text is its ItemID.
                Assert.Equal("ItemID", tree(other).Nodes(0).Nodes(0).Nodes(0).Text)
            End Using
        End Sub

        <Fact>
        Public Sub OpenedProject_IsFirstInTheRecentFiles()
            addDAServer(mGui)
            Dim file As String = Path.Combine(mFolder, "recente.mocnet")
            Assert.True(CBool(member(mGui, "salvaProgetto", file)))

            Using other As OPCClientGUI = newGui()
                other.OpenProject(file)
                ' Opening a file must put it at index 0 of the recent list.
                Assert.Equal(file, CType(member(other, "FileRecenti"), List(Of String)).First)
            End Using
        End Sub

        <Fact>
        Public Sub DeletedAEServer_RemovesAllItsSubscriptions()
            Dim server As OPCServerAE = addAEServer(mGui)
            ' The AE server is the only root node in this test.
            tree(mGui).SelectedNode = tree(mGui).Nodes(0)
            click(mGui, "msModificaAddSubscription")
            Dim subscriptions As Subscription() = server.Subscriptions.Cast(Of Subscription).ToArray
            Assert.Equal(2, subscriptions.Length)
            tree(mGui).SelectedNode = tree(mGui).Nodes(0)
            ' The server reference was kept beforehand, so its subscriptions are checked on the
            ' object itself, not through the tree.
            click(mGui, "msModificaElimina")
            Assert.Empty(tree(mGui).Nodes)
            Assert.Empty(server.Subscriptions)
        End Sub

        <Fact>
        Public Sub BrokenProject_ShowsTheErrorInTheLogTab()
            Dim file As String = Path.Combine(mFolder, "rotto.mocnet")
            ' Text that is not a project in any format, so OpenProject has to fail; the test
            ' expects it to report in the error tab rather than throw.
            System.IO.File.WriteAllText(file, "garbage")
            mGui.OpenProject(file)
            Dim tabs As TabControl = CType(member(mGui, "TabControl"), TabControl)
            Assert.Equal("tpErrori", tabs.SelectedTab.Name)
            Assert.Empty(mGui.ServersDA)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The project is closed first, then the form and the GUI object are disposed.
            member(mGui, "chiudiProgetto")
            form(mGui).Dispose()
            mGui.Dispose()
            ' A deletion failure, such as a file still open, is swallowed so cleanup never fails a
            ' test.
            Try
                Directory.Delete(mFolder, True)
            Catch
            End Try
        End Sub

    End Class

End Namespace
