Namespace ModbusUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConnessioni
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConnessioni))
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.NavigationBar = New Landador.Controlli.NavigationBar
        Me.gbConnessione = New Landador.Controlli.GroupBoxEx
        Me.lblNome = New System.Windows.Forms.Label
        Me.txtNome = New Landador.Controlli.RegExTextBox2
        Me.lblIndirizzo = New System.Windows.Forms.Label
        Me.txtIndirizzo = New Landador.Controlli.RegExTextBox2
        Me.lblPorta = New System.Windows.Forms.Label
        Me.txtPorta = New Landador.Controlli.NumericUpDownEx
        Me.lblUnitId = New System.Windows.Forms.Label
        Me.txtUnitId = New Landador.Controlli.NumericUpDownEx
        CType(Me.txtPorta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnitId, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbConnessione.SuspendLayout()
        Me.SuspendLayout()
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.NavigationBarVisible = False
        '
        'gbConnessione
        '
        resources.ApplyResources(Me.gbConnessione, "gbConnessione")
        Me.gbConnessione.Controls.Add(Me.lblNome)
        Me.gbConnessione.Controls.Add(Me.txtNome)
        Me.gbConnessione.Controls.Add(Me.lblIndirizzo)
        Me.gbConnessione.Controls.Add(Me.txtIndirizzo)
        Me.gbConnessione.Controls.Add(Me.lblPorta)
        Me.gbConnessione.Controls.Add(Me.txtPorta)
        Me.gbConnessione.Controls.Add(Me.lblUnitId)
        Me.gbConnessione.Controls.Add(Me.txtUnitId)
        Me.gbConnessione.Name = "gbConnessione"
        Me.gbConnessione.TabStop = False
        '
        'lblNome
        '
        resources.ApplyResources(Me.lblNome, "lblNome")
        Me.lblNome.Name = "lblNome"
        '
        'txtNome
        '
        resources.ApplyResources(Me.txtNome, "txtNome")
        Me.txtNome.Name = "txtNome"
        Me.txtNome.RegExType = Landador.RegularExpressions.RegExp.Patterns.RegularString
        Me.txtNome.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.RegularString
        '
        'lblIndirizzo
        '
        resources.ApplyResources(Me.lblIndirizzo, "lblIndirizzo")
        Me.lblIndirizzo.Name = "lblIndirizzo"
        '
        'txtIndirizzo
        '
        resources.ApplyResources(Me.txtIndirizzo, "txtIndirizzo")
        Me.txtIndirizzo.Name = "txtIndirizzo"
        Me.txtIndirizzo.RegExType = Landador.RegularExpressions.RegExp.Patterns.P_MachineName
        Me.txtIndirizzo.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.P_MachineName
        '
        'lblPorta
        '
        resources.ApplyResources(Me.lblPorta, "lblPorta")
        Me.lblPorta.Name = "lblPorta"
        '
        'txtPorta
        '
        resources.ApplyResources(Me.txtPorta, "txtPorta")
        Me.txtPorta.Name = "txtPorta"
        '
        'lblUnitId
        '
        resources.ApplyResources(Me.lblUnitId, "lblUnitId")
        Me.lblUnitId.Name = "lblUnitId"
        '
        'txtUnitId
        '
        resources.ApplyResources(Me.txtUnitId, "txtUnitId")
        Me.txtUnitId.Name = "txtUnitId"
        '
        'frmConnessioni
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.gbConnessione)
        Me.Controls.Add(Me.NavigationBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConnessioni"
        Me.ShowInTaskbar = False
        Me.Tag = "Connessioni.htm"
        CType(Me.txtPorta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnitId, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbConnessione.ResumeLayout(False)
        Me.gbConnessione.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TT As System.Windows.Forms.ToolTip
    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
    Friend WithEvents gbConnessione As Landador.Controlli.GroupBoxEx
    Friend WithEvents lblNome As System.Windows.Forms.Label
    Friend WithEvents txtNome As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblIndirizzo As System.Windows.Forms.Label
    Friend WithEvents txtIndirizzo As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblPorta As System.Windows.Forms.Label
    Friend WithEvents txtPorta As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblUnitId As System.Windows.Forms.Label
    Friend WithEvents txtUnitId As Landador.Controlli.NumericUpDownEx
End Class
End Namespace
