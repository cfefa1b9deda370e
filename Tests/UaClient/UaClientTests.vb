Imports System.Threading
Imports Opc.Ua
Imports Landador.McLog
Imports Landador.OPCUA

Namespace UaClient

    ''' <summary>
    ''' A project of the UA client (LandadorUAClient) joined as its main window joins it: a ClientInstance gives the
    ''' project its configuration; a session to the stand-in's demo server holds a subscription with items
    ''' on the Demo variables.
    ''' </summary>
    Public Class UaClientTests
        Implements IDisposable

        ''' <summary>
        ''' Endpoint of the demo server whose Demo variables the tests subscribe to.
        ''' </summary>
        Private Const Url As String = "opc.tcp://localhost:48461/Demo"
        Private ReadOnly mClient As ClientInstance
        ''' <summary>
        ''' Saved project used by the round-trip test; Dispose deletes it, and File.Delete does
        ''' nothing when no file was written.
        ''' </summary>
        Private ReadOnly mFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "UaClientTests.mocua")

        ''' <summary>
        ''' xUnit builds a new instance for each test, so every test starts from a fresh
        ''' ClientInstance with an empty Project.
        ''' </summary>
        Public Sub New()
            mClient = New ClientInstance(New McLog.Log("UaClientTests", IO.Path.Combine(IO.Path.GetTempPath(), "UaClientTests.log"), Nothing))
            mClient.Project = New Project()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mClient.Project.Dispose()
            IO.File.Delete(mFile)
        End Sub

        ''' <summary>
        ''' Builds one session with one subscription, named "Sottoscrizione1" and publishing every
        ''' 100 ms, plus one item per NodeId; nothing connects until Project.Connect, so properties
        ''' can still be set on the returned objects.
        ''' </summary>
        Private Function AddSession(ParamArray nodeIds As String()) As SessionUA
            Dim s As New SessionUA(Url)
            mClient.Project.Sessions.Add(s)
            Dim sb As New SubscriptionUA With {.Name = "Sottoscrizione1", .PublishingInterval = 100}
            s.Subscriptions.Add(sb)
            For Each id As String In nodeIds
                Dim i As New ItemUA()
                i.MonitoredItem.StartNodeId = NodeId.Parse(id)
                sb.Items.Add(i)
            Next
            Return s
        End Function

        ''' <summary>
        ''' Polls every 50 ms; the timeout is checked only after the condition was false, so a
        ''' condition already true returns at once, and the result is False rather than an
        ''' exception, so the caller's Assert reports it.
        ''' </summary>
        Private Shared Function WaitFor(condition As Func(Of Boolean), Optional timeout As Integer = 5000) As Boolean
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Do Until condition()
                If sw.ElapsedMilliseconds > timeout Then Return False
                Thread.Sleep(50)
            Loop
            Return True
        End Function

        <Fact>
        Public Sub ConnectedItemValueArrivesAndChanges()
            Dim item As ItemUA = AddSession("ns=2;s=Demo.Counter").Subscriptions(0).Items(0)
            mClient.Project.Connect(True)

            ' State is checked right after Connect, so Connect(True) has to leave the item
            ' connected on return, while the first value comes later through the subscription and
            ' is waited for.
            Assert.Equal(ConnectionState.Connected, item.State)
            Assert.True(WaitFor(Function() StatusCode.IsGood(item.Value.StatusCode) AndAlso item.Value.Value IsNot Nothing))
            Dim first As Object = item.Value.Value
            ' The counter's first good value is kept, and the test waits for a different one to
            ' prove updates keep arriving.
            Assert.True(WaitFor(Function() Not first.Equals(item.Value.Value)))
        End Sub

        <Fact>
        Public Sub StoppedSessionStopsItsSubscriptionAndItems()
            Dim s As SessionUA = AddSession("ns=2;s=Demo.Counter")
            mClient.Project.Connect(True)
            mClient.Project.Disconnect()

            ' Disconnecting the project must stop the whole chain, session, subscription and item,
            ' not only the session.
            Assert.Equal(ConnectionState.Stopped, s.State)
            Assert.Equal(ConnectionState.Stopped, s.Subscriptions(0).State)
            Assert.Equal(ConnectionState.Stopped, s.Subscriptions(0).Items(0).State)
        End Sub

        <Fact>
        Public Sub WrittenValueComesBack()
            Dim item As ItemUA = AddSession("ns=2;s=Demo.Double").Subscriptions(0).Items(0)
            mClient.Project.Connect(True)
            ' The first good value is awaited before writing, so the initial notification can't be
            ' taken for the read-back of the write.
            Assert.True(WaitFor(Function() StatusCode.IsGood(item.Value.StatusCode)))

            item.Write("12.5")

            ' The write was given as text, and the comparison is with a Double, so the item
            ' converts the text to the variable's type.
            Assert.True(WaitFor(Function() 12.5.Equals(item.Value.Value)))
        End Sub

        <Fact>
        Public Sub SavedProjectOpensWithTheSameSessions()
            AddSession("ns=2;s=Demo.Double", "ns=2;s=Demo.Counter").Name = "Linea1"
            ' Saved with a named session holding two items, so the reload below can check the
            ' name, the URL, the subscription name and the item order.
            mClient.Project.WriteToFile(mFile)

            Dim p As Project = Project.ReadFromFile(mFile)

            Dim s As SessionUA = p.Sessions("Linea1")
            Assert.Equal(Url, s.URL)
            Dim sb As SubscriptionUA = s.Subscriptions("Sottoscrizione1")
            Assert.Equal({"ns=2;s=Demo.Double", "ns=2;s=Demo.Counter"}, sb.Items.Select(Function(i) i.MonitoredItem.StartNodeId.ToString()))
        End Sub

        <Fact>
        Public Sub ItemOnAFieldOfAStructureShowsTheField()
            Dim item As ItemUA = AddSession("ns=2;s=Demo.Structure").Subscriptions(0).Items(0)
            ' Set before Connect, so the selection is in place when the item is first subscribed.
            item.Selezione = "Values|[1]"
            mClient.Project.Connect(True)

            Assert.True(WaitFor(Function() 2.Equals(item.Value.Value)))
        End Sub

        <Fact>
        Public Sub StoppedItemConnectsAgain()
            Dim item As ItemUA = AddSession("ns=2;s=Demo.Counter").Subscriptions(0).Items(0)
            mClient.Project.Connect(True)
            item.Disconnect()
            Assert.Equal(ConnectionState.Stopped, item.State)

            ' The item is reconnected on its own, without reconnecting the project or the session.
            item.Connect()

            Assert.True(WaitFor(Function() item.State = ConnectionState.Connected AndAlso StatusCode.IsGood(item.Value.StatusCode)))
        End Sub

        <Fact>
        Public Sub RenamedSubscriptionIsDeletedByItsNewName()
            Dim sb As SubscriptionUA = AddSession().Subscriptions(0)
            sb.Name = "Veloce"

            ' Remove by name must find the subscription under its new name and returns True when
            ' it does.
            Assert.True(sb.Parent.Subscriptions.Remove("Veloce"))
        End Sub

        <Fact>
        Public Sub SessionReconnectsWhenTheServerAnswersAgain()
            ' A separate bare server on its own port, so it can be stopped and restarted without
            ' touching the demo server.
            Dim config As New ApplicationConfiguration With {.ApplicationName = "UaClientTests", .ApplicationType = ApplicationType.Server, .ServerConfiguration = New ServerConfiguration()}
            config.ServerConfiguration.BaseAddresses.Add("opc.tcp://localhost:48467/Test")
            Using server As New Global.Opc.Ua.Server.StandardServer()
                server.Start(config)
                ' A short keep-alive lets the session notice quickly that the server went away.
                Dim s As New SessionUA("opc.tcp://localhost:48467/Test") With {.KeepAliveInterval = 100}
                mClient.Project.Sessions.Add(s)
                s.Subscriptions.Add(New SubscriptionUA With {.PublishingInterval = 100})
                Dim item As New ItemUA()
                item.MonitoredItem.StartNodeId = VariableIds.Server_ServerStatus_CurrentTime
                s.Subscriptions(0).Items.Add(item)
                mClient.Project.Connect(True)

                server.Stop()
                ' While the server is down, the session must report Connecting instead of staying
                ' Connected or stopping.
                Assert.True(WaitFor(Function() s.State = ConnectionState.Connecting))
                server.Start(config)
                ' Only a server time later than this moment proves the value came from the
                ' restarted server; 20 seconds allows for reconnection and republishing.
                Dim back As DateTime = DateTime.UtcNow

                Assert.True(WaitFor(Function() s.State = ConnectionState.Connected AndAlso TypeOf item.Value.Value Is DateTime AndAlso CDate(item.Value.Value) > back, 20000))
            End Using
        End Sub

        <Fact>
        Public Sub SecureSessionConnectsWithTheServerCertificateAccepted()
            ' as a project opens with its client configuration.
            Dim p As New Project()
            ' A new project is used so its client configuration accepts the server certificate
            ' that isn't yet trusted; it is assigned first because AddSession adds to
            ' mClient.Project.
            p.ClientConfig.AutoAcceptUntrustedCertificates = True
            mClient.Project = p
            Dim s As SessionUA = AddSession()
            s.SecurityMode = MessageSecurityMode.SignAndEncrypt
            s.SecurityPolicy = "Basic256Sha256"

            ' Only the session is connected, over SignAndEncrypt with Basic256Sha256, which needs
            ' the certificate exchange to succeed.
            s.Connect()

            Assert.Equal(ConnectionState.Connected, s.State)
        End Sub

        <Fact>
        Public Sub RenamedSessionIsFoundByItsNewName()
            Dim s As SessionUA = AddSession()
            s.Name = "Linea2"

            ' The project's session collection must follow the rename, so lookup by the new name
            ' returns the same object.
            Assert.Same(s, mClient.Project.Sessions("Linea2"))
        End Sub

        <Theory>
        <InlineData(False)>
        <InlineData(True)>
        Public Sub CancelOnTheSaveChangesPromptOrOnItsSaveKeepsTheWindowAndTheProject(save As Boolean)
            Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "UaClientClose")
            Dim c As New ClientInstance(IO.Path.Combine(dir, "c.log"), IO.Path.Combine(dir, "c.ini"), False)
            ' FormMain is not public and is read by reflection; setting Modificato to True makes
            ' closing the window ask about saving changes.
            Dim form = CType(GetType(ClientInstance).GetProperty("FormMain", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(c), Windows.Forms.Form)
            Dim modified = GetType(ClientInstance).GetProperty("Modificato")
            c.ShowForm()
            modified.SetValue(c, True)
            Dim project = c.Project
            ' Cancel on the prompt, or Yes and then Cancel on the save dialog of the unnamed project, from
            ' inside their modal loops.
            Dim answers As New Queue(Of Windows.Forms.DialogResult)(If(save, {Windows.Forms.DialogResult.Yes, Windows.Forms.DialogResult.Cancel}, {Windows.Forms.DialogResult.Cancel}))
            Dim answered As New HashSet(Of Windows.Forms.Form)
            Dim t As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
                                       ' The timer ticks inside the modal loops, and the answered
                                       ' set makes sure each modal form, never the main one, is
                                       ' answered at most once and in queue order.
                                       If f IsNot form AndAlso f.Modal AndAlso answered.Add(f) AndAlso answers.Count > 0 Then f.DialogResult = answers.Dequeue()
                                   Next
                               End Sub
            t.Start()
            Try
                form.Close()
                ' An empty queue shows that every expected dialog appeared, and the window and the
                ' same project must still be there after the cancelled close.
                Assert.Empty(answers)
                Assert.False(form.IsDisposed)
                Assert.Same(project, c.Project)
            Finally
                t.Dispose()
                ' Modificato is reset so the final Close shuts the window without prompting again.
                modified.SetValue(c, False)
                form.Close()
            End Try
        End Sub

        <Fact>
        Public Sub ServerAddedWhileTheGridHasTheFocusGetsItsSubscription()
            Dim dir = IO.Path.Combine(IO.Path.GetTempPath(), "UaClientAdd")
            Dim c As New ClientInstance(IO.Path.Combine(dir, "c.log"), IO.Path.Combine(dir, "c.ini"), False)
            Dim form = CType(GetType(ClientInstance).GetProperty("FormMain", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(c), Windows.Forms.Form)
            Dim member = Function(name As String) form.GetType().GetProperty(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(form)
            c.ShowForm()
            Try
                ' The grid holds the focus when the menu command runs, which is the case under
                ' test.
                form.ActiveControl = CType(member("grdItems"), Windows.Forms.Control)
                CType(member("msModificaAddServer"), Windows.Forms.ToolStripMenuItem).PerformClick()
                ' The server added through the menu must come with a subscription of its own.
                Assert.Equal(1, c.Project.Sessions(0).Subscriptions.Count)
            Finally
                GetType(ClientInstance).GetProperty("Modificato").SetValue(c, False)
                form.Close()
            End Try
        End Sub

        <Fact>
        Public Sub DiscoveryWithNoServerShowsTheNoServerNode()
            Using f As New Windows.Forms.Form, b As New Landador.OPCUA.Controls.BrowseNet
                f.Controls.Add(b)
                f.Show()
                Const flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
                Dim tv = CType(b.GetType().GetProperty("tv", flags).GetValue(b), Windows.Forms.TreeView)
                ' The manual connection node is the tree view's last root node.
                Dim manual = tv.Nodes(tv.Nodes.Count - 1)
                tv.SelectedNode = manual
                ' Escape on the manual connection's edit adds no host.
                b.GetType().GetMethod("tv_DoubleClick", flags).Invoke(b, {tv, EventArgs.Empty})
                b.GetType().GetMethod("tv_AfterLabelEdit", flags).Invoke(b, {tv, New Windows.Forms.NodeLabelEditEventArgs(manual, Nothing)})
                Assert.Equal(0, manual.Nodes.Count)
                b.GetType().GetMethod("tv_DoubleClick", flags).Invoke(b, {tv, EventArgs.Empty})
                ' The .invalid top-level domain is reserved and never resolves, so discovery on
                ' this host finds no server.
                b.GetType().GetMethod("tv_AfterLabelEdit", flags).Invoke(b, {tv, New Windows.Forms.NodeLabelEditEventArgs(manual, "nohost.invalid")})
                Dim host = manual.Nodes(0)
                host.Expand()
                ' The expected text comes from the assembly's own resources, so the test holds
                ' whatever language they carry.
                Dim noServer = CStr(GetType(ClientInstance).Assembly.GetType("Landador.Risorse.TestiLoc").GetProperty("NoServer", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing))
                ' The result of waiting is ignored; the asserts that follow do the checking.
                Client.ClientOnlineTests.waitFor(Function() host.Nodes.Count = 1 AndAlso host.Nodes(0).Text = noServer)
                Assert.Equal(noServer, host.Nodes(0).Text)
                Assert.Equal(1, host.Nodes.Count)
            End Using
        End Sub

    End Class

End Namespace
