' Lets the user pick the project's date-time format from a combo filled from
' UtilityConfig.Config.DateTimeFormats. On load the current project value is copied into the
' combo, and any selection change sets a pending-changes flag that drives the navigation bar
' buttons. Apply, or OK when something changed, writes the index back to OPCClientGUI.Project and
' raises the global OPCClientGUI.Modificato flag; OK then closes the form.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Finestre
Friend Class frmOpzioni

  Private mIsOK As Boolean
  ''' <summary>
  ''' True while the combo differs from what was last loaded or applied; it decides whether OK must
  ''' apply before closing.
  ''' </summary>
  Private mModificato As Boolean
  Private mEP As New ErrorProvider

#Region " Codice generato da Progettazione Windows Form "

  Public Sub New()
    MyBase.New()

    ' Chiamata richiesta da Progettazione Windows Form.
    InitializeComponent()

    ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent
  End Sub

#End Region

  Private Sub NavigationBar_ButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonOkClick
    If (mModificato) Then
      applica()
    End If
    Me.Close()
  End Sub

  Private Sub NavigationBar_ButtonApplyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonApplyClick
    applica()
  End Sub

  Private Sub applica()

    ' fromForm clears the local pending flag, while the global flag set next tells the rest of the
    ' program that the project changed.
    Me.fromForm()
    OPCClientGUI.Modificato = True

  End Sub

  Private Sub fromForm()
    OPCClientGUI.Project.DateTimeFormat.Index = cmbDateTimeFormatIndex.SelectedIndex
    modificato(False)
  End Sub

  Private Sub toFrm()

    Dim prj As OPC.Project = OPCClientGUI.Project
    cmbDateTimeFormatIndex.SelectedIndex = prj.DateTimeFormat.Index

    modificato(False)
  End Sub

  Private Sub rendering()

    ' Owner is read without a check, so the form has to be shown with an owner.
    If (Owner.BackColor <> SystemColors.Control) Then Me.BackColor = Owner.BackColor

  End Sub

  Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Me.Icon = AssemblyVersion.Icon

    rendering()

    ' The combo must be filled before toFrm, or the project index would have no entries to select.
    Utils.ControlUtils.SetDataSourceCombo(cmbDateTimeFormatIndex, UtilityConfig.Config.DateTimeFormats)

    ' Setting SelectedIndex in toFrm fires controlChanged, which sets the pending flag; toFrm's
    ' final modificato(False) clears it again, so a freshly opened form starts unmodified.
    toFrm()

  End Sub

  Private Sub controlChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDateTimeFormatIndex.SelectedIndexChanged

    'aggiorna errori
    If (TypeOf sender Is Controlli.RegExTextBox2) Then
      Dim rtxt As Controlli.RegExTextBox2 = CType(sender, Controlli.RegExTextBox2)
      If (rtxt.IsValid) Then
        mEP.SetError(rtxt, String.Empty)
      Else
        mEP.SetError(rtxt, rtxt.GetErrorMessage())
      End If
    End If
    modificato(True)
  End Sub

  Private Sub modificato(ByVal val As Boolean)
    mModificato = val
    ' isOk is always True here, so only the modified state changes what the navigation bar
    ' enables.
    Dim isOk As Boolean = True
    mIsOK = isOk
    NavigationBar.UpdateNavButtons(isOk, val)
  End Sub

End Class
End Namespace
