Imports System.ServiceModel
Imports System.ServiceProcess
Imports Landador.Extensions
Imports RSC = Landador.Risorse.TestiCommon

''' <summary>
''' The application and its environment, for the window (Init) and for the service (InitService):
''' project, main form, loggers, settings, language, help, licence, and the service's control channel.
''' </summary>
Friend MustInherit Class LandadorAppBase

    ''' <summary>
    ''' Address of the service's control channel: this machine only.
    ''' </summary>
    Friend Const SERVICE_CHANNEL_URI As String = "net.tcp://localhost:8524/Landador/Opc2ModbusService"

    Protected mProgetto As Driver.Project
    Private mFormMain As Finestre.frmMain
    ''' <summary>
    ''' Shared, because the map classes reach it through the class name (LandadorApplication.Logger).
    ''' </summary>
    Private Shared msLogger As McLog.Log
    Private mServiceLogger As McLog.Log
    Private mSetting As Settings
    Private mServiceSetting As ServiceSettings
    Private mLanguage As Languages
    Private mHTMLHelp As Configurazione.HTMLHelp
    Private WithEvents mLicense As Licensing.License
    Private mServiceHost As ServiceHost
    Private mDriverAvviato As Boolean
    Private mModificato As Boolean
    Private mApplicationIsStarted As Boolean

#Region " Application "

    ''' <summary>
    ''' Current number of points (variables) of the application, counted against the licence.
    ''' </summary>
    Public MustOverride Function PuntiApp() As Integer

    ''' <summary>
    ''' Prepares the window application: settings and language, an empty project, the main form with
    ''' its log, then the licence check (which refuses: the gateway runs in simulation mode).
    ''' </summary>
    Friend Overridable Sub Init(ByVal isSoftwareLicense As Boolean, ByVal isHardwareLicense As Boolean)
        mSetting = Settings.RestoreOrEmpty(FileImpostazioni)
        applyLanguage(mSetting.Language)
        mProgetto = New Driver.Project
        mFormMain = New Finestre.frmMain(DirectCast(Me, LandadorApplication))
        msLogger = New McLog.Log(Configurazione.App.Descrizione, Configurazione.App.FileLog, mFormMain.ctlLogger) With {
            .Impostazioni = mSetting.SettingsLog,
            .DateTimeFormat = mSetting.DateTimeFormat.DateTimeMs
        }
        initLicense(isSoftwareLicense, isHardwareLicense)
    End Sub

    ''' <summary>
    ''' Starts the driver (service): licence control, connection of slaves and OPC servers.
    ''' </summary>
    Protected Overridable Sub startApplication()
        Logger.WriteInfo(RSC.strOPCServer2 & Configurazione.App.VersioneConRevisione, True)
        mLicense.LicenseControl(True)
        mProgetto.ConnectAll()
        DriverAvviato = True
        mApplicationIsStarted = True
    End Sub

    Private Sub stopApplication()
        mLicense.LicenseControl(False)
        Logger.WriteInfo(RSC.strOPCServer4, True)
        DriverAvviato = False
        mApplicationIsStarted = False
        mProgetto.DisconnectAll()
    End Sub

    Public Property Progetto As Driver.Project
        Get
            Return mProgetto
        End Get
        Set(value As Driver.Project)
            mProgetto = value
        End Set
    End Property

    Public ReadOnly Property FormMain As Finestre.frmMain
        Get
            Return mFormMain
        End Get
    End Property

    ''' <summary>
    ''' Log of the application (driver, OPC, Modbus), shown in the main form's log pane.
    ''' </summary>
    Public Shared ReadOnly Property Logger As McLog.Log
        Get
            Return msLogger
        End Get
    End Property

    ''' <summary>
    ''' Log of the service (start, stop, channel clients); Nothing when run as a window.
    ''' </summary>
    Public ReadOnly Property ServiceLogger As McLog.Log
        Get
            Return mServiceLogger
        End Get
    End Property

    Public Property DriverAvviato As Boolean
        Get
            Return mDriverAvviato
        End Get
        Set(value As Boolean)
            mDriverAvviato = value
        End Set
    End Property

    ''' <summary>
    ''' The project has unsaved changes; the window title shows it.
    ''' </summary>
    Public Property Modificato As Boolean
        Get
            Return mModificato
        End Get
        Set(value As Boolean)
            mModificato = value
            If mFormMain IsNot Nothing Then mFormMain.SetText()
        End Set
    End Property

    Public ReadOnly Property Setting As Settings
        Get
            Return mSetting
        End Get
    End Property

    Public ReadOnly Property FileImpostazioni As String
        Get
            Return Configurazione.App.FileImpostazioni
        End Get
    End Property

#End Region

#Region " Language, help, licence "

    ''' <summary>
    ''' Language of the program; the caller has already switched the UI culture. It is kept in the
    ''' settings and chooses the help file and the Modbus texts.
    ''' </summary>
    Public Property Language As Languages
        Get
            Return mLanguage
        End Get
        Set(value As Languages)
            mLanguage = value
            If mSetting IsNot Nothing Then mSetting.Language = value
            ' Threads started later (timers, channel calls, tasks) follow the same language.
            Globalization.CultureInfo.DefaultThreadCurrentUICulture = Threading.Thread.CurrentThread.CurrentUICulture
            mHTMLHelp = New Configurazione.HTMLHelp(Configurazione.App.Assembly & If(value = Languages.EN, "EN.CHM", "IT.CHM"))
            Call New Risorse.Configuration().Load()
        End Set
    End Property

    Private Sub applyLanguage(lang As Languages)
        Utils.CultureManager.ApplicationUICulture = New Globalization.CultureInfo(If(lang = Languages.EN, "en", "it-IT"))
        Language = lang
    End Sub

    Public ReadOnly Property HTMLHelp As Configurazione.HTMLHelp
        Get
            Return mHTMLHelp
        End Get
    End Property

    ''' <summary>
    ''' Each language has its own help file, with the topics at its root.
    ''' </summary>
    Public ReadOnly Property HelpPrefix As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' The licence terms (RTF) beside the program, in the program's language.
    ''' </summary>
    Public Function GetLicenseTermsFile() As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(Configurazione.App.Path), Configurazione.App.Assembly & If(mLanguage = Languages.EN, ".EN.RTF", ".IT.RTF"))
    End Function

    Public ReadOnly Property License As Licensing.License
        Get
            Return mLicense
        End Get
    End Property

    Private Sub initLicense(isSoftwareLicense As Boolean, isHardwareLicense As Boolean)
        mLicense = New Licensing.License(Configurazione.App.CartellaImpostazioni & Configurazione.App.Assembly & ".lic", AddressOf PuntiApp, isSoftwareLicense, isHardwareLicense)
        mLicense.Check()
    End Sub

    ''' <summary>
    ''' A refused licence is logged and shown by the status bar's simulation label.
    ''' </summary>
    Private Sub mLicense_Refused(sender As Object, e As EventArgs) Handles mLicense.Refused
        Logger?.WriteError(mLicense.Message, True)
        mServiceLogger?.WriteError(mLicense.Message, True)
        If mFormMain IsNot Nothing Then
            mFormMain.slSimulation.Visible = Not mLicense.IsValid
            mFormMain.slSimulation.ToolTipText = mLicense.Message
        End If
    End Sub

