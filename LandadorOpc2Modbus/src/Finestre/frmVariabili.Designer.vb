Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmVariabili
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblIndirizzo As System.Windows.Forms.Label
    Friend WithEvents lblTipoDatoLbl As System.Windows.Forms.Label
    Friend WithEvents OleDbCommand1 As System.Data.OleDb.OleDbCommand
    Friend WithEvents OleDbCommand2 As System.Data.OleDb.OleDbCommand
    ' NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    ' Può essere modificata in Progettazione Windows Form.  
    ' Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVariabili))
        Me.lblIndirizzo = New System.Windows.Forms.Label
        Me.lblTipoDatoLbl = New System.Windows.Forms.Label
        Me.OleDbCommand1 = New System.Data.OleDb.OleDbCommand
        Me.OleDbCommand2 = New System.Data.OleDb.OleDbCommand
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmbOPCServer = New Landador.Controlli.ComboBoxEx2
        Me.bsOPCServerDA = New System.Windows.Forms.BindingSource(Me.components)
        Me.cmbOPCGroup = New Landador.Controlli.ComboBoxEx2
        Me.bsOPCGroup = New System.Windows.Forms.BindingSource(Me.components)
        Me.cmbOPCItem = New Landador.Controlli.ComboBoxEx2
        Me.bsOPCItem = New System.Windows.Forms.BindingSource(Me.components)
        Me.cmbProperty = New Landador.Controlli.ComboBoxEx2
        Me.cmbOPCServerAE = New Landador.Controlli.ComboBoxEx2
        Me.bsOPCServerAE = New System.Windows.Forms.BindingSource(Me.components)
        Me.cmbSuscription = New Landador.Controlli.ComboBoxEx2
        Me.bsSubscription = New System.Windows.Forms.BindingSource(Me.components)
        Me.cmbSubcondition = New Landador.Controlli.ComboBoxEx2
        Me.bsSubconditionName = New System.Windows.Forms.BindingSource(Me.components)
        Me.cmbCondition = New Landador.Controlli.ComboBoxEx2
        Me.bsCondition = New System.Windows.Forms.BindingSource(Me.components)
        Me.txtIndirizzo = New Landador.Controlli.NumericUpDownEx
        Me.lblBit = New System.Windows.Forms.Label
        Me.cmbBit = New Landador.Controlli.ComboBoxEx2
        Me.btnDuplica = New Landador.Controlli.ButtonEx2
        Me.lblOPCServer = New System.Windows.Forms.Label
        Me.lblGroup = New System.Windows.Forms.Label
        Me.lblOPCItem = New System.Windows.Forms.Label
        Me.lblProperty = New System.Windows.Forms.Label
        Me.lblAreaLbl = New System.Windows.Forms.Label
        Me.gbOPCItem = New Landador.Controlli.GroupBoxEx
        Me.lblTipoDatoOPC = New System.Windows.Forms.Label
        Me.lblTipoDatoOPClbl = New System.Windows.Forms.Label
        Me.lblArea = New System.Windows.Forms.Label
        Me.gbModbus = New Landador.Controlli.GroupBoxEx
        Me.txtLength = New Landador.Controlli.NumericUpDownEx
        Me.lblLength = New System.Windows.Forms.Label
        Me.lblNome = New System.Windows.Forms.Label
        Me.lblTipoDato = New System.Windows.Forms.Label
        Me.gbOPCCondition = New Landador.Controlli.GroupBoxEx
        Me.lblOPCServerAE = New System.Windows.Forms.Label
        Me.lblSubcondition = New System.Windows.Forms.Label
        Me.lblSottoscrizione = New System.Windows.Forms.Label
        Me.lblCondition = New System.Windows.Forms.Label
        Me.gbTipoDato = New Landador.Controlli.GroupBoxEx
        Me.NavigationBar = New Landador.Controlli.NavigationBar
        Me.gbOPCItemUA = New Landador.Controlli.GroupBoxEx
        Me.cmbSessionUA = New Landador.Controlli.ComboBoxEx2
        Me.bsSessionUA = New System.Windows.Forms.BindingSource(Me.components)
        Me.lblSession = New System.Windows.Forms.Label
        Me.cmbSubscriptionUA = New Landador.Controlli.ComboBoxEx2
        Me.bsSubscriptionUA = New System.Windows.Forms.BindingSource(Me.components)
        Me.lblSottoscrizioneUA = New System.Windows.Forms.Label
        Me.cmbOPCItemUA = New Landador.Controlli.ComboBoxEx2
        Me.bsItemUA = New System.Windows.Forms.BindingSource(Me.components)
        Me.lblItemUA = New System.Windows.Forms.Label
        Me.bsPropertyInfo1 = New System.Windows.Forms.BindingSource(Me.components)
        Me.MyImageList1 = New Landador.Controlli.IconImageList
        CType(Me.bsOPCServerDA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsOPCGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsOPCItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsOPCServerAE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsSubscription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsSubconditionName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsCondition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIndirizzo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbOPCItem.SuspendLayout()
        Me.gbModbus.SuspendLayout()
        CType(Me.txtLength, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbOPCCondition.SuspendLayout()
        Me.gbTipoDato.SuspendLayout()
        Me.gbOPCItemUA.SuspendLayout()
        CType(Me.bsSessionUA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsSubscriptionUA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsItemUA, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.bsPropertyInfo1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblIndirizzo
        '
        resources.ApplyResources(Me.lblIndirizzo, "lblIndirizzo")
        Me.lblIndirizzo.Name = "lblIndirizzo"
        '
        'lblTipoDatoLbl
        '
        resources.ApplyResources(Me.lblTipoDatoLbl, "lblTipoDatoLbl")
        Me.lblTipoDatoLbl.Name = "lblTipoDatoLbl"
        '
        'OleDbCommand1
        '
        Me.OleDbCommand1.CommandText = "SELECT ID_TipoDati, TipoDati FROM TipoDati"
        '
        'OleDbCommand2
        '
        Me.OleDbCommand2.CommandText = "SELECT ID_TipoDati, TipoDati FROM TipoDati"
        '
        'cmbOPCServer
        '
        resources.ApplyResources(Me.cmbOPCServer, "cmbOPCServer")
        Me.cmbOPCServer.DataSource = Me.bsOPCServerDA
        Me.cmbOPCServer.DisplayMember = "ServerName"
        Me.cmbOPCServer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOPCServer.Name = "cmbOPCServer"
        Me.cmbOPCServer.ValueMember = "ID"
        '
        'bsOPCServerDA
        '
        Me.bsOPCServerDA.DataSource = GetType(Landador.OPC.DA.OPCServerDA)
        '
        'cmbOPCGroup
        '
        resources.ApplyResources(Me.cmbOPCGroup, "cmbOPCGroup")
        Me.cmbOPCGroup.DataSource = Me.bsOPCGroup
        Me.cmbOPCGroup.DisplayMember = "Name"
        Me.cmbOPCGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOPCGroup.Name = "cmbOPCGroup"
        Me.cmbOPCGroup.ValueMember = "ClientHandle"
        '
        'bsOPCGroup
        '
        Me.bsOPCGroup.DataSource = GetType(Landador.OPC.DA.OPCGroup)
        '
        'cmbOPCItem
        '
        resources.ApplyResources(Me.cmbOPCItem, "cmbOPCItem")
        Me.cmbOPCItem.DataSource = Me.bsOPCItem
        Me.cmbOPCItem.DisplayMember = "ItemID"
        Me.cmbOPCItem.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOPCItem.Name = "cmbOPCItem"
        Me.cmbOPCItem.ValueMember = "ClientHandle"
        '
        'bsOPCItem
        '
        Me.bsOPCItem.DataSource = GetType(Landador.OPC.DA.OPCItem)
        '
        'cmbProperty
        '
        Me.cmbProperty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbProperty, "cmbProperty")
        Me.cmbProperty.Name = "cmbProperty"
        '
        'cmbOPCServerAE
        '
        resources.ApplyResources(Me.cmbOPCServerAE, "cmbOPCServerAE")
        Me.cmbOPCServerAE.DataSource = Me.bsOPCServerAE
        Me.cmbOPCServerAE.DisplayMember = "ServerName"
        Me.cmbOPCServerAE.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOPCServerAE.Name = "cmbOPCServerAE"
        Me.cmbOPCServerAE.ValueMember = "ID"
        '
        'bsOPCServerAE
        '
        Me.bsOPCServerAE.DataSource = GetType(Landador.OPC.AE.OPCServerAE)
        '
        'cmbSuscription
        '
        resources.ApplyResources(Me.cmbSuscription, "cmbSuscription")
        Me.cmbSuscription.DataSource = Me.bsSubscription
        Me.cmbSuscription.DisplayMember = "Name"
        Me.cmbSuscription.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSuscription.Name = "cmbSuscription"
        Me.cmbSuscription.ValueMember = "ClientHandle"
        '
        'bsSubscription
        '
        Me.bsSubscription.DataSource = GetType(Landador.OPC.AE.Subscription)
        '
        'cmbSubcondition
        '
        Me.cmbSubcondition.DataSource = Me.bsSubconditionName
        Me.cmbSubcondition.DisplayMember = "Name"
        Me.cmbSubcondition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbSubcondition, "cmbSubcondition")
        Me.cmbSubcondition.Name = "cmbSubcondition"
        Me.cmbSubcondition.ValueMember = "Name"
        '
        'bsSubconditionName
        '
        Me.bsSubconditionName.DataSource = GetType(Landador.OPC.AE.SubconditionName)
        '
        'cmbCondition
        '
        resources.ApplyResources(Me.cmbCondition, "cmbCondition")
        Me.cmbCondition.DataSource = Me.bsCondition
        Me.cmbCondition.DisplayMember = "UniqueName"
        Me.cmbCondition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCondition.Name = "cmbCondition"
        Me.cmbCondition.ValueMember = "UniqueName"
        '
        'bsCondition
        '
        Me.bsCondition.DataSource = GetType(Landador.OPC.AE.Condition)
        '
        'txtIndirizzo
        '
        resources.ApplyResources(Me.txtIndirizzo, "txtIndirizzo")
        Me.txtIndirizzo.Name = "txtIndirizzo"
        '
        'lblBit
        '
        resources.ApplyResources(Me.lblBit, "lblBit")
        Me.lblBit.Name = "lblBit"
        '
        'cmbBit
        '
        resources.ApplyResources(Me.cmbBit, "cmbBit")
        Me.cmbBit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBit.Items.AddRange(New Object() {resources.GetString("cmbBit.Items"), resources.GetString("cmbBit.Items1"), resources.GetString("cmbBit.Items2"), resources.GetString("cmbBit.Items3"), resources.GetString("cmbBit.Items4"), resources.GetString("cmbBit.Items5"), resources.GetString("cmbBit.Items6"), resources.GetString("cmbBit.Items7"), resources.GetString("cmbBit.Items8"), resources.GetString("cmbBit.Items9"), resources.GetString("cmbBit.Items10"), resources.GetString("cmbBit.Items11"), resources.GetString("cmbBit.Items12"), resources.GetString("cmbBit.Items13"), resources.GetString("cmbBit.Items14"), resources.GetString("cmbBit.Items15")})
        Me.cmbBit.Name = "cmbBit"
        '
        'btnDuplica
        '
        resources.ApplyResources(Me.btnDuplica, "btnDuplica")
        Me.btnDuplica.Name = "btnDuplica"
        '
        'lblOPCServer
        '
        resources.ApplyResources(Me.lblOPCServer, "lblOPCServer")
        Me.lblOPCServer.Name = "lblOPCServer"
        '
        'lblGroup
        '
        resources.ApplyResources(Me.lblGroup, "lblGroup")
        Me.lblGroup.Name = "lblGroup"
        '
        'lblOPCItem
        '
        resources.ApplyResources(Me.lblOPCItem, "lblOPCItem")
        Me.lblOPCItem.Name = "lblOPCItem"
        '
        'lblProperty
        '
        resources.ApplyResources(Me.lblProperty, "lblProperty")
        Me.lblProperty.Name = "lblProperty"
        '
        'lblAreaLbl
        '
        resources.ApplyResources(Me.lblAreaLbl, "lblAreaLbl")
        Me.lblAreaLbl.Name = "lblAreaLbl"
        '
        'gbOPCItem
        '
        resources.ApplyResources(Me.gbOPCItem, "gbOPCItem")
        Me.gbOPCItem.Controls.Add(Me.cmbOPCServer)
        Me.gbOPCItem.Controls.Add(Me.cmbOPCGroup)
        Me.gbOPCItem.Controls.Add(Me.lblGroup)
        Me.gbOPCItem.Controls.Add(Me.cmbOPCItem)
        Me.gbOPCItem.Controls.Add(Me.lblOPCItem)
        Me.gbOPCItem.Controls.Add(Me.lblOPCServer)
        Me.gbOPCItem.Name = "gbOPCItem"
        Me.gbOPCItem.TabStop = False
        '
        'lblTipoDatoOPC
        '
        resources.ApplyResources(Me.lblTipoDatoOPC, "lblTipoDatoOPC")
        Me.lblTipoDatoOPC.BackColor = System.Drawing.SystemColors.Window
        Me.lblTipoDatoOPC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTipoDatoOPC.Name = "lblTipoDatoOPC"
        '
        'lblTipoDatoOPClbl
        '
        resources.ApplyResources(Me.lblTipoDatoOPClbl, "lblTipoDatoOPClbl")
        Me.lblTipoDatoOPClbl.Name = "lblTipoDatoOPClbl"
        '
        'lblArea
        '
        resources.ApplyResources(Me.lblArea, "lblArea")
        Me.lblArea.BackColor = System.Drawing.SystemColors.Window
        Me.lblArea.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblArea.Name = "lblArea"
        '
        'gbModbus
        '
        resources.ApplyResources(Me.gbModbus, "gbModbus")
        Me.gbModbus.Controls.Add(Me.txtLength)
        Me.gbModbus.Controls.Add(Me.lblLength)
        Me.gbModbus.Controls.Add(Me.lblNome)
        Me.gbModbus.Controls.Add(Me.lblTipoDato)
        Me.gbModbus.Controls.Add(Me.lblTipoDatoLbl)
        Me.gbModbus.Controls.Add(Me.txtIndirizzo)
        Me.gbModbus.Controls.Add(Me.cmbBit)
        Me.gbModbus.Controls.Add(Me.lblBit)
        Me.gbModbus.Controls.Add(Me.lblIndirizzo)
        Me.gbModbus.Name = "gbModbus"
        Me.gbModbus.TabStop = False
        '
        'txtLength
        '
        resources.ApplyResources(Me.txtLength, "txtLength")
        Me.txtLength.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.txtLength.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.txtLength.Name = "txtLength"
        Me.txtLength.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lblLength
        '
        resources.ApplyResources(Me.lblLength, "lblLength")
        Me.lblLength.Name = "lblLength"
        '
        'lblNome
        '
        resources.ApplyResources(Me.lblNome, "lblNome")
        Me.lblNome.BackColor = System.Drawing.SystemColors.Window
        Me.lblNome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNome.Name = "lblNome"
        '
        'lblTipoDato
        '
        Me.lblTipoDato.BackColor = System.Drawing.SystemColors.Window
        Me.lblTipoDato.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblTipoDato, "lblTipoDato")
        Me.lblTipoDato.Name = "lblTipoDato"
        '
        'gbOPCCondition
        '
        Me.gbOPCCondition.Controls.Add(Me.cmbOPCServerAE)
        Me.gbOPCCondition.Controls.Add(Me.lblOPCServerAE)
        Me.gbOPCCondition.Controls.Add(Me.cmbSuscription)
        Me.gbOPCCondition.Controls.Add(Me.lblSubcondition)
        Me.gbOPCCondition.Controls.Add(Me.lblSottoscrizione)
        Me.gbOPCCondition.Controls.Add(Me.cmbSubcondition)
        Me.gbOPCCondition.Controls.Add(Me.cmbCondition)
        Me.gbOPCCondition.Controls.Add(Me.lblCondition)
        resources.ApplyResources(Me.gbOPCCondition, "gbOPCCondition")
        Me.gbOPCCondition.Name = "gbOPCCondition"
        Me.gbOPCCondition.TabStop = False
        '
        'lblOPCServerAE
        '
        resources.ApplyResources(Me.lblOPCServerAE, "lblOPCServerAE")
        Me.lblOPCServerAE.Name = "lblOPCServerAE"
        '
        'lblSubcondition
        '
        resources.ApplyResources(Me.lblSubcondition, "lblSubcondition")
        Me.lblSubcondition.Name = "lblSubcondition"
        '
        'lblSottoscrizione
        '
        resources.ApplyResources(Me.lblSottoscrizione, "lblSottoscrizione")
        Me.lblSottoscrizione.Name = "lblSottoscrizione"
        '
        'lblCondition
        '
        resources.ApplyResources(Me.lblCondition, "lblCondition")
        Me.lblCondition.Name = "lblCondition"
        '
        'gbTipoDato
        '
        resources.ApplyResources(Me.gbTipoDato, "gbTipoDato")
        Me.gbTipoDato.Controls.Add(Me.lblTipoDatoOPC)
        Me.gbTipoDato.Controls.Add(Me.lblTipoDatoOPClbl)
        Me.gbTipoDato.Controls.Add(Me.cmbProperty)
        Me.gbTipoDato.Controls.Add(Me.lblProperty)
        Me.gbTipoDato.Name = "gbTipoDato"
        Me.gbTipoDato.TabStop = False
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.Name = "NavigationBar"
        '
        'gbOPCItemUA
        '
        Me.gbOPCItemUA.Controls.Add(Me.cmbSessionUA)
        Me.gbOPCItemUA.Controls.Add(Me.lblSession)
        Me.gbOPCItemUA.Controls.Add(Me.cmbSubscriptionUA)
        Me.gbOPCItemUA.Controls.Add(Me.lblSottoscrizioneUA)
        Me.gbOPCItemUA.Controls.Add(Me.cmbOPCItemUA)
        Me.gbOPCItemUA.Controls.Add(Me.lblItemUA)
        resources.ApplyResources(Me.gbOPCItemUA, "gbOPCItemUA")
        Me.gbOPCItemUA.Name = "gbOPCItemUA"
        Me.gbOPCItemUA.TabStop = False
        '
        'cmbSessionUA
        '
        resources.ApplyResources(Me.cmbSessionUA, "cmbSessionUA")
        Me.cmbSessionUA.DataSource = Me.bsSessionUA
        Me.cmbSessionUA.DisplayMember = "Name"
        Me.cmbSessionUA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSessionUA.Name = "cmbSessionUA"
        Me.cmbSessionUA.ValueMember = "Name"
        '
        'bsSessionUA
        '
        Me.bsSessionUA.DataSource = GetType(Landador.OPCUA.SessionUA)
        '
        'lblSession
        '
        resources.ApplyResources(Me.lblSession, "lblSession")
        Me.lblSession.Name = "lblSession"
        '
        'cmbSubscriptionUA
        '
        resources.ApplyResources(Me.cmbSubscriptionUA, "cmbSubscriptionUA")
        Me.cmbSubscriptionUA.DataSource = Me.bsSubscriptionUA
        Me.cmbSubscriptionUA.DisplayMember = "Name"
        Me.cmbSubscriptionUA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSubscriptionUA.Name = "cmbSubscriptionUA"
        Me.cmbSubscriptionUA.ValueMember = "Name"
        '
        'bsSubscriptionUA
        '
        Me.bsSubscriptionUA.DataSource = GetType(Landador.OPCUA.SubscriptionUA)
        '
        'lblSottoscrizioneUA
        '
        resources.ApplyResources(Me.lblSottoscrizioneUA, "lblSottoscrizioneUA")
        Me.lblSottoscrizioneUA.Name = "lblSottoscrizioneUA"
        '
        'cmbOPCItemUA
        '
        resources.ApplyResources(Me.cmbOPCItemUA, "cmbOPCItemUA")
        Me.cmbOPCItemUA.DataSource = Me.bsItemUA
        Me.cmbOPCItemUA.DisplayMember = "FullName"
        Me.cmbOPCItemUA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOPCItemUA.Name = "cmbOPCItemUA"
        Me.cmbOPCItemUA.ValueMember = "ID"
        '
        'bsItemUA
        '
        Me.bsItemUA.DataSource = GetType(Landador.OPCUA.ItemUA)
        '
        'lblItemUA
        '
        resources.ApplyResources(Me.lblItemUA, "lblItemUA")
        Me.lblItemUA.Name = "lblItemUA"
        '
        'bsPropertyInfo1
        '
        Me.bsPropertyInfo1.DataSource = GetType(System.Reflection.PropertyInfo)
        '
        'frmVariabili
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.gbOPCItemUA)
        Me.Controls.Add(Me.gbOPCCondition)
        Me.Controls.Add(Me.btnDuplica)
        Me.Controls.Add(Me.NavigationBar)
        Me.Controls.Add(Me.gbModbus)
        Me.Controls.Add(Me.gbTipoDato)
        Me.Controls.Add(Me.lblArea)
        Me.Controls.Add(Me.lblAreaLbl)
        Me.Controls.Add(Me.gbOPCItem)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmVariabili"
        Me.ShowInTaskbar = False
        Me.Tag = "Variabili.htm"
        CType(Me.bsOPCServerDA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsOPCGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsOPCItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsOPCServerAE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsSubscription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsSubconditionName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsCondition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIndirizzo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbOPCItem.ResumeLayout(False)
        Me.gbModbus.ResumeLayout(False)
        CType(Me.txtLength, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbOPCCondition.ResumeLayout(False)
        Me.gbTipoDato.ResumeLayout(False)
        Me.gbOPCItemUA.ResumeLayout(False)
        CType(Me.bsSessionUA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsSubscriptionUA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsItemUA, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.bsPropertyInfo1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents lblBit As System.Windows.Forms.Label
    Friend WithEvents cmbBit As Landador.Controlli.ComboBoxEx2
    Friend WithEvents txtIndirizzo As Landador.Controlli.NumericUpDownEx
    Friend WithEvents btnDuplica As Landador.Controlli.ButtonEx2
    Friend WithEvents MyImageList1 As Landador.Controlli.IconImageList
    Friend WithEvents lblOPCServer As System.Windows.Forms.Label
    Friend WithEvents cmbOPCServer As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblGroup As System.Windows.Forms.Label
    Friend WithEvents cmbOPCGroup As Landador.Controlli.ComboBoxEx2
    Friend WithEvents bsOPCServerDA As System.Windows.Forms.BindingSource
    Friend WithEvents bsOPCGroup As System.Windows.Forms.BindingSource
    Friend WithEvents lblOPCItem As System.Windows.Forms.Label
    Friend WithEvents cmbOPCItem As Landador.Controlli.ComboBoxEx2
    Friend WithEvents bsOPCItem As System.Windows.Forms.BindingSource
    Friend WithEvents lblProperty As System.Windows.Forms.Label
    Friend WithEvents cmbProperty As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblAreaLbl As System.Windows.Forms.Label
    Friend WithEvents gbOPCItem As Landador.Controlli.GroupBoxEx
    Friend WithEvents lblTipoDatoOPC As System.Windows.Forms.Label
    Friend WithEvents lblTipoDatoOPClbl As System.Windows.Forms.Label
    Friend WithEvents lblArea As System.Windows.Forms.Label
    Friend WithEvents gbModbus As Landador.Controlli.GroupBoxEx
    Friend WithEvents lblTipoDato As System.Windows.Forms.Label
    Friend WithEvents lblNome As System.Windows.Forms.Label
    Friend WithEvents gbOPCCondition As Landador.Controlli.GroupBoxEx
    Friend WithEvents cmbOPCServerAE As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblOPCServerAE As System.Windows.Forms.Label
    Friend WithEvents cmbSuscription As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblSubcondition As System.Windows.Forms.Label
    Friend WithEvents lblSottoscrizione As System.Windows.Forms.Label
    Friend WithEvents cmbSubcondition As Landador.Controlli.ComboBoxEx2
    Friend WithEvents cmbCondition As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblCondition As System.Windows.Forms.Label
    Friend WithEvents bsOPCServerAE As System.Windows.Forms.BindingSource
    Friend WithEvents bsSubscription As System.Windows.Forms.BindingSource
    Friend WithEvents bsCondition As System.Windows.Forms.BindingSource
    Friend WithEvents bsSubconditionName As System.Windows.Forms.BindingSource
    Friend WithEvents gbTipoDato As Landador.Controlli.GroupBoxEx
    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
    Friend WithEvents lblSession As System.Windows.Forms.Label
    Friend WithEvents lblSottoscrizioneUA As System.Windows.Forms.Label
    Friend WithEvents lblItemUA As System.Windows.Forms.Label
    Friend WithEvents bsSessionUA As System.Windows.Forms.BindingSource
    Friend WithEvents bsSubscriptionUA As System.Windows.Forms.BindingSource
    Friend WithEvents bsItemUA As System.Windows.Forms.BindingSource
    Friend WithEvents gbOPCItemUA As Landador.Controlli.GroupBoxEx
    Friend WithEvents cmbSessionUA As Landador.Controlli.ComboBoxEx2
    Friend WithEvents cmbSubscriptionUA As Landador.Controlli.ComboBoxEx2
    Friend WithEvents cmbOPCItemUA As Landador.Controlli.ComboBoxEx2
    Friend WithEvents txtLength As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblLength As System.Windows.Forms.Label
    Friend WithEvents bsPropertyInfo1 As System.Windows.Forms.BindingSource
End Class
End Namespace
