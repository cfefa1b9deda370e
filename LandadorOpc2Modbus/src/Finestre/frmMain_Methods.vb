' Keeps the edit, file and add-variables commands in the main menu, toolbar and context menu in
' step with the focused control and with whether the driver is running. It also switches the
' interface language and refreshes every localized text, icon, view name and grid caption.
' aggiornaMenuEdit runs whenever focus enters the tree, grid or tabs, or an edit menu opens.
' setLanguage needs the resources' culture to be set before captions and texts are rebuilt. The
' view combo and ctlMA.View are kept mirrored through matching indices.
Option Strict On
Option Explicit On
Option Infer Off

Imports Landador.Extensions

Namespace Finestre
Partial Class frmMain
	Inherits System.Windows.Forms.Form
	Implements Landador.ModbusUI.IModbusSlaveForm

	''' <summary>
	''' Column indices of grdVariabili, so the member order must match the grid's column layout;
	''' setGridCaptionName relies on it.
	''' </summary>
	Private Enum grdVariabiliCols
		Name = 0
		Indirizzo
		TipoDati
		Valore
		Server
		Gruppo
		Item
		[Property]
	End Enum

	''' <summary>
	''' Any exception is swallowed, so a failure leaves the commands in whatever state they had
	''' reached.
	''' </summary>
	Private Sub aggiornaMenuEdit()
		Try
			' Nella versione full (no light), aggiorna i menu Aggiungi, Taglia, Copia, Incolla, Elimina
			Dim sel As Boolean
			' sel is true only when the focused control has something selected; with ctlMA focused
			' it is always true.
			If Me.ActiveControl Is Me.TV Then
				sel = TV.SelectedNode IsNot Nothing
			ElseIf Me.ActiveControl Is grdVariabili Then
				sel = grdVariabili.Selection.IsValid
			ElseIf Me.ActiveControl Is Me.ctlMA Then
				sel = True
			Else
				sel = False
			End If

			' While the driver runs, every editing and add command is disabled regardless of
			' selection.
			If mLandadorApplication.DriverAvviato Then
				msFileImporta.Enabled = False
				msFileEsporta.Enabled = False
				msEditTaglia.Enabled = False
				msEditCopia.Enabled = False
				msEditIncolla.Enabled = False
				msEditElimina.Enabled = False
				msAddVariabili.Enabled = False
				tsVariabili.Enabled = False
				tsTaglia.Enabled = False
				tsCopia.Enabled = False
				tsIncolla.Enabled = False
				tsElimina.Enabled = False
				cmTaglia.Enabled = False
				cmCopia.Enabled = False
				cmIncolla.Enabled = False
				cmElimina.Enabled = False
				msAddVariabili.Enabled = False
				tsVariabili.Enabled = False
			Else
				msFileImporta.Enabled = False
				msFileEsporta.Enabled = msFileImporta.Enabled
				msEditTaglia.Enabled = sel
				tsTaglia.Enabled = sel
				cmTaglia.Enabled = sel
				msEditCopia.Enabled = sel
				tsCopia.Enabled = sel
				cmCopia.Enabled = sel
				Dim enable As Boolean = False And mAppunti.Count > 0
				msEditIncolla.Enabled = enable
				tsIncolla.Enabled = enable
				cmIncolla.Enabled = enable
				msEditElimina.Enabled = sel
				tsElimina.Enabled = msEditElimina.Enabled
				cmElimina.Enabled = msEditElimina.Enabled
				Dim enableAdd As Boolean = False
				Dim selnode As TreeNode = TV.SelectedNode
				' Adding variables needs sel and a suitable tree node. For example, a connection
				' node with exactly one child enables it, but one with two children does not. Note
				' that sel can come from the grid or ctlMA while the tree's selected node is
				' tested here.
				If IsNodoConnessione(selnode) Then
					enableAdd = CType(selnode, ModbusUI.NodoSlave).Nodes.Count = 1
				ElseIf IsNodoMemoryArea(selnode) Then
					enableAdd = True
				End If
				msAddVariabili.Enabled = If(sel, enableAdd, False)
				tsVariabili.Enabled = msAddVariabili.Enabled
			End If
			' The property commands depend only on sel, even while the driver is running.
			msEditProprietà.Enabled = sel
			tsProperty.Enabled = sel
			cmProprietà.Enabled = sel

		Catch ex As Exception
			' Nothing to do
		End Try
	End Sub

	''' <summary>
	''' Recomputes before menus are shown and on focus changes, so the command state reflects the
	''' control in use at that moment.
	''' </summary>
	Private Sub eventiRicalcolaMenuEdit(ByVal sender As Object, ByVal e As System.EventArgs) Handles TV.Leave, TV.Enter, grdVariabili.Enter, msEdit.DropDownOpening, cmsTV.Opening, tpVariabili.Enter, tpGenerale.Enter, tpModbus.Enter
		aggiornaMenuEdit()
	End Sub

	Private Sub setLanguage(ByVal lang As Landador.Languages)
		Try
			Dim item As ToolStripItem
			Dim imageKey As String
			' The culture and icons change only on a real language switch. Everything after this
			' block runs on every call, so the texts can be refreshed without switching.
			If mLandadorApplication.Language <> lang Then
				Try
					If lang = Languages.EN Then
						Utils.CultureManager.ApplicationUICulture = New System.Globalization.CultureInfo("en")
					Else
						Utils.CultureManager.ApplicationUICulture = New System.Globalization.CultureInfo("it-IT")
					End If
				Catch ex As Exception
				End Try
				mLandadorApplication.Language = lang

				' Ripristina l'Icona 
				For Each item In mnuStrip.Items
					' Every top-level item of mnuStrip must be a ToolStripMenuItem; otherwise the
					' cast throws and the outer handler logs it.
					For Each itemChild As ToolStripItem In (CType(item, ToolStripMenuItem)).DropDownItems
						' Reading a key and setting it back reapplies the image after the culture
						' change.
						imageKey = MyImageList1.GetImageKeyTSI(itemChild)
						If imageKey.IsNotEmptyOrWhiteSpace() Then
							MyImageList1.SetImageKeyTSI(itemChild, imageKey)
						End If
					Next
				Next
				For Each item In ts.Items
					imageKey = MyImageList1.GetImageKeyTSI(item)
					If imageKey.IsNotEmptyOrWhiteSpace() Then
						MyImageList1.SetImageKeyTSI(item, imageKey)
					End If
				Next

				For Each item In cmNI.Items
					imageKey = MyImageList1.GetImageKeyTSI(item)
					If imageKey.IsNotEmptyOrWhiteSpace() Then
						MyImageList1.SetImageKeyTSI(item, imageKey)
					End If
				Next


			End If
			' This must come before the captions and texts below, which read the resource classes.
			setResourcesCulture()

			addView()

			' The guard keeps repeated calls from appending the description twice.
			If Not msAiutoAbout.Text.EndsWith(Configurazione.App.Descrizione & " ...") Then msAiutoAbout.Text &= Configurazione.App.Descrizione & " ..."
			MyImageList1.SetImageKeyTSI(msAiutoAbout, "AppIcon")
			NI.Text = Configurazione.App.Descrizione

			SetText()

			' Marks unsaved changes after SetText has rebuilt the title.
			If mLandadorApplication.Modificato Then
				Me.Text = Me.Text & "*"
			End If

			msStrumentiInglese.Checked = (mLandadorApplication.Language = Landador.Languages.EN)
			msStrumentiItaliano.Checked = Not msStrumentiInglese.Checked
			setGridCaptionName()
			loadMenuIcons(True)
			aggiornaMenu()
			AggiornaGrids(False)
			TV.ExpandAll()

			rendering()

			If Me.mOPCClientGUI IsNot Nothing Then Me.mOPCClientGUI.UpdateLanguage()

			mLandadorApplication.ClientInstance.UpdateLanguage()

		Catch ex As Exception
			mLandadorApplication.Logger.WriteException(ex.ToString, True)
		End Try
	End Sub

	Private Sub setResourcesCulture()
		' Set Resources Culture
		Dim cultureInfo As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
		Risorse.TestiCommon.Culture = cultureInfo
		Risorse.TestiComuni.Culture = cultureInfo

	End Sub
	Private Sub setGridCaptionName()
		With grdVariabili
			.Cols(grdVariabiliCols.Indirizzo).Caption = Risorse.TestiComuni.Indirizzo
			.Cols(grdVariabiliCols.TipoDati).Caption = Risorse.TestiComuni.TipoDato
			.Cols(grdVariabiliCols.Valore).Caption = Risorse.TestiComuni.Valore
			.Cols(grdVariabiliCols.Server).Caption = Risorse.TestiLoc.MappingServer
			.Cols(grdVariabiliCols.Gruppo).Caption = Risorse.TestiLoc.MappingGruppo
			.Cols(grdVariabiliCols.Property).Caption = Risorse.TestiComuni.Prop
		End With
	End Sub
	Private Sub addView()

		tsCmbView.Items.Clear()
		For Each row As ModbusUI.Risorse.ConstLocDS.ViewsRow In ModbusUIConfig.Config.Views
			tsCmbView.Items.Add(row.Nome)
		Next
		' Assumes the ViewsEnum values equal the row order of the configured views. Setting the
		' index raises SelectedIndexChanged, which writes the same view back.
		tsCmbView.SelectedIndex = CInt(ctlMA.View)

	End Sub

	Private Sub tsCmbView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tsCmbView.SelectedIndexChanged
		' Inverse of the mapping in addView: the combo index becomes the ViewsEnum value.
		ctlMA.View = CType(tsCmbView.SelectedIndex, Landador.ModbusUI.ViewsEnum)
	End Sub

		''' <summary>
		''' Return a TreeView of the driver 
		''' </summary>
		Public Function GetTreeView() As TreeView Implements ModbusUI.IModbusSlaveForm.GetTreeView
			Return TV
		End Function

		Private Async Sub msAiuto_DropDownOpened(ByVal sender As Object, ByVal e As EventArgs) Handles msAiuto.DropDownOpened
			' The license is checked again each time the help menu opens.
			Await mLandadorApplication.License.CheckIfLicenseIsValid()
		End Sub

End Class
End Namespace
