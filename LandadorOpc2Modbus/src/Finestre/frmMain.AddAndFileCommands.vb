' Handles the main window's toolbar and menu commands: adding Modbus connections, memory areas and
' variables, opening the OPC DA/AE and UA client windows, creating, opening and saving project
' files, and the edit commands for the tree and the variables grid. Toolbar buttons forward to
' their menu items, so each action's logic lives in one menu handler. The handlers share the
' application object's current project, its Modificato flag, the current file name mNomeFile and
' the node selected in TV. Opening a file runs checkModificato, then fileNuovo, then
' leggiFileConfigurazione, and falls back to a blank project if reading fails.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO

Imports Landador.Configurazione
Imports Landador.Extensions
Imports Landador.Interfaccia
Imports Landador.ModbusUI
Imports Landador.OPC

Namespace Finestre
Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
	Implements ILandadorFormMain, IModbusSlaveForm

#Region " variabili interfaccia utente "

#End Region

#Region " proprietà "

    ''' <summary>
    ''' At most one OPC DA/AE client window object is held here; it is created on demand and set
    ''' back to Nothing when its Disposed event is handled.
    ''' </summary>
    Private WithEvents mOPCClientGUI As OPCClientGUI

#End Region

#Region " metodi pubblici "

    ''' <summary>
    ''' Bundles the window layout, splitter position and the column widths of the log and variables
    ''' grid so they can be stored and restored as one settings object.
    ''' </summary>
    Public Property Impostazioni() As ImpostazioniFinestra
        Get
            ' Built fresh on each read, so changing the returned object does not change the
            ' window.
            Dim i As New ImpostazioniFinestra
            With i
                .WindowState = WindowState
                .Left = mLeft2
                .Top = mTop2
                .Width = mWidth2
                .Height = mHeight2
                .PosSplitter = Splitter.SplitPosition
                ' The lists are cleared before filling so that widths already in the object are
                ' not kept alongside the current ones.
                .LogColumnsWidths.Clear()
                .LogColumnsWidths.AddRange(mLandadorApplication.Logger.LogControl.ColumnsWidth)
                .VarColumnsWidths.Clear()
                For i2 As Integer = 0 To grdVariabili.Cols.Count - 1
                    .VarColumnsWidths.Add(grdVariabili.Cols(i2).Width)
                Next
            End With

            Return i
        End Get
        Set(ByVal value As ImpostazioniFinestra)
            With value
                WindowState = .WindowState
                SetBounds(.Left, .Top, .Width, .Height)
                Splitter.SplitPosition = .PosSplitter
                mLandadorApplication.Logger.LogControl.ColumnsWidth = .LogColumnsWidths
                ' Only as many columns as both sides have are restored: with 5 grid columns and 3
                ' saved widths, columns 0 to 2 are set and columns 3 and 4 keep their width.
                For i2 As Integer = 0 To Math.Min(grdVariabili.Cols.Count, .VarColumnsWidths.Count) - 1
                    grdVariabili.Cols(i2).Width = .VarColumnsWidths(i2)
                Next
            End With
        End Set
    End Property

#End Region

