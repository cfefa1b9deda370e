Imports System.Threading
Imports Landador.OPC.Common
Imports Landador.OPC.AE

Namespace Opc

    ''' <summary>The jobs of an OPC AE client through LandadorOPC's classes, against the AE server stand-in.</summary>
    Public Class OpcAEServerTests

        Private Const ProgID As String = "Landador.SimulationAE.1"
        ''' <summary>
        ''' Category ID used both by the subscription filter and by the check that every received
        ''' notification belongs to it.
        ''' </summary>
        Private Const LevelCategory As Integer = 3

        ''' <summary>A started subscription to the level alarms and the first event it receives that matches.</summary>
        Private Shared Function waitForEvent(server As OPCServerAE, match As Func(Of EventNotification, Boolean)) As EventNotification
            ' Each call adds a subscription named "S", and the tests reach it as Subscriptions(0),
            ' so each test calls this helper once.
            Dim s As Subscription = server.Subscriptions.Add("S")
            s.Filters.Categories = {LevelCategory}
            Dim received As EventNotification = Nothing
            ' The handler can run on another thread and more than once; IsSet keeps only the first
            ' matching notification, and Set releases the wait below.
            Dim arrived As New ManualResetEventSlim
            AddHandler s.EventChanged, Sub(sender, e)
                                           Dim n As EventNotification = e.Notifications.FirstOrDefault(match)
                                           If n IsNot Nothing AndAlso Not arrived.IsSet Then received = n : arrived.Set()
                                       End Sub
            ' Started only after the handler is attached, so no event arrives unseen; if none
            ' matches within 15 seconds the assertion fails the test.
            s.SetStatus(ConnectionState.Started)
            Assert.True(arrived.Wait(15000))
            Return received
        End Function

        <Fact>
        Public Sub Subscription_ReceivesTheEventsOfItsCategories()
            Using server As New OPCServerAE(ProgID)
                server.Connect()
                Dim n As EventNotification = waitForEvent(server, Function(e) True)
                ' The subscription also keeps what it receives in Notifications; with a match that
                ' accepts everything, the first notification in the first batch is both the one
                ' returned and the first one stored.
                Assert.Same(n, server.Subscriptions(0).Notifications(0))
                Assert.All(server.Subscriptions(0).Notifications, Sub(e) Assert.Equal(LevelCategory, e.CategoryID))
                Assert.Equal("LevelAlarm", n.ConditionName)
                ' Conditions seen in events must also be found in the server's condition
                ' collection under the same source and name.
                Assert.Contains(server.Conditions, Function(c) c.Source = n.SourceID AndAlso c.Name = "LevelAlarm")
            End Using
        End Sub

        <Fact>
        Public Sub Acknowledge_ChangesTheConditionState()
            Using server As New OPCServerAE(ProgID)
                server.Connect()
                Dim n As EventNotification = waitForEvent(server, Function(e) e.AckRequired)
                ' The condition is looked up by the same source-and-name key used when conditions
                ' are added.
                Dim cond As Condition = server.Conditions(Condition.GetUniqueName(n.SourceID, n.ConditionName))
                cond.Acknowledge("tester", "seen")
                ' Refresh reads the state back from the server, so the asserts below check what
                ' the server recorded for the acknowledgement.
                cond.Refresh()
                Assert.True(cond.Acknowledged)
                Assert.Equal("tester", cond.AcknowledgerID)
                Assert.Equal("seen", cond.Comment)
            End Using
        End Sub

        <Fact>
        Public Sub Browser_AddsTheSourcesOfTheAreasOnly()
            ' The browser control is hosted in a shown form so that it and its tree view have
            ' window handles before being browsed.
            Using server As New OPCServerAE(ProgID), f As New Form, b As New Landador.OPC.Controlli.OPCBrowseAE
                f.Controls.Add(b)
                f.Show()
                Dim sources As New List(Of String)
                AddHandler b.ConnectsSources, Sub(ids) sources.AddRange(ids)
                b.UpdateOPCServerList(server)
                ' Disconnected, the roots can't be browsed and give no source.
                b.AddAllTags()
                server.Connect()
                ' The tree view is private, so it is read by reflection to select nodes directly.
                Dim tv = CType(b.GetType().GetProperty("tv", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(b), TreeView)
                tv.SelectedNode = tv.Nodes(1)
                b.AddBranchTags()
                ' Neither the disconnected AddAllTags nor the second root node raised
                ' ConnectsSources, so the list is still empty here.
                Assert.Empty(sources)
                tv.SelectedNode = tv.Nodes(0)
                b.AddBranchTags()
                ' Only the first root node leads to sources, which the event then reports.
                Assert.NotEmpty(sources)
            End Using
        End Sub

    End Class

End Namespace
