Imports System.Threading
Imports Opc.Ua
Imports Opc.Ua.Client
Imports Landador.OPCUA.Server
Imports Landador.OPCUA.Controls

''' <summary>
''' The host's part for the OPC UA server library: settings with users, the server started on the
''' UA stand-in, its monitor control in a form, and client sessions that log in and write.
''' </summary>
Module Program

    ''' <summary>
    ''' Windows Forms, and the Clipboard read later through BeginInvoke, need this thread to be a
    ''' single-threaded apartment.
    ''' </summary>
    <STAThread()>
    Sub Main()
        ' Settings: "operatore" may write, "ospite" only reads, anonymous users may not write.
        Dim cfg As New ServerConfig() With {.AuthenticationUserNameEnabled = True, .DisableWriteWithAnonymous = True,
                                            .EnableAccessToAllWindowsUsers = False}
        cfg.Users.Add(New User() With {.Name = "operatore", .Password = "segreto"})
        cfg.Users.Add(New User() With {.Name = "ospite", .Password = "ospite", .IsReadonly = True})

        ' CreateConfiguration reads the cfg flags once into new objects, so changing cfg
        ' afterwards does not change the endpoints, security policies or login kinds.
        Dim configuration As ApplicationConfiguration = CreateConfiguration(cfg, "UaServerExample")
        Dim server As New LandadorServer("Landador", "UaServerExample", "www.example.com") With {.ServerConfig = cfg}
        server.Start(configuration)
        ' Every client session subscribes to and writes this node's NodeId, and its Value is
        ' reported once the four sessions are done.
        Dim setpoint As BaseDataVariableState = server.LandadorNodeManager.AddVariable("Linea1.Setpoint", 0.0)

        Application.EnableVisualStyles()
        Dim form As New Form() With {.Text = "Landador OPC UA server", .Size = New Size(900, 520)}
        Dim ctl As New ServerCtl() With {.Dock = DockStyle.Fill}
        Dim log As New ListBox() With {.Dock = DockStyle.Bottom, .Height = 170}
        ' The Fill control is added before the bottom-docked list because Windows Forms docks from
        ' the back of the z-order. The later-added list takes its strip first and the server
        ' control fills the rest.
        form.Controls.Add(ctl)
        form.Controls.Add(log)
        ctl.Initialize(server, configuration)

        ' Connect runs on a worker thread, so each report line is posted to the form's thread. The
        ' form's handle exists by then because this is only called after Shown.
        Dim write As Action(Of String) = Sub(text) form.BeginInvoke(Sub() log.Items.Add(text))
        ' The worker thread fills this list and it is read after Application.Run returns. A
        ' refused login adds Nothing.
        Dim sessions As New List(Of Session)
        AddHandler form.Shown,
            Sub()
                ' When TCP is enabled, the first base address is the opc.tcp one, since it is
                ' added first. With no transport enabled, this index throws.
                Dim url As String = configuration.ServerConfiguration.BaseAddresses(0)
                ' Session.Create(...).Result and Write block, so the clients run here rather than
                ' on the form's thread. IsBackground lets the process end if the form closes while
                ' they still run.
                Dim clients As New Thread(
                    Sub()
                        ' There are four cases in turn: a writing user, a read-only user, an
                        ' anonymous session and a wrong password. Each writes its own value, so
                        ' the final Setpoint shows which write took effect.
                        sessions.Add(Connect(url, "operatore", "segreto", setpoint.NodeId, 42.5, write))
                        sessions.Add(Connect(url, "ospite", "ospite", setpoint.NodeId, 1.0, write))
                        sessions.Add(Connect(url, Nothing, Nothing, setpoint.NodeId, 2.0, write))
                        sessions.Add(Connect(url, "operatore", "sbagliata", setpoint.NodeId, 3.0, write))
                        write("Setpoint = " & setpoint.Value.ToString())
                        ' The endpoint URL through ServerCtl's clipboard button.
                        form.BeginInvoke(Sub()
                                             ' This searches ServerCtl's nested controls for the
                                             ' one named btnToClipboard and clicks it. The index
                                             ' (0) and the cast throw if there is no such button.
                                             ' Running inside BeginInvoke keeps the Clipboard read
                                             ' on the STA form thread.
                                             DirectCast(ctl.Controls.Find("btnToClipboard", True)(0), Button).PerformClick()
                                             log.Items.Add("Clipboard: " & Clipboard.GetText())
                                         End Sub)
                    End Sub) With {.IsBackground = True}
                clients.Start()
            End Sub
        Application.Run(form)

        ' Refused logins left Nothing entries. Sessions are closed before the server is stopped.
        For Each s As Session In sessions.Where(Function(x) x IsNot Nothing)
            s.Close()
        Next
        server.Stop()
    End Sub

    ''' <summary>
    ''' The stack's configuration from the settings: the endpoints (opc.tcp and https on localhost),
    ''' the security modes and the login kinds the settings enable.
    ''' </summary>
    Function CreateConfiguration(cfg As ServerConfig, name As String) As ApplicationConfiguration
        Dim sc As New ServerConfiguration() With {.MaxSessionCount = cfg.MaxSessionCount, .MinPublishingInterval = cfg.MinPublishingInterval}
        If cfg.TcpEnable Then sc.BaseAddresses.Add("opc.tcp://localhost:" & cfg.TcpPort & "/" & name)
        If cfg.HttpsEnable Then sc.BaseAddresses.Add("https://localhost:" & cfg.HttpsPort & "/" & name)
        If cfg.SecurityModeNoneEnabled Then sc.SecurityPolicies.Add(New ServerSecurityPolicy() With {.SecurityMode = MessageSecurityMode.None, .SecurityPolicyUri = SecurityPolicies.None})
        ' Sign and SignAndEncrypt both use Basic256Sha256, while mode None pairs only with the
        ' None policy.
        If cfg.SecurityModeSignEnabled Then sc.SecurityPolicies.Add(New ServerSecurityPolicy() With {.SecurityMode = MessageSecurityMode.Sign, .SecurityPolicyUri = SecurityPolicies.Basic256Sha256})
        If cfg.SecurityModeSignAndEncryptEnabled Then sc.SecurityPolicies.Add(New ServerSecurityPolicy() With {.SecurityMode = MessageSecurityMode.SignAndEncrypt, .SecurityPolicyUri = SecurityPolicies.Basic256Sha256})
        If cfg.AuthenticationAnonymousEnabled Then sc.UserTokenPolicies.Add(New UserTokenPolicy(UserTokenType.Anonymous))
        If cfg.AuthenticationUserNameEnabled Then sc.UserTokenPolicies.Add(New UserTokenPolicy(UserTokenType.UserName))
        Return New ApplicationConfiguration() With {.ApplicationName = name, .ApplicationUri = "urn:localhost:Landador:" & name,
            .ApplicationType = ApplicationType.Server, .ServerConfiguration = sc, .SecurityConfiguration = New SecurityConfiguration() With {
                .AutoAcceptUntrustedCertificates = cfg.AutoAcceptUntrustedCertificates}}
    End Function

    ''' <summary>
    ''' A client session (anonymous when user is Nothing) with a subscription to the node, that then
    ''' writes the value; each step is reported. Returns the session, or Nothing when the login is refused.
    ''' </summary>
    Function Connect(url As String, user As String, password As String, nodeId As NodeId, value As Double, report As Action(Of String)) As Session
        ' This label is used for reports and as the session name. (Nothing, Nothing) gives
        ' "anonimo", and ("operatore", "sbagliata") gives "operatore (password errata)". In Visual
        ' Basic a Nothing password equals "", not "sbagliata".
        Dim who As String = If(user, "anonimo") & If(password = "sbagliata", " (password errata)", "")
        Dim client As New ApplicationConfiguration() With {.ApplicationName = "Client " & who, .ApplicationType = ApplicationType.Client}
        Dim identity As IUserIdentity = If(user Is Nothing, New UserIdentity(), New UserIdentity(user, password))
        Dim session As Session
        Try
            ' After the endpoint come: no endpoint update before connecting, no domain check, the
            ' label as session name, a 60000 ms session timeout and no preferred locales. Result
            ' waits and wraps a failure, such as a refused identity, in an AggregateException.
            session = Session.Create(client, New ConfiguredEndpoint(Nothing, New EndpointDescription(url), Nothing), False, False,
                                     who, 60000, identity, Nothing).Result
        Catch ex As AggregateException
            report(who & ": login refused - " & ex.InnerException.Message)
            Return Nothing
        End Try
        report(who & ": connected")
        Dim subscription As New Subscription() With {.DisplayName = who, .PublishingInterval = 500}
        session.AddSubscription(subscription)
        subscription.Create()
        subscription.AddItem(New MonitoredItem() With {.StartNodeId = nodeId})
        subscription.ApplyChanges()
        Try
            Dim results As StatusCodeCollection = Nothing
            Dim diagnostics As DiagnosticInfoCollection = Nothing
            ' A refusal can come back as a Bad status in results(0) or as a
            ' ServiceResultException, and both are reported.
            session.Write(Nothing, New WriteValueCollection From {New WriteValue() With {.NodeId = nodeId, .AttributeId = Attributes.Value,
                          .Value = New DataValue(New [Variant](value))}}, results, diagnostics)
            report(who & ": write " & value & " - " & results(0).ToString())
        Catch ex As ServiceResultException
            report(who & ": write refused - " & ex.Message)
        End Try
        Return session
    End Function

End Module
