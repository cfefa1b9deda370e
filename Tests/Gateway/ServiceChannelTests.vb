Imports System.IO
Imports System.ServiceModel
Imports Landador.Communication
Imports Landador.Extensions
Imports Landador.OPC.DA

Namespace Gateway

    Public Class ServiceChannelTests

        ''' <summary>
        ''' Records what the service calls back on this client so the test thread can wait for it.
        ''' Calls may arrive on other threads, hence the thread-safe event and collection types.
        ''' Settings is a BlockingCollection so TryTake can wait with a timeout for each reply.
        ''' ShutdownRequest records nothing.
        ''' </summary>
        Private Class Callback
            Implements IServiceChannelCallback

            Public ReadOnly Started As New Threading.ManualResetEventSlim
            Public ReadOnly Stopped As New Threading.ManualResetEventSlim
            Public ReadOnly Settings As New Concurrent.BlockingCollection(Of ServiceSettings)
            Public ReadOnly Logs As New Concurrent.ConcurrentQueue(Of String)

            Public Sub ApplicationStatusChange(isStarted As Boolean, impLog As McLog.ImpostazioniLog) Implements IServiceChannelCallback.ApplicationStatusChange
                ' The events are never reset, so one Callback instance reports a single start and
                ' a single stop. A test that connects anew also builds a new Callback.
                If isStarted Then Started.Set() Else Stopped.Set()
            End Sub
            Public Sub ShutdownRequest() Implements IServiceChannelCallback.ShutdownRequest
            End Sub
            Public Sub SendSettings(serviceSetting As ServiceSettings) Implements IServiceChannelCallback.SendSettings
                ' Each reply to GetSettings or SetSettings arrives here rather than as a return
                ' value, and is queued for exactly one TryTake.
                Settings.Add(serviceSetting)
            End Sub
            Public Sub SendLog(str As String, tipo As McLog.TipoLog) Implements IServiceChannelCallback.SendLog
                Logs.Enqueue(str)
            End Sub
        End Class

        ''' <summary>The service as the service host drives it: start, then stop.</summary>
        Private Class Service
            Inherits LandadorService
            Public Sub New(app As LandadorApplication)
                MyBase.New(app)
            End Sub
            Public Sub Start()
                ' OnStart gets an empty argument array, as from a host that passes no start
                ' parameters.
                OnStart(New String() {})
            End Sub
            Public Sub Halt()
                OnStop()
            End Sub
        End Class

        ''' <summary>
        ''' Saves the driver test's project (slave on port, Memory.Int32 of the DA stand-in on
        ''' registers 1-2) as the main window's Save does, and returns the file.
        ''' </summary>
        Private Shared Function savedProject(port As Integer) As String
            Dim p = DriverTests.NewProject(port)
            ' The port is part of the file name, so tests using different free ports never share a
            ' project file in the temp folder.
            Dim file = Path.Combine(Path.GetTempPath(), "ServiceChannelTests." & port & ".o2m")
            ' The DA servers' saved form is added to SettingsServersDA before Save, so the file
            ' carries them and loading it can rebuild the OPC side.
            p.SettingsServersDA.AddRange(Landador.OPC.OPCClientGUI.SaveServersDA(p.ServersDA))
            p.Save(file)
            Return file
        End Function

        Private Shared Function connect(cb As Callback) As Communication.IServiceChannel
            ' The callback object is the duplex instance context, which lets the service call back
            ' on this channel. The binding and address mirror those the application hosts at
            ' SERVICE_CHANNEL_URI.
            Dim factory As New DuplexChannelFactory(Of Communication.IServiceChannel)(New InstanceContext(cb), New NetTcpBinding(SecurityMode.None), New EndpointAddress(LandadorAppBase.SERVICE_CHANNEL_URI))
            Dim channel As Communication.IServiceChannel = factory.CreateChannel()
            ' Connect is sent before any other request. The tests then expect callbacks to reach
            ' this client.
            channel.Connect()
            Return channel
        End Function

        Private Shared Sub disconnect(app As LandadorApplication, channel As Communication.IServiceChannel)
            ' Abort drops the client side at once, even if the channel has faulted, so cleanup
            ' cannot block on the service. The loop then retries StopServiceChannel up to 20
            ' times, 100 ms apart (about 2 s), and stops at the first True. A final False is not
            ' reported.
            CType(channel, ICommunicationObject).Abort()
            For i As Integer = 1 To 20
                If app.StopServiceChannel() Then Exit For
                Threading.Thread.Sleep(100)
            Next
        End Sub

        ''' <summary>
        ''' A client of the service's channel starts and stops the driver and hears of each change
        ''' and of the log's entries.
        ''' </summary>
        <Fact>
        Public Sub ChannelClientStartsAndStopsTheApplication()
            ' All tests share the one application object, so each calls InitService again before
            ' using it.
            Dim app As LandadorApplication = modMain.LandadorApplication
            ' Outside a service host ServiceBase.Run returns at once, leaving the service prepared.
            app.InitService(True, True)
            ' The channel must be hosted before connect can reach it.
            Assert.True(app.StartServiceChannel())
            Dim cb As New Callback
            Dim channel = connect(cb)
            Try
                channel.StartApplication()
                ' Wait returns False after 10 s, failing the assertion instead of hanging the
                ' test.
                Assert.True(cb.Started.Wait(10000))
                Assert.True(app.DriverAvviato)
                ' A log line starting with the strOPCServer2 text shows that driver logs are
                ' forwarded to the client after the start.
                Assert.True(DriverTests.WaitFor(Function() cb.Logs.Any(Function(l) l.StartsWith(Risorse.TestiCommon.strOPCServer2))))
                channel.StopApplication()
                Assert.True(cb.Stopped.Wait(10000))
                Assert.False(app.DriverAvviato)
                ' Disconnect is sent while the channel is still open; the Finally's Abort follows
                ' in any case.
                channel.Disconnect()
            Finally
                disconnect(app, channel)
            End Try
        End Sub

        ''' <summary>
        ''' A channel client changes the project file while the application is stopped, not while it
        ''' runs, and gets the settings back each time.
        ''' </summary>
        <Fact>
        Public Sub ChannelClientSetsTheProjectFileOnlyWhileStopped()
            Dim app As LandadorApplication = modMain.LandadorApplication
            app.InitService(True, True)
            Assert.True(app.StartServiceChannel())
            Dim file = savedProject(DriverTests.FreePort())
            Dim cb As New Callback
            Dim channel = connect(cb)
            Try
                Dim settings As ServiceSettings = Nothing
                channel.GetSettings()
                ' TryTake waits up to 10 s for the settings reply.
                Assert.True(cb.Settings.TryTake(settings, 10000))
                settings.ProjectFile = file
                channel.SetSettings(settings)
                ' The echoed settings keep the new file, and the project is loaded: PuntiApp
                ' counts its one point, Memory.Int32.
                Assert.True(cb.Settings.TryTake(settings, 10000))
                Assert.Equal(file, settings.ProjectFile)
                Assert.Equal(1, app.PuntiApp())

                channel.StartApplication()
                Assert.True(cb.Started.Wait(10000))
                ' While the driver runs, a different file is asked for. The reply still names the
                ' first file, showing the change was refused.
                settings.ProjectFile = "other.o2m"
                channel.SetSettings(settings)
                Assert.True(cb.Settings.TryTake(settings, 10000))
                Assert.Equal(file, settings.ProjectFile)
                channel.StopApplication()
                Assert.True(cb.Stopped.Wait(10000))
                channel.Disconnect()
            Finally
                disconnect(app, channel)
                ' The project file is deleted only after the channel is closed.
                IO.File.Delete(file)
            End Try
        End Sub

        ''' <summary>The service's language stays in its own settings: the window's keep theirs.</summary>
        <Fact>
        Public Sub ServiceLanguageLeavesTheWindowsSettings()
            Dim app As LandadorApplication = modMain.LandadorApplication
            ' The service's ini sits beside the window's settings, named after the assembly with
            ' ".Service.ini".
            Dim serviceFile = Configurazione.App.CartellaImpostazioni & Configurazione.App.Assembly & ".Service.ini"
            ' The two files are seeded with different languages (window Italian, service English),
            ' so any leak of the service's language into the window's file shows up.
            Dim window = Settings.RestoreOrEmpty(app.FileImpostazioni)
            window.Language = Languages.Italiano
            window.Save(app.FileImpostazioni)
            Dim service = ServiceSettings.RestoreOrEmpty(serviceFile)
            service.Language = Languages.English
            service.Save(serviceFile)
            Try
                app.InitService(True, True)
                ' Saving after InitService must write the service's settings only; the window's
                ' file is reread and must still say Italian.
                app.SaveApplicationSetting()
                Assert.Equal(Languages.Italiano, Settings.RestoreOrEmpty(app.FileImpostazioni).Language)
            Finally
                ' Italian is restored for the service and for the UI culture, so later tests see
                ' the same language as before.
                service.Language = Languages.Italiano
                service.Save(serviceFile)
                Utils.CultureManager.ApplicationUICulture = New Globalization.CultureInfo("it-IT")
            End Try
        End Sub

        ''' <summary>
        ''' The service started with settings naming a project runs its driver, so a Modbus master
        ''' reads the DA stand-in's value; stopping it stops the driver, saves the settings and logs
        ''' the stop.
        ''' </summary>
        <Fact>
        Public Sub ServiceRunsTheProjectOfItsSettings()
            Dim app As LandadorApplication = modMain.LandadorApplication
            app.InitService(True, True)
            Dim port = DriverTests.FreePort()
            ' The project is named in ServiceSetting before Start, so the start loads it.
            app.ServiceSetting.ProjectFile = savedProject(port)
            ' A separate DA client writes 4321 to Memory.Int32 before the service starts.
            ' SyncWrite returns 0 on success, and Using closes this client afterwards.
            Using other As New OPCServerDA(DriverTests.DaProgID)
                other.Connect()
                Dim g = other.Groups.Add("Other", 100, 0, 0, 0, -1)
                Dim item = g.Items.Add("Memory.Int32", -1)
                g.SetStatus(Landador.OPC.Common.ConnectionState.Connected, True)
                Assert.Equal(0, item.SyncWrite(4321))
            End Using
            Dim service As New Service(app)
            service.Start()
            ' The Int32 spans registers 0 and 1, high word first: 4321 fits in the low word, so
            ' the read is {0, 4321}. WaitFor retries until the driver has started and polled the
            ' value.
            Assert.True(DriverTests.WaitFor(Function() app.ApplicationIsStarted AndAlso DriverTests.ReadHolding(port, 0, 2).SequenceEqual({0, 4321})))

            service.Halt()
            Assert.False(app.DriverAvviato)
            ' After Halt the slave no longer listens, so connecting to its port throws
            ' SocketException.
            Assert.Throws(Of Net.Sockets.SocketException)(Sub() DriverTests.ReadHolding(port, 0, 1))
            Dim folder = Configurazione.App.CartellaImpostazioni & Configurazione.App.Assembly
            ' Stopping saved the settings: the ini read back names the same project file.
            Assert.Equal(app.ServiceSetting.ProjectFile, ServiceSettings.Restore(folder & ".Service.ini").ProjectFile)
            ' The service's log file holds the stop message formatted with the service name.
            Assert.Contains(Risorse.TestiCommon.ServiceStopped.FormatWith("Opc2ModbusService"), File.ReadAllText(folder & ".Service.log"))
            ' The project file is deleted only when every assertion above passed.
            File.Delete(app.ServiceSetting.ProjectFile)
        End Sub

    End Class

End Namespace
