' Connects the main window's menu, toolbar, tree context menu, clock timer and network-browse
' events to project and OPC session operations. The project lives in mOPCClientGUI as DA servers
' (with groups and items), AE servers (with subscriptions) and a DataSet, and mNomeFile holds its
' path, with NO_NAME meaning it has never been saved. Saving writes XML through the DataSet or a
' binary file through the Project object, depending on the file extension. File New and File Open
' first offer to save when Modificato is set, then call chiudiProgetto to dispose every server and
' clear the tree, grid and browsers before the next project is created or loaded. UpdateGUI
' rebuilds the tree from the server collections.
Imports Landador.Finestre.frmOpzioni
Imports Landador.Update
Imports Landador.OPC
Imports System.Runtime.InteropServices
Imports System.IO
Imports Landador.OPC.DA
Imports Landador.OPC.AE
Imports Landador.Utility


Partial Friend Class frmClientOPC
    Inherits System.Windows.Forms.Form

#Region "Controlli"

#End Region

#Region "Campi privati"

#End Region

#Region "Interfaccia utente"

    ''' <summary>
    ''' Loads an XML project by reading the file into the DataSet, rebuilding the DA servers from it
    ''' with DataSetToProject (given ServersDA and Nothing) and filling the tree with UpdateGUI. On
    ''' any exception the message is logged, the tab control moves to index 5, and the partly loaded
    ''' project is closed and replaced with a new one, so no half-built project is left behind.
    ''' </summary>
    Private Sub apriProgettoXML(ByVal nomeFile As String)
        With mOPCClientGUI
            Try
                ' Clear followed by AcceptChanges empties the DataSet and drops pending row
                ' states, so rows from the previous file are not mixed into the new ones by
                ' ReadXml.
                .ProgettoDS.Clear()
                .ProgettoDS.AcceptChanges()
                .ProgettoDS.ReadXml(nomeFile)
                mNomeFile = nomeFile
                .Modificato = False
                ' SetText runs after mNomeFile has been assigned, so it works with the newly
                ' opened file name.
                SetText()
                OPCClientGUI.DataSetToProject(.ProgettoDS, .ServersDA, Nothing)
                UpdateGUI()
                ' The flag is reset again after the rebuild, so the loaded project starts as
                ' unmodified whatever the rebuild steps did to it.
                .Modificato = False
                ' The recent-files list is updated only after the whole load has succeeded.
                aggiornaFileRecenti(nomeFile)
            Catch ex As Exception
                .Logger.WriteError(ex.Message, True)
                TabControl.SelectedIndex = 5
                chiudiProgetto()
                nuovoProgetto()
            End Try
        End With
    End Sub


    ''' <summary>
    ''' Walks every DA server, its groups and their items, then every AE server and its
    ''' subscriptions, adding one tree node for each. The tree is not cleared here, which is why
    ''' File Open calls chiudiProgetto before loading. Grid refresh is switched off while nodes are
    ''' added, so updateGrid(True) at the end does the only refresh. BeginUpdate and EndUpdate let
    ''' the tree repaint just once.
    ''' </summary>
    Public Sub UpdateGUI()
        Cursor.Current = Cursors.WaitCursor

        mRefreshGridEnabled = False 'per non aggiornare la griglia ad ogni aggiunta
        tvConnessioni.BeginUpdate()

        Dim srvDA As DA.OPCServerDA
        Dim srvAE As AE.OPCServerAE
        Dim grp As DA.OPCGroup
        Dim subs As AE.Subscription
        Dim nodoGruppo As NodoGruppo
        Dim nodoServerDA As NodoServerDA
        Dim nodoServerAE As NodoServerAE

        For Each srvDA In mOPCClientGUI.ServersDA
            nodoServerDA = aggiungiNodoServerDA(srvDA)
            For Each grp In srvDA.Groups
                nodoGruppo = aggiungiNodoGruppo(nodoServerDA, grp)
                ' All items of a group are added under its node in one call, with the group's item
                ' collection.
                aggiungiNodiItems(nodoGruppo, grp.Items)
            Next
        Next

        For Each srvAE In mOPCClientGUI.ServersAE
            nodoServerAE = aggiungiNodoServerAE(srvAE)
            For Each subs In srvAE.Subscriptions
                aggiungiNodoSottoscrizione(nodoServerAE, subs)
            Next
        Next

        tvConnessioni.EndUpdate()
        updateGrid(True)
        Cursor.Current = Cursors.Default
    End Sub


    ''' <summary>
    ''' Shows a save dialog. When the project already has a path, the dialog opens in that folder
    ''' with that base name, and the dialog adds the extension of the selected filter. On OK the
    ''' chosen path goes into mNomeFile before saving, so it stays even if the save then fails.
    ''' Returns the save result, or False on cancel, which makes New and Open stop.
    ''' </summary>
    Private Function salvaProgettoConNome() As Boolean
        Dim saveFileDlg As New SaveFileDialog

        With saveFileDlg
            .Filter = mFilter
            .FilterIndex = 1
            .RestoreDirectory = True

            ' An unnamed project gives no folder or name to preset. RestoreDirectory puts the
            ' process current directory back after the dialog closes.
            If mNomeFile <> NO_NAME Then
                .InitialDirectory = Path.GetDirectoryName(mNomeFile)
                .FileName = Path.GetFileNameWithoutExtension(mNomeFile)
            End If
            If saveFileDlg.ShowDialog = DialogResult.OK Then
                mNomeFile = .FileName
                Return salvaProgetto(mNomeFile)
            End If
        End With
        Return False
    End Function

    ''' <summary>
    ''' An unnamed project goes through Save As, while a named one is written to its current path.
    ''' Either way, False means the save was cancelled or failed.
    ''' </summary>
    Private Function salvaProgetto() As Boolean
        If mNomeFile = NO_NAME Then
            Return salvaProgettoConNome()
        Else
            Return salvaProgetto(mNomeFile)
        End If
    End Function

    ''' <summary>
    ''' Picks the format from the lower-cased extension. For example, "Plant.XML" gives ".xml" and
    ''' takes the XML branch, while "Plant.prj" is written as binary. The XML branch refills the
    ''' DataSet from the DA servers only. The binary branch stores the window settings, the log
    ''' settings and the DA and AE server settings. On success the path becomes current, Modificato
    ''' is cleared and the recent list is updated. On an exception the full text is logged, a
    ''' message box is shown and False is returned, with mNomeFile and Modificato left unchanged.
    ''' </summary>
    Private Function salvaProgetto(ByVal nomeFile As String) As Boolean
        Me.Cursor = Cursors.WaitCursor
        Try
            If (Path.GetExtension(nomeFile).ToLower = ".xml") Then
                'Progetto XML
                'Riempio la struttura dati del progetto a partire dalla
                'struttura dell'albero dei gruppi.
                OPCClientGUI.ProjectToDataSet(mOPCClientGUI.ProgettoDS, mOPCClientGUI.ServersDA)
                'Salvo il progetto su file
                mOPCClientGUI.ProgettoDS.WriteXml(nomeFile, XmlWriteMode.IgnoreSchema)
                ' Marks the DataSet rows as unchanged, so they match what was just written.
                mOPCClientGUI.ProgettoDS.AcceptChanges()
            Else
                'Progetto binario
                If mOPCClientGUI.Project Is Nothing Then nuovoProgetto()

                With mOPCClientGUI.Project
                    .SettingsFinestra = Impostazioni
                    .SettingsLog = mOPCClientGUI.Logger.Impostazioni

                    ' Each list is cleared before AddRange, so every save replaces the stored
                    ' server settings instead of adding to those of earlier saves.
                    .SettingsServersDA.Clear()
                    .SettingsServersDA.AddRange(OPCClientGUI.SaveServersDA(mOPCClientGUI.ServersDA))

                    .SettingsServersAE.Clear()
                    .SettingsServersAE.AddRange(OPCClientGUI.SaveServersAE(mOPCClientGUI.ServersAE))

                    .WriteToFile(nomeFile)
                End With
            End If

            mNomeFile = nomeFile
            mOPCClientGUI.Modificato = False
            aggiornaFileRecenti(nomeFile)

        Catch ex As Exception
            mOPCClientGUI.Logger.WriteException(ex.ToString, True)
            MessageBox.Show(Risorse.TestiLoc.ErrorWriteFile,
                            "OPC Client .NET", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The cursor must be reset here because this Catch returns before the reset at the end
            ' of the function, and there is no Finally block.
            Me.Cursor = Cursors.Default
            Return False
        End Try

        Me.Cursor = Cursors.Default
        Return True
    End Function

    ''' <summary>
    ''' Tears down the current project. It disposes every DA and AE server and clears both
    ''' collections, then empties the DataSet, the global grid list, both browse controls and the
    ''' tree, and clears Modificato. Grid refresh is disabled first, and the grid is redrawn empty
    ''' by the forced updateGlobalList and updateGrid calls. mNomeFile is not reset, and the closing
    ''' message is logged only when the project had a path.
    ''' </summary>
    Friend Sub chiudiProgetto()
        With mOPCClientGUI
            mRefreshGridEnabled = False

            Me.Cursor = Cursors.WaitCursor

            ' Each server is disposed while the collection still holds it, and only then is the
            ' collection cleared.
            For Each srv As DA.OPCServerDA In .ServersDA
                srv.Dispose()
            Next
            .ServersDA.Clear()

            For Each srv As AE.OPCServerAE In .ServersAE
                srv.Dispose()
            Next
            .ServersAE.Clear()

            .ProgettoDS.Clear()
            .ProgettoDS.AcceptChanges()

            mGlobalGridItems.Clear()

            ctlBrowseDA.Clear()
            ctlBrowseAE.Clear()

            tvConnessioni.Nodes.Clear()

            .Modificato = False

            updateGlobalList(Nothing, True)
            updateGrid(True)
            Me.Cursor = Cursors.Default

            If (mNomeFile <> NO_NAME) Then .Logger.WriteInfo(Risorse.TestiCommon.ProjectClosed, True)
        End With
    End Sub

