' Hosts the OPC UA client. ClientInstance loads user settings, creates the main form and its
' logger, builds the OPC UA application configuration and attaches a Project. It has three
' construction paths: a standalone or embedded client with its own form, a library client that
' reuses a caller's logger, and an install or uninstall run that only manages the application
' certificate from a console. Each time a project is assigned, its client configuration is copied
' into the settings, and the configuration is rebuilt, written to disk, reloaded and handed to the
' project's sessions. ImpostazioniFinestra and ImpostazioniBrowseUA hold the saved window layout.
Imports System.Threading
Imports Landador.Extensions
Imports Landador.Finestre
Imports Landador.McLog

Namespace OPCUA

    Public Class ClientInstance
        Implements IDisposable

        ''' <summary>
        ''' Dirty flag for the open project; Modificato shows how it drives the window title.
        ''' </summary>
        Private mModificato As Boolean

        ''' <summary>
        ''' Handed to every assigned Project; it is the main form in the first constructor and
        ''' Nothing in the logger-only constructor.
        ''' </summary>
        Private mSynchronizingObject As ComponentModel.ISynchronizeInvoke = Nothing

        Private WithEvents mFormMain As frmClientOPC
        Private ReadOnly mLogger As Log
        Private ReadOnly mSetting As Settings
        ''' <summary>
        ''' True when embedded in a host: the constructor leaves thread cultures alone, closing the
        ''' form does not tear this instance down, and Dispose leaves the project to the caller.
        ''' </summary>
        Private ReadOnly mIsLib As Boolean = False
        ''' <summary>
        ''' When True, Modificato is forced to False, so the title never gets the unsaved marker.
        ''' </summary>
        Private mNoChanges As Boolean = False

        Private mHTMLHelp As Configurazione.HTMLHelp

        Private mProject As Project

        ''' <summary>
        ''' Stays Nothing until loadConfiguration succeeds, and is reset to Nothing when reloading
        ''' the written file fails.
        ''' </summary>
        Private mConfiguration As Opc.Ua.ApplicationConfiguration

        Private mIcon As Drawing.Icon = Nothing

        Private mTitle As String

        '------------------------------------------------------------------------------
        Public Property Icon() As Drawing.Icon
            Get
                ' On first read it falls back to the assembly icon, so a host does not have to set
                ' one.
                If mIcon Is Nothing Then
                    mIcon = Landador.AssemblyVersion.Icon
                End If
                Return mIcon
            End Get
            Set(value As Drawing.Icon)
                mIcon = value
            End Set
        End Property

        '------------------------------------------------------------------------------
        Public Property Title() As String
            Get
                Return mTitle
            End Get
            Set(value As String)
                mTitle = value
            End Set
        End Property

        '------------------------------------------------------------------------------
        Public Sub New(ByVal logFileName As String, ByVal settingFileName As String, ByVal isLib As Boolean)

            mIsLib = isLib

            ' Empty or blank names fall back to fixed names in the settings folder. The folder
            ' string is joined directly, for example <settings folder>OPCClientUA.log, so it must
            ' already end with a path separator.
            If logFileName.IsEmptyOrWhiteSpace Then
                logFileName = Configurazione.App.CartellaImpostazioni & "OPCClientUA.log"
            End If
            If settingFileName.IsEmptyOrWhiteSpace Then
                settingFileName = Configurazione.App.CartellaImpostazioni & "OPCClientUA.ini"
            End If

            ' Settings are loaded first because the language, the logger options and the client
            ' configuration are all read from them.
            mSetting = Settings.RestoreOrEmpty(settingFileName)

            ' Only a standalone process changes the thread cultures; an embedding host keeps its
            ' own.
            If mIsLib = False Then
                Call setLanguage()
            End If

            ' The form has to exist before the logger, which writes into the form's ctlLogger
            ' control, and it also becomes the synchronizing object for projects.
            mFormMain = New frmClientOPC(Me)
            mSynchronizingObject = mFormMain

            mLogger = New Log("OPC Client UA Log", logFileName, mFormMain.ctlLogger)
            If mSetting.SettingsLog IsNot Nothing Then
                mLogger.Impostazioni = mSetting.SettingsLog
            End If
            ' The logger is published globally just below so that Project's log helpers reach it.
            mLogger.OrderInverted = True
            '
            Utility.Logger.Log = mLogger

            ' Builds a first configuration from the restored settings so the certificate can be
            ' checked before any project exists.
            Call loadConfiguration()

            '
            ' check the application certificate.
            Dim certOK As Boolean
            ' Without a configuration the check is skipped. If the check throws, certOK stays
            ' False, so the exception text and the invalid-certificate message are both logged.
            If mConfiguration IsNot Nothing Then
                Try
                    ' Result blocks the constructor until the asynchronous check finishes, and a
                    ' failure arrives wrapped, so only the outer exception's message is logged.
                    certOK = Global.Landador.OPCUA.Configuration.ApplicationInstance.CheckApplicationInstanceCertificate(mConfiguration, False, 0, 120).Result
                Catch ex As Exception
                    mLogger.WriteError(ex.Message & vbNewLine & "Start the application as 'Administrator' to install the certificate.", True)
                End Try
                If Not certOK Then
                    mLogger.WriteError("Application instance certificate invalid!", True)
                End If
            End If
            '
            Me.Project = New Project()

        End Sub

        '------------------------------------------------------------------------------
        Public Sub New(ByVal log As Log)
            ' Library constructor: the caller's logger is reused, no form or configuration is
            ' built here, and NoChanges starts True so the project is never marked modified.
            mIsLib = True
            mNoChanges = True
            mSynchronizingObject = Nothing
            mLogger = log
            '
            Utility.Logger.Log = mLogger
            ' These settings are not bound to any file path.
            mSetting = New Settings()
            '
            ' check the application certificate.
            Dim certOK As Boolean
            If mConfiguration IsNot Nothing Then
                Try
                    certOK = Global.Landador.OPCUA.Configuration.ApplicationInstance.CheckApplicationInstanceCertificate(mConfiguration, False, 0, 240).Result
                Catch ex As Exception
                    mLogger.WriteError(ex.Message & vbNewLine & "Start the application as 'Administrator' to install the certificate.", True)
                End Try
                If Not certOK Then
                    mLogger.WriteError("Application instance certificate invalid!", True)
                End If
            End If
        End Sub

        '------------------------------------------------------------------------------
        Friend Sub New(ByVal isInstall As Boolean, ByVal logFileName As String, ByVal settingFileName As String)
            ' Install constructor: empty names fall back to the application's own log and settings
            ' files instead of the OPCClientUA names.
            If logFileName.IsEmptyOrWhiteSpace Then
                logFileName = Configurazione.App.FileLog
            End If
            If settingFileName.IsEmptyOrWhiteSpace Then
                settingFileName = Configurazione.App.FileImpostazioni
            End If

            Try
                ' A settings file that cannot be restored is replaced by defaults bound to the
                ' same path.
                mSetting = Settings.Restore(settingFileName)
            Catch ex As Exception
                mSetting = New Settings(settingFileName)
            End Try
            ' Language is applied unconditionally here, and the form is created next so that the
            ' logger has its control.
            Call setLanguage()
            '
            mFormMain = New frmClientOPC(Me)
            mLogger = New Log("OPC Client UA Log", logFileName, mFormMain.ctlLogger)
            If mSetting.SettingsLog IsNot Nothing Then
                mLogger.Impostazioni = mSetting.SettingsLog
            End If

            ' The certificate store locations come from this configuration, so it must be loaded
            ' before any certificate is deleted or created.
            Call loadConfiguration()

            '
            ' apply configuration.
            If mConfiguration IsNot Nothing Then
                ' A console is allocated so Console output is visible from a Windows Forms
                ' process. It is freed afterwards whether or not the steps threw. Elsewhere (Mono)
                ' there is no kernel32, and the output already reaches the terminal.
                If Environment.OSVersion.Platform = PlatformID.Win32NT Then Call Win32.Kernel32.AllocConsole()

                Try
                    ' Install deletes any existing certificate and then creates a new one with the
                    ' library's default key size and lifetime; uninstall only deletes.
                    ' GetAwaiter().GetResult() waits synchronously and rethrows the original
                    ' exception, not an AggregateException.
                    If isInstall Then
                        Console.WriteLine("Installazione in corso...")
                        '
                        ' delete the existing certificate
                        Global.Landador.OPCUA.Configuration.ApplicationInstance.DeleteApplicationInstanceCertificate(mConfiguration).GetAwaiter().GetResult()
                        Global.Landador.OPCUA.Configuration.ApplicationInstance.CreateApplicationInstanceCertificate(mConfiguration, Opc.Ua.CertificateFactory.DefaultKeySize, Opc.Ua.CertificateFactory.DefaultLifeTime).GetAwaiter().GetResult()
                        Console.WriteLine("Installazione compleatata.")
                        Console.WriteLine()
                    Else
                        Console.WriteLine("Disinstallazione in corso...")
                        '
                        ' delete the existing certificate
                        Global.Landador.OPCUA.Configuration.ApplicationInstance.DeleteApplicationInstanceCertificate(mConfiguration).GetAwaiter().GetResult()
                        '
                        Console.WriteLine("Disinstallazione compleatata.")
                        Console.WriteLine()

                    End If
                Catch ex As Exception
                    ' A failure in either branch is logged, and execution continues so the console
                    ' is still freed.
                    mLogger.WriteException(ex.Message, True)
                End Try

                If Environment.OSVersion.Platform = PlatformID.Win32NT Then Call Win32.Kernel32.FreeConsole()
            End If
        End Sub

        '------------------------------------------------------------------------------
        Friend ReadOnly Property FormMain() As frmClientOPC
            Get
                Return mFormMain
            End Get
        End Property

        '------------------------------------------------------------------------------
        Friend ReadOnly Property Logger() As Log
            Get
                Return mLogger
            End Get
        End Property

        '------------------------------------------------------------------------------
        Public ReadOnly Property HTMLHelp() As Configurazione.HTMLHelp
            Get
                Return mHTMLHelp
            End Get
        End Property

        '------------------------------------------------------------------------------
        Public ReadOnly Property Setting() As Settings
            Get
                Return mSetting
            End Get
        End Property

        '------------------------------------------------------------------------------
        Public ReadOnly Property IsLib() As Boolean
            Get
                Return mIsLib
            End Get
        End Property

        '------------------------------------------------------------------------------
        Public Property NoChanges() As Boolean
            Get
                Return mNoChanges
            End Get
            Set(ByVal value As Boolean)
                mNoChanges = value
                mFormMain.ApplyNoChanges(value)
            End Set
        End Property

        '------------------------------------------------------------------------------
        Public Property Project As Project
            Get
                Return mProject
            End Get
            Set(value As Project)
                ' The previous project is detached first, so it stops logging here and its
                ' sessions drop the shared configuration.
                If mProject IsNot Nothing Then
                    RemoveHandler mProject.Log, AddressOf mServerUA_Log
                    mProject.Sessions.Configuration = Nothing
                End If
                mProject = value
                ' The new value must not be Nothing, because it is dereferenced immediately.
                AddHandler mProject.Log, AddressOf mServerUA_Log

                ' The project's client configuration is copied into the settings before
                ' loadConfiguration, so the rebuilt configuration reflects this project; swapping
                ' the two lines would build it from the old settings.
                mSetting.ClientConfig = mProject.ClientConfig
                Call loadConfiguration()
                ' This can be Nothing when the reload failed, and the sessions then receive no
                ' configuration.
                mProject.Sessions.Configuration = mConfiguration
                mProject.SynchronizingObject = mSynchronizingObject
            End Set
        End Property

        '------------------------------------------------------------------------------
        <System.ComponentModel.DefaultValue(CType(Nothing, String)), System.ComponentModel.Browsable(False)>
        Public Property SynchronizingObject() As System.ComponentModel.ISynchronizeInvoke
            Get
                Return mSynchronizingObject
            End Get
            Set(ByVal Value As System.ComponentModel.ISynchronizeInvoke)
                mSynchronizingObject = Value
                ' The value is also pushed into the current project, so a project must already be
                ' assigned before this setter is used.
                mProject.SynchronizingObject = mSynchronizingObject
            End Set
        End Property

        '------------------------------------------------------------------------------
        Public Property Modificato() As Boolean
            Get
                Return mModificato
            End Get
            Friend Set(ByVal value As Boolean)
                ' Example: with NoChanges False and the title "Client", setting True gives
                ' "Client*". Setting True again changes nothing, so the star is never doubled.
                ' Setting False calls SetText to rebuild the title. With NoChanges True, every
                ' value becomes False.
                If mNoChanges Then
                    value = False
                End If
                If mModificato <> value Then
                    mModificato = value
                    If value = True Then mFormMain.Text &= "*"
                End If
                If mModificato = False Then
                    mFormMain.SetText()
                End If
            End Set
        End Property

        '------------------------------------------------------------------------------
        Public ReadOnly Property Configuration As Opc.Ua.ApplicationConfiguration
            Get
                Return mConfiguration
            End Get
        End Property

        '------------------------------------------------------------------------------
        Public ReadOnly Property FileLogUA As String
            Get
                ' For an assembly named App this gives <settings folder>App.UA.log, which
                ' loadConfiguration uses as the trace output file.
                Return Configurazione.App.CartellaImpostazioni & Configurazione.App.Assembly & ".UA.log"
            End Get
        End Property

        '------------------------------------------------------------------------------
        Public ReadOnly Property FileConfigUA As String
            Get
                ' loadConfiguration writes this file and reads it back right away, overwriting it
                ' on every rebuild.
                Return Configurazione.App.CartellaImpostazioni & Configurazione.App.Assembly & ".config.xml"
            End Get
        End Property

        '------------------------------------------------------------------------------
        Public Event Disposed As EventHandler
        ''' <summary>
        ''' Raised only in library mode, when the main form is closing, after the settings have been
        ''' saved.
        ''' </summary>
        Public Event FormClosing As FormClosingEventHandler

        '------------------------------------------------------------------------------
        Private Sub setLanguage()
            ' English uses English only for interface text and the invariant culture for
            ' formatting; any other language value sets Italian for both.
            If mSetting.Language = Languages.English Then
                Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("en")
                Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
            Else
                Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo("it-IT")
                Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("it-IT")
            End If
            Call SetHelpFile(mSetting.Language)
        End Sub

        '------------------------------------------------------------------------------
        Friend Sub SetHelpFile(ByVal l As Languages)
            ' Only Italian and English map to help files, <assembly>.IT.CHM and <assembly>.EN.CHM;
            ' any other value keeps the previous help object.
            Select Case l
                Case Languages.Italian
                    mHTMLHelp = New Configurazione.HTMLHelp(Configurazione.App.Assembly & ".IT.CHM")
                Case Languages.English
                    mHTMLHelp = New Configurazione.HTMLHelp(Configurazione.App.Assembly & ".EN.CHM")
            End Select
        End Sub

        '------------------------------------------------------------------------------
        Public Sub OpenProject(ByVal filename As String)
            ' Does nothing when no form exists, as after the library constructor.
            If FormMain IsNot Nothing Then
                FormMain.ApriProgetto(filename)
            End If
        End Sub

        '------------------------------------------------------------------------------
        Public Overloads Sub ShowForm(ByVal isDialog As Boolean)
            ' A visible form is only brought to the front. Otherwise the GUI is refreshed and the
            ' form is shown, modally when isDialog is True, in which case the call blocks until
            ' the form closes.
            If FormMain.Visible Then
                FormMain.Activate()
            Else
                FormMain.UpdateGUI()
                If isDialog Then
                    FormMain.ShowDialog()
                Else
                    FormMain.Show()
                End If
            End If
        End Sub

        '------------------------------------------------------------------------------
        Public Overloads Sub ShowForm()
            ShowForm(False)
        End Sub

        '------------------------------------------------------------------------------
        Public Sub HideForm()
            ' Close runs FormMain_FormClosing, which saves the settings and, outside library mode,
            ' disposes this instance.
            If FormMain.Visible Then
                FormMain.Close()
            End If
        End Sub

        '------------------------------------------------------------------------------
        Private Sub FormMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles mFormMain.FormClosing
            ' A close cancelled on the "save changes?" prompt keeps the form and the project; library
            ' mode cancels the close to hide the form and still saves the settings.
            If e.Cancel AndAlso Not mIsLib Then Return
            ' Settings are saved on every other close, before any standalone teardown.
            With mSetting
                ' The current logger options, window layout and topmost state are copied back
                ' before saving.
                .SettingsLog = Logger.Impostazioni
                .SettingsFinestra = FormMain.Impostazioni
                .TopMost = FormMain.msStrumentiTopMost.Checked
                ' In library mode the stored recent-file list is emptied before the form's list
                ' replaces it.
                If mIsLib Then
                    .FileRecenti.Clear()
                End If
                .FileRecenti = FormMain.FileRecenti
                .Save()
            End With
            '
            If mIsLib Then
                ' The host decides what happens next; the form and this instance stay alive.
                RaiseEvent FormClosing(sender, e)
            Else
                ' The form is released and the field cleared before Dispose, so Dispose finds no
                ' form to close a second time.
                mFormMain.Dispose()
                mFormMain = Nothing
                Dispose()
            End If
        End Sub

        '------------------------------------------------------------------------------
        Public Sub UpdateLanguage()
            FormMain.UpdateLanguage()
        End Sub

        '------------------------------------------------------------------------------
        Public Function GetLicenseTermsFile() As String
            ' Any language other than Italian or English gives an empty string.
            Dim ret As String = String.Empty
            Select Case mSetting.Language
                Case Languages.Italian
                    ret = (Configurazione.App.Assembly & ".IT.RTF")
                Case Languages.English
                    ret = (Configurazione.App.Assembly & ".EN.RTF")
            End Select
            Return ret
        End Function

        '------------------------------------------------------------------------------
        Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

        '------------------------------------------------------------------------------
        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                ' The flag is set before teardown, so the Dispose call reached again through
                ' FormMain.Close and the closing handler returns at once.
                Me.disposedValue = True
                If disposing Then
                    If FormMain IsNot Nothing Then
                        FormMain.Close()
                    End If
                    ' In library mode the project is not disposed here, so the caller keeps
                    ' ownership of it. The install constructor assigns no project.
                    If Not mIsLib AndAlso mProject IsNot Nothing Then
                        mProject.Dispose()
                    End If
                    ' Settings are also saved here, which covers paths where the form's closing
                    ' handler never runs.
                    mSetting.Save()
                    If Logger IsNot Nothing Then
                        Logger.Dispose()
                    End If

                End If

                ' Raised once, whether or not disposing is True.
                RaiseEvent Disposed(Me, EventArgs.Empty)
            End If
            '
        End Sub

        '------------------------------------------------------------------------------
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Non modificare. Inserire il codice di pulitura in dispose(disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        '------------------------------------------------------------------------------
        Private Sub loadConfiguration()
            ' The lazy ClientConfig getter guarantees that cc is not Nothing, and mConfiguration
            ' is cleared next so that a failed reload leaves no stale configuration.
            Dim cc As ClientConfig = mSetting.ClientConfig
            '
            mConfiguration = Nothing

            ' build the application configuration.
            Dim applicationName As String = "Landador OPC UA Client"

            ' build the application configuration.
            Dim config As Opc.Ua.ApplicationConfiguration = New Opc.Ua.ApplicationConfiguration() With {
                .ApplicationType = Opc.Ua.ApplicationType.Client,
                .ApplicationName = applicationName,
                .ApplicationUri = "urn:{0}:{1}".FormatWith(Opc.Ua.Utils.GetHostName(), applicationName.RemoveAllSpecialCharacters()),
                .ProductUri = "uri:{0}:{1}".FormatWith("http://www.vendor.example", applicationName.RemoveAllSpecialCharacters()),
                .TransportQuotas = cc.TransportQuotas,
                .ClientConfiguration = cc.ClientConfiguration.GetClientConfig,
                .SecurityConfiguration = New Opc.Ua.SecurityConfiguration()
                }
            ' Certificate policy comes from the client configuration. The application certificate
            ' and the issuer, trust and rejected stores are fixed directories under the common
            ' application data folder.
            With config.SecurityConfiguration
                .AutoAcceptUntrustedCertificates = cc.AutoAcceptUntrustedCertificates
                .RejectSHA1SignedCertificates = cc.RejectSHA1SignedCertificates
                .MinimumCertificateKeySize = cc.MinimumCertificateKeySize
                .SuppressNonceValidationErrors = cc.SuppressNonceValidationErrors
                ' The subject joins the application name, fixed country, state and organisation
                ' values, and the host name as DC, so it differs from machine to machine.
                .ApplicationCertificate = New Opc.Ua.CertificateIdentifier() With {
                    .StoreType = "Directory",
                    .StorePath = "%CommonApplicationData%\Landador\CertificateStores\PrivateKeys",
                    .SubjectName = "CN={0}, C=IT, S=Italy, O={1}, DC={2}".FormatWith(applicationName, "Landador", Opc.Ua.Utils.GetHostName())
                    }
                With .TrustedIssuerCertificates
                    .StoreType = "Directory"
                    .StorePath = "%CommonApplicationData%\Landador\CertificateStores\CertificateAuthorities"
                End With
                With .TrustedPeerCertificates
                    .StoreType = "Directory"
                    .StorePath = "%CommonApplicationData%\Landador\CertificateStores\TrustList"
                End With
                .RejectedCertificateStore = New Opc.Ua.CertificateStoreIdentifier() With {
                    .StoreType = "Directory",
                    .StorePath = "%CommonApplicationData%\Landador\CertificateStores\RejectedCertificates"
                    }
            End With
            config.TraceConfiguration = New Opc.Ua.TraceConfiguration() With {
                .OutputFilePath = FileLogUA,
                .DeleteOnLoad = cc.DeleteTraceOnLoad,
                .TraceMasks = cc.TraceMasks
                }
            ' The configuration is written to FileConfigUA and read back through
            ' ApplicationConfiguration.Load, so the instance in use is the one produced by the
            ' library's loader; the object built in memory is dropped.
            config.SaveToFile(FileConfigUA)
            config = Nothing
            '
            Dim c As Opc.Ua.ApplicationConfiguration = Nothing
            Try
                ' Result blocks until loading finishes. A failure is logged and leaves
                ' mConfiguration Nothing, which the constructors check before touching
                ' certificates; mLogger must already be set by that point.
                c = Opc.Ua.ApplicationConfiguration.Load(New IO.FileInfo(FileConfigUA), Opc.Ua.ApplicationType.Client, Nothing, True).Result
            Catch ex As Exception
                mLogger.WriteError("Could not load configuration file: " & ex.Message, True)
            End Try
            mConfiguration = c
        End Sub

        '------------------------------------------------------------------------------
        Private Sub mServerUA_Log(sender As Object, e As LogEventArgs)
            ' The null-conditional call ignores project log events that arrive when there is no
            ' logger.
            mLogger?.Write(e.Message, e.Type, True)
        End Sub

    End Class

    '------------------------------------------------------------------------------
    <System.Reflection.Obfuscation(Exclude:=True)>
    Public Class ImpostazioniFinestra
        ''' <summary>
        ''' Holds the saved window geometry, state and splitter position, taken from the form on
        ''' close and stored in Settings.SettingsFinestra.
        ''' </summary>
        Private mLeft As Integer
        Private mTop As Integer
        Private mWidth As Integer
        Private mHeight As Integer
        Private mWindowState As FormWindowState = FormWindowState.Normal
        Private mPosSplitter As Integer
        ''' <summary>
        ''' The column-width lists are created once in the constructor, and only their contents
        ''' change, so callers always get a list.
        ''' </summary>
        Private ReadOnly mErrorsColumnsWidths As List(Of Integer)
        Private ReadOnly mItemColumnsWidths As List(Of Integer)
        ''' <summary>
        ''' Stays Nothing until assigned; no default is created.
        ''' </summary>
        Private mBrowseUA As ImpostazioniBrowseUA

        Public Sub New()
            mErrorsColumnsWidths = New List(Of Integer)
            mItemColumnsWidths = New List(Of Integer)
        End Sub

        Public Property Left() As Integer
            Get
                Return mLeft
            End Get
            Set(ByVal value As Integer)
                mLeft = value
            End Set
        End Property
        Public Property Top() As Integer
            Get
                Return mTop
            End Get
            Set(ByVal value As Integer)
                mTop = value
            End Set
        End Property
        Public Property Width() As Integer
            Get
                Return mWidth
            End Get
            Set(ByVal value As Integer)
                mWidth = value
            End Set
        End Property
        Public Property Height() As Integer
            Get
                Return mHeight
            End Get
            Set(ByVal value As Integer)
                mHeight = value
            End Set
        End Property
        Public Property WindowState() As FormWindowState
            Get
                Return mWindowState
            End Get
            Set(ByVal value As FormWindowState)
                mWindowState = value
            End Set
        End Property
        Public Property PosSplitter() As Integer
            Get
                Return mPosSplitter
            End Get
            Set(ByVal value As Integer)
                mPosSplitter = value
            End Set
        End Property
        Public ReadOnly Property ErrorsColumnsWidths() As List(Of Integer)
            Get
                Return mErrorsColumnsWidths
            End Get
        End Property
        Public ReadOnly Property ItemColumnsWidths() As List(Of Integer)
            Get
                Return mItemColumnsWidths
            End Get
        End Property
        Public Property BrowseUA() As ImpostazioniBrowseUA
            Get
                Return mBrowseUA
            End Get
            Set(ByVal value As ImpostazioniBrowseUA)
                mBrowseUA = value
            End Set
        End Property

    End Class

    '------------------------------------------------------------------------------
    Public Class ImpostazioniBrowseUA
        ''' <summary>
        ''' Holds the same splitter and column-width layout for the browse view, and its list is
        ''' likewise created once and only filled.
        ''' </summary>
        Private mPosSplitter As Integer
        Private ReadOnly mItemColumnsWidths As List(Of Integer)

        '------------------------------------------------------------------------------
        Public Sub New()
            mItemColumnsWidths = New List(Of Integer)
        End Sub

        '------------------------------------------------------------------------------
        Public Property PosSplitter() As Integer
            Get
                Return mPosSplitter
            End Get
            Set(ByVal value As Integer)
                mPosSplitter = value
            End Set
        End Property

        '------------------------------------------------------------------------------
        Public ReadOnly Property ItemColumnsWidths() As List(Of Integer)
            Get
                Return mItemColumnsWidths
            End Get
        End Property

    End Class

End Namespace
