' Options dialog that edits two project settings, the default array length and the date/time
' format index. On load, init sets the icon, dialog buttons, combo data source and tooltip;
' rendering copies the owner's background colour; then toFrm copies the current project values
' into the controls. Any edit raises controlChanged, which flags the form as modified and
' refreshes the navigation buttons. Apply always writes the values back through fromFrm, OK writes
' them only when modified and then closes, and each write-back marks the application as modified.
Imports Landador.UtilityConfig
Imports Landador.Controlli
Imports Landador.Extensions

Namespace Finestre
Friend Class frmOpzioni


#Region "Variabili private"

	Private mIsOK As Boolean
	Private mIsModificato As Boolean
	Private mLandadorApplication As LandadorApplication
	Private mEP As New ErrorProvider

#End Region ' "Variabili private"


	'new
    Public Sub New(ByVal ma As LandadorApplication)
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        'Eseguire l'inizializzazione dopo la chiamata a InitializeComponent()
		mLandadorApplication = ma
    End Sub


#Region "Eventi bottoni Ok e Undo"

	Private Sub NavigationBar_ButtonHelpClick(ByVal sender As Object, ByVal e As EventArgs) Handles NavigationBar.ButtonHelpClick
		With mLandadorApplication
			.HTMLHelp.VisualizzaTopic(.HelpPrefix & Me.Tag.ToString, Nothing)
		End With
	End Sub

    Private Sub NavigationBar_ButtonOkClick(ByVal sender As Object, ByVal e As EventArgs) Handles NavigationBar.ButtonOkClick
        ' Skipping the write when nothing changed keeps the application from being flagged as
        ' modified.
        If mIsModificato Then fromFrm()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(ByVal sender As Object, ByVal e As EventArgs) Handles NavigationBar.ButtonApplyClick
        fromFrm()
    End Sub


#End Region ' "Eventi bottoni Ok e Undo"

#Region "Metodi privati"

	Private Sub init()

		' Imposta icona, bottone default
        Me.Icon = AssemblyVersion.Icon
        Me.AcceptButton = NavigationBar.btnOK
        Me.CancelButton = NavigationBar.btnCancel
		    ' The combo must be bound before toFrm sets SelectedIndex, because that index selects
		    ' an entry of Config.DateTimeFormats.
		    Utils.ControlUtils.SetDataSourceCombo(Me.cmbDateTimeFormatIndex, Config.DateTimeFormats)

		' Aggiunge limiti al tooltip
		txtDefaultArrayLength.AddMinMaxToToolTip(TT, 1, 120)
    End Sub

	Private Sub rendering()
		' Imposta background form
		If Me.Owner.BackColor = SystemColors.Control Then Exit Sub
		Me.BackColor = Me.Owner.BackColor
	End Sub

	Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The order matters because init binds the combo that toFrm then fills.
        init()
        rendering()
		toFrm()
	End Sub

	Private Sub toFrm()
		With mLandadorApplication.Progetto
			txtDefaultArrayLength.SetValue(.DefaultArrayLength)
			With .OpzioniProgetto
				cmbDateTimeFormatIndex.SelectedIndex = .DateTimeFormat.Index
			End With

		End With

		' Setting the control values fires controlChanged, which flags the form as modified, so
		' the flag is cleared only afterwards.
		modificato(False)
	End Sub

	Private Sub fromFrm()
		With mLandadorApplication.Progetto
			.DefaultArrayLength = txtDefaultArrayLength.IntegerValue
			.OpzioniProgetto.DateTimeFormat.Index = cmbDateTimeFormatIndex.SelectedIndex
		End With

		modificato(False)
		' Marks the application as modified so the changed project settings are tracked.
		mLandadorApplication.Modificato = True
	End Sub


	Private Sub controlChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDefaultArrayLength.TextChanged, _
	 cmbDateTimeFormatIndex.SelectedIndexChanged

		' Only the text box is checked for validity, and its error icon is cleared when it is
		' valid; a combo change just flags the form as modified.
		If TypeOf sender Is RegExTextBox2 Then
			Dim txtbox As RegExTextBox2 = sender
			If txtbox.IsValid Then
				mEP.SetError(txtbox, String.Empty)
			Else
				mEP.SetError(txtbox, txtbox.GetErrorMessage())
			End If
		End If
		modificato(True)
	End Sub

	Private Sub modificato(ByVal modificato As Boolean)
		mIsModificato = modificato
		mIsOK = True
		NavigationBar.UpdateNavButtons(mIsOK, modificato)
	End Sub

#End Region ' "Metodi privati"

End Class
End Namespace
