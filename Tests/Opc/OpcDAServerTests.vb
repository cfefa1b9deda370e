Imports System.Runtime.InteropServices
Imports System.Threading
Imports Landador.OPC.Common
Imports Landador.OPC.DA

Namespace Opc

    ''' <summary>The jobs of an OPC DA client through LandadorOPC's classes, against the DA server stand-in.</summary>
    Public Class OpcDAServerTests

        Private Const ProgID As String = "Landador.SimulationDA.1"

        ''' <summary>
        ''' Connects, adds one group and one item per ID, each with client handle -1, then starts
        ''' the group; the items are therefore reached by position, never by handle.
        ''' </summary>
        Private Shared Function startedGroup(server As OPCServerDA, ParamArray itemIDs As String()) As OPCGroup
            server.Connect()
            Dim group As OPCGroup = server.Groups.Add("G", 100, 0, 0, 0, -1)
            For Each id As String In itemIDs
                group.Items.Add(id, -1)
            Next
            group.SetStatus(ConnectionState.Started, True)
            Return group
        End Function

        <Fact>
        Public Sub ServerList_ListsTheDAServer()
            ' The DA 2.0 server list from the component categories must include this ProgID.
            Dim servers As List(Of OPCServerName) = OPCServerBrowser.GetOPCServers(String.Empty, ServerType.Data_Access_2_0)
            Assert.Contains(servers, Function(s) s.ProgID = ProgID)
        End Sub

        <Fact>
        Public Sub Connect_ReadsTheServerStatus()
            Using server As New OPCServerDA(ProgID)
                server.Connect()
                Assert.True(server.Connected)
                Assert.Equal(OPC_SERVER_STATUS.RUNNING, server.ServerState)
                ' The lower bound rules out an unset, near-minimum time; the upper bound is the
                ' current time the same status reported.
                Assert.InRange(server.StartTime, Date.MinValue.AddYears(2000), server.CurrentTime)
                Assert.Contains("OPC DA", server.VendorInfo)
            End Using
        End Sub

        <Fact>
        Public Sub ActiveItem_ReceivesDataChanges()
            Using server As New OPCServerDA(ProgID)
                Dim group As OPCGroup = startedGroup(server, "Simulation.Sine")
                Dim values As New Concurrent.ConcurrentQueue(Of Object)
                ' The group holds a single item, so each data change carries it at index 0.
                AddHandler group.DataChange, Sub(s, e) values.Enqueue(e.OPCItems(0).Value)
                Dim deadline As Date = Date.Now.AddSeconds(5)
                ' Polls for up to five seconds until two different values were seen; Distinct
                ' enumerates a snapshot of the concurrent queue, so it is safe while the handler
                ' keeps adding.
                Do While Date.Now < deadline AndAlso values.Distinct.Count < 2
                    Thread.Sleep(50)
                Loop
                Assert.True(values.Distinct.Count >= 2)
                ' 0xC0 is the OPC quality Good with no substatus and no limit bits.
                Assert.Equal(&HC0S, group.Items(0).Quality)
            End Using
        End Sub

        <Fact>
        Public Sub SyncWrite_IsReadBack()
            Using server As New OPCServerDA(ProgID)
                Dim item As OPCItem = startedGroup(server, "Memory.Double").Items(0)
                ' The millisecond part makes the value differ between runs, for instance 437 gives
                ' 437.25, so a value left by an earlier run can't pass; 0.25 is exact in binary,
                ' so the equality below holds.
                Dim value As Double = Date.Now.Millisecond + 0.25
                ' SyncWrite and SyncRead return 0 on success; Value is only checked after the read
                ' has filled it.
                Assert.Equal(0, item.SyncWrite(value))
                Assert.Equal(0, item.SyncRead())
                Assert.Equal(value, item.Value)
            End Using
        End Sub

        <Fact>
        Public Sub AsyncWrite_IsReadBackAsync()
            Using server As New OPCServerDA(ProgID)
                Dim group As OPCGroup = startedGroup(server, "Memory.String")
                Dim written As New ManualResetEventSlim, read As New ManualResetEventSlim
                AddHandler group.WriteComplete, Sub(s, e) written.Set()
                AddHandler group.ReadComplete, Sub(s, e) read.Set()
                Dim value As String = Guid.NewGuid.ToString
                ' The async read is issued only after WriteComplete, so it can't return the value
                ' from before the write.
                Assert.Equal(0, group.Items(0).AsyncWrite(value))
                Assert.True(written.Wait(5000))
                Assert.Equal(0, group.Items(0).AsyncRead())
                ' Value is read after ReadComplete, once the read result has reached the item.
                Assert.True(read.Wait(5000))
                Assert.Equal(value, group.Items(0).Value)
            End Using
        End Sub

        <Fact>
        Public Sub Browser_ListsBranchesAndLeaves()
            Using server As New OPCServerDA(ProgID)
                server.Connect()
                Using browser As OPCBrowserDA = server.CreateBrowser
                    browser.MoveToRoot()
                    ' Sorted because the order in which branches come back is not fixed.
                    Assert.Equal({"Memory", "Simulation"}, browser.GetBranch.OrderBy(Function(b) b))
                    browser.MoveDown("Memory")
                    Assert.Equal({"Arrays"}, browser.GetBranch)
                    Assert.Contains("Int32", browser.GetLeaf)
                    ' The item ID is the branch path joined to the leaf name with a dot.
                    Assert.Equal("Memory.Int32", browser.GetItemID("Int32"))
                End Using
            End Using
        End Sub

        <Fact>
        Public Sub ItemProperties_AreTheItemsOwn()
            Using server As New OPCServerDA(ProgID)
                server.Connect()
                Dim props As List(Of OPCProperty) = server.QueryAvailableProperties("Memory.Int16", True)
                ' OPC DA property IDs: 1 is the canonical data type, 5 the access rights and 101
                ' the item description.
                Dim data = server.GetItemProperties("Memory.Int16", props).ToDictionary(Function(p) p.PropertyID, Function(p) p.Data)
                Assert.Equal(CShort(VarEnum.VT_I2), data(1))
                Assert.Equal(CInt(OPC_ACCESS_RIGHTS.READWRITEABLE), data(5))
                Assert.Equal("Writable 16-bit integer", data(101))
            End Using
        End Sub

    End Class

End Namespace
