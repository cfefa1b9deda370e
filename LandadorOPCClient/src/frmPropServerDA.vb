' Shows and edits the properties of one OPC DA server node in a dialog. The constructor stores the
' node and its server before Load runs, and toForm then copies the server's fields into the
' controls. Typing in the three text boxes validates each box and marks the form modified through
' Modifica, which keeps mModificato and mIsOK in step with the navigation buttons. applica writes
' changed values back to the server and the tree node, then flags the client as modified. While
' the server is connected, the boxes are read-only and Apply and Cancel are hidden.
Imports Landador.OPC.DA
Imports Landador.Risorse

Partial Class frmPropServerDA
    Private mServer As OPCServerDA
    Private mNs As frmClientOPC.NodoServerDA
    Private mModificato As Boolean

    Private EP As New ErrorProvider(Me)
    Private mOPCClient As OPC.OPCClientGUI
    Private mIsOK As Boolean

    Public Sub New(ByVal ns As frmClientOPC.NodoServerDA, ByVal opcClient As OPC.OPCClientGUI)

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        mOPCClient = opcClient

        ' Aggiungere le eventuali istruzioni di inizalizzazione dopo la chiamata a InitializeComponent().
        mNs = ns
        mServer = ns.Server
    End Sub

    Private Sub rendering()
        ' Owner is read without a check, so the form must be shown with an owner.
        If (Owner.BackColor <> SystemColors.Control) Then Me.BackColor = Owner.BackColor
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Icon = AssemblyVersion.Icon
        Text = " " & TestiLoc.TitoloPS
        rendering()
        Me.toForm()

        With mServer
            ' A connected server's identity is locked, so applica can only run with changes made
            ' while disconnected.
            txtProgID.ReadOnly = .Connected
            txtGUID.ReadOnly = .Connected
            txtNode.ReadOnly = .Connected
            NavigationBar.btnCancel.Visible = Not .Connected
            NavigationBar.btnApply.Visible = Not .Connected
        End With

    End Sub

    'Proietto i dati presso la forma
    Private Sub toForm()
        With mServer
            txtProgID.Text = .ServerNameProgID
            lblDescrizione.Text = .ServerName
            txtGUID.Text = .ServerNameGUID
            lblID.Text = .ID.ToString()
            txtNode.Text = .ServerNode
            lblStatoServer.Text = .ServerStateToString
            If (.Connected) Then
                lblStartTime.Text = .StartTime.ToString
                lblCurrentTime.Text = .CurrentTime.ToString
                ' The time is left out when it converts to a zero file time.
                If .LastUpdateTime.ToFileTime <> 0 Then
                    lblLastUpdateTime.Text = .LastUpdateTime.ToString
                End If
                ' BuildNumber is converted with CUInt before being joined into a major.minor.build
                ' string.
                lblVersione.Text = .MajorVersion & "." & .MinorVersion & "." & CStr(CUInt(.BuildNumber))
                lblVendorInfo.Text = .VendorInfo
            End If
        End With

        ' Setting the box texts above raises controlChanged, which sets the modified flag, so it
        ' is cleared here after loading.
        Me.Modifica(False)
    End Sub

    'Proietto i dati dalla forma
    Private Sub NavigationBar_ButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonOkClick
        ' OK saves only if there are edits and both the node and GUID boxes are valid; the ProgID
        ' box is not part of mIsOK.
        If (mModificato AndAlso mIsOK) Then Me.applica()

        Me.Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonApplyClick
        Me.applica()
    End Sub

    Private Sub applica()
        If (mModificato) Then
            With mServer
                If (.ServerNameProgID <> Me.txtProgID.Text) Then
                    .ServerNameProgID = Me.txtProgID.Text
                    ' The shown description belongs to the old identity, so it is cleared when the
                    ' ProgID or GUID changes.
                    Me.lblDescrizione.Text = String.Empty
                    mNs.Text = .ServerNameProgID
                End If
                ' An empty GUID box is filled with a fixed GUID string before it is compared with
                ' the server.
                If (Me.txtGUID.Text = String.Empty) Then
                    Me.txtGUID.Text = "{00000000-0000-0000-0000-000000000000}"
                End If
                If (.ServerNameGUID <> Me.txtGUID.Text) Then
                    .ServerNameGUID = Me.txtGUID.Text
                    ' The box is reloaded from the server property, so it shows the value in the
                    ' form the server returns it.
                    Me.txtGUID.Text = .ServerNameGUID
                    Me.lblDescrizione.Text = String.Empty
                End If
                If (.ServerNode <> txtNode.Text) Then
                    .ServerNode = Me.txtNode.Text
                End If
            End With
            Me.Modifica(False)
            mOPCClient.Modificato = True
        End If
    End Sub

    'in presenza di modifiche ai controlli 
    Private Sub controlChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles txtNode.TextChanged, txtProgID.TextChanged, txtGUID.TextChanged
        ' The cast holds because only the three RegExTextBox2 boxes are wired to this handler.
        Dim curCtrl As Controlli.RegExTextBox2 = CType(sender, Controlli.RegExTextBox2)
        If curCtrl.IsValid Then
            Me.EP.SetError(curCtrl, String.Empty)
        Else
            Me.EP.SetError(curCtrl, curCtrl.GetErrorMessage)
        End If
        Me.Modifica(True)
    End Sub

    Private Sub Modifica(ByVal modificato As Boolean)
        mModificato = modificato
        mIsOK = txtNode.IsValid AndAlso txtGUID.IsValid
        NavigationBar.UpdateNavButtons(mIsOK, modificato)
    End Sub
End Class
