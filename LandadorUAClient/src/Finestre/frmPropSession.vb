' Shows and edits the settings of one OPC UA client session in a dialog. On Load, init fills the
' security mode and user token combos and sets mLoaded, rendering copies the owner's back colour,
' and toForm copies the session into the controls. While the user edits, change handlers recheck
' each regex textbox and call modificato, which enables OK and Apply according to isOK. OK and
' Apply both run applica, which writes the controls back through fromForm and flags the client
' instance as modified. Name, endpoint, security and authentication are written back only while
' the session is idle.
Imports Opc.Ua
Imports System.Windows.Forms
Imports Landador.OPCUA
Imports Landador.Controlli
Imports C1.Win.C1FlexGrid
Imports Landador.Extensions.StringExtensions

Namespace Finestre
''' <summary>
''' Proprietà sessione
''' </summary>
Friend Class frmPropSession

    Private mSession As SessionUA
    ''' <summary>
    ''' Tree node of the session; its text is refreshed from the session after the settings are
    ''' applied.
    ''' </summary>
    Private mNodoSessione As frmClientOPC.NodoSessione
    Private mModificato As Boolean
    ''' <summary>
    ''' Shows validation errors next to the regex textboxes and the certificate file box.
    ''' </summary>
    Private mEP As New ErrorProvider(Me)
    Private mClientInstance As ClientInstance
    ''' <summary>
    ''' Stays False while init fills the combos, so the selection events raised there do not mark
    ''' the form as modified.
    ''' </summary>
    Private mLoaded As Boolean = False
    ''' <summary>
    ''' Open-file dialog filter that accepts only .pfx certificate files.
    ''' </summary>
    Private mFilter As String = Risorse.TestiLoc.FileCertificato & "(*.pfx)|*.pfx"


    ''' <summary>
    ''' Keeps the session node and its session; the controls are filled later, in the Load handler.
    ''' </summary>
    Sub New(ByVal ns As frmClientOPC.NodoSessione, ByVal clientInstance As ClientInstance)
        InitializeComponent()
        mClientInstance = clientInstance
        mNodoSessione = ns
        mSession = ns.Session
    End Sub

    Private Sub init()

        Me.Icon = mClientInstance.Icon

        'Titolo della finestra
        Me.Text = " " & Risorse.TestiLoc.TitoloPS

        ' abilita tasto default
        Me.AcceptButton = Me.NavigationBar.btnOK
        Me.CancelButton = Me.NavigationBar.btnCancel


        ' Imposto i valori di Keep alive
        Me.txtKeepAliveInterval.Minimum = 10
        ' The keep-alive value is a Decimal bounded to 10 through 3,600,000 and is converted to
        ' Int32 in fromForm.
        Me.txtKeepAliveInterval.Maximum = 3600000

        'Security Mode
        With cmbSecurityMode.Items
            .Add(MessageSecurityMode.None)
            .Add(MessageSecurityMode.Sign)
            .Add(MessageSecurityMode.SignAndEncrypt)
            ' Selecting index 0 here already raises cmbSecurityMode_SelectedIndexChanged, which
            ' fills the policy list with the None policy before toForm runs.
            cmbSecurityMode.SelectedIndex = 0

        End With


        'User Type
        With cmbUserTokenType.Items
            .Add(UserTokenType.Anonymous)
            .Add(UserTokenType.UserName)
            .Add(UserTokenType.Certificate)
            ' This selection runs cmbUserTokenType_SelectedIndexChanged, which sets up the
            ' Anonymous field layout; its modificato call exits because mLoaded is still False.
            cmbUserTokenType.SelectedIndex = 0
        End With


        mLoaded = True
    End Sub

    'Imposta i colori in base a quella della parent form
    Private Sub rendering()
        ' Reads Me.Owner, so the form must be shown with an owner; with the default system colour
        ' the form keeps its own colour.
        If Me.Owner.BackColor = SystemColors.Control Then Exit Sub

        Me.BackColor = Me.Owner.BackColor
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The order matters: the combos must hold their items before toForm selects the session
        ' values in them.
        init()
        rendering()
        toForm()
    End Sub

    'Pulsante OK della barra di navigazione
    Private Sub NavigationBar_ButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonOkClick
        applica()
        ' The form closes even when the session is not idle and only the keep-alive and domain
        ' check settings were saved.
        Me.Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonApplyClick
        applica()
    End Sub

    Private Sub applica()
        fromForm()
        mClientInstance.Modificato = True
    End Sub

    Private Sub fromForm()
        With mSession
            ' Identity, endpoint, security and credentials are written back only for an idle
            ' session, which matches the read-only controls set in toForm.
            If .State = ClientSessionState.Idle Then
                .Name = Me.txtName.Text
                .URL = Me.txtEndpointUrl.Text
                .SecurityMode = CType(cmbSecurityMode.SelectedItem, MessageSecurityMode)
                .SecurityPolicy = cmbSecurityPolicy.SelectedItem.ToString
                .AuthenticationType = CType(cmbUserTokenType.SelectedItem, UserTokenType)
                .Username = txtNomeUtente.Text
                .Password = txtPassword.Text
                .CertificateFile = txtCertificateFile.Text
                .CertificatePassword = txtCertificatePassword.Text

                ' aggiorno il testo nel nodo sessione
                mNodoSessione.Text = .ToString
            End If

            ' These two settings are written back in every session state.
            .KeepAliveInterval = Decimal.ToInt32(Me.txtKeepAliveInterval.Value)
            .CheckDomains = Me.chkCheckDomains.Checked
        End With
        ' Nessuna modifica in sospeso (codice chiamato da conferma OK e apply 
        modificato(False)
    End Sub

    Private Sub toForm()
        With mSession
            Me.txtName.Text = .Name
            Me.txtEndpointUrl.Text = .URL
            Me.txtNomeUtente.Text = .Username
            Me.txtPassword.Text = .Password
            Me.txtCertificateFile.Text = .CertificateFile
            Me.txtCertificatePassword.Text = .CertificatePassword

            cmbSecurityMode.SelectedItem = .SecurityMode
            ' This must come after the security mode line, because selecting a mode clears the
            ' policy list and reloads it with a default choice.
            cmbSecurityPolicy.SelectedItem = .SecurityPolicy
            cmbUserTokenType.SelectedItem = .AuthenticationType

            Me.txtKeepAliveInterval.Value = .KeepAliveInterval
            Me.chkCheckDomains.Checked = .CheckDomains

            'eseguo stessi controlli fatti in ResetEnables
            Dim onlyRead As Boolean = (.State <> ClientSessionState.Idle)
            Me.txtName.ReadOnly = onlyRead ' messo qui per riabilitare il txtNome in caso di sessionNone
            Me.txtEndpointUrl.ReadOnly = onlyRead
            Me.btnAppuntiFrom.Enabled = Not onlyRead
            Me.cmbSecurityMode.Enabled = Not onlyRead
            Me.cmbSecurityPolicy.Enabled = Not onlyRead
            Me.gbAuthentication.Enabled = Not onlyRead

        End With
        ' Nessuna modifica in sospeso (codice chiamato da inizializzazione e pulsante apply
        modificato(False)
    End Sub

    Private Sub controlChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
