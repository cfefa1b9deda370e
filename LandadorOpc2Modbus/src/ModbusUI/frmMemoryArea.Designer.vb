Namespace ModbusUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMemoryArea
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

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMemoryArea))
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.NavigationBar = New Landador.Controlli.NavigationBar
        Me.gbArea = New Landador.Controlli.GroupBoxEx
        Me.lblTipo = New System.Windows.Forms.Label
        Me.cmbTipo = New Landador.Controlli.ComboBoxEx2
        Me.lblLunghezza = New System.Windows.Forms.Label
        Me.txtLunghezza = New Landador.Controlli.NumericUpDownEx
        Me.lblIndirizzi = New System.Windows.Forms.Label
        Me.lblRange = New System.Windows.Forms.Label
        CType(Me.txtLunghezza, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbArea.SuspendLayout()
        Me.SuspendLayout()
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.NavigationBarVisible = False
        '
        'gbArea
        '
        resources.ApplyResources(Me.gbArea, "gbArea")
        Me.gbArea.Controls.Add(Me.lblTipo)
        Me.gbArea.Controls.Add(Me.cmbTipo)
        Me.gbArea.Controls.Add(Me.lblLunghezza)
        Me.gbArea.Controls.Add(Me.txtLunghezza)
        Me.gbArea.Controls.Add(Me.lblIndirizzi)
        Me.gbArea.Controls.Add(Me.lblRange)
        Me.gbArea.Name = "gbArea"
        Me.gbArea.TabStop = False
        '
        'lblTipo
        '
        resources.ApplyResources(Me.lblTipo, "lblTipo")
        Me.lblTipo.Name = "lblTipo"
        '
        'cmbTipo
        '
        Me.cmbTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbTipo, "cmbTipo")
        Me.cmbTipo.FormattingEnabled = True
        Me.cmbTipo.Name = "cmbTipo"
        '
        'lblLunghezza
        '
        resources.ApplyResources(Me.lblLunghezza, "lblLunghezza")
        Me.lblLunghezza.Name = "lblLunghezza"
        '
        'txtLunghezza
        '
        resources.ApplyResources(Me.txtLunghezza, "txtLunghezza")
        Me.txtLunghezza.Name = "txtLunghezza"
        '
        'lblIndirizzi
        '
        resources.ApplyResources(Me.lblIndirizzi, "lblIndirizzi")
        Me.lblIndirizzi.Name = "lblIndirizzi"
        '
        'lblRange
        '
        resources.ApplyResources(Me.lblRange, "lblRange")
        Me.lblRange.Name = "lblRange"
        '
        'frmMemoryArea
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.gbArea)
        Me.Controls.Add(Me.NavigationBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMemoryArea"
        Me.ShowInTaskbar = False
        Me.Tag = "MemoryArea.htm"
        CType(Me.txtLunghezza, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbArea.ResumeLayout(False)
        Me.gbArea.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
    Friend WithEvents gbArea As Landador.Controlli.GroupBoxEx
    Friend WithEvents lblTipo As System.Windows.Forms.Label
    Friend WithEvents cmbTipo As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblLunghezza As System.Windows.Forms.Label
    Friend WithEvents txtLunghezza As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblIndirizzi As System.Windows.Forms.Label
    Friend WithEvents lblRange As System.Windows.Forms.Label
End Class
End Namespace
