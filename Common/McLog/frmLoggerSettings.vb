Namespace McLog

    ''' <summary>
    ''' Settings of a log, opened by <see cref="Log.ShowSettingForm"/>. Each Boolean of the constructor
    ''' shows one group: the log file, its largest size, the kinds of entry logged, the log window, the
    ''' syslog server and the date format. OK stores the settings in the log.
    ''' </summary>
    Public Class frmLoggerSettings
        Inherits Form

        ''' <summary>
        ''' Read when the form opens and written when OK is pressed.
        ''' </summary>
        Private ReadOnly mLog As Log
        Private ReadOnly mHelp As Configurazione.HTMLHelp
        Private ReadOnly mHelpPrefix As String
        ''' <summary>
        ''' The UI culture is read once at construction; T picks the Italian or English texts from
        ''' it.
        ''' </summary>
        Private ReadOnly mIt As Boolean = Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName = "it"
        Private ReadOnly mPanel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
        ''' <summary>
        ''' Input controls are created for every group but placed in the form only when their group
        ''' is requested; btnOK_Click tells which groups were shown by whether a control has a
        ''' Parent.
        ''' </summary>
        Private ReadOnly nudMaxSize As New NumericUpDown With {.Maximum = 10000000, .Width = 100}
        Private ReadOnly clbTipi As New CheckedListBox With {.CheckOnClick = True, .Width = 200, .Height = 130}
        Private ReadOnly chkSoloFile As New CheckBox With {.AutoSize = True}
        Private ReadOnly chkInvertito As New CheckBox With {.AutoSize = True}
        Private ReadOnly nudRighe As New NumericUpDown With {.Minimum = 1, .Maximum = 1000000, .Width = 100}
        Private ReadOnly chkSysLog As New CheckBox With {.AutoSize = True}
        Private ReadOnly txtSysLogServer As New TextBox With {.Width = 200}
        Private ReadOnly nudSysLogPorta As New NumericUpDown With {.Minimum = 1, .Maximum = 65535, .Width = 100}
        Private ReadOnly cmbFormato As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 250}
        ''' <summary>
        ''' Holds the format strings in the same order as cmbFormato's example texts, so a selected
        ''' index maps straight to a format.
        ''' </summary>
        Private ReadOnly mFormati As New List(Of String)

        Public Sub New(log As Log, help As Configurazione.HTMLHelp, startDirectory As Boolean, maxFileSize As Boolean,
                       messageFilters As Boolean, notificationModeWindow As Boolean, sysLogSetting As Boolean, setupData As Boolean,
                       Optional helpPrefix As String = "")
            mLog = log
            mHelp = help
            mHelpPrefix = helpPrefix
            Text = T("Impostazioni log", "Log settings")
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(460, 520)
            Dim imp As ImpostazioniLog = log.Impostazioni

            If startDirectory Then
                ' The file path is shown read-only; nothing in it is written back.
                addGroup(T("File di log", "Log file"), New TextBox With {.Text = log.File, .ReadOnly = True, .Width = 400})
            End If
            If maxFileSize Then
                nudMaxSize.Value = imp.DimensioneMassimaFile
                addGroup(T("Dimensione massima del file (KB, 0 = nessun limite)", "Largest file size (KB, 0 = no limit)"), nudMaxSize)
            End If
            If messageFilters Then
                For Each tipo As TipoLog In [Enum].GetValues(GetType(TipoLog))
                    ' Every TipoLog value is listed, checked when the settings enable it; on OK
                    ' the unchecked kinds become the excluded list.
                    clbTipi.Items.Add(tipo, imp.IsAbilitato(tipo))
                Next
                addGroup(T("Messaggi registrati", "Entries logged"), clbTipi)
            End If
            If notificationModeWindow Then
                chkSoloFile.Text = T("Solo su file (non nella finestra)", "File only (not in the window)")
                chkSoloFile.Checked = imp.NascondiInFinestra
                chkInvertito.Text = T("Messaggio più recente in alto", "Newest entry at the top")
                chkInvertito.Checked = log.OrderInverted
                ' Clamped to the control's Maximum, because a NumericUpDown throws when given a
                ' value outside its range.
                nudRighe.Value = Math.Min(nudRighe.Maximum, imp.RigheMassime)
                addGroup(T("Finestra di log (righe massime)", "Log window (most lines)"), chkSoloFile, chkInvertito, nudRighe)
            End If
            If sysLogSetting Then
                chkSysLog.Text = T("Invia al server syslog", "Send to the syslog server")
                chkSysLog.Checked = imp.SysLogAbilitato
                txtSysLogServer.Text = imp.SysLogServer
                nudSysLogPorta.Value = imp.SysLogPorta
                addGroup("Syslog (server, " & T("porta", "port") & ")", chkSysLog, txtSysLogServer, nudSysLogPorta)
            End If
            If setupData Then
                For i As Integer = 0 To UtilityConfig.Config.DateTimeFormats.Count - 1
                    ' mFormati gets the format string and cmbFormato the same date shown in it,
                    ' keeping both lists index-aligned.
                    mFormati.Add(New Utility.DateTimeFormats With {.Index = i}.DateTimeMs)
                    cmbFormato.Items.Add(UtilityConfig.Config.DateTimeFormats(i))
                Next
                ' IndexOf gives -1 when the log's format is none of the listed ones; Max turns
                ' that into the first format.
                cmbFormato.SelectedIndex = Math.Max(0, mFormati.IndexOf(log.DateTimeFormat))
                addGroup(T("Formato data e ora", "Date and time format"), cmbFormato)
            End If

            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
            ' OK's DialogResult closes the dialog after its Click handler has stored the settings;
            ' Cancel closes it with nothing stored.
            Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            Dim btnCancel As New Button With {.Text = T("Annulla", "Cancel"), .DialogResult = DialogResult.Cancel}
            Dim btnHelp As New Button With {.Text = "?", .Width = 30, .Visible = help IsNot Nothing}
            AddHandler btnOK.Click, AddressOf btnOK_Click
            ' The help button is hidden when no help object is given, so this handler runs only
            ' with mHelp set; the topic is the prefix followed by Log.htm.
            AddHandler btnHelp.Click, Sub() mHelp.VisualizzaTopic(mHelpPrefix & "Log.htm", Me)
            ' With right-to-left flow the first control is placed at the right edge: help is
            ' rightmost, then Cancel, then OK.
            buttons.Controls.AddRange(New Control() {btnHelp, btnCancel, btnOK})
            ' Added before the bottom bar, so the bar is docked first and the filled panel takes
            ' only the space left above it.
            Controls.Add(mPanel)
            Controls.Add(buttons)
            ' Enter presses OK and Esc presses Cancel.
            AcceptButton = btnOK
            CancelButton = btnCancel
        End Sub

        Private Function T(it As String, en As String) As String
            Return If(mIt, it, en)
        End Function

        ''' <summary>
        ''' Stacks the controls in a new group box from y = 20 with 6 px between them and sizes the
        ''' box to fit. For example, heights 20 and 23 put them at 20 and 46 and make the box 79 px
        ''' high. Groups flow top-down in mPanel, in the order they are added.
        ''' </summary>
        Private Sub addGroup(title As String, ParamArray ctls() As Control)
            Dim gb As New GroupBox With {.Text = title, .Width = 420}
            Dim y As Integer = 20
            For Each c As Control In ctls
                c.Location = New Point(10, y)
                y += c.Height + 6
                gb.Controls.Add(c)
            Next
            gb.Height = y + 4
            mPanel.Controls.Add(gb)
        End Sub

        ''' <summary>Copies the groups shown into a new settings object of the log.</summary>
        Private Sub btnOK_Click(sender As Object, e As EventArgs)
            ' Starts from a copy of every current value, so groups that were not shown keep what
            ' they had.
            Dim old As ImpostazioniLog = mLog.Impostazioni
            ' TipiEsclusi is copied into a new list, so clearing it below leaves the old settings'
            ' list untouched.
            Dim imp As New ImpostazioniLog With {
                .OrdineLVInvertito = old.OrdineLVInvertito, .DimensioneMassimaFile = old.DimensioneMassimaFile,
                .TipiEsclusi = New List(Of TipoLog)(old.TipiEsclusi), .NascondiInFinestra = old.NascondiInFinestra,
                .SysLogAbilitato = old.SysLogAbilitato, .SysLogServer = old.SysLogServer, .SysLogPorta = old.SysLogPorta,
                .RigheMassime = old.RigheMassime}
            ' Parent is set only for controls that addGroup placed, so each of these tests means
            ' that group was shown.
            If nudMaxSize.Parent IsNot Nothing Then imp.DimensioneMassimaFile = CInt(nudMaxSize.Value)
            If clbTipi.Parent IsNot Nothing Then
                imp.TipiEsclusi.Clear()
                For i As Integer = 0 To clbTipi.Items.Count - 1
                    ' The list holds TipoLog values, so each unchecked item casts back to the kind
                    ' it stands for.
                    If Not clbTipi.GetItemChecked(i) Then imp.TipiEsclusi.Add(CType(clbTipi.Items(i), TipoLog))
                Next
            End If
            If chkSoloFile.Parent IsNot Nothing Then
                imp.NascondiInFinestra = chkSoloFile.Checked
                imp.OrdineLVInvertito = chkInvertito.Checked
                imp.RigheMassime = CInt(nudRighe.Value)
            End If
            If chkSysLog.Parent IsNot Nothing Then
                imp.SysLogAbilitato = chkSysLog.Checked
                imp.SysLogServer = txtSysLogServer.Text
                imp.SysLogPorta = CInt(nudSysLogPorta.Value)
            End If
            ' The new object replaces the log's settings as a whole.
            mLog.Impostazioni = imp
            ' The date format is stored on the log itself, apart from the settings object, and
            ' only when a format is selected.
            If cmbFormato.Parent IsNot Nothing AndAlso cmbFormato.SelectedIndex >= 0 Then mLog.DateTimeFormat = mFormati(cmbFormato.SelectedIndex)
        End Sub

    End Class

End Namespace
