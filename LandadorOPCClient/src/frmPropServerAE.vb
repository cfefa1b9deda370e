' Shows an alarms-and-events OPC server's identity, state, version and filters, and lets the user
' edit its ProgID, GUID and node while it is disconnected. Loading fills the fields from the
' server. Each text change validates its box, marks the form modified and refreshes the buttons
' through modifica. applica writes changed values back to the server and tree node, then flags the
' client as modified.
Imports Landador.OPC

Imports Landador.Controlli
Imports Landador.OPC.AE

Friend Class frmPropServerAE

#Region " Gestione form - codice import "

    Private mServer As OPCServerAE
    Private mNs As frmClientOPC.NodoServerAE
    Private mModificato As Boolean

    Private mEP As New ErrorProvider(Me)
    Private mOPCClient As OPCClientGUI
    Private mIsOK As Boolean

    Public Sub New(ByVal ns As frmClientOPC.NodoServerAE, ByVal opcClient As OPCClientGUI)
        MyBase.New()

        InitializeComponent()

        mOPCClient = opcClient
        mNs = ns
        mServer = ns.Server

    End Sub

    ''' <summary>
    ''' Copies the owner's background only when it differs from the system control colour. It reads
    ''' Owner, so it runs from Load.
    ''' </summary>
    Private Sub rendering()
        Dim owner As Form = CType(Me.Owner, Form)

        If owner.BackColor <> SystemColors.Control Then
            Me.BackColor = owner.BackColor
        End If

    End Sub

#End Region

#Region " Gestione form "

    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = AssemblyVersion.Icon

        rendering()

        Me.Text = " " & Risorse.TestiLoc.TitoloPS

        With mServer
            txtProgID.Text = .ServerNameProgID
            lblDescrizione.Text = .ServerName
            txtGUID.Text = .ServerNameGUID

            lblID.Text = .ID.ToString

            txtNode.Text = .ServerNode

            lblStatoServer.Text = .ServerStateToString

            If .Connected Then
                lblStartTime.Text = .StartTime.ToString
                lblCurrentTime.Text = .CurrentTime.ToString
                If .LastUpdateTime.ToFileTime <> 0 Then    'DEC2009 non visualizzo ora se non è settata
                    lblLastUpdateTime.Text = .LastUpdateTime.ToString
                End If

                lblVersione.Text = .MajorVersion & "." & .MinorVersion & "." & .BuildNumber
                lblVendorInfo.Text = .VendorInfo
            End If

            ' While connected, the identity fields are read-only and Cancel/Apply are hidden,
            ' leaving OK just to close.
            txtProgID.ReadOnly = .Connected
            txtGUID.ReadOnly = .Connected
            txtNode.ReadOnly = .Connected

            NavigationBar.btnCancel.Visible = Not (.Connected)
            NavigationBar.btnApply.Visible = Not (.Connected)

            ctlFiltri.ReadOnly = True
            ctlFiltri.Type = GetType(FilterType)
            ctlFiltri.Value = .AvailableFilters
        End With

        ' Filling the text boxes above raises TextChanged, which calls modifica(True); this resets
        ' the flag so a freshly opened form counts as unmodified.
        modifica(False)
    End Sub

    Private Sub NavigationBar_ButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonOkClick
        ' OK writes only when something was edited and node and GUID are valid; it closes the form
        ' either way.
        If mModificato Then
            If mIsOK Then
                applica()
            End If
        End If

        Me.Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonApplyClick
        applica()
    End Sub

    Private Sub applica()
        If mModificato Then
            With mServer
                If .ServerNameProgID <> txtProgID.Text Then
                    .ServerNameProgID = txtProgID.Text
                    lblDescrizione.Text = String.Empty
                    ' The tree node's caption follows the new ProgID.
                    mNs.Text = .ServerNameProgID
                End If

                ' An empty GUID box is filled before comparing, so the server never receives an
                ' empty string.
                If txtGUID.Text = String.Empty Then
                    txtGUID.Text = "{00000000-0000-0000-0000-000000000000}"
                End If
                If .ServerNameGUID <> txtGUID.Text Then
                    .ServerNameGUID = txtGUID.Text
                    ' Reloads the box from the property so it shows the value as the server object
                    ' holds it.
                    txtGUID.Text = .ServerNameGUID
                    lblDescrizione.Text = String.Empty
                End If

                If .ServerNode <> txtNode.Text Then
                    .ServerNode = txtNode.Text
                End If

            End With

            ' Must come after the writes above: setting txtGUID.Text raises controlChanged, which
            ' sets the flag back to True.
            modifica(False)
            mOPCClient.Modificato = True
        End If
    End Sub

    Private Sub controlChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtProgID.TextChanged, txtNode.TextChanged, txtGUID.TextChanged
        Dim src As RegExTextBox2 = CType(sender, RegExTextBox2)

        If src.IsValid Then
            mEP.SetError(src, String.Empty)
        Else
            mEP.SetError(src, src.GetErrorMessage)
        End If

        modifica(True)
    End Sub

    Private Sub modifica(ByVal modificato As Boolean)
        mModificato = modificato

        ' The ProgID box takes no part here; only node and GUID decide whether OK may apply.
        Dim isOK As Boolean = txtNode.IsValid AndAlso txtGUID.IsValid
        mIsOK = isOK
        NavigationBar.UpdateNavButtons(isOK, modificato)
    End Sub

#End Region

End Class