#End Region

#Region "Comandi Menu"

    'File
    Private Sub mnuFileNuovo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msFileNuovo.Click
        ' The save prompt appears only when the project is modified and IsLib is off. Cancel stops
        ' the command. Yes stops it too if the save fails or Save As is cancelled, so work is not
        ' discarded after an unsuccessful save. No goes straight on to closing.
        If (mOPCClientGUI.Modificato AndAlso Not mOPCClientGUI.IsLib) Then
            Dim result As MsgBoxResult

            result = MsgBox(Risorse.TestiComuni.ProgettoModificato, MsgBoxStyle.Information Or MsgBoxStyle.YesNoCancel)

            If result = MsgBoxResult.Cancel Then Exit Sub
            If result = MsgBoxResult.Yes AndAlso Not salvaProgetto() Then Exit Sub
        End If

        ' Closing first disposes the old servers and clears the view before the new project is set
        ' up.
        chiudiProgetto()
        nuovoProgetto()
    End Sub

    Private Sub mnuFileApri_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msFileApri.Click
        Dim openFileDialog As New OpenFileDialog

        With openFileDialog
            .Filter = mFilter
            .Multiselect = False
            .FilterIndex = 1
            .RestoreDirectory = True
        End With

        ' This is the same prompt as in File New. It runs before the file dialog, so a project
        ' saved here stays saved even if the dialog is then cancelled.
        If (mOPCClientGUI.Modificato AndAlso Not mOPCClientGUI.IsLib) Then
            Dim risposta As MsgBoxResult

            risposta = MsgBox(Risorse.TestiComuni.ProgettoModificato, MsgBoxStyle.Information Or MsgBoxStyle.YesNoCancel)

            If risposta = MsgBoxResult.Cancel Then Exit Sub
            If risposta = MsgBoxResult.Yes AndAlso Not salvaProgetto() Then Exit Sub
        End If

        ' The project is closed only once a file is chosen, so cancelling the dialog keeps the
        ' current project and its file name.
        If (openFileDialog.ShowDialog() = DialogResult.OK) Then
            ' Closing is needed here because UpdateGUI only adds tree nodes and never removes the
            ' old ones.
            chiudiProgetto()
            ApriProgetto(openFileDialog.FileName)
        End If
    End Sub

    Private Sub mnuFileSalva_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msFileSalva.Click
        ' The Boolean result is ignored, since the save routine already logs and shows its own
        ' errors.
        salvaProgetto()
    End Sub

    Private Sub mnuFileSalvaConNome_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msFileSalvaConNome.Click
        salvaProgettoConNome()
    End Sub

    Private Sub mnuFileEsci_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msFileEsci.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' When NoChanges is set, every add entry and the delete entry are disabled. Otherwise the add
    ''' entries follow the selected node's type: a DA server allows adding groups, a group or item
    ''' allows groups and items, and an AE server or subscription allows subscriptions. With no
    ''' selection all three are disabled. For example, with an item selected, Add Group stays
    ''' enabled, matching the handler that climbs two levels from an item to its server.
    ''' </summary>
    Private Sub msModifica_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles msModifica.DropDownOpening
        If (mOPCClientGUI.NoChanges) Then
            msModificaAddGruppo.Enabled = False
            msModificaAddServer.Enabled = False
            msModificaAddItem.Enabled = False
            msModificaAddSubscription.Enabled = False
            msModificaElimina.Enabled = False
        Else
            Dim node As TreeNode = getSelectedNode()
            Dim nullNode As Boolean = (node Is Nothing)

            Dim EnabledAddGroup As Boolean = True
            Dim EnabledAddItem As Boolean = True
            Dim EnabledAddSub As Boolean = True

            If nullNode Then
                EnabledAddGroup = False
                EnabledAddItem = False
                EnabledAddSub = False
            Else
                Select Case getTipoNodo(node)
                    Case TipoNodo.ServerDA
                        EnabledAddItem = False
                        EnabledAddSub = False
                    Case TipoNodo.Gruppo
                        EnabledAddSub = False
                    Case TipoNodo.Item
                        EnabledAddSub = False
                    Case TipoNodo.ServerAE
                        EnabledAddItem = False
                        EnabledAddGroup = False
                    Case TipoNodo.Sottoscrizione
                        EnabledAddItem = False
                        EnabledAddGroup = False
                End Select
            End If

            msModificaAddGruppo.Enabled = EnabledAddGroup
            msModificaAddItem.Enabled = EnabledAddItem
            msModificaAddSubscription.Enabled = EnabledAddSub
        End If
    End Sub

    ''' <summary>
    ''' Adds a DA server named "Server" with an empty second argument. It then raises the Add Group
    ''' command through PerformClick, which adds a group under whatever node getSelectedNode returns
    ''' at that moment. Any exception is dropped by the empty Catch, and Finally restores the
    ''' cursor.
    ''' </summary>
    Private Sub mnuModificaAddServer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msModificaAddServer.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            aggiungiServerDA("Server", String.Empty)
            msModificaAddGruppo.PerformClick()
            mOPCClientGUI.Modificato = True
        Catch
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Finds the owning DA server node from the selection: the node itself for a server, its parent
    ''' for a group, its grandparent for an item. Any other node type leaves through Exit Sub, and
    ''' Finally still restores the cursor. The new group gets a name from Groups.GetValidName.
    ''' Errors are logged and the tab control moves to index 5.
    ''' </summary>
    Private Sub mnuModificaAddGruppo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msModificaAddGruppo.Click
        Dim currentNode As TreeNode = getSelectedNode()
        Dim server As NodoServerDA

        Try
            Me.Cursor = Cursors.WaitCursor
            If currentNode IsNot Nothing Then
                Select Case getTipoNodo(currentNode)
                    Case TipoNodo.ServerDA
                        server = currentNode
                    Case TipoNodo.Gruppo
                        server = CType(currentNode.Parent, NodoServerDA)
                    Case TipoNodo.Item
                        server = CType(currentNode.Parent.Parent, NodoServerDA)
                    Case Else
                        Exit Sub
                End Select
                aggiungiGruppo(server, server.Server.Groups.GetValidName)
                mOPCClientGUI.Modificato = True
            End If
        Catch ex As Exception
            mOPCClientGUI.Logger.WriteError(ex.Message, True)
            TabControl.SelectedIndex = 5
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Adds one placeholder item with the ID "ItemID" to the selected node, using the same routine
    ''' that the DA browser uses for the tags it picks.
    ''' </summary>
    Private Sub mnuModificaAddItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msModificaAddItem.Click
        Dim Items As New List(Of String)
        Items.Add("ItemID")
        aggiungiItemNodoSelezionato(Items)
    End Sub

    Private Sub mnuModificaElimina_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msModificaElimina.Click
        'elimina dall'albero
        Dim currentNode As TreeNode = getSelectedNode()
        ' With no node selected, nothing is removed from the tree.
        If currentNode IsNot Nothing Then elimina(currentNode)

        mOPCClientGUI.Modificato = True
    End Sub

    ''' <summary>
    ''' Opens the property dialog that matches the selected node's type, modal and owned by this
    ''' form.
    ''' </summary>
    Private Sub mnuModificaProprietà_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msModificaProprietà.Click
        Dim node As TreeNode = getSelectedNode()

        Try
            If node IsNot Nothing Then
                Select Case getTipoNodo(node)
                    Case TipoNodo.ServerDA
                        With New frmPropServerDA(CType(node, NodoServerDA), mOPCClientGUI)
                            .ShowDialog(Me)
                        End With
                    Case TipoNodo.Gruppo
                        With New frmPropGruppo(CType(node, NodoGruppo), mOPCClientGUI)
                            .ShowDialog(Me)
                        End With
                    Case TipoNodo.Item
                        With New frmPropItem(CType(node, NodoItem), mOPCClientGUI)
                            .ShowDialog(Me)
                        End With
                    Case TipoNodo.ServerAE
                        With New frmPropServerAE(CType(node, NodoServerAE), mOPCClientGUI)
                            .ShowDialog(Me)
                        End With
                    Case TipoNodo.Sottoscrizione
                        With New frmPropSottoscrizione(CType(node, NodoSottoscrizione), mOPCClientGUI)
                            .ShowDialog(Me)
                        End With
                        ' Setting the DataSource to Nothing first makes the condition grid rebind
                        ' even when the same Conditions object is assigned again, so it shows the
                        ' list as it is after the dialog.
                        bsCondition.DataSource = Nothing
                        bsCondition.DataSource = CType(node, NodoSottoscrizione).Sottoscrizione.Conditions
                End Select
            End If
        Catch ex As Exception
            ShowError(String.Empty, ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the AE server node as either the selected server or the parent of a selected
    ''' subscription. Other node types leave through Exit Sub, and Finally resets the cursor. The
    ''' new subscription gets its name from Subscriptions.GetValidName.
    ''' </summary>
    Private Sub msModificaAddSubscription_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msModificaAddSubscription.Click
        Dim currentNode As TreeNode = getSelectedNode()
        Dim server As NodoServerAE

        Try
            Me.Cursor = Cursors.WaitCursor
            If currentNode IsNot Nothing Then
                Select Case getTipoNodo(currentNode)
                    Case TipoNodo.ServerAE
                        server = currentNode
                    Case TipoNodo.Sottoscrizione
                        server = CType(currentNode.Parent, NodoServerAE)
                    Case Else
                        Exit Sub
                End Select
                aggiungiSottoscrizione(server, server.Server.Subscriptions.GetValidName)
                mOPCClientGUI.Modificato = True
            End If
        Catch ex As Exception
            mOPCClientGUI.Logger.WriteError(ex.Message, True)
            TabControl.SelectedIndex = 5
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    'Sessione
    Private Sub mnuSessioneAvvia_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msSessioneAvvia.Click
        Dim currentNode As TreeNode = getSelectedNode()
        If (currentNode Is Nothing) Then
            Exit Sub
        End If
        ' Unlike Start 2, this passes False to setStato and does not touch grid refreshing.
        setStato(currentNode, OPC.Common.ConnectionState.Active, False)
        mOPCClientGUI.Modificato = True
    End Sub

    ''' <summary>
    ''' Same target state as Start, but passes True to setStato. Grid refresh is off during the
    ''' change, and updateGrid(True) then redraws the grid once.
    ''' </summary>
    Private Sub mnuSessioneAvvia2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msSessioneAvvia2.Click
        Dim currentNode As TreeNode = getSelectedNode()

        If currentNode IsNot Nothing Then
            mRefreshGridEnabled = False
            setStato(currentNode, OPC.Common.ConnectionState.Active, True)
            updateGrid(True)
            mOPCClientGUI.Modificato = True
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected node to Disconnected, using the same grid handling and True argument as
    ''' Start 2.
    ''' </summary>
    Private Sub mnuSessioneFerma_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msSessioneFerma.Click
        Dim currentNode As TreeNode = getSelectedNode()

        If currentNode IsNot Nothing Then
            mRefreshGridEnabled = False
            setStato(currentNode, OPC.Common.ConnectionState.Disconnected, True)
            updateGrid(True)
            mOPCClientGUI.Modificato = True
        End If
    End Sub

    Private Sub mnuSessioneConnetti_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msSessioneConnetti.Click
        Dim currentNode As TreeNode = getSelectedNode()
        If currentNode IsNot Nothing Then
            ' Moves the selected node to Connected with False and no grid handling. Connect 2
            ' below is the variant that passes True.
            setStato(currentNode, OPC.Common.ConnectionState.Connected, False)
            mOPCClientGUI.Modificato = True
        End If
    End Sub

    Private Sub mnuSessioneConnetti2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msSessioneConnetti2.Click
        Dim currentNode As TreeNode = getSelectedNode()
        If currentNode IsNot Nothing Then
            mRefreshGridEnabled = False
            ' Same as Connect, but with True and a single grid refresh at the end.
            setStato(currentNode, OPC.Common.ConnectionState.Connected, True)
            updateGrid(True)
            mOPCClientGUI.Modificato = True
        End If
    End Sub

    'Strumenti
    Private Sub msStrumentiOpzioni_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msStrumentiOpzioni.Click
        Dim frmImpostazioni As New Landador.Finestre.frmOpzioni

        frmImpostazioni.ShowDialog(Me)
        ' Runs after the modal dialog closes, so date and time formats changed there take effect.
        updateDateTimeFormat()
    End Sub

    Private Sub mnuStrumentiOpzioniLogger_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msStrumentiOpzioniLogger.Click
        Dim startDirectory As Boolean = True
        Dim maxFileSize As Boolean = True
        Dim messageFilters As Boolean = True
        Dim notificationModeWindow As Boolean = True

        Dim sysLogSetting As Boolean = True
        Dim SetupData As Boolean = True

        ' The locals only give names to the six Boolean arguments of ShowSettingForm, and all six
        ' are True.
        mOPCClientGUI.Logger.ShowSettingForm(Me, mOPCClientGUI.HTMLHelp,
                                startDirectory,
                                maxFileSize,
                                messageFilters,
                                notificationModeWindow,
                                sysLogSetting,
                                SetupData)
    End Sub

    Private Sub msStrumentiTopMost_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msStrumentiTopMost.Click
        ' The check mark is flipped first and then copied to TopMost, so the menu and the window
        ' state always agree.
        Me.msStrumentiTopMost.Checked = Not Me.msStrumentiTopMost.Checked
        Me.TopMost = Me.msStrumentiTopMost.Checked
    End Sub

    'Aiuto
    Private Sub mnuAiutoAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAiutoAbout.Click
        Dim frmAbout As New Landador.Finestre.frmAbout(AssemblyVersion.LogoAbout,
                                                     "http://www.vendor.example",
                                                     "info@vendor.example",
                                                     mAttibutiAssembly.Company, mAttibutiAssembly.Copyright,
                                                     mAttibutiAssembly.Description, mAttibutiAssembly.VersionWithBuild,
                                                     False, mOPCClientGUI.GetLicenseTermsFile)

        frmAbout.ShowAbout(Me)
    End Sub

    Private Sub msAiutoUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles msAiutoUpdate.Click
        CheckUpdate.ShowUpdateForm(13, Me)
    End Sub

