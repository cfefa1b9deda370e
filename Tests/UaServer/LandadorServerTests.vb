Imports System.Threading
Imports Opc.Ua
Imports Opc.Ua.Client
Imports Landador.OPCUA.Server
Imports Landador.OPCUA.Controls

Namespace UaServer

    ''' <summary>
    ''' Each test starts a LandadorServer on the UA stand-in with settings joined as in
    ''' examples/UaServerExample: "operatore" may write, "ospite" only reads, anonymous users may not write.
    ''' </summary>
    Public Class LandadorServerTests
        Implements IDisposable

        Private Const Url As String = "opc.tcp://localhost:48510/Test"
        Private ReadOnly mConfiguration As ApplicationConfiguration
        Private ReadOnly mServer As LandadorServer
        Private ReadOnly mSetpoint As BaseDataVariableState
        ''' <summary>
        ''' Client sessions opened by the tests, closed in Dispose before the server stops.
        ''' </summary>
        Private ReadOnly mSessions As New List(Of Session)

        Public Sub New()
            ' Users may log in by name and password, anonymous users may not write, and Windows
            ' accounts are not accepted, so only the two users below can log in by name.
            Dim cfg As New ServerConfig() With {.AuthenticationUserNameEnabled = True, .DisableWriteWithAnonymous = True,
                                                .EnableAccessToAllWindowsUsers = False}
            cfg.Users.Add(New User() With {.Name = "operatore", .Password = "segreto"})
            cfg.Users.Add(New User() With {.Name = "ospite", .Password = "ospite", .IsReadonly = True})
            Dim sc As New ServerConfiguration()
            sc.BaseAddresses.Add(Url)
            sc.UserTokenPolicies.Add(New UserTokenPolicy(UserTokenType.Anonymous))
            ' Both token types are offered because the tests connect both anonymously and with a
            ' user name.
            sc.UserTokenPolicies.Add(New UserTokenPolicy(UserTokenType.UserName))
            mConfiguration = New ApplicationConfiguration() With {.ApplicationName = "Test", .ApplicationType = ApplicationType.Server, .ServerConfiguration = sc}
            mServer = New LandadorServer("Landador", "Test", "www.example.com") With {.ServerConfig = cfg}
            mServer.Start(mConfiguration)
            ' Added after Start; the value 0.0 is what the refusal tests check is left unchanged.
            mSetpoint = mServer.LandadorNodeManager.AddVariable("Linea1.Setpoint", 0.0)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mSessions.ForEach(Sub(s) s.Close())
            mServer.Stop()
        End Sub

        Private Function Connect(user As String, password As String) As Session
            ' A Nothing user logs in anonymously, and the session is then named "anonimo".
            Dim identity As IUserIdentity = If(user Is Nothing, New UserIdentity(), New UserIdentity(user, password))
            Dim client As New ApplicationConfiguration() With {.ApplicationName = "Client", .ApplicationType = ApplicationType.Client}
            ' .Result blocks on the async create, so a refused login surfaces as an
            ' AggregateException wrapping the ServiceResultException.
            Dim s As Session = Session.Create(client, New ConfiguredEndpoint(Nothing, New EndpointDescription(Url), Nothing), False, False,
                                              If(user, "anonimo"), 60000, identity, Nothing).Result
            mSessions.Add(s)
            Return s
        End Function

        ''' <summary>
        ''' Writes the single value to the setpoint and returns the status of that one write; the
        ''' refusal tests expect a refused write to throw here instead of returning.
        ''' </summary>
        Private Function Write(session As Session, value As Double) As StatusCode
            Dim results As StatusCodeCollection = Nothing
            Dim diagnostics As DiagnosticInfoCollection = Nothing
            session.Write(Nothing, New WriteValueCollection From {New WriteValue() With {.NodeId = mSetpoint.NodeId, .AttributeId = Attributes.Value,
                          .Value = New DataValue(New [Variant](value))}}, results, diagnostics)
            Return results(0)
        End Function

        ''' <summary>
        ''' Searches all nested controls and takes the first match; a missing name throws on index
        ''' 0.
        ''' </summary>
        Private Shared Function Find(Of T As Control)(ctl As Control, name As String) As T
            Return DirectCast(ctl.Controls.Find(name, True)(0), T)
        End Function

        <Fact>
        Public Sub ServerCtl_ListsTheEndpoint()
            Dim ctl As New ServerCtl()
            ctl.Initialize(mServer, mConfiguration)
            ' The URL list must hold exactly the one configured base address.
            Assert.Equal({Url}, Find(Of ComboBox)(ctl, "cmbUrl").Items.Cast(Of String)())
        End Sub

        <Fact>
        Public Sub ServerCtl_ShowsSessionsAndTheirSubscriptions()
            Dim ctl As New ServerCtl()
            ctl.Initialize(mServer, mConfiguration)
            Dim session As Session = Connect("operatore", "segreto")
            Dim subscription As New Subscription() With {.PublishingInterval = 500}
            session.AddSubscription(subscription)
            subscription.Create()
            Dim sessions As C1.Win.C1FlexGrid.C1FlexGrid = Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(ctl, "grdSession")
            Dim subscriptions As C1.Win.C1FlexGrid.C1FlexGrid = Find(Of C1.Win.C1FlexGrid.C1FlexGrid)(ctl, "grdSubscription")
            ' Two rows are the header row and one data row, so the single session's data sits in
            ' row 1.
            Assert.Equal(2, sessions.Rows.Count)
            Assert.Equal("operatore", sessions.GetData(1, "User"))
            Assert.Equal(2, subscriptions.Rows.Count)
            Assert.Equal(subscription.Id, subscriptions.GetData(1, "Id"))
            ' Column 2 of the subscription row shows the user of the session that owns it.
            Assert.Equal("operatore", subscriptions.GetData(1, 2))
        End Sub

        <Fact>
        Public Sub UserInTheList_LogsInAndWrites()
            Assert.True(StatusCode.IsGood(Write(Connect("operatore", "segreto"), 42.5)))
            ' The value is read from the node on the server side, proving the write reached it.
            Assert.Equal(42.5, CDbl(mSetpoint.Value))
        End Sub

        <Theory>
        <InlineData(Nothing, Nothing)>
        <InlineData("ospite", "ospite")>
        Public Sub AnonymousOrReadOnlyUser_IsRefusedAWrite(user As String, password As String)
            Dim session As Session = Connect(user, password)
            Dim ex As ServiceResultException = Assert.Throws(Of ServiceResultException)(Function() Write(session, 7.0))
            Assert.Equal(StatusCodes.BadUserAccessDenied, ex.StatusCode)
            ' The setpoint still holds its initial 0.0, so the refused write changed nothing.
            Assert.Equal(0.0, CDbl(mSetpoint.Value))
        End Sub

        <Fact>
        Public Sub WrongPassword_IsRefused()
            Dim ex As AggregateException = Assert.Throws(Of AggregateException)(Function() Connect("operatore", "sbagliata"))
            Assert.Equal(StatusCodes.BadUserAccessDenied, DirectCast(ex.InnerException, ServiceResultException).StatusCode)
            ' A refused login must leave no session on the server.
            Assert.Empty(mServer.CurrentInstance.SessionManager.GetSessions())
        End Sub

        <Fact>
        Public Sub CopyButton_PutsTheEndpointUrlOnTheClipboard()
            Dim copied As String = Nothing
            ' The clipboard needs an STA thread, so the form and its control live on one; the form
            ' is shown so the control has handles when the button is clicked.
            Dim sta As New Thread(Sub()
                                      Using form As New Form()
                                          Dim ctl As New ServerCtl()
                                          form.Controls.Add(ctl)
                                          ctl.Initialize(mServer, mConfiguration)
                                          form.Show()
                                          Clipboard.Clear()
                                          Find(Of Button)(ctl, "btnToClipboard").PerformClick()
                                          copied = Clipboard.GetText()
                                      End Using
                                  End Sub)
            sta.SetApartmentState(ApartmentState.STA)
            sta.Start()
            ' copied is read only after Join, once the thread has finished and the value is set.
            sta.Join()
            Assert.Equal(Url, copied)
        End Sub

    End Class

End Namespace
