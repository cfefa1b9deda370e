Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOpzioni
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

    Friend WithEvents TT As System.Windows.Forms.ToolTip

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOpzioni))
        Me.TT = New System.Windows.Forms.ToolTip(Me.components)
        Me.NavigationBar = New Landador.Controlli.NavigationBar
        Me.txtDefaultArrayLength = New Landador.Controlli.NumericUpDownEx
        Me.lblDefaultArrayLength = New System.Windows.Forms.Label
        Me.gbOpzioniVisualizzazione = New Landador.Controlli.GroupBoxEx
        Me.cmbDateTimeFormatIndex = New Landador.Controlli.ComboBoxEx2
        Me.lblDateTimeFormatIndex = New System.Windows.Forms.Label
        Me.gbOpzioniOPC = New Landador.Controlli.GroupBoxEx
        CType(Me.txtDefaultArrayLength, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbOpzioniVisualizzazione.SuspendLayout()
        Me.gbOpzioniOPC.SuspendLayout()
        Me.SuspendLayout()
        '
        'NavigationBar
        '
        resources.ApplyResources(Me.NavigationBar, "NavigationBar")
        Me.NavigationBar.Name = "NavigationBar"
        Me.NavigationBar.NavigationBarVisible = False
        '
        'txtDefaultArrayLength
        '
        resources.ApplyResources(Me.txtDefaultArrayLength, "txtDefaultArrayLength")
        Me.txtDefaultArrayLength.Name = "txtDefaultArrayLength"
        '
        'lblDefaultArrayLength
        '
        resources.ApplyResources(Me.lblDefaultArrayLength, "lblDefaultArrayLength")
        Me.lblDefaultArrayLength.Name = "lblDefaultArrayLength"
        '
        'gbOpzioniVisualizzazione
        '
        resources.ApplyResources(Me.gbOpzioniVisualizzazione, "gbOpzioniVisualizzazione")
        Me.gbOpzioniVisualizzazione.Controls.Add(Me.cmbDateTimeFormatIndex)
        Me.gbOpzioniVisualizzazione.Controls.Add(Me.lblDateTimeFormatIndex)
        Me.gbOpzioniVisualizzazione.Name = "gbOpzioniVisualizzazione"
        Me.gbOpzioniVisualizzazione.TabStop = False
        '
        'cmbDateTimeFormatIndex
        '
        Me.cmbDateTimeFormatIndex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbDateTimeFormatIndex, "cmbDateTimeFormatIndex")
        Me.cmbDateTimeFormatIndex.FormattingEnabled = True
        Me.cmbDateTimeFormatIndex.Name = "cmbDateTimeFormatIndex"
        '
        'lblDateTimeFormatIndex
        '
        resources.ApplyResources(Me.lblDateTimeFormatIndex, "lblDateTimeFormatIndex")
        Me.lblDateTimeFormatIndex.Name = "lblDateTimeFormatIndex"
        '
        'gbOpzioniOPC
        '
        resources.ApplyResources(Me.gbOpzioniOPC, "gbOpzioniOPC")
        Me.gbOpzioniOPC.Controls.Add(Me.txtDefaultArrayLength)
        Me.gbOpzioniOPC.Controls.Add(Me.lblDefaultArrayLength)
        Me.gbOpzioniOPC.Name = "gbOpzioniOPC"
        Me.gbOpzioniOPC.TabStop = False
        '
        'frmOpzioni
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.gbOpzioniVisualizzazione)
        Me.Controls.Add(Me.gbOpzioniOPC)
        Me.Controls.Add(Me.NavigationBar)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOpzioni"
        Me.ShowInTaskbar = False
        Me.Tag = "OpzioniOPC.htm"
        CType(Me.txtDefaultArrayLength, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbOpzioniVisualizzazione.ResumeLayout(False)
        Me.gbOpzioniOPC.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
    Friend WithEvents txtDefaultArrayLength As Landador.Controlli.NumericUpDownEx
    Friend WithEvents lblDefaultArrayLength As System.Windows.Forms.Label
    Friend WithEvents gbOpzioniVisualizzazione As Landador.Controlli.GroupBoxEx
    Friend WithEvents cmbDateTimeFormatIndex As Landador.Controlli.ComboBoxEx2
    Friend WithEvents lblDateTimeFormatIndex As System.Windows.Forms.Label
    Friend WithEvents gbOpzioniOPC As Landador.Controlli.GroupBoxEx
End Class
End Namespace