#End Region

#Region "Comandi Context Menu"

    ''' <summary>
    ''' Acts only when the selected node is an item. A failure can show up in two ways: an error
    ''' code returned by SyncRead, which IsOPCError flags and which is wrapped in an OPCException,
    ''' or a thrown exception, which is shown directly. Both are labelled with the item ID.
    ''' </summary>
    Private Sub cmsTVSyncRead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsTVSyncRead.Click
        'effettua una lettura sincrona dell'Item selezionato
        Dim currentNode As TreeNode = getSelectedNode()
        Dim tipo As TipoNodo = getTipoNodo(currentNode)

        If tipo = TipoNodo.Item Then
            Dim itm As DA.OPCItem = CType(currentNode, NodoItem).Item
            Try
                Dim result As Integer = itm.SyncRead()
                If UtilityOPC.IsOPCError(result) Then
                    ShowError(itm.ItemID & " - SyncRead", New OPCException(result), True)
                End If
            Catch ex As Exception
                ShowError(itm.ItemID & " - SyncRead", ex, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Has the same two error paths as SyncRead, here applied to the value returned by AsyncRead.
    ''' </summary>
    Private Sub cmsTVAsyncRead_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsTVAsyncRead.Click
        'effettua una lettura asincrona dell'Item selezionato
        Dim currentNode As TreeNode = getSelectedNode()
        Dim tipo As TipoNodo = getTipoNodo(currentNode)

        If tipo = TipoNodo.Item Then
            Dim itm As DA.OPCItem = CType(currentNode, NodoItem).Item
            Try
                Dim result As Integer = itm.AsyncRead()
                If UtilityOPC.IsOPCError(result) Then
                    ShowError(itm.ItemID & " - AsyncRead", New OPCException(result), True)
                End If
            Catch ex As Exception
                ShowError(itm.ItemID & " - AsyncRead", ex, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Acts only on a group node. Refresh returns no code, so only thrown exceptions are reported,
    ''' labelled with the group name.
    ''' </summary>
    Private Sub cmsTVRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsTVRefresh.Click
        'effettua un Refresh sul Group selezionato
        Dim currentNode As TreeNode = getSelectedNode()

        If getTipoNodo(currentNode) = TipoNodo.Gruppo Then
            Dim gru As DA.OPCGroup = CType(currentNode, NodoGruppo).Gruppo
            Try
                gru.Refresh()
            Catch ex As Exception
                ShowError(gru.Name & " - Refresh", ex, True)
            End Try
        End If
    End Sub

#End Region

#Region "Funzioni di utilità"

    ''' <summary>
    ''' Uses the Time and Date format strings from the settings when settings exist. For example, a
    ''' Time format of "HH:mm:ss" at 14:05:09 shows "14:05:09". Without settings it falls back to
    ''' the current culture's long time and short date.
    ''' </summary>
    Private Sub updateDataOra()
        If (mOPCClientGUI.Setting IsNot Nothing) Then
            With mOPCClientGUI.Setting.DateTimeFormat
                slOra.Text = Now.ToString(.Time)
                slData.Text = Now.ToString(.Date)
            End With
        Else
            slOra.Text = Now.ToLongTimeString
            slData.Text = Now.ToShortDateString
        End If
    End Sub

#End Region

#Region "Timer"

    Private Sub Timer1Secondo_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1Secondo.Tick
        ' Keeps the status bar clock current on every timer tick.
        updateDataOra()
    End Sub

#End Region

#Region "ToolStrip"

    ''' <summary>
    ''' Routes each toolbar button to the PerformClick of its menu entry, so the toolbar and the
    ''' menu share one handler per command. Buttons not listed here do nothing in this handler.
    ''' </summary>
    Private Sub ts_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ts.ItemClicked
        If e.ClickedItem Is tsNuovo Then msFileNuovo.PerformClick()
        If e.ClickedItem Is tsApri Then msFileApri.PerformClick()
        If e.ClickedItem Is tsSalva Then msFileSalva.PerformClick()
        If e.ClickedItem Is tsProperty Then msModificaProprietà.PerformClick()
        If e.ClickedItem Is tsElimina Then msModificaElimina.PerformClick()
        If e.ClickedItem Is tsAvvia Then msSessioneAvvia.PerformClick()
        If e.ClickedItem Is tsAvvia2 Then msSessioneAvvia2.PerformClick()
        If e.ClickedItem Is tsConnetti Then msSessioneConnetti.PerformClick()
        If e.ClickedItem Is tsConnetti2 Then msSessioneConnetti2.PerformClick()
        If e.ClickedItem Is tsFerma Then msSessioneFerma.PerformClick()
        If e.ClickedItem Is tsEsci Then msFileEsci.PerformClick()
    End Sub

#End Region

#Region "Browse"

    ''' <summary>
    ''' Handles a server chosen in the network browser. An Alarm_Condition server gets an AE node, a
    ''' connection, the application name as ClientName and a first subscription. Data Access 1.0,
    ''' 2.0 and 3.0 servers get a DA node, a connection and a first group. The node is added before
    ''' connecting, so if the connection fails the server stays in the tree, Modificato is still set
    ''' and the error is shown under the ProgID. Other server types only toggle the cursor.
    ''' </summary>
    Private Sub NetBrowse_GetOPCServer(ByVal name As Common.OPCServerName, ByVal node As String, ByVal type As Common.ServerType) Handles NetBrowse.GetOPCServer
        Dim nodoServerAE As NodoServerAE, nodoServerDA As NodoServerDA

        Me.Cursor = Cursors.WaitCursor

        Select Case type
            Case Common.ServerType.Alarm_Condition
                nodoServerAE = aggiungiServerAE(name, node)
                Try
                    nodoServerAE.Server.Connect()
                    nodoServerAE.Server.ClientName = Configurazione.App.Nome
                    aggiungiSottoscrizione(nodoServerAE, nodoServerAE.Server.Subscriptions.GetValidName)
                Catch ex As Exception
                    ShowError(name.ProgID, ex, True)
                End Try

                mOPCClientGUI.Modificato = True

            Case OPC.Common.ServerType.Data_Access_1_0,
                 OPC.Common.ServerType.Data_Access_2_0,
                 OPC.Common.ServerType.Data_Access_3_0
                nodoServerDA = aggiungiServerDA(name, node)
                Try
                    'al server aggiunto provo a connettermi e creare un gruppo
                    nodoServerDA.Server.Connect()
                    nodoServerDA.Server.ClientName = Configurazione.App.Nome
                    aggiungiGruppo(nodoServerDA, nodoServerDA.Server.Groups.GetValidName)
                Catch ex As Exception
                    ShowError(name.ProgID, ex, True)
                End Try

                mOPCClientGUI.Modificato = True
        End Select
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' All item IDs picked in the DA browser are added under the selected node inside BeginUpdate
    ''' and EndUpdate, so the tree repaints once for the whole batch.
    ''' </summary>
    Private Sub Browse_ConnectsTags(ByVal itemIDs As List(Of String)) Handles ctlBrowseDA.ConnectsTags
        tvConnessioni.BeginUpdate()
        aggiungiItemNodoSelezionato(itemIDs)
        mOPCClientGUI.Modificato = True
        tvConnessioni.EndUpdate()
    End Sub

    ''' <summary>
    ''' COM errors from both the DA and AE browse controls are shown under the single label
    ''' "Browse".
    ''' </summary>
    Private Sub Browse_Error(ex As COMException) Handles ctlBrowseDA.Error, ctlBrowseAE.Error
        ShowError("Browse", ex, True)
    End Sub

    Private Sub ctlBrowseAE_ConnectsSources(ByVal ItemIDs As String()) Handles ctlBrowseAE.ConnectsSources
    End Sub

#End Region

End Class