#Region " proprietà "

    ''' <summary>
    ''' Each toolbar button triggers its matching menu item with PerformClick, so menu and toolbar
    ''' run the same handler; tsVariabili, tsOPC and tsOPC_UA are wired directly through Handles
    ''' clauses further down instead.
    ''' </summary>
    Private Sub ts_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ts.ItemClicked

        If e.ClickedItem Is tsNuovo Then msFileNuovo.PerformClick()
        If e.ClickedItem Is tsApri Then msFileApri.PerformClick()
        If e.ClickedItem Is tsSalva Then msFileSalva.PerformClick()

        If e.ClickedItem Is tsConnessione Then msAddConnessione.PerformClick()
        If e.ClickedItem Is tsDispositivo Then msAddDispositivo.PerformClick()
        If e.ClickedItem Is tsVariabileDA Then msAddVariabileDA.PerformClick()
        If e.ClickedItem Is tsVariabileAE Then msAddVariabileAE.PerformClick()

        If e.ClickedItem Is tsTaglia Then msEditTaglia.PerformClick()
        If e.ClickedItem Is tsCopia Then msEditCopia.PerformClick()
        If e.ClickedItem Is tsIncolla Then msEditIncolla.PerformClick()
        If e.ClickedItem Is tsElimina Then msEditElimina.PerformClick()
        If e.ClickedItem Is tsProperty Then msEditProprietà.PerformClick()

        If e.ClickedItem Is tsStart Then msStart.PerformClick()
        If e.ClickedItem Is tsStop Then msStop.PerformClick()

        If e.ClickedItem Is tsEsci Then msFileEsci.PerformClick()
        If e.ClickedItem Is tsHelp Then msAiutoGuida.PerformClick()

    End Sub

    ''' <summary>
    ''' Shows an error box captioned with the application description.
    ''' </summary>
    Private Sub showError(ByVal s As String)
        MessageBox.Show(s, App.Descrizione, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

#End Region

#Region " aggiunta elementi "

    ''' <summary>
    ''' Created on first use and then reused, so every connection and memory-area dialog works on
    ''' the same instance.
    ''' </summary>
    Private ReadOnly Property modbusSlaveApplication() As ModbusSlaveApplication
        Get
            If mModbusSlaveApplication Is Nothing Then mModbusSlaveApplication = New ModbusSlaveApplication(mLandadorApplication)
            Return mModbusSlaveApplication
        End Get
    End Property

    Private Sub msAddConnessione_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAddConnessione.Click
        Dim f As New ModbusUI.frmConnessioni(modbusSlaveApplication)
        f.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' A memory area dialog needs its owning slave: a selected connection node is used directly, a
    ''' selected memory area node supplies its parent; any other selection shows an error.
    ''' </summary>
    Private Sub msAddDispositivo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAddDispositivo.Click
        If IsNodoConnessione(TV.SelectedNode) Then
            Dim f As New ModbusUI.frmMemoryArea(modbusSlaveApplication, CType(TV.SelectedNode, NodoSlave))
            f.ShowDialog(Me)
        ElseIf IsNodoMemoryArea(TV.SelectedNode) Then
            Dim f As New ModbusUI.frmMemoryArea(modbusSlaveApplication, CType(TV.SelectedNode.Parent, NodoSlave))
            f.ShowDialog(Me)
        Else
            showError(Risorse.TestiCommon.mnuAddDispositivo_Click)
        End If
    End Sub

    Private Sub msAddVariabile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAddVariabileDA.Click
        addVariabile(OpcType.DA)
    End Sub

    Private Sub msAddVariabileAE_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAddVariabileAE.Click
        addVariabile(OpcType.EA)
    End Sub

    Private Sub msAddVariabileUA_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAddVariabileUA.Click
        addVariabile(OpcType.UA)
    End Sub

    ''' <summary>
    ''' Works out which memory area the new variable belongs to before opening the variable dialog
    ''' for the given OPC type.
    ''' </summary>
    Private Sub addVariabile(ByVal tipoOpc As OpcType)
        If TV.SelectedNode Is Nothing Then
            showError(Risorse.TestiCommon.mnuAddDispositivo_Click)
            Exit Sub
        End If

        Dim memArea As Modbus.MemoryArea
        ' A connection node is accepted only when it has exactly one memory area, because
        ' otherwise the target area would be ambiguous; zero or several areas each get their own
        ' message.
        If IsNodoConnessione(TV.SelectedNode) Then
            If TV.SelectedNode.Nodes.Count = 0 Then
                showError(Risorse.TestiLoc.mnuAddVariabile_Click)
                Exit Sub
            ElseIf TV.SelectedNode.Nodes.Count = 1 Then
                memArea = CType(TV.SelectedNode.Nodes(0), NodoMemoryArea).MemoryArea
            Else
                showError(Risorse.TestiLoc.mnuAddVariabile_Click2)
                Exit Sub
            End If

        Else
            ' Any selected node that is not a connection is cast as a memory area node.
            memArea = (CType(TV.SelectedNode, NodoMemoryArea)).MemoryArea
        End If

        Dim f As New frmVariabili(mLandadorApplication, memArea, tipoOpc)
        f.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Opens the mapping dialog for the selected connection's first memory area, or for the
    ''' selected memory area and its parent slave.
    ''' </summary>
    Private Sub msAddVariabili_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAddVariabili.Click, tsVariabili.Click
        Dim selectedNode As System.Windows.Forms.TreeNode = TV.SelectedNode
        If selectedNode Is Nothing Then Exit Sub

        Dim f As frmMapping
        If IsNodoConnessione(selectedNode) Then
            f = New frmMapping(mLandadorApplication, CType(selectedNode, NodoSlave), CType(selectedNode.Nodes(0), NodoMemoryArea))
        Else
            f = New frmMapping(mLandadorApplication, CType(selectedNode.Parent, NodoSlave), CType(selectedNode, NodoMemoryArea))
        End If

        ' The project's last mapping setting is handed to the dialog when there is one, and
        ' whatever setting the dialog ends with is stored back, so choices carry over to the next
        ' time.
        If mLandadorApplication.Progetto.MappingSetting IsNot Nothing Then f.Setting = mLandadorApplication.Progetto.MappingSetting
        f.ShowDialog(Me)
        mLandadorApplication.Progetto.MappingSetting = f.Setting

        ' The grids and the edit menu are refreshed after the dialog, because mapping may have
        ' changed the variables shown.
        AggiornaGrids(True)
        aggiornaMenuEdit()
    End Sub

#End Region

#Region " opc "

    ''' <summary>
    ''' Builds the client window object only if none is open, passing it the project's DA and AE
    ''' server lists and OPC settings, so a second click just shows the same window.
    ''' </summary>
    Private Sub msAddOPC_DA_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAddOPC_DA.Click, tsOPC.Click
        If mOPCClientGUI Is Nothing Then
            With mLandadorApplication.Progetto
                mOPCClientGUI = New OPCClientGUI(mLandadorApplication.FileLogClientOPC, .SettingsLogOPC, .SettingsFinestraOPC, mLandadorApplication.Setting.Language, .OpzioniProgetto.DateTimeFormat, .ServersDA, .ServersAE)
                mOPCClientGUI.SynchronizingObject = Me
                ' Set from whether the driver is running when the window is created.
                mOPCClientGUI.NoChanges = mLandadorApplication.DriverAvviato
            End With
        End If
        mOPCClientGUI.ShowForm()
    End Sub

    ''' <summary>
    ''' When the client window goes away its log and window settings are copied into both the
    ''' project and the application settings, so new projects start from them too.
    ''' </summary>
    Private Sub mOPCClientGUI_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles mOPCClientGUI.Disposed
        With mOPCClientGUI.Setting
            mLandadorApplication.Progetto.SettingsLogOPC = .SettingsLog
            mLandadorApplication.Progetto.SettingsFinestraOPC = .SettingsFinestra

            mLandadorApplication.Setting.SettingsLogOPC = .SettingsLog
            mLandadorApplication.Setting.SettingsFinestraOPC = .SettingsFinestra
        End With

        ' While the driver is stopped, OPC connections are dropped; if the client reported
        ' changes, the mappings are checked again, the grids redrawn and the project marked as
        ' modified.
        If Not mLandadorApplication.DriverAvviato Then
            mLandadorApplication.Progetto.DisconnectOPC()
            If mOPCClientGUI.Modificato Then
                mLandadorApplication.Progetto.CheckMappings()
                AggiornaGrids(True)
                mLandadorApplication.Modificato = True
            End If
        End If

        ' Cleared so the next OPC click builds a new client window.
        mOPCClientGUI = Nothing
    End Sub


    Private Sub msAddOPC_UA_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAddOPC_UA.Click, tsOPC_UA.Click
        mLandadorApplication.ClientInstance.ShowForm()
    End Sub

    Private Sub msAiutoAbout_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msAiutoAbout.Click
        ShowAbout(0)
    End Sub

#End Region

#Region " file "

    ''' <summary>
    ''' Turns the semicolon-separated extension list into a dialog filter: ".o2m" gives "File o2m
    ''' (*.o2m)|*.o2m|", and the final pipe is then cut off.
    ''' </summary>
    Private Function getExtensionFilter() As String
        Dim tmpString As String = ".o2m"

        Dim s() As String = tmpString.Split(";"c)

        Dim r As String = String.Empty
        For i As Integer = 0 To s.Length - 1
            r &= "File " & s(i).Substring(1) & " (*" & s(i) & ")|*" & s(i) & "|"
        Next
        r = r.Substring(0, r.Length - 1)
        Return r
    End Function

    Private Sub msFileApri_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msFileApri.Click
        Dim fd As New OpenFileDialog
        fd.Filter = getExtensionFilter
        fd.Multiselect = False
        fd.FilterIndex = 2
        fd.RestoreDirectory = True

        If fd.ShowDialog() = DialogResult.OK Then
            fileApri(fd.FileName)
        End If
        fd = Nothing
    End Sub

    Private Sub msFileImporta_Click(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub msFileEsporta_Click(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

#Region " nuovo progetto "

    ''' <summary>
    ''' Resets to an empty project after the user has had the chance to save; returns without doing
    ''' anything if the user cancels.
    ''' </summary>
    Private Sub fileNuovo()
        If Not checkModificato() Then Exit Sub
        With mLandadorApplication
            ' Connections are dropped and the client windows closed before the project they belong
            ' to is replaced.
            .Progetto.DisconnectAll()
            mOPCClientGUI?.Dispose()
            .ClientInstance.HideForm()

            mNomeFile = NO_NAME

            ' Mono keeps a cleared tree's selected node, so the grids would go on showing its area.
            TV.SelectedNode = Nothing
            TV.Nodes.Clear()
            AggiornaGrids(False)

            .Progetto.ServersDA.Clear()
            .Progetto.ServersAE.Clear()

            ' Every mapping is disposed before the dictionary is cleared.
            For Each m As Mapping.Mapping In .Progetto.DictionaryVars.Values
                m.Dispose()
            Next
            .Progetto.DictionaryVars.Clear()

            ' The new project takes its OPC settings from the application settings, and its UA
            ' part is handed to the UA client together with that client's log and window settings.
            .Progetto = New Driver.Project

            .ClientInstance.Project = .Progetto.ProjectUA

            .Progetto.SettingsLogOPC = .Setting.SettingsLogOPC
            .Progetto.SettingsFinestraOPC = .Setting.SettingsFinestraOPC
            .Progetto.ProjectUA.SettingsLog = .ClientInstance.Setting.SettingsLog
            .Progetto.ProjectUA.SettingsFinestra = .ClientInstance.Setting.SettingsFinestra

            ' The blank project starts unmodified, so closing or opening right after does not
            ' prompt to save.
            .Modificato = False
        End With
        updateTV()
    End Sub

#End Region

#Region " salva progetto "

    ''' <summary>
    ''' Asks for a file name, starting in the current file's folder when there is one; on OK the
    ''' name becomes the current file name before saving, and on cancel nothing is saved and False
    ''' is returned.
    ''' </summary>
    Private Function fileSalvaConNome() As Boolean
        With New SaveFileDialog
            .Filter = getExtensionFilter()
            .FilterIndex = 2
            .RestoreDirectory = True
            If mNomeFile <> NO_NAME Then .InitialDirectory = Path.GetDirectoryName(mNomeFile)

            If .ShowDialog() = DialogResult.OK Then
                mNomeFile = .FileName
                Return fileSalva(mNomeFile)
            Else
                Return False
            End If
        End With
    End Function

    ''' <summary>
    ''' An unnamed project goes through Save As; otherwise it is saved under its current name.
    ''' </summary>
    Private Function fileSalva() As Boolean
        Return If(mNomeFile = NO_NAME, fileSalvaConNome, fileSalva(mNomeFile))
    End Function

    ''' <summary>
    ''' The live DA and AE server lists are turned into their settings form just before saving, so
    ''' the file stores the servers as they are now.
    ''' </summary>
    Private Function fileSalva(ByVal nomeFile As String) As Boolean
        Try
            With mLandadorApplication.Progetto
                .SettingsServersDA.Clear()
                .SettingsServersDA.AddRange(Landador.OPC.OPCClientGUI.SaveServersDA(.ServersDA))


                .SettingsServersAE.Clear()
                .SettingsServersAE.AddRange(Landador.OPC.OPCClientGUI.SaveServersAE(.ServersAE))

                .Save(nomeFile)
            End With

            mLandadorApplication.Modificato = False
            aggiornaFileRecenti(nomeFile)
        Catch e As Exception
            mLandadorApplication.Logger.WriteException(e.ToString, True)
            showError(Risorse.TestiCommon.ErrorWriteFile)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Returns True when it is fine to go on: nothing is modified, the user chose to save and the
    ''' save worked, or the user gave an answer other than Yes or Cancel; Cancel stops the caller.
    ''' </summary>
    Private Function checkModificato() As Boolean
        If Not mLandadorApplication.Modificato Then Return True

        Select Case MsgBox(Risorse.TestiCommon.strModifiche, CType(MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Information, MsgBoxStyle), Risorse.TestiCommon.strModifiche2)
            Case MsgBoxResult.Yes
                Return fileSalva()
            Case MsgBoxResult.Cancel
                Return False
        End Select

        Return True
    End Function

#End Region

#Region " apri progetto "

    Private Sub fileApri(ByVal f As String)
        If Not checkModificato() Then Exit Sub

        ' The question has already been asked here, so the flag is cleared to keep fileNuovo from
        ' asking it a second time.
        mLandadorApplication.Modificato = False
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        fileNuovo()

        ' Lets the window redraw with the cleared tree before the file is read.
        System.Windows.Forms.Application.DoEvents()

        ' If the file cannot be read, the project is reset again so no partly loaded state
        ' remains.
        If Not leggiFileConfigurazione(f) Then
            mLandadorApplication.Modificato = False
            fileNuovo()
        End If


        updateTV()
        Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Replaces the project with the one restored from the file and gives its UA part to the UA
    ''' client; returns False after logging and showing the error if anything throws.
    ''' </summary>
    Private Function leggiFileConfigurazione(ByVal nomeFile As String) As Boolean

        With mLandadorApplication
            Try
                .Progetto = Landador.Driver.Project.Restore(nomeFile)

                .ClientInstance.Project = .Progetto.ProjectUA

                ' The UA client's log and window settings are replaced only when the file holds
                ' them, otherwise the client keeps its current ones.
                If .Progetto.ProjectUA.SettingsLog IsNot Nothing Then .ClientInstance.Setting.SettingsLog = .Progetto.ProjectUA.SettingsLog

                If .Progetto.ProjectUA.SettingsFinestra IsNot Nothing Then .ClientInstance.Setting.SettingsFinestra = .Progetto.ProjectUA.SettingsFinestra

                mNomeFile = nomeFile

                .Modificato = False
                aggiornaFileRecenti(nomeFile)
                .Logger.WriteInfo(Risorse.TestiCommon.ProjectLoad.FormatWith(nomeFile), True)
            Catch ex As Exception
                .Logger.WriteError(ex.ToString, True)
                showError(Risorse.TestiCommon.ErrorReadFile)
                Return False
            End Try

            Return True
        End With
    End Function

#End Region

#End Region

#Region " modifica "

    ''' <summary>
    ''' Acts on whichever control has focus: the tree opens the selected node's properties, the grid
    ''' the properties of the top selected row.
    ''' </summary>
    Private Sub msEditProprietà_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msEditProprietà.Click
        If ActiveControl Is TV Then
            TV_Proprietà()
        ElseIf ActiveControl Is grdVariabili Then
            varPropertyFromRow(grdVariabili.Selection.TopRow)
        End If
    End Sub

    ''' <summary>
    ''' With the tree focused, a memory area node removes that area and any other node is treated as
    ''' a slave; with the grid focused, every selected variable is removed; errors are only logged.
    ''' </summary>
    Private Sub msEditElimina_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msEditElimina.Click
        Try

            If ActiveControl Is TV Then
                Dim selectedNode As System.Windows.Forms.TreeNode = TV.SelectedNode
                If selectedNode Is Nothing Then Exit Sub

                If IsNodoMemoryArea(selectedNode) Then
                    eliminaMemoryArea(CType(selectedNode, NodoMemoryArea))
                    mLandadorApplication.Modificato = True
                Else
                    eliminaSlave(CType(selectedNode, NodoSlave))
                    mLandadorApplication.Modificato = True
                End If
                AggiornaGrids(True)
            ElseIf ActiveControl Is grdVariabili Then
                With grdVariabili.Selection
                    If .IsValid Then
                        ' Rows are visited from the bottom of the selection up, so if a deletion
                        ' takes a row out of the grid the rows still to be visited keep their
                        ' index.
                        For i As Integer = .BottomRow To .TopRow Step -1
                            Dim var As Modbus.Variable = CType(grdVariabili.Rows(i).DataSource, Modbus.Variable)
                            eliminaVariabile(var)
                        Next
                    End If
                End With

                AggiornaGrids(True)
                mLandadorApplication.Modificato = True
            End If
        Catch ex As Exception
            mLandadorApplication.Logger.WriteException(ex.ToString, True)
        End Try
    End Sub

    Private Sub msEditCopia_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msEditCopia.Click
        mAppunti.Clear()
        aggiornaMenuEdit()
    End Sub

    ''' <summary>
    ''' Runs only with a valid grid selection, doing Copy first and then Delete through the menu
    ''' items.
    ''' </summary>
    Private Sub msEditTaglia_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msEditTaglia.Click
        If grdVariabili.Selection.IsValid Then
            msEditCopia.PerformClick()
            msEditElimina.PerformClick()
        End If
    End Sub

    Private Sub msEditIncolla_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msEditIncolla.Click
        If mAppunti.Count = 0 OrElse TV.SelectedNode Is Nothing Then Exit Sub
        mLandadorApplication.Modificato = True
    End Sub

#End Region

#Region " cancella memory area "

    ''' <summary>
    ''' Removes the area's variables, then the area from its slave, then its tree node.
    ''' </summary>
    Private Sub eliminaMemoryArea(ByVal nodo As NodoMemoryArea)
        'cancello le variabili
        For i As Integer = 0 To nodo.MemoryArea.Variables.Count - 1
            ' The pass count is read once before the loop and item 0 is taken on each pass, so
            ' each pass handles whichever variable is now first in the list.
            eliminaVariabile(nodo.MemoryArea.Variables(0))
        Next

        'cancello la memory area
        nodo.MemoryArea.ModbusSlave.MemoryAreas.Remove(nodo.MemoryArea)

        'cancello il nodo
        CType(nodo, System.Windows.Forms.TreeNode).Remove()
    End Sub

#End Region

End Class
End Namespace
