' Provides a dialog for viewing and editing the settings of one monitored OPC UA item. On load,
' the controls are filled from the item. Every control change then passes through validazione,
' which marks the form as modified and enables OK and Apply according to isOK. Applying writes
' values back in one of two ways. While the item is Offline, every field, including ID, display
' name and node id, is copied to the item. Otherwise only the monitoring settings are pushed to
' the live subscription. After applying, the client instance is flagged as modified and the main
' grid is refreshed.
Imports Opc.Ua
Imports Opc.Ua.Client
Imports Landador.Extensions
Imports Landador.OPCUA

Namespace Finestre

Friend Class frmPropItem
    Private mItem As ItemUA
    Private mNodoItem As frmClientOPC.NodoItem
    ''' <summary>
    ''' True after any control change. applica does nothing while it is false, and both toForm and a
    ''' successful apply reset it.
    ''' </summary>
    Private mModificato As Boolean
    Private mClientInstance As ClientInstance
    ''' <summary>
    ''' Shows the validation message next to each RegExTextBox2 control that fails its pattern.
    ''' </summary>
    Private mEP As New ErrorProvider

#Region "Inizializzazione e rendering"
    Public Sub New(ni As frmClientOPC.NodoItem, clientInstance As ClientInstance)

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        mClientInstance = clientInstance
        mNodoItem = ni
        mItem = ni.Item
    End Sub

    Private Sub init()
        'Icona principale
        Me.Icon = mClientInstance.Icon
        'Titolo
        Me.Text = " " & Risorse.TestiLoc.TitoloPI
        'Collego gli eventi dalla navigationBar
        AcceptButton = NavigationBar.btnOK
        CancelButton = NavigationBar.btnCancel
        'Imposto i vari range validi
        txtID.Maximum = UInteger.MaxValue
        txtNamespaceIndex.Maximum = UShort.MaxValue
        txtSamplingInterval.Maximum = [Integer].MaxValue
        txtQueueSize.Maximum = UInteger.MaxValue
        'Popolo le combo
        Utils.ControlUtils.LoadComboBox(cmbMonitoringMode, [Enum].GetNames(GetType(MonitoringMode)))
    End Sub

    Private Sub rendering()
        ' Owner is read without a check, so the dialog must be shown with an owner.
        If Owner.BackColor <> SystemColors.Control Then
            BackColor = Owner.BackColor
        End If
    End Sub

    Private Sub frm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' init must run before toForm. The combo has to be filled and the maximums raised before
        ' values are assigned, or SelectedIndex and Value would be out of range.
        init()
        rendering()
        toForm()
    End Sub

    Private Sub toForm()

        With mItem
            txtID.Value = .ID
            txtDisplayName.Text = .DisplayName
            txtNamespaceIndex.Value = .MonitoredItem.StartNodeId.NamespaceIndex
            txtIdentifier.Text = .MonitoredItem.StartNodeId.Identifier.ToString
            cmbMonitoringMode.SelectedIndex = CType(.MonitoringMode, Integer)
            txtSamplingInterval.Value = .SamplingInterval
            txtQueueSize.Value = .QueueSize
            chkDiscardOldest.Checked = .DiscardOldest
            lblDatatype.Text = .DatatypeToString
            lblValueRank.Text = .RankToString
            ' Identity fields are locked once the item is not Offline, because applica ignores
            ' them in the online branch.
            If .State <> SubscriptionEX.States.Offline Then
                txtID.ReadOnly = True
                txtDisplayName.ReadOnly = True
                txtNamespaceIndex.ReadOnly = True
                txtIdentifier.ReadOnly = True
            End If
        End With

        ' Filling the controls above raised validazione, which set the modified flag. Clearing it
        ' here means a freshly loaded form is not treated as edited.
        modifica(False)
    End Sub

#End Region


#Region "Navbar"
    Private Sub NavigationBar_ButtonOkClick(sender As Object, e As EventArgs) Handles NavigationBar.ButtonOkClick
        applica()
        Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(sender As Object, e As EventArgs) Handles NavigationBar.ButtonApplyClick
        applica()
    End Sub

    Private Sub applica()
        If mModificato Then
            With mItem

                If .State = SubscriptionEX.States.Offline Then
                    Dim aID As UInteger
                    aID = txtID.UIntegerValue
                    If aID <> .ID Then
                        .ID = aID
                    End If

                    If .DisplayName <> txtDisplayName.Text Then
                        .DisplayName = txtDisplayName.Text
                        ' Keeps the tree node's label in step with the item.
                        mNodoItem.Text = .DisplayName
                    End If

                    'N.B.àll'attribuzione del nodeID chiamo a cascata PropertyChanged di monitoredItemEX
                    Dim aNamespaceIndex As UShort
                    aNamespaceIndex = Decimal.ToUInt16(txtNamespaceIndex.Value)
                    ' Rebuilt (as a String id) only when edited, so numeric and GUID ids stay as they are.
                    If aNamespaceIndex <> .MonitoredItem.StartNodeId.NamespaceIndex OrElse txtIdentifier.Text <> .MonitoredItem.StartNodeId.Identifier.ToString Then
                        .MonitoredItem.StartNodeId = New NodeId(txtIdentifier.Text, aNamespaceIndex)
                    End If

                    .MonitoringMode = CType(cmbMonitoringMode.SelectedIndex, MonitoringMode)
                    .SamplingInterval = Decimal.ToInt32(txtSamplingInterval.Value)
                    .QueueSize = Decimal.ToUInt32(txtQueueSize.Value)
                    .DiscardOldest = chkDiscardOldest.Checked

                    'Altrimenti se online applico subito le modifiche tramite ClientOPC
                Else
                    ' Set when a parameter changes that only takes effect on the server after
                    ' ApplyChanges. Monitoring mode is excluded because it uses its own service
                    ' call.
                    Dim aModeChanged As Boolean
                    Dim aSetting As MonitoringMode = CType(cmbMonitoringMode.SelectedIndex, MonitoringMode)

                    If aSetting <> .MonitoringMode Then
                        Dim aMonitoredItem As New List(Of MonitoredItem)
                        aMonitoredItem.Add(.MonitoredItem)
                        ' The new mode is sent to the server before the local value is updated, so
                        ' an exception here leaves the item's stored mode unchanged.
                        .Parent.Subscription.SetMonitoringMode(aSetting, aMonitoredItem)
                        .MonitoringMode = aSetting
                    End If

                    Dim aSamplingInterval As Integer = Decimal.ToInt32(txtSamplingInterval.Value)
                    If .SamplingInterval <> aSamplingInterval Then
                        .SamplingInterval = aSamplingInterval
                        aModeChanged = True
                    End If

                    Dim aQueueSize As UInteger = Decimal.ToUInt32(txtQueueSize.Value)
                    If .QueueSize <> aQueueSize Then
                        .QueueSize = aQueueSize
                        aModeChanged = True
                    End If

                    If chkDiscardOldest.Checked <> .DiscardOldest Then
                        .DiscardOldest = chkDiscardOldest.Checked
                        aModeChanged = True
                    End If

                    If aModeChanged Then
                        ' One call covers all changed parameters, and it is skipped when none of
                        ' them changed.
                        .Parent.Subscription.ApplyChanges()
                    End If
                End If

                modifica(False)
                ' Marks the client's configuration as changed, so it can be saved later.
                mClientInstance.Modificato = True
                'Aggiorno la griglia
                mClientInstance.FormMain.updateGrid(False)
            End With
        End If
    End Sub

#End Region

#Region "Validazione"
    Private Sub modifica(ByVal val As Boolean)
        mModificato = val
        With NavigationBar
            .btnOK.Enabled = isOK()
            ' OK needs only valid input, while Apply also needs pending changes. Pressing OK on an
            ' unchanged form just closes it, because applica does nothing.
            .btnApply.Enabled = isOK() AndAlso mModificato
        End With
    End Sub

    Private Sub validazione(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
            chkDiscardOldest.CheckedChanged, _
            cmbMonitoringMode.SelectedIndexChanged, _
            txtQueueSize.ValueChanged, _
            txtSamplingInterval.ValueChanged, _
            txtNamespaceIndex.ValueChanged, _
            txtIdentifier.TextChanged, _
            txtID.ValueChanged, _
            txtDisplayName.TextChanged

        ' Only RegExTextBox2 controls report their own errors. Every sender still marks the form
        ' as modified.
        If TypeOf sender Is Controlli.RegExTextBox2 Then
            With DirectCast(sender, Controlli.RegExTextBox2)
                If .IsValid Then
                    mEP.SetError(DirectCast(sender, Control), String.Empty)
                Else
                    mEP.SetError(DirectCast(sender, Control), .GetErrorMessage)
                End If
            End With
        End If
        modifica(True)
    End Sub

    Private Function isOK() As Boolean
        Dim aID As UInteger
        Dim aOK As Boolean
        aID = Decimal.ToUInt32(txtID.Value)
        ' Rejects an ID already taken by a sibling item. For example, if the item's ID is 5 and
        ' the user types 7 while the parent already holds an entry keyed "7", the check fails.
        ' Keeping 5 passes even though the item's own key is in the collection.
        If (aID <> mItem.ID AndAlso mItem.Parent.Items.Contains(aID.ToString)) Then
            aOK = False
        Else
            aOK = txtDisplayName.IsValid _
                AndAlso txtIdentifier.IsValid
        End If
        Return aOK
    End Function

#End Region


End Class
End Namespace
