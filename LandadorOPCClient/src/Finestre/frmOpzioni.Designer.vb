Namespace Finestre
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmOpzioni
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
  'Non modificarla mediante l'editor del codice.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOpzioni))
    Me.gbOpzioniVisualizzazione = New Landador.Controlli.GroupBoxEx()
    Me.cmbDateTimeFormatIndex = New Landador.Controlli.ComboBoxEx2()
    Me.lblDateTimeFormatIndex = New System.Windows.Forms.Label()
    Me.NavigationBar = New Landador.Controlli.NavigationBar()
    Me.gbOpzioniVisualizzazione.SuspendLayout()
    Me.SuspendLayout()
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
    'NavigationBar
    '
    resources.ApplyResources(Me.NavigationBar, "NavigationBar")
    Me.NavigationBar.HelpButtonVisible = False
    Me.NavigationBar.Name = "NavigationBar"
    Me.NavigationBar.NavigationBarVisible = False
    '
    'frmOpzioni
    '
    resources.ApplyResources(Me, "$this")
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.NavigationBar)
    Me.Controls.Add(Me.gbOpzioniVisualizzazione)
    Me.Name = "frmOpzioni"
    Me.gbOpzioniVisualizzazione.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents gbOpzioniVisualizzazione As Landador.Controlli.GroupBoxEx
  Friend WithEvents cmbDateTimeFormatIndex As Landador.Controlli.ComboBoxEx2
  Friend WithEvents lblDateTimeFormatIndex As System.Windows.Forms.Label
  Friend WithEvents NavigationBar As Landador.Controlli.NavigationBar
End Class
End Namespace
