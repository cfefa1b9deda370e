Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Namespace McLog

    ''' <summary>
    ''' A program's log: each entry is appended as one line to the log file and shown in the bound
    ''' log control. Writes may come from any thread.
    ''' </summary>
    Public Class Log
        Implements IDisposable

        Private ReadOnly mLock As New Object
        Private ReadOnly mNome As String
        Private mFile As String
        Private mLogControl As LoggerControl
        Private mImpostazioni As New ImpostazioniLog
        Private mDateTimeFormat As String = "dd/MM/yyyy HH:mm:ss.fff"
        Private mSysLog As UdpClient
        Private mDisposed As Boolean
        Private mBinding As Boolean

        ''' <summary>
        ''' Raised for each entry shown (as the log control shows it), on the writer's thread, for
        ''' owners that pass the entries on elsewhere.
        ''' </summary>
        Public Event EntryShown As LogEventHandler

        ''' <param name="name">Name of the log, written in the file when a new file begins.</param>
        ''' <param name="file">Log file; its folder is created when missing.</param>
        ''' <param name="ctl">Control that shows the entries, or Nothing.</param>
        Public Sub New(name As String, file As String, ctl As LoggerControl)
            mNome = name
            mFile = file
            LogControl = ctl
        End Sub

        Public ReadOnly Property Nome As String
            Get
                Return mNome
            End Get
        End Property

        Public ReadOnly Property File As String
            Get
                Return mFile
            End Get
        End Property

        ''' <summary>
        ''' The control that shows the entries. Setting it binds the control to this log.
        ''' </summary>
        Public Property LogControl As LoggerControl
            Get
                Return mLogControl
            End Get
            Set(value As LoggerControl)
                mLogControl = value
                ' The guard stops the loop when the control's own setter binds back to this log.
                If value IsNot Nothing AndAlso value.Log IsNot Me AndAlso Not mBinding Then
                    mBinding = True
                    Try
                        value.Log = Me
                    Finally
                        mBinding = False
                    End Try
                End If
            End Set
        End Property

        ''' <summary>
        ''' Settings of the log; Nothing restores the defaults.
        ''' </summary>
        Public Property Impostazioni As ImpostazioniLog
            Get
                Return mImpostazioni
            End Get
            Set(value As ImpostazioniLog)
                If value Is Nothing Then value = New ImpostazioniLog
                SyncLock mLock
                    mImpostazioni = value
                    closeSysLog()
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' The newest entry first in the log control (kept in the settings).
        ''' </summary>
        Public Property OrderInverted As Boolean
            Get
                Return mImpostazioni.OrdineLVInvertito
            End Get
            Set(value As Boolean)
                mImpostazioni.OrdineLVInvertito = value
            End Set
        End Property

        ''' <summary>
        ''' Format of the time of each entry, in the file and in the control.
        ''' </summary>
        Public Property DateTimeFormat As String
            Get
                Return mDateTimeFormat
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then value = "dd/MM/yyyy HH:mm:ss.fff"
                mDateTimeFormat = value
            End Set
        End Property

#Region "Write"

        Public Sub WriteInfo(message As String, visualizza As Boolean)
            Write(message, TipoLog.Info, visualizza)
        End Sub

        Public Sub WriteError(message As String, visualizza As Boolean)
            Write(message, TipoLog.Errore, visualizza)
        End Sub

        Public Sub WriteException(message As String, visualizza As Boolean)
            Write(message, TipoLog.Exception, visualizza)
        End Sub

        Public Sub WriteTrace(message As String, visualizza As Boolean)
            Write(message, TipoLog.Trace, visualizza)
        End Sub

        ''' <summary>
        ''' Logs one entry. Kinds excluded in the settings are dropped, and Debug entries are kept only
        ''' while <see cref="Utils.Debug.DebugEnabled"/> is set.
        ''' </summary>
        ''' <param name="visualizza">False writes the file only, not the log control.</param>
        Public Sub Write(message As String, type As TipoLog, visualizza As Boolean)
            If mDisposed Then Return
            If type = TipoLog.Debug AndAlso Not Utils.Debug.DebugEnabled Then Return
            Dim imp As ImpostazioniLog = mImpostazioni
            If Not imp.IsAbilitato(type) Then Return

            Dim time As DateTime = DateTime.Now
            If message Is Nothing Then message = String.Empty

            SyncLock mLock
                writeFile(time, type, message, imp)
                If imp.SysLogAbilitato Then sendSysLog(time, type, message, imp)
            End SyncLock

            If visualizza AndAlso Not imp.NascondiInFinestra Then
                showLine(time, type, message)
                RaiseEvent EntryShown(Me, New LogEventArgs(message, type))
            End If
        End Sub

        ''' <summary>
        ''' Each line is written through to the file at once, so nothing is left to flush.
        ''' </summary>
        Public Sub Flush()
        End Sub

        Private Function formatLine(time As DateTime, type As TipoLog, message As String) As String
            Return time.ToString(mDateTimeFormat) & vbTab & type.ToString() & vbTab & message
        End Function

        Private Sub writeFile(time As DateTime, type As TipoLog, message As String, imp As ImpostazioniLog)
            If String.IsNullOrWhiteSpace(mFile) Then Return
            Try
                Dim dir As String = Path.GetDirectoryName(Path.GetFullPath(mFile))
                If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)

                ' A file over the size limit is set aside as .old; the new file starts with the log's name.
                Dim info As New FileInfo(mFile)
                If info.Exists AndAlso imp.DimensioneMassimaFile > 0 AndAlso info.Length > imp.DimensioneMassimaFile * 1024L Then
                    Dim old As String = mFile & ".old"
                    If IO.File.Exists(old) Then IO.File.Delete(old)
                    IO.File.Move(mFile, old)
                    info.Refresh()
                End If

                Dim sb As New StringBuilder
                If Not info.Exists AndAlso Not String.IsNullOrEmpty(mNome) Then sb.AppendLine(mNome)
                sb.AppendLine(formatLine(time, type, message))
                IO.File.AppendAllText(mFile, sb.ToString(), Encoding.UTF8)
            Catch ex As IOException
                ' A file held by another process must not stop the program: the entry still reaches
                ' the control.
            Catch ex As UnauthorizedAccessException
            End Try
        End Sub

        Private Sub sendSysLog(time As DateTime, type As TipoLog, message As String, imp As ImpostazioniLog)
            ' RFC 3164: facility user (1); severity from the kind of entry.
            Dim severity As Integer
            Select Case type
                Case TipoLog.Fatale : severity = 2
                Case TipoLog.Errore, TipoLog.Exception : severity = 3
                Case TipoLog.Warning : severity = 4
                Case TipoLog.Info : severity = 6
                Case Else : severity = 7
            End Select
            Dim text As String = "<" & (8 + severity).ToString() & ">" &
                time.ToString("MMM dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture).Replace(" 0", "  ") & " " &
                Environment.MachineName & " " & mNome & ": " & message
            Try
                If mSysLog Is Nothing Then mSysLog = New UdpClient()
                Dim data As Byte() = Encoding.UTF8.GetBytes(text)
                mSysLog.Send(data, data.Length, imp.SysLogServer, imp.SysLogPorta)
            Catch ex As SocketException
            End Try
        End Sub

        Private Sub closeSysLog()
            If mSysLog IsNot Nothing Then
                mSysLog.Close()
                mSysLog = Nothing
            End If
        End Sub

        Private Sub showLine(time As DateTime, type As TipoLog, message As String)
            Dim ctl As LoggerControl = mLogControl
            If ctl Is Nothing OrElse ctl.IsDisposed Then Return
            Dim target As ILogControl = ctl
            ' A control whose tab was never shown has no handle: its form's thread takes the entry.
            Dim owner As Control = If(ctl.IsHandleCreated, ctl, If(ctl.TopLevelControl, ctl))
            If owner.InvokeRequired Then
                ' BeginInvoke keeps the order of the entries and does not wait for the UI thread.
                Try
                    owner.BeginInvoke(New Action(Of DateTime, TipoLog, String)(AddressOf target.AddLine), time, type, message)
                Catch ex As InvalidOperationException
                    ' The control's window is gone.
                End Try
            Else
                target.AddLine(time, type, message)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Opens the form of the log settings; each Boolean shows one group of settings.
        ''' </summary>
        Public Function ShowSettingForm(owner As IWin32Window, help As Configurazione.HTMLHelp,
                                        startDirectory As Boolean, maxFileSize As Boolean, messageFilters As Boolean,
                                        notificationModeWindow As Boolean, sysLogSetting As Boolean, setupData As Boolean,
                                        Optional helpPrefix As String = "") As DialogResult
            Using f As New frmLoggerSettings(Me, help, startDirectory, maxFileSize, messageFilters, notificationModeWindow, sysLogSetting, setupData, helpPrefix)
                Return f.ShowDialog(owner)
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock mLock
                mDisposed = True
                closeSysLog()
            End SyncLock
            mLogControl = Nothing
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