#End Region

#Region " Service "

    Private ReadOnly Property FileServiceSetting As String
        Get
            Return Configurazione.App.CartellaImpostazioni & Configurazione.App.Assembly & ".Service.ini"
        End Get
    End Property

    Private ReadOnly Property FileLogService As String
        Get
            Return Configurazione.App.CartellaImpostazioni & Configurazione.App.Assembly & ".Service.log"
        End Get
    End Property

    ''' <summary>
    ''' Prepares the service (loggers, settings, language, an empty project, licence check) and runs it
    ''' until the service host stops it.
    ''' </summary>
    Friend Sub InitService(ByVal isSoftwareLicense As Boolean, ByVal isHardwareLicense As Boolean)
        mServiceSetting = ServiceSettings.RestoreOrEmpty(FileServiceSetting)
        mServiceLogger = New McLog.Log("Opc2ModbusService", FileLogService, Nothing) With {.Impostazioni = mServiceSetting.SettingsServiceLog}
        ' The service's language is applied before the window's settings are read, so they keep their own.
        applyLanguage(mServiceSetting.Language)
        mSetting = Settings.RestoreOrEmpty(FileImpostazioni)
        msLogger = New McLog.Log(Configurazione.App.Descrizione, Configurazione.App.FileLog, Nothing) With {
            .Impostazioni = mSetting.SettingsLog,
            .DateTimeFormat = mSetting.DateTimeFormat.DateTimeMs
        }
        AddHandler msLogger.EntryShown, AddressOf sendLog
        mProgetto = New Driver.Project
        initLicense(isSoftwareLicense, isHardwareLicense)
        ServiceBase.Run(New LandadorService(DirectCast(Me, LandadorApplication)))
    End Sub

    Public ReadOnly Property ServiceSetting As ServiceSettings
        Get
            Return mServiceSetting
        End Get
    End Property

    Friend Sub SaveServiceSetting()
        mServiceSetting.SettingsServiceLog = mServiceLogger.Impostazioni
        mServiceSetting.Save(FileServiceSetting)
    End Sub

    Friend Sub SaveApplicationSetting()
        mSetting.SettingsLog = Logger.Impostazioni
        mSetting.Save(FileImpostazioni)
    End Sub

    ''' <summary>
    ''' Opens the control channel (WCF, net.tcp on this machine) that a controlling program connects to.
    ''' </summary>
    Friend Function StartServiceChannel() As Boolean
        If mServiceHost IsNot Nothing Then Return True
        Try
            mServiceHost = New ServiceHost(GetType(Communication.ServiceChannel), New Uri(SERVICE_CHANNEL_URI))
            mServiceHost.AddServiceEndpoint(GetType(Communication.IServiceChannel), New NetTcpBinding(SecurityMode.None), String.Empty)
            mServiceHost.Open()
            mServiceLogger.WriteInfo("Service channel: " & SERVICE_CHANNEL_URI, True)
            Return True
        Catch ex As Exception
            mServiceLogger.WriteException(ex.ToString, True)
            mServiceHost = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Closes the control channel. While clients are connected, it asks them to shut down and returns
    ''' False; the caller retries once they have gone.
    ''' </summary>
    Friend Function StopServiceChannel() As Boolean
        If mServiceHost Is Nothing Then Return True
        Dim clients = Communication.ServiceChannel.ServiceChannels.ToArray()
        If clients.Length > 0 Then
            For Each c In clients
                Try
                    c.Callback?.ShutdownRequest()
                Catch ex As Exception
                    mServiceLogger.WriteTrace(ex.Message, True)
                End Try
            Next
            Return False
        End If
        Try
            mServiceHost.Close()
        Catch ex As Exception
            mServiceHost.Abort()
        End Try
        mServiceHost = Nothing
        Return True
    End Function

    ''' <summary>
    ''' True starts the driver on the project named in the service settings, False stops it. Each
    ''' change is sent to the channel's clients.
    ''' </summary>
    Friend Property ApplicationIsStarted As Boolean
        Get
            Return mApplicationIsStarted
        End Get
        Set(value As Boolean)
            If value = mApplicationIsStarted Then Return
            Try
                If value Then startApplication() Else stopApplication()
            Catch ex As Exception
                mServiceLogger?.WriteException(ex.ToString, True)
            End Try
            For Each c In Communication.ServiceChannel.ServiceChannels.ToArray()
                Try
                    c.Callback?.ApplicationStatusChange(mApplicationIsStarted, Logger.Impostazioni)
                Catch ex As Exception
                    mServiceLogger?.WriteTrace(ex.Message, True)
                End Try
            Next
        End Set
    End Property

    ''' <summary>
    ''' The service has no window: the entries its log shows go to the channel's clients.
    ''' </summary>
    Private Sub sendLog(sender As Object, e As McLog.LogEventArgs)
        For Each c In Communication.ServiceChannel.ServiceChannels.ToArray()
            Try
                c.Callback?.SendLog(e.Message, e.Type)
            Catch ex As Exception
                mServiceLogger?.WriteTrace(ex.Message, True)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Loads the project named in the service settings; when it can't be read, the service goes on
    ''' with an empty project.
    ''' </summary>
    Friend Sub LeggiFileConfigurazione()
        Dim file As String = mServiceSetting.ProjectFile
        For Each m As Mapping.Mapping In mProgetto.DictionaryVars.Values
            m.Dispose()
        Next
        Try
            mProgetto = Driver.Project.Restore(file)
            mServiceLogger.WriteInfo(RSC.ProjectLoad.FormatWith(file), True)
        Catch ex As Exception
            mServiceLogger.WriteError(RSC.ErrorReadFile & " " & file & ": " & ex.Message, True)
            mProgetto = New Driver.Project
        End Try
    End Sub

    ''' <summary>
    ''' Reports the number of variables (points) of the project now loaded.
    ''' </summary>
    Friend Sub UpdateVariableTags()
        mServiceLogger.WriteInfo("Variables: " & PuntiApp(), True)
    End Sub

#End Region

End Class
