Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPropItem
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

    Friend WithEvents lblID As Controlli.LabelEx
    Friend WithEvents txtDisplayName As Controlli.RegExTextBox2
    Friend WithEvents txtID As Controlli.NumericUpDownEx
    Friend WithEvents lblDisplayName As Controlli.LabelEx
    Friend WithEvents txtNamespaceIndex As Controlli.NumericUpDownEx
    Friend WithEvents lblNamespaceIndex As Controlli.LabelEx
    Friend WithEvents lblIdentifier As Controlli.LabelEx
    Friend WithEvents txtIdentifier As Controlli.RegExTextBox2
    Friend WithEvents cmbMonitoringMode As Controlli.ComboBoxEx2
    Friend WithEvents lblMonitoringMode As Controlli.LabelEx
    Friend WithEvents txtSamplingInterval As Controlli.NumericUpDownEx
    Friend WithEvents lblSamplingInterval As Controlli.LabelEx
    Friend WithEvents txtQueueSize As Controlli.NumericUpDownEx
    Friend WithEvents lblQueueSize As Controlli.LabelEx
    Friend WithEvents lblDiscardOldest As Controlli.LabelEx
    Friend WithEvents chkDiscardOldest As System.Windows.Forms.CheckBox
    Friend WithEvents lblDatatype As System.Windows.Forms.Label
    Friend WithEvents lblDatatypeLbl As Controlli.LabelEx
    Friend WithEvents lblValueRank As System.Windows.Forms.Label
    Friend WithEvents lblValueRankLbl As Controlli.LabelEx
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPropItem))
        Me.lblValueRank = New System.Windows.Forms.Label()
        Me.lblValueRankLbl = New Landador.Controlli.LabelEx()
        Me.lblDatatype = New System.Windows.Forms.Label()
        Me.lblDatatypeLbl = New Landador.Controlli.LabelEx()
        Me.lblDiscardOldest = New Landador.Controlli.LabelEx()
        Me.chkDiscardOldest = New System.Windows.Forms.CheckBox()
        Me.txtQueueSize = New Landador.Controlli.NumericUpDownEx()
        Me.lblQueueSize = New Landador.Controlli.LabelEx()
        Me.txtSamplingInterval = New Landador.Controlli.NumericUpDownEx()
        Me.lblSamplingInterval = New Landador.Controlli.LabelEx()
        Me.cmbMonitoringMode = New Landador.Controlli.ComboBoxEx2()
        Me.lblMonitoringMode = New Landador.Controlli.LabelEx()
        Me.lblIdentifier = New Landador.Controlli.LabelEx()
        Me.txtIdentifier = New Landador.Controlli.RegExTextBox2()
        Me.txtNamespaceIndex = New Landador.Controlli.NumericUpDownEx()
        Me.lblNamespaceIndex = New Landador.Controlli.LabelEx()
        Me.lblDisplayName = New Landador.Controlli.LabelEx()
        Me.txtID = New Landador.Controlli.NumericUpDownEx()
        Me.txtDisplayName = New Landador.Controlli.RegExTextBox2()
        Me.lblID = New Landador.Controlli.LabelEx()
        Me.NavigationBar = New Landador.Controlli.NavigationBar()
        Me.lblMS = New System.Windows.Forms.Label()
        CType(Me.txtQueueSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSamplingInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNamespaceIndex, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtID, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblValueRank
        '
        resources.ApplyResources(Me.lblValueRank, "lblValueRank")
        Me.lblValueRank.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblValueRank.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblValueRank.Name = "lblValueRank"
        '
        'lblValueRankLbl
        '
        resources.ApplyResources(Me.lblValueRankLbl, "lblValueRankLbl")
        Me.lblValueRankLbl.Name = "lblValueRankLbl"
        '
        'lblDatatype
        '
        Me.lblDatatype.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblDatatype.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblDatatype, "lblDatatype")
        Me.lblDatatype.Name = "lblDatatype"
        '
        'lblDatatypeLbl
        '
        resources.ApplyResources(Me.lblDatatypeLbl, "lblDatatypeLbl")
        Me.lblDatatypeLbl.Name = "lblDatatypeLbl"
        '
        'lblDiscardOldest
        '
        resources.ApplyResources(Me.lblDiscardOldest, "lblDiscardOldest")
        Me.lblDiscardOldest.Name = "lblDiscardOldest"
        '
        'chkDiscardOldest
        '
        resources.ApplyResources(Me.chkDiscardOldest, "chkDiscardOldest")
        Me.chkDiscardOldest.Name = "chkDiscardOldest"
        Me.chkDiscardOldest.UseVisualStyleBackColor = True
        '
        'txtQueueSize
        '
        resources.ApplyResources(Me.txtQueueSize, "txtQueueSize")
        Me.txtQueueSize.Name = "txtQueueSize"
        '
        'lblQueueSize
        '
        resources.ApplyResources(Me.lblQueueSize, "lblQueueSize")
        Me.lblQueueSize.Name = "lblQueueSize"
        '
        'txtSamplingInterval
        '
        resources.ApplyResources(Me.txtSamplingInterval, "txtSamplingInterval")
        Me.txtSamplingInterval.Name = "txtSamplingInterval"
        '
        'lblSamplingInterval
        '
        resources.ApplyResources(Me.lblSamplingInterval, "lblSamplingInterval")
        Me.lblSamplingInterval.Name = "lblSamplingInterval"
        '
        'cmbMonitoringMode
        '
        Me.cmbMonitoringMode.DisplayMember = "ID"
        Me.cmbMonitoringMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbMonitoringMode, "cmbMonitoringMode")
        Me.cmbMonitoringMode.Name = "cmbMonitoringMode"
        Me.cmbMonitoringMode.ValueMember = "ID"
        '
        'lblMonitoringMode
        '
        resources.ApplyResources(Me.lblMonitoringMode, "lblMonitoringMode")
        Me.lblMonitoringMode.Name = "lblMonitoringMode"
        '
        'lblIdentifier
        '
        resources.ApplyResources(Me.lblIdentifier, "lblIdentifier")
        Me.lblIdentifier.Name = "lblIdentifier"
        '
        'txtIdentifier
        '
        resources.ApplyResources(Me.txtIdentifier, "txtIdentifier")
        Me.txtIdentifier.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtIdentifier.Name = "txtIdentifier"
        Me.txtIdentifier.Pattern = "^((.{1,32767}))$"
        Me.txtIdentifier.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.Parziale
        '
        'txtNamespaceIndex
        '
        resources.ApplyResources(Me.txtNamespaceIndex, "txtNamespaceIndex")
        Me.txtNamespaceIndex.Name = "txtNamespaceIndex"
        '
        'lblNamespaceIndex
        '
        resources.ApplyResources(Me.lblNamespaceIndex, "lblNamespaceIndex")
        Me.lblNamespaceIndex.Name = "lblNamespaceIndex"
        '
        'lblDisplayName
        '
        resources.ApplyResources(Me.lblDisplayName, "lblDisplayName")
        Me.lblDisplayName.Name = "lblDisplayName"
        '
        'txtID
        '
        resources.ApplyResources(Me.txtID, "txtID")
        Me.txtID.Name = "txtID"
        '
        'txtDisplayName
        '
        Me.txtDisplayName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtDisplayName, "txtDisplayName")
        Me.txtDisplayName.Name = "txtDisplayName"
        Me.txtDisplayName.Pattern = "^(.{1,1024})$"
        Me.txtDisplayName.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.Parziale
        '
        'lblID
        '
        resources.ApplyResources(Me.lblID, "lblID")
        Me.lblID.Name = "lblID"
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.HelpButtonVisible = False
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.NavigationBarVisible = False
        '
        'lblMS
        '
        resources.ApplyResources(Me.lblMS, "lblMS")
        Me.lblMS.Name = "lblMS"
        '
        'frmPropItem
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lblMS)
        Me.Controls.Add(Me.NavigationBar)
        Me.Controls.Add(Me.lblValueRank)
        Me.Controls.Add(Me.lblValueRankLbl)
        Me.Controls.Add(Me.lblDatatype)
        Me.Controls.Add(Me.lblDatatypeLbl)
        Me.Controls.Add(Me.lblDiscardOldest)
        Me.Controls.Add(Me.chkDiscardOldest)
        Me.Controls.Add(Me.txtDisplayName)
        Me.Controls.Add(Me.txtQueueSize)
        Me.Controls.Add(Me.lblID)
        Me.Controls.Add(Me.lblQueueSize)
        Me.Controls.Add(Me.txtID)
        Me.Controls.Add(Me.txtSamplingInterval)
        Me.Controls.Add(Me.lblDisplayName)
        Me.Controls.Add(Me.lblSamplingInterval)
        Me.Controls.Add(Me.lblNamespaceIndex)
        Me.Controls.Add(Me.cmbMonitoringMode)
        Me.Controls.Add(Me.txtNamespaceIndex)
        Me.Controls.Add(Me.lblMonitoringMode)
        Me.Controls.Add(Me.txtIdentifier)
        Me.Controls.Add(Me.lblIdentifier)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPropItem"
        Me.ShowInTaskbar = False
        CType(Me.txtQueueSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSamplingInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNamespaceIndex, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtID, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NavigationBar As Controlli.NavigationBar
    Friend WithEvents lblMS As System.Windows.Forms.Label
End Class
End Namespace
