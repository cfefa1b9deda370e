' Hosts the application as a Windows service and provides the installer that registers it. OnStart
' hands startup to a new thread. Depending on the saved service settings, startup opens the
' service channel and then starts the application. Stopping runs in a fixed order: mark the
' application stopped, dispose the project, stop the channel while waiting for connected sessions
' to leave, save settings, then flush and dispose the logger. System shutdown reaches the same
' stop routine through OnShutdown.
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports System.ComponentModel
Imports Landador.Extensions
Imports RSC = Landador.Risorse.TestiCommon

Friend Class LandadorService
  Inherits ServiceBase

  Private ReadOnly mLandadorApplication As LandadorApplication

  ' The main entry point for the service
  Protected Overrides Sub OnStart(ByVal args() As String)
    ' Startup runs on its own thread so that OnStart returns at once to the service control
    ' manager.
    Dim thread As New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf OnBackgroundStart))
    thread.Start(Nothing)
  End Sub

  ' Callback method for background thread
  Protected Sub OnBackgroundStart(ByVal state As Object)
    startService()
  End Sub

  ''' <summary>
  ''' The channel is started before the application, so clients can attach as the application begins
  ''' running.
  ''' </summary>
  Private Sub startService()
    mLandadorApplication.ServiceLogger.WriteInfo(RSC.ServiceStarted.FormatWith(Me.ServiceName), True)
    With mLandadorApplication
      If .ServiceSetting.StartChannelOnStart Then .StartServiceChannel()
      If .ServiceSetting.StartAppOnStart Then .ApplicationIsStarted = True
    End With
  End Sub

  ' The method called when the service stops
  Protected Overrides Sub OnStop()
    ' The application is marked stopped before its Progetto is disposed.
    mLandadorApplication.ApplicationIsStarted = False
    With mLandadorApplication
      .Progetto.Dispose()
      ' If the first stop fails, the loop retries only once the session registry is empty, up to
      ' 20 times with 120 ms pauses; the worst case waits about 50 + 20 × 120 = 2450 ms and then
      ' continues anyway.
      If .StopServiceChannel() = False Then
        Threading.Thread.Sleep(50)
        For i As Integer = 1 To 20
          If Communication.ServiceChannel.ServiceChannels.Count = 0 AndAlso .StopServiceChannel() Then Exit For
          .ServiceLogger.WriteInfo(RSC.WaitingAppClosed2.FormatWith(i), True)
          Threading.Thread.Sleep(120)
        Next
      End If
      ' Settings are saved before the logger is disposed, so the logger is still usable for the
      ' final message.
      .SaveServiceSetting()
      If .ServiceLogger IsNot Nothing Then
        With .ServiceLogger
          .WriteInfo(RSC.ServiceStopped.FormatWith(Me.ServiceName), True)
          .Flush()
          .Dispose()
        End With
      End If
    End With
  End Sub

  Protected Overrides Sub OnContinue()
    MyBase.OnContinue()
  End Sub

  Protected Overrides Sub OnShutdown()
    MyBase.OnShutdown()
    ' Because OnStop runs afterwards, a shutdown writes ServiceStopped2 followed by
    ' ServiceStopped.
    With mLandadorApplication.ServiceLogger
      .WriteInfo(RSC.ServiceStopped2.FormatWith(Me.ServiceName), True)
    End With
    OnStop()
  End Sub

#Region " Costruttore "
  Public Sub New(ByVal ma As LandadorApplication)
    MyBase.New()
    AutoLog = False
    ' With CanShutdown set, system shutdown calls OnShutdown instead of OnStop. That path
    ' logs and then runs the same stop routine.
    CanShutdown = True
    ' Must equal the installer's ServiceName, so that the installed service entry maps to this
    ' class.
    ServiceName = "Opc2ModbusService"
    mLandadorApplication = ma
  End Sub

#End Region

  <DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

End Class

<RunInstaller(True)> _
Public Class ProjectInstaller
  Inherits Installer

  Friend WithEvents TestServiceProcessInstaller As ServiceProcessInstaller
  Friend WithEvents TestServiceInstaller As ServiceInstaller

  Public Sub New()
    MyBase.New()

    TestServiceProcessInstaller = New ServiceProcessInstaller()
    TestServiceInstaller = New ServiceInstaller()

    'service account
    With TestServiceProcessInstaller
      ' With LocalSystem, the Username and Password values are not used.
      .Account = ServiceAccount.LocalSystem
      .Password = Nothing
      .Username = Nothing
    End With

    'service info
    With TestServiceInstaller
      .Description = "Landador OPC Client to Modbus Service"
      .DisplayName = .Description

      '.ServiceName raises an exception if you include this property in the object initializer
      .ServiceName = "Opc2ModbusService"
      .StartType = ServiceStartMode.Automatic
    End With

    'installers
    Me.Installers.AddRange(New System.Configuration.Install.Installer() {TestServiceProcessInstaller, TestServiceInstaller})
  End Sub

  <DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub
End Class