Handles txtName.TextChanged, txtEndpointUrl.TextChanged, txtNomeUtente.TextChanged, txtPassword.TextChanged, txtKeepAliveInterval.ValueChanged, chkCheckDomains.CheckedChanged, cmbSecurityMode.SelectedIndexChanged, cmbSecurityPolicy.SelectedIndexChanged, txtNomeUtente.TextChanged, txtPassword.TextChanged, txtCertificatePassword.TextChanged, txtCertificateFile.TextChanged
        ' Handles edits to textboxes, the checkbox and two combos; cmbUserTokenType calls
        ' modificato from its own handler.
        If Not mLoaded Then Exit Sub

        Dim myRegEx As RegExTextBox2 = TryCast(sender, RegExTextBox2)
        ' Only regex textboxes get an error mark; the checkbox and the combos just mark the form
        ' as modified.
        If Not myRegEx Is Nothing Then setError(myRegEx)
        modificato(True)
    End Sub

    Private Sub setError(ByVal regEx As RegExTextBox2)
        If regEx.IsValid Then
            mEP.SetError(regEx, String.Empty)
        Else
            mEP.SetError(regEx, regEx.GetErrorMessage)
        End If
    End Sub

    Private Sub modificato(ByVal val As Boolean)
        ' Before Load finishes, the buttons and the modified flag are left unchanged.
        If Not mLoaded Then Exit Sub
        mModificato = val
        With Me.NavigationBar
            .btnOK.Enabled = isOK()
            ' Apply needs both valid input and an unsaved change; OK needs only valid input. For
            ' example, right after toForm, OK is enabled and Apply is not.
            .btnApply.Enabled = isOK() AndAlso mModificato
        End With
    End Sub

    ''' <summary>
    ''' Checks every field, not only the one that changed; as a side effect it also sets or clears
    ''' the certificate file error mark.
    ''' </summary>
    Private Function isOK() As Boolean
        'method 1: eseguendo singoli test con operatore And.
        Dim myResult As Boolean = True

        myResult = myResult AndAlso Me.txtName.IsValid
        myResult = myResult AndAlso Me.txtEndpointUrl.IsValid
        myResult = myResult AndAlso Me.txtNomeUtente.IsValid
        myResult = myResult AndAlso Me.txtPassword.IsValid
        myResult = myResult AndAlso Me.txtCertificatePassword.IsValid

        Dim myTokenType As UserTokenType = CType(Me.cmbUserTokenType.SelectedItem, UserTokenType)
        If myTokenType = UserTokenType.Certificate Then
            ' A certificate file is required only for the Certificate token type; for other types
            ' any earlier error mark is cleared.
            myResult = myResult AndAlso Me.txtCertificateFile.Text.IsNotEmptyOrWhiteSpace
            If Me.txtCertificateFile.Text.IsEmptyOrWhiteSpace Then
                mEP.SetError(Me.txtCertificateFile, Risorse.TestiLoc.CertificateFileError)
            Else
                mEP.SetError(Me.txtCertificateFile, String.Empty)
            End If
        Else
            mEP.SetError(Me.txtCertificateFile, String.Empty)
        End If


        ' Uniqueness is checked only when the name differs from the session's current name, so
        ' keeping the existing name never clashes with the session itself.
        If Me.txtName.Text <> mSession.Name Then
            'Verifyng unique value
            If mSession.Parent.Sessions.Contains(Me.txtName.Text) Then
                myResult = False
            End If
        End If

        Return myResult
    End Function
    Private Sub cmbSecurityMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSecurityMode.SelectedIndexChanged
        Dim mySecMode As MessageSecurityMode = CType(Me.cmbSecurityMode.SelectedItem, MessageSecurityMode)
        With Me.cmbSecurityPolicy.Items
            .Clear()
            ' None offers only the None policy; Sign and SignAndEncrypt offer three policies and
            ' select index 2, the third one added (Basic256Sha256).
            Select Case mySecMode
                Case MessageSecurityMode.None
                    .Add(SecurityPolicies.GetDisplayName(SecurityPolicies.None))
                    Me.cmbSecurityPolicy.SelectedIndex = 0
                Case MessageSecurityMode.Sign, MessageSecurityMode.SignAndEncrypt
                    .Add(SecurityPolicies.GetDisplayName(SecurityPolicies.Basic256))
                    .Add(SecurityPolicies.GetDisplayName(SecurityPolicies.Basic128Rsa15))
                    .Add(SecurityPolicies.GetDisplayName(SecurityPolicies.Basic256Sha256))
                    Me.cmbSecurityPolicy.SelectedIndex = 2
            End Select
        End With
        modificato(True)
    End Sub

    Private Sub cmbUserTokenType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbUserTokenType.SelectedIndexChanged
        Dim myTokenType As UserTokenType = CType(Me.cmbUserTokenType.SelectedItem, UserTokenType)
        ' Starts from the Anonymous layout, with both credential boxes disabled and ZeroOrOne set,
        ' then enables the boxes for the chosen type.
        Me.txtNomeUtente.Enabled = False
        Me.txtNomeUtente.ZeroOrOne = True
        Me.txtCertificateFile.Enabled = False
        Select Case myTokenType
            Case UserTokenType.UserName
                Me.txtNomeUtente.Enabled = True
                Me.txtNomeUtente.ZeroOrOne = False
            Case UserTokenType.Certificate
                Me.txtCertificateFile.Enabled = True
        End Select
        Me.txtPassword.Enabled = Me.txtNomeUtente.Enabled
        Me.txtPassword.ZeroOrOne = Me.txtNomeUtente.ZeroOrOne
        Me.txtCertificatePassword.Enabled = Me.txtCertificateFile.Enabled
        ' The certificate password may be left empty only while the certificate file box is
        ' disabled.
        Me.txtCertificatePassword.ZeroOrOne = Not Me.txtCertificateFile.Enabled
        setError(Me.txtNomeUtente)
        setError(Me.txtPassword)
        ' The ZeroOrOne rules just changed, so the error marks are recomputed without waiting for
        ' a text change.
        setError(Me.txtCertificatePassword)
        modificato(True)
    End Sub

    Private Sub btnCertificateFile_Click(sender As Object, e As EventArgs) Handles btnCertificateFile.Click
        With New OpenFileDialog

            'Filtro
            .Filter = mFilter

            'Impossibile selezionare più file
            .Multiselect = False
            .FilterIndex = 1

            'Resetta la cartella corrente prima di chiudere il Dialog
            .RestoreDirectory = True

            'Controlla se il file esiste
            .CheckFileExists = True


            'Visualizza il Dialog e verifica il risultato
            If .ShowDialog = DialogResult.OK Then
                ' Setting the text raises TextChanged, so the form is marked as modified and
                ' revalidated.
                Me.txtCertificateFile.Text = .FileName
            End If

        End With
    End Sub

    Private Sub btnAppuntiFrom_Click(sender As Object, e As EventArgs) Handles btnAppuntiFrom.Click
        ' Pasting raises TextChanged on the endpoint box, which validates the pasted text and
        ' marks the form as modified.
        Me.txtEndpointUrl.Text = Clipboard.GetText
    End Sub
End Class
End Namespace
