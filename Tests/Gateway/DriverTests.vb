Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Landador.Mapping
Imports Landador.Modbus
Imports Landador.OPC.AE
Imports Landador.OPC.DA
Imports Landador.OPCUA

Namespace Gateway

    ''' <summary>
    ''' The gateway's driver: a project with a Modbus slave on this machine whose variables are mapped
    ''' to an item of the OPC DA stand-in, a condition of the OPC AE stand-in and an item of the OPC UA
    ''' stand-in, started and stopped as the main window does it, with a Modbus TCP master.
    ''' </summary>
    Public Class DriverTests

        Friend Const DaProgID As String = "Landador.SimulationDA.1"
        Private Const UaUrl As String = "opc.tcp://localhost:48462/Demo"

        Friend Shared Function FreePort() As Integer
            Dim l As New TcpListener(IPAddress.Loopback, 0)
            l.Start()
            Dim p = CType(l.LocalEndpoint, IPEndPoint).Port
            l.Stop()
            Return p
        End Function

        Friend Shared Function WaitFor(condition As Func(Of Boolean)) As Boolean
            Dim sw = Stopwatch.StartNew()
            Do Until condition()
                If sw.ElapsedMilliseconds > 10000 Then Return False
                Thread.Sleep(50)
            Loop
            Return True
        End Function

        ''' <summary>Sends one request PDU for unit 1 to the slave on port and returns the response PDU.</summary>
        Friend Shared Function ModbusRequest(port As Integer, ParamArray pdu As Byte()) As Byte()
            Using c As New TcpClient()
                c.Connect(IPAddress.Loopback, port)
                Dim s = c.GetStream()
                s.ReadTimeout = 5000
                Dim frame = New Byte() {0, 1, 0, 0, 0, CByte(pdu.Length + 1), 1}.Concat(pdu).ToArray()
                s.Write(frame, 0, frame.Length)
                Dim r(259) As Byte, n = 0
                Do While n < 7 OrElse n < 6 + r(5)
                    Dim k = s.Read(r, n, r.Length - n)
                    If k = 0 Then Throw New IO.EndOfStreamException()
                    n += k
                Loop
                Return r.Skip(7).Take(r(5) - 1).ToArray()
            End Using
        End Function

        ''' <summary>Holding registers first to first + count - 1 (0-based) read with FC 3.</summary>
        Friend Shared Function ReadHolding(port As Integer, first As Integer, count As Integer) As Integer()
            Dim r = ModbusRequest(port, 3, 0, CByte(first), 0, CByte(count))
            Return Enumerable.Range(0, count).Select(Function(i) CInt(r(2 + 2 * i)) << 8 Or r(3 + 2 * i)).ToArray()
        End Function

        ''' <summary>
        ''' A project as the windows build it: slave "S1" on port with 20 holding registers, and the
        ''' DA item Memory.Int32 (a DINT at address 1) of the DA stand-in.
        ''' </summary>
        Friend Shared Function NewProject(port As Integer) As Driver.Project
            Dim p As New Driver.Project
            Dim slave As New ModbusSlave With {.Name = "S1", .Port = port}
            p.Slaves.Add(slave)
            Dim area As New MemoryArea With {.Type = DataModel.HoldingRegister, .Length = 20}
            slave.MemoryAreas.Add(area)
            Dim server As New OPCServerDA(DaProgID)
            p.ServersDA.Add(server)
            Dim item = server.Groups.Add("G1", 100, 0, 0, 0, -1).Items.Add("Memory.Int32", -1)
            item.CanonicalDataType = Runtime.InteropServices.VarEnum.VT_I4
            item.AccessRights = 3
            map(p, New OpcDaMap(item, ConnectedProperties.Value), area, 1, ModbusSlaveDataType._DINT)
            Return p
        End Function

        ''' <summary>Adds a variable to area and maps it to an OPC side, as the variable window's Apply does.</summary>
        Private Shared Function map(p As Driver.Project, opc As Map, area As MemoryArea, address As Integer, type As ModbusSlaveDataType) As Variable
            Dim v As New Variable With {.Name = SharedFunctions.GetVarName(area), .AddressBase1 = CUShort(address), .DataType = type}
            area.Variables.Add(v)
            Dim m As New Mapping.Mapping(opc, New ModbusSlaveMap(v))
            p.Mappings.Add(m)
            p.DictionaryVars.Add(v, m)
            Return v
        End Function

        <Fact>
        Public Sub StartedDriverCarriesOpcValuesToTheSlaveAndBack()
            Dim app As LandadorApplication = modMain.LandadorApplication
            app.InitService(True, True)
            Dim port = FreePort()
            Dim p = NewProject(port)
            Dim area = p.Slaves("S1").MemoryAreas(0)
            ' AE: the quality of a level alarm of the AE stand-in, an INT at address 5.
            Dim ae As New OPCServerAE("Landador.SimulationAE.1")
            p.ServersAE.Add(ae)
            Dim cond = ae.Conditions.Add(New Condition With {.Source = "Plant.Line1.Tank1", .Name = "LevelAlarm"})
            Dim subscription = ae.Subscriptions.Add("S")
            subscription.Filters.EventTypes = 4
            map(p, New OpcAeMap(subscription, cond, ConnectedProperties.Quality), area, 5, ModbusSlaveDataType._INT)
            ' UA: the demo server's Int32, a DINT at address 7.
            Dim session As New SessionUA(UaUrl)
            p.ProjectUA.Sessions.Add(session)
            Dim sb As New SubscriptionUA With {.Name = "Sottoscrizione1", .PublishingInterval = 100}
            session.Subscriptions.Add(sb)
            Dim itemUA As New ItemUA()
            itemUA.MonitoredItem.StartNodeId = Global.Opc.Ua.NodeId.Parse("ns=2;s=Demo.Int32")
            sb.Items.Add(itemUA)
            map(p, New OpcUaMap(itemUA, ConnectedProperties.Value), area, 7, ModbusSlaveDataType._DINT)
            Dim client As New ClientInstance(LandadorApplication.Logger) With {.Project = p.ProjectUA}

            app.Progetto = p
            Using other As New OPCServerDA(DaProgID)
                other.Connect()
                Dim otherGroup = other.Groups.Add("Other", 100, 0, 0, 0, -1)
                Dim otherItem = otherGroup.Items.Add("Memory.Int32", -1)
                otherGroup.SetStatus(Landador.OPC.Common.ConnectionState.Connected, True)
                Assert.Equal(0, otherItem.SyncWrite(123456))
                Try
                    ' As the main window's Start does.
                    app.License.LicenseControl(True)
                    p.ConnectAll()
                    app.DriverAvviato = True

                    ' 123456 set on the DA stand-in by another client, the AE quality (good) and 42 written to the UA item.
                    Assert.True(WaitFor(Function() ReadHolding(port, 0, 2).SequenceEqual({1, 57920})))
                    Assert.True(WaitFor(Function() ReadHolding(port, 4, 1)(0) = &HC0))
                    itemUA.Write(42)
                    Assert.True(WaitFor(Function() ReadHolding(port, 6, 2).SequenceEqual({0, 42})))

                    ' A master writes -2 into the DA variable and 77 into the UA one.
                    ModbusRequest(port, 16, 0, 0, 0, 2, 4, &HFF, &HFF, &HFF, &HFE)
                    Assert.True(WaitFor(Function() otherItem.SyncRead() = 0 AndAlso Equals(-2, otherItem.Value)))
                    ModbusRequest(port, 16, 0, 6, 0, 2, 4, 0, 0, 0, 77)
                    Assert.True(WaitFor(Function() 77.Equals(itemUA.Value?.Value)))
                Finally
                    app.License.LicenseControl(False)
                    app.DriverAvviato = False
                    p.DisconnectAll()
                End Try
            End Using
            Assert.Throws(Of SocketException)(Sub() ReadHolding(port, 0, 1))
        End Sub

    End Class

End Namespace
