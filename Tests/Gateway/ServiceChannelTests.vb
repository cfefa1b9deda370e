Imports System.ServiceModel
Imports Landador.Communication

Namespace Gateway

    Public Class ServiceChannelTests

        Private Class Callback
            Implements IServiceChannelCallback

            Public ReadOnly Started As New Threading.ManualResetEventSlim
            Public ReadOnly Stopped As New Threading.ManualResetEventSlim

            Public Sub ApplicationStatusChange(isStarted As Boolean, impLog As McLog.ImpostazioniLog) Implements IServiceChannelCallback.ApplicationStatusChange
                If isStarted Then Started.Set() Else Stopped.Set()
            End Sub
            Public Sub ShutdownRequest() Implements IServiceChannelCallback.ShutdownRequest
            End Sub
            Public Sub SendSettings(serviceSetting As ServiceSettings) Implements IServiceChannelCallback.SendSettings
            End Sub
            Public Sub SendLog(str As String, tipo As McLog.TipoLog) Implements IServiceChannelCallback.SendLog
            End Sub
        End Class

        ''' <summary>
        ''' A client of the service's channel starts and stops the driver and hears of each change.
        ''' </summary>
        <Fact>
        Public Sub ChannelClientStartsAndStopsTheApplication()
            Dim app As LandadorApplication = modMain.LandadorApplication
            ' Outside a service host ServiceBase.Run returns at once, leaving the service prepared.
            app.InitService(True, True)
            Assert.True(app.StartServiceChannel())
            Dim cb As New Callback
            Dim factory As New DuplexChannelFactory(Of Communication.IServiceChannel)(New InstanceContext(cb), New NetTcpBinding(SecurityMode.None), New EndpointAddress(LandadorAppBase.SERVICE_CHANNEL_URI))
            Dim channel As Communication.IServiceChannel = factory.CreateChannel()
            Try
                channel.Connect()
                channel.StartApplication()
                Assert.True(cb.Started.Wait(10000))
                Assert.True(app.DriverAvviato)
                channel.StopApplication()
                Assert.True(cb.Stopped.Wait(10000))
                Assert.False(app.DriverAvviato)
                channel.Disconnect()
            Finally
                CType(channel, ICommunicationObject).Abort()
                For i As Integer = 1 To 20
                    If app.StopServiceChannel() Then Exit For
                    Threading.Thread.Sleep(100)
                Next
            End Try
        End Sub

    End Class

End Namespace
