<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPropGruppo
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPropGruppo))
        Me.txtNome = New Landador.Controlli.RegExTextBox2()
        Me.lblTimeBias = New System.Windows.Forms.Label()
        Me.txtTimeBias = New Landador.Controlli.RegExTextBox2()
        Me.lblLocalID = New System.Windows.Forms.Label()
        Me.txtLocalID = New Landador.Controlli.RegExTextBox2()
        Me.lblDeadband = New System.Windows.Forms.Label()
        Me.txtDeadband = New Landador.Controlli.RegExTextBox2()
        Me.lblUpdateRate = New System.Windows.Forms.Label()
        Me.txtUpdateRate = New Landador.Controlli.RegExTextBox2()
        Me.cmbTipoConnessione = New Landador.Controlli.ComboBoxEx2()
        Me.lblTipoConnessione = New System.Windows.Forms.Label()
        Me.lblServerHandle = New System.Windows.Forms.Label()
        Me.lblClientHandle = New System.Windows.Forms.Label()
        Me.lblServerHandleLbl = New System.Windows.Forms.Label()
        Me.lblClientHandleLbl = New System.Windows.Forms.Label()
        Me.lblNome = New System.Windows.Forms.Label()
        Me.NavigationBar = New Landador.Controlli.NavigationBar()
        Me.SuspendLayout()
        '
        'txtNome
        '
        Me.txtNome.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtNome, "txtNome")
        Me.txtNome.Name = "txtNome"
        Me.txtNome.Pattern = "^((\w{1,32}))$"
        Me.txtNome.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.Alfanumerico
        Me.txtNome.RegExType = Landador.RegularExpressions.RegExp.Patterns.Alfanumerico
        '
        'lblTimeBias
        '
        resources.ApplyResources(Me.lblTimeBias, "lblTimeBias")
        Me.lblTimeBias.Name = "lblTimeBias"
        '
        'txtTimeBias
        '
        Me.txtTimeBias.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtTimeBias, "txtTimeBias")
        Me.txtTimeBias.ForeColor = System.Drawing.Color.Red
        Me.txtTimeBias.Name = "txtTimeBias"
        Me.txtTimeBias.Pattern = ""
        '
        'lblLocalID
        '
        resources.ApplyResources(Me.lblLocalID, "lblLocalID")
        Me.lblLocalID.Name = "lblLocalID"
        '
        'txtLocalID
        '
        Me.txtLocalID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtLocalID, "txtLocalID")
        Me.txtLocalID.ForeColor = System.Drawing.Color.Red
        Me.txtLocalID.Name = "txtLocalID"
        Me.txtLocalID.Pattern = ""
        '
        'lblDeadband
        '
        resources.ApplyResources(Me.lblDeadband, "lblDeadband")
        Me.lblDeadband.Name = "lblDeadband"
        '
        'txtDeadband
        '
        Me.txtDeadband.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtDeadband, "txtDeadband")
        Me.txtDeadband.ForeColor = System.Drawing.Color.Red
        Me.txtDeadband.Name = "txtDeadband"
        Me.txtDeadband.Pattern = ""
        '
        'lblUpdateRate
        '
        resources.ApplyResources(Me.lblUpdateRate, "lblUpdateRate")
        Me.lblUpdateRate.Name = "lblUpdateRate"
        '
        'txtUpdateRate
        '
        Me.txtUpdateRate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.txtUpdateRate, "txtUpdateRate")
        Me.txtUpdateRate.MaxValue = "1000000000"
        Me.txtUpdateRate.MinValue = "10"
        Me.txtUpdateRate.Name = "txtUpdateRate"
        Me.txtUpdateRate.Pattern = "^((-?[0-9]+))$"
        Me.txtUpdateRate.RegExMsgType = Landador.RegularExpressions.RegExp.Patterns.Intero
        Me.txtUpdateRate.RegExType = Landador.RegularExpressions.RegExp.Patterns.Intero
        '
        'cmbTipoConnessione
        '
        Me.cmbTipoConnessione.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbTipoConnessione, "cmbTipoConnessione")
        Me.cmbTipoConnessione.Name = "cmbTipoConnessione"
        '
        'lblTipoConnessione
        '
        resources.ApplyResources(Me.lblTipoConnessione, "lblTipoConnessione")
        Me.lblTipoConnessione.Name = "lblTipoConnessione"
        '
        'lblServerHandle
        '
        Me.lblServerHandle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblServerHandle, "lblServerHandle")
        Me.lblServerHandle.Name = "lblServerHandle"
        '
        'lblClientHandle
        '
        Me.lblClientHandle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.lblClientHandle, "lblClientHandle")
        Me.lblClientHandle.Name = "lblClientHandle"
        '
        'lblServerHandleLbl
        '
        resources.ApplyResources(Me.lblServerHandleLbl, "lblServerHandleLbl")
        Me.lblServerHandleLbl.Name = "lblServerHandleLbl"
        '
        'lblClientHandleLbl
        '
        resources.ApplyResources(Me.lblClientHandleLbl, "lblClientHandleLbl")
        Me.lblClientHandleLbl.Name = "lblClientHandleLbl"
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
        'frmPropGruppo
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.NavigationBar)
        Me.Controls.Add(Me.txtNome)
        Me.Controls.Add(Me.lblTimeBias)
        Me.Controls.Add(Me.txtTimeBias)
        Me.Controls.Add(Me.lblLocalID)
        Me.Controls.Add(Me.txtLocalID)
        Me.Controls.Add(Me.lblDeadband)
        Me.Controls.Add(Me.txtDeadband)
        Me.Controls.Add(Me.lblNome)
        Me.Controls.Add(Me.lblUpdateRate)
        Me.Controls.Add(Me.lblClientHandleLbl)
        Me.Controls.Add(Me.txtUpdateRate)
        Me.Controls.Add(Me.lblServerHandleLbl)
        Me.Controls.Add(Me.cmbTipoConnessione)
        Me.Controls.Add(Me.lblClientHandle)
        Me.Controls.Add(Me.lblTipoConnessione)
        Me.Controls.Add(Me.lblServerHandle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPropGruppo"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblNome As System.Windows.Forms.Label
    Friend WithEvents lblClientHandleLbl As System.Windows.Forms.Label
    Friend WithEvents lblServerHandleLbl As System.Windows.Forms.Label
    Friend WithEvents lblTipoConnessione As System.Windows.Forms.Label
    Friend WithEvents lblServerHandle As System.Windows.Forms.Label
    Friend WithEvents lblClientHandle As System.Windows.Forms.Label
    Friend WithEvents cmbTipoConnessione As Landador.Controlli.ComboBoxEx2
    Friend WithEvents txtUpdateRate As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblUpdateRate As System.Windows.Forms.Label
    Friend WithEvents lblDeadband As System.Windows.Forms.Label
    Friend WithEvents txtDeadband As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblLocalID As System.Windows.Forms.Label
    Friend WithEvents txtLocalID As Landador.Controlli.RegExTextBox2
    Friend WithEvents lblTimeBias As System.Windows.Forms.Label
    Friend WithEvents txtTimeBias As Landador.Controlli.RegExTextBox2
    Friend WithEvents txtNome As Landador.Controlli.RegExTextBox2
    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
End Class
