' Handles the main window's tray icon, its show/hide behaviour and the menu commands for help,
' options, language and file actions. Minimizing hides the form, and the tray icon's double-click
' or show item brings it back in the last non-minimized state, which the resize handler records in
' mStatoFinestra. Saved window settings are read lazily on the first show from the tray. Most menu
' handlers toggle check marks or pass the work to the application object, dialogs or file routines
' kept elsewhere in the class.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml.XPath
Imports Landador.Update
Imports Landador.Controlli
Imports Landador.Utility
Imports Landador.OPC
Imports System.Timers
Imports Landador.ModbusUI

Namespace Finestre
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form
    Implements ILandadorFormMain, IModbusSlaveForm




#Region "Members"

    ''' <summary>
    ''' Also runs on Move, so the remembered normal-state bounds follow every drag as well as every
    ''' resize. A left or top of -32000 is not stored, so the last real position is kept.
    ''' </summary>
    Private Sub dimensioni_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize, Me.Move
        If Me.WindowState = FormWindowState.Normal Then
            If Me.Left <> -32000 Then mLeft2 = Me.Left
            If Me.Top <> -32000 Then mTop2 = Me.Top
            mWidth2 = Me.Width
            mHeight2 = Me.Height
        End If

        ' Minimizing sends the window to the tray. Only other states are stored, so the tray
        ' restore never restores to Minimized from this path.
        If WindowState = FormWindowState.Minimized Then
            Me.Hide()
        Else
            mStatoFinestra = WindowState
        End If
    End Sub

    Private Sub cmNiNascondi_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmNiNascondi.Click
        MyBase.Hide()
    End Sub

    ''' <summary>
    ''' Shows only the tray menu item that applies: hide while the form is visible, show while it is
    ''' hidden.
    ''' </summary>
    Private Sub cmNI_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmNI.Opening
        cmNiNascondi.Visible = MyBase.Visible
        cmNiVisualizza.Visible = Not MyBase.Visible
    End Sub

    Private Sub NI_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmNiVisualizza.Click, NI.DoubleClick
        ' The flag is set before the Try, so saved settings are read at most once, even if
        ' applying them throws. A swallowed exception leaves mStatoFinestra with its previous
        ' value.
        If Not mSettingsReaded Then
            mSettingsReaded = True
            Try
                If mLandadorApplication.Setting.SettingsFinestra IsNot Nothing Then
                    Me.Impostazioni = mLandadorApplication.Setting.SettingsFinestra
                    mStatoFinestra = mLandadorApplication.Setting.SettingsFinestra.WindowState
                Else
                    ' With no saved settings, the form uses the system default position in the
                    ' Normal state.
                    Me.StartPosition = FormStartPosition.WindowsDefaultLocation
                    Me.WindowState = FormWindowState.Normal
                    mStatoFinestra = FormWindowState.Normal
                End If
            Catch ex As Exception

            End Try
        End If

        MyBase.Show()

        ' The state is applied after Show, so a hidden form comes back maximized or normal as it
        ' was before it was minimized.
        Me.WindowState = mStatoFinestra
    End Sub


    Private Sub frm_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' When the start-reduced option is checked, the form hides itself as soon as it first
        ' appears, leaving only the tray icon.
        If msStrumentiRidotto.Checked Then
            MyBase.Hide()
        End If
    End Sub

    Private Sub msAiutoGuida_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msAiutoGuida.Click
        mLandadorApplication.HTMLHelp.VisualizzaTopic(mLandadorApplication.HelpPrefix & "Default.htm", Nothing)
    End Sub

    Public Sub ShowAbout(Optional width As Integer = 0)
        ' 2023-09-19 con interfaccia estesa (96 pixel senza bande nere) la finestra viene allargata
        Dim from1 = New Finestre.frmAbout
        ' A positive width widens the dialog beyond its default. For example, 50 turns a
        ' 400-pixel-wide form into 450 pixels. Zero or a negative value leaves it unchanged.
        If width > 0 Then
            With from1
                .Width = .Width + width
            End With
        End If


        With from1
            .LogoImage = AssemblyVersion.LogoAbout
            .Web = "http://www.vendor.example"
            .Email = "info@vendor.example"
            .ApplicationName = Landador.Configurazione.App.Descrizione
            .Version = Landador.Configurazione.App.FullVersionFormatted
            .Company = "Landador S.r.l."
            .Copyright = "Copyright © 2002-2025 Landador S.r.l."
            .ByLandador = False
            .FileInfo = mLandadorApplication.GetLicenseTermsFile()
            .ShowAbout(Me)
        End With
    End Sub

    Private Sub msAiutoRegistrazione_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msAiutoRegistrazione.Click
        mLandadorApplication.License.ShowLicenceForm(Me)
    End Sub

    Private Sub msAiutoUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msAiutoUpdate.Click
        CheckUpdate.ShowUpdateForm(23, Me)
    End Sub


    Public Sub ShowLogger()

        Me.TabControl.SelectedTab = tpLog

    End Sub

    Private Sub msStrumentiOpzioni_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiOpzioni.Click
        Using f As New frmOpzioni(mLandadorApplication)
            f.ShowDialog(Me)
        End Using

        ' Runs whatever the dialog result, so any change to the date/time format is picked up at
        ' once.
        updateDateTimeFormat()
    End Sub

    Private Sub msStrumentiOpzioniDebug_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiOpzioniDebug.Click

        ' Settings are saved only when the logger dialog returns OK. Cancelling discards nothing
        ' already persisted.
        If mLandadorApplication.Logger.ShowSettingForm(Me, mLandadorApplication.HTMLHelp, True, True, True, True, True, True, mLandadorApplication.HelpPrefix) = DialogResult.OK Then
            mLandadorApplication.Setting.Save()
        End If
    End Sub

    Private Sub msStrumentiAvvio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiAvvio.Click
        msStrumentiAvvio.Checked = Not msStrumentiAvvio.Checked
        ' Enabling this option also checks the last-project option, so this option is never on
        ' while that one is off.
        If msStrumentiAvvio.Checked Then msStrumentiUltimoProgetto.Checked = True
    End Sub

    Private Sub msStrumentiUltimoProgetto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiUltimoProgetto.Click
        msStrumentiUltimoProgetto.Checked = Not msStrumentiUltimoProgetto.Checked
        ' The reverse of the rule above: clearing the last-project option also clears the option
        ' that depends on it.
        If Not msStrumentiUltimoProgetto.Checked Then msStrumentiAvvio.Checked = False
    End Sub

    Private Sub msStrumentiRidotto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiRidotto.Click
        msStrumentiRidotto.Checked = Not msStrumentiRidotto.Checked
    End Sub

    Private Sub msStrumentiTopMost_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiTopMost.Click
        msStrumentiTopMost.Checked = Not msStrumentiTopMost.Checked
        ' The form's TopMost always follows the check mark after each click.
        MyBase.TopMost = msStrumentiTopMost.Checked
    End Sub

    Private Sub msStrumentiXX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiItaliano.Click, msStrumentiInglese.Click
        ' The window settings are captured before the language switch and applied again
        ' afterwards, so the window keeps its settings from before the switch.
        Dim i As Landador.ImpostazioniFinestra = Me.Impostazioni
        If sender Is msStrumentiItaliano Then
            setLanguage(Languages.it_IT)
        Else
            setLanguage(Languages.en_US)
        End If

        Me.Impostazioni = i
    End Sub

    Private Sub msFileEsci_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmNiEsci.Click, msFileEsci.Click
        ' Both the tray Exit item and File Exit close the form through the normal Close path.
        Me.Close()
    End Sub

    Private Sub msFileSalva_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msFileSalva.Click
        fileSalva()
    End Sub

    Private Sub msFileSalvaConNome_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msFileSalvaConNome.Click
        fileSalvaConNome()
    End Sub

    Private Sub msFileNuovo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msFileNuovo.Click
        fileNuovo()
    End Sub

#End Region

#Region "Global controls"


#End Region
End Class
End Namespace
