' Shows and edits the properties of one OPC group in a dialog. On load the group's values fill the
' controls, and any later edit re-validates the text boxes and marks the form as modified. Apply,
' or OK after an edit, writes the name, connection type and update rate back to the group and
' renames its tree node. It then flags the owning OPC client as modified.
Imports Landador.OPC.DA
Imports Landador.RegularExpressions
Imports Landador.OPC
Imports Landador.Controlli

Friend Class frmPropGruppo
    Dim mGruppo As OPCGroup
    Dim mNg As frmClientOPC.NodoGruppo
    Dim mOPCClient As OPCClientGUI
    ''' <summary>
    ''' mModificato is set by any edit and cleared after loading or applying; mIsOK holds whether
    ''' all five validated text boxes are currently valid.
    ''' </summary>
    Dim mModificato As Boolean
    Dim mIsOK As Boolean
    Dim mEP As New ErrorProvider()

    Public Sub New(ByVal ng As frmClientOPC.NodoGruppo, ByVal opcClient As Landador.OPC.OPCClientGUI)

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ''
        ' Aggiungere l'inizializzazione dopo la chiamata di InitializeComponent
        ''
        mOPCClient = opcClient
        mNg = ng
        mGruppo = ng.Gruppo
    End Sub


#Region "Gesture Form"

    Private Sub init()

    End Sub

    Private Sub rendering()
        ' Owner is read directly, so the form must be shown with an owner; a default-coloured
        ' owner leaves the form's own colour.
        If Owner.BackColor = SystemColors.Control Then Return
        Me.BackColor = Owner.BackColor
    End Sub
#End Region

    Private Sub frm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.Icon = AssemblyVersion.Icon
        Text = " " & Risorse.TestiLoc.TitoloPG
        init()
        rendering()
        Dim l_Items As ComboBox.ObjectCollection = cmbTipoConnessione.Items
        l_Items.Add(Risorse.TestiLoc.Nessuna)
        l_Items.Add(Risorse.TestiLoc.Sottoscrizione)
        l_Items.Add(Risorse.TestiLoc.Lettura_Asincrona)
        l_Items.Add(Risorse.TestiLoc.Lettura_Sincrona)
        With mGruppo
            txtNome.Text = .Name
            ' The server handle is only shown while the group is not disconnected, otherwise the
            ' label keeps its designed text.
            If .Status <> Common.ConnectionState.Disconnected Then
                lblServerHandle.Text = UtilityOPC.IntegerToHex(.ServerHandle)
            End If
            lblClientHandle.Text = UtilityOPC.IntegerToHex(.ClientHandle)
            ' ConnectionType is used directly as the combo index here and in applica, so the order
            ' of the items added above is the mapping between them.
            cmbTipoConnessione.SelectedIndex = .ConnectionType
            txtUpdateRate.Text = .UpdateRate.ToString
            txtDeadband.Text = .Deadband.ToString
            txtLocalID.Text = .LocaleID.ToString
            txtTimeBias.Text = .TimeBias.ToString
        End With
        ' Filling the controls raises controlChanged, which sets the modified flag; clearing it
        ' here keeps an untouched dialog from applying anything.
        modifica(False)
    End Sub

    Private Sub navigationBar_ButtonOkClick(ByVal sender As Object, ByVal e As EventArgs) Handles NavigationBar.ButtonOkClick
        ' The dialog closes with OK even when the input is invalid, in which case nothing is
        ' applied.
        If mModificato AndAlso mIsOK Then
            Call applica()
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub


    Private Sub navigationBar_ButtonApplyClick(ByVal sender As Object, ByVal e As EventArgs) Handles NavigationBar.ButtonApplyClick
        Call applica()
    End Sub

    Private Sub applica()
        If mModificato Then
            With mGruppo
                If .Name <> txtNome.Text Then
                    .Name = txtNome.Text
                    mNg.Text = txtNome.Text
                    mNg.Name = txtNome.Text
                End If
                If .ConnectionType <> cmbTipoConnessione.SelectedIndex Then
                    .ConnectionType = cmbTipoConnessione.SelectedIndex
                End If
                ' CInt depends on txtUpdateRate being valid; rewriting the box raises TextChanged,
                ' whose modified flag is cleared again by modifica(False) below.
                If .UpdateRate <> CInt(txtUpdateRate.Text) Then
                    .UpdateRate = CInt(txtUpdateRate.Text)
                    txtUpdateRate.Text = .UpdateRate.ToString
                End If
            End With
            modifica(False)
            mOPCClient.Modificato = True
        End If
    End Sub

    Private Sub controlChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbTipoConnessione.SelectedIndexChanged, txtUpdateRate.TextChanged, txtTimeBias.TextChanged, txtNome.TextChanged, txtLocalID.TextChanged, txtDeadband.TextChanged
        ' Only RegExTextBox2 senders get an error icon; the combo box just marks the form
        ' modified.
        Dim rtb As RegExTextBox2 = TryCast(sender, RegExTextBox2)
        If rtb IsNot Nothing Then
            If rtb.IsValid Then
                mEP.SetError(rtb, String.Empty)
            Else
                mEP.SetError(rtb, rtb.GetErrorMessage)
            End If
        End If
        Me.modifica(True)
    End Sub

    Private Sub modifica(ByVal val As Boolean)
        mModificato = val
        mIsOK = (txtDeadband.IsValid AndAlso txtLocalID.IsValid AndAlso _
        txtTimeBias.IsValid AndAlso txtUpdateRate.IsValid AndAlso _
        txtNome.IsValid)
        NavigationBar.btnOK.Enabled = mIsOK
        ' OK follows validity alone, while Apply also needs an unapplied edit (val True).
        NavigationBar.btnApply.Enabled = If(mIsOK, val, False)
    End Sub


End Class
