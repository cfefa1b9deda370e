Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPropSubscription
    Inherits System.Windows.Forms.Form

    'Form reimposta il metodo Dispose per pulire l'elenco dei componenti.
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

    Friend WithEvents lblNome As System.Windows.Forms.Label
    Friend WithEvents lblPublishingInterval As System.Windows.Forms.Label
    Friend WithEvents lblPublishingEnabled As System.Windows.Forms.Label
    Friend WithEvents chkPublishingEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents lblPriority As System.Windows.Forms.Label
    Friend WithEvents lblMaxNotifications As System.Windows.Forms.Label
    Friend WithEvents lblLifetimeCount As System.Windows.Forms.Label
    Friend WithEvents lblKeepAliveCount As System.Windows.Forms.Label
    Friend WithEvents txtNome As Landador.Controlli.RegExTextBox2
    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata utilizzando Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPropSubscription))
        Me.lblPriority = New System.Windows.Forms.Label()
        Me.lblMaxNotifications = New System.Windows.Forms.Label()
        Me.lblLifetimeCount = New System.Windows.Forms.Label()
        Me.lblKeepAliveCount = New System.Windows.Forms.Label()
        Me.lblPublishingEnabled = New System.Windows.Forms.Label()
        Me.chkPublishingEnabled = New System.Windows.Forms.CheckBox()
        Me.txtNome = New Landador.Controlli.RegExTextBox2()
        Me.lblPublishingInterval = New System.Windows.Forms.Label()
        Me.lblNome = New System.Windows.Forms.Label()
        Me.NavigationBar = New Landador.Controlli.NavigationBar()
        Me.txtPublishingInterval = New Landador.Controlli.NumericUpDownEx()
        Me.lblPublishingIntervalUdm = New System.Windows.Forms.Label()
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtKeepAliveCount = New Landador.Controlli.NumericUpDownEx()
        Me.txtLifetimeCount = New Landador.Controlli.NumericUpDownEx()
        Me.txtMaxNotifications = New Landador.Controlli.NumericUpDownEx()
        Me.txtPriority = New Landador.Controlli.NumericUpDownEx()
        Me.lblKeepAliveCountMs = New System.Windows.Forms.Label()
        Me.lblLifetimeCountMs = New System.Windows.Forms.Label()
        CType(Me.txtPublishingInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtKeepAliveCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLifetimeCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaxNotifications, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPriority, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblPriority
        '
        resources.ApplyResources(Me.lblPriority, "lblPriority")
        Me.lblPriority.Name = "lblPriority"
        '
        'lblMaxNotifications
        '
        resources.ApplyResources(Me.lblMaxNotifications, "lblMaxNotifications")
        Me.lblMaxNotifications.Name = "lblMaxNotifications"
        '
        'lblLifetimeCount
        '
        resources.ApplyResources(Me.lblLifetimeCount, "lblLifetimeCount")
        Me.lblLifetimeCount.Name = "lblLifetimeCount"
        '
        'lblKeepAliveCount
        '
        resources.ApplyResources(Me.lblKeepAliveCount, "lblKeepAliveCount")
        Me.lblKeepAliveCount.Name = "lblKeepAliveCount"
        '
        'lblPublishingEnabled
        '
        resources.ApplyResources(Me.lblPublishingEnabled, "lblPublishingEnabled")
        Me.lblPublishingEnabled.Name = "lblPublishingEnabled"
        '
        'chkPublishingEnabled
        '
        resources.ApplyResources(Me.chkPublishingEnabled, "chkPublishingEnabled")
        Me.chkPublishingEnabled.Name = "chkPublishingEnabled"
        Me.chkPublishingEnabled.UseVisualStyleBackColor = True
        '
        'txtNome
        '
        Me.txtNome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtNome, "txtNome")
        Me.txtNome.Name = "txtNome"
        Me.txtNome.Pattern = "^((\w{1,32}))$"
        Me.txtNome.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.DescrizioneImpianto
        Me.txtNome.RegExType = Landador.RegularExpressions.RegExp.Patterns.DescrizioneImpianto
        '
        'lblPublishingInterval
        '
        resources.ApplyResources(Me.lblPublishingInterval, "lblPublishingInterval")
        Me.lblPublishingInterval.Name = "lblPublishingInterval"
        '
        'lblNome
        '
        resources.ApplyResources(Me.lblNome, "lblNome")
        Me.lblNome.Name = "lblNome"
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.HelpButtonVisible = False
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.NavigationBarVisible = False
        '
        'txtPublishingInterval
        '
        resources.ApplyResources(Me.txtPublishingInterval, "txtPublishingInterval")
        Me.txtPublishingInterval.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.txtPublishingInterval.Name = "txtPublishingInterval"
        Me.TT.SetToolTip(Me.txtPublishingInterval, resources.GetString("txtPublishingInterval.ToolTip"))
        '
        'lblPublishingIntervalUdm
        '
        resources.ApplyResources(Me.lblPublishingIntervalUdm, "lblPublishingIntervalUdm")
        Me.lblPublishingIntervalUdm.Name = "lblPublishingIntervalUdm"
        '
        'txtKeepAliveCount
        '
        resources.ApplyResources(Me.txtKeepAliveCount, "txtKeepAliveCount")
        Me.txtKeepAliveCount.Name = "txtKeepAliveCount"
        Me.TT.SetToolTip(Me.txtKeepAliveCount, resources.GetString("txtKeepAliveCount.ToolTip"))
        '
        'txtLifetimeCount
        '
        resources.ApplyResources(Me.txtLifetimeCount, "txtLifetimeCount")
        Me.txtLifetimeCount.Name = "txtLifetimeCount"
        Me.TT.SetToolTip(Me.txtLifetimeCount, resources.GetString("txtLifetimeCount.ToolTip"))
        '
        'txtMaxNotifications
        '
        resources.ApplyResources(Me.txtMaxNotifications, "txtMaxNotifications")
        Me.txtMaxNotifications.Name = "txtMaxNotifications"
        Me.TT.SetToolTip(Me.txtMaxNotifications, resources.GetString("txtMaxNotifications.ToolTip"))
        '
        'txtPriority
        '
        resources.ApplyResources(Me.txtPriority, "txtPriority")
        Me.txtPriority.Name = "txtPriority"
        Me.TT.SetToolTip(Me.txtPriority, resources.GetString("txtPriority.ToolTip"))
        '
        'lblKeepAliveCountMs
        '
        Me.lblKeepAliveCountMs.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblKeepAliveCountMs.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblKeepAliveCountMs, "lblKeepAliveCountMs")
        Me.lblKeepAliveCountMs.Name = "lblKeepAliveCountMs"
        '
        'lblLifetimeCountMs
        '
        Me.lblLifetimeCountMs.BackColor = System.Drawing.SystemColors.ControlLight
        Me.lblLifetimeCountMs.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblLifetimeCountMs, "lblLifetimeCountMs")
        Me.lblLifetimeCountMs.Name = "lblLifetimeCountMs"
        '
        'frmPropSubscription
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.lblLifetimeCountMs)
        Me.Controls.Add(Me.lblKeepAliveCountMs)
        Me.Controls.Add(Me.txtPriority)
        Me.Controls.Add(Me.txtMaxNotifications)
        Me.Controls.Add(Me.txtLifetimeCount)
        Me.Controls.Add(Me.txtKeepAliveCount)
        Me.Controls.Add(Me.lblPublishingIntervalUdm)
        Me.Controls.Add(Me.txtPublishingInterval)
        Me.Controls.Add(Me.NavigationBar)
        Me.Controls.Add(Me.lblPriority)
        Me.Controls.Add(Me.lblMaxNotifications)
        Me.Controls.Add(Me.lblLifetimeCount)
        Me.Controls.Add(Me.txtNome)
        Me.Controls.Add(Me.lblNome)
        Me.Controls.Add(Me.lblKeepAliveCount)
        Me.Controls.Add(Me.lblPublishingInterval)
        Me.Controls.Add(Me.lblPublishingEnabled)
        Me.Controls.Add(Me.chkPublishingEnabled)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPropSubscription"
        Me.ShowInTaskbar = False
        CType(Me.txtPublishingInterval, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtKeepAliveCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLifetimeCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMaxNotifications, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPriority, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
    Friend WithEvents txtPublishingInterval As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblPublishingIntervalUdm As System.Windows.Forms.Label
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents txtKeepAliveCount As Landador.Controlli.NumericUpDownEx
    Friend WithEvents txtLifetimeCount As Landador.Controlli.NumericUpDownEx
    Friend WithEvents txtMaxNotifications As Landador.Controlli.NumericUpDownEx
    Friend WithEvents txtPriority As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblKeepAliveCountMs As System.Windows.Forms.Label
    Friend WithEvents lblLifetimeCountMs As System.Windows.Forms.Label
End Class
End Namespace
