' Hosts the main window's logic for the project tree, the variables grid and the gateway
' lifecycle. Selecting a tree node calls AggiornaGrids, which refills the shared mVariables list
' from the chosen memory area and resets bsVariable. The grid then shows each variable's OPC
' source through GetUnboundValue, which reads the mapping stored in Progetto.DictionaryVars.
' DriverAvviato is the shared run flag: start and stop set it, and aggiornaMenu reads it to lock
' or unlock every editing command. Load runs loadMenuIcons, init and rendering before a project is
' opened, and closing writes the window and menu state back to the settings file.
#Region " Imports "
Imports Landador.Utility
Imports Landador.ModbusUI
Imports Landador.Modbus
Imports Landador.Mapping
Imports Landador.LandadorConstants
imports C1.Win.C1FlexGrid
imports Landador.Risorse
imports Landador.OPC
Imports Landador.OPCUA

#End Region

Namespace Finestre
Partial Class frmMain
	Inherits System.Windows.Forms.Form
	Implements ModbusUI.IModbusSlaveForm, ILandadorFormMain

#Region " Methods "

	''' <summary>
	''' Removes the variable everywhere it is referenced: its mapping is taken out of
	''' Progetto.Mappings before being disposed, then the dictionary entry and the memory area's
	''' list entry are dropped. The indexer lookup requires that the variable already has an entry
	''' in DictionaryVars.
	''' </summary>
	Private Sub eliminaVariabile(ByVal var As Modbus.Variable)
		With mLandadorApplication.Progetto
			Dim m As Mapping.Mapping = .DictionaryVars(var)

			.Mappings.Remove(m)
			m.Dispose()
			.DictionaryVars.Remove(var)
			var.MemoryArea.Variables.Remove(var)
		End With
	End Sub

	''' <summary>
	''' The loop runs Nodes.Count times, with the count read once at the start, and always passes
	''' the first child. It therefore relies on each eliminaMemoryArea call removing that child from
	''' nodo.Nodes. The slave is removed from the project by name, and only then is its tree node
	''' removed.
	''' </summary>
	Private Sub eliminaSlave(ByVal nodo As ModbusUI.NodoSlave)
		Dim n As Integer

		For n = 0 To nodo.Nodes.Count - 1
			eliminaMemoryArea(nodo.Nodes(0))
		Next
		mLandadorApplication.Progetto.Slaves.Remove(nodo.Slave.Name)
		nodo.Remove()
	End Sub

	''' <summary>
	''' Connections are opened only after logging and the license check. DriverAvviato and NoChanges
	''' are set before the menus and grid are refreshed, so aggiornaMenu sees the running state and
	''' disables every add/open command.
	''' </summary>
	Private Sub msStart_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msStart.Click
		Cursor.Current = Cursors.WaitCursor
		With mLandadorApplication
			.Logger.WriteInfo(TestiCommon.strOPCServer2 & Configurazione.App.VersioneConRevisione, True)
			.License.LicenseControl(True)
			.Progetto.ConnectAll()
			.DriverAvviato = True
			.ClientInstance.NoChanges = True
			If mOPCClientGUI IsNot Nothing Then
				mOPCClientGUI.NoChanges = True
			End If
		End With
		aggiornaMenu()
		AggiornaGrids()
		Cursor.Current = Cursors.Default
	End Sub

	''' <summary>
	''' Shares StopRunning with external callers, so both paths restore the menus the same way.
	''' </summary>
	Private Sub msStop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles msStop.Click
    StopRunning()
  End Sub

  ''' <summary>
  ''' Public through ILandadorFormMain so callers outside this form can stop the gateway.
  ''' DriverAvviato is cleared before DisconnectAll, and editing is unlocked only after the
  ''' disconnect.
  ''' </summary>
  Public Sub StopRunning() Implements ILandadorFormMain.StopRunning
    Cursor.Current = Cursors.WaitCursor
    With mLandadorApplication
      .License.LicenseControl(False)
      .Logger.WriteInfo(TestiCommon.strOPCServer4, True)
      .DriverAvviato = False
      .Progetto.DisconnectAll()
      .ClientInstance.NoChanges = False
      If mOPCClientGUI IsNot Nothing Then
        mOPCClientGUI.NoChanges = False
      End If
    End With

    ' DriverAvviato is already False here, so aggiornaMenu re-enables the editing commands.
    aggiornaMenu()
    AggiornaGrids()
    Cursor.Current = Cursors.Default
  End Sub
#End Region


#Region " Treeview "

	''' <summary>
	''' Compares the exact runtime type, so a subclass of NodoSlave returns False; Nothing also
	''' returns False.
	''' </summary>
	Function IsNodoConnessione(ByVal n As TreeNode) As Boolean
		Return (n IsNot Nothing) AndAlso (n.GetType Is GetType(NodoSlave))
	End Function

	Function IsNodoMemoryArea(ByVal n As TreeNode) As Boolean
		Return (n IsNot Nothing) AndAlso (n.GetType Is GetType(NodoMemoryArea))
	End Function

	''' <summary>
	''' Rebuilds the whole tree from Progetto.Slaves, one NodoSlave per slave with one
	''' NodoMemoryArea child per area. BeginUpdate/EndUpdate suppress repainting while nodes are
	''' added. Setting SelectedNode raises AfterSelect, which refreshes the grid. Example: if the
	''' first slave has two areas, its first area is selected; a slave with no areas is selected
	''' itself.
	''' </summary>
	Private Sub updateTV()
		Dim sl As Modbus.ModbusSlave
		Dim ma As Modbus.MemoryArea
		Dim nSlave As NodoSlave
		Dim nodoMA As NodoMemoryArea

		With TV
			.BeginUpdate()
			.Nodes.Clear()

			For Each sl In mLandadorApplication.Progetto.Slaves
				nSlave = New NodoSlave(Me, sl)
				nSlave.Logger = mLandadorApplication.Logger
				.Nodes.Add(nSlave)

				For Each ma In sl.MemoryAreas
					nodoMA = New NodoMemoryArea(ma)
					nSlave.Nodes.Add(nodoMA)
				Next
			Next
			.EndUpdate()
			.ExpandAll()
			If .Nodes.Count > 0 Then
				If .Nodes(0).Nodes.Count > 0 Then
					.SelectedNode = .Nodes(0).Nodes(0)
				Else
					.SelectedNode = .Nodes(0)
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Any selected node that is not a NodoSlave is treated as a NodoMemoryArea whose parent is a
	''' NodoSlave. Both CType calls throw InvalidCastException if the tree holds another node type.
	''' </summary>
	Private Sub TV_Proprietà()
		Dim n As TreeNode = TV.SelectedNode

		If n IsNot Nothing Then
			If IsNodoConnessione(n) Then
			Dim f As New frmConnessioni(modbusSlaveApplication, CType(n, NodoSlave))

			f.ShowDialog(Me)
		Else
			Dim f As New frmMemoryArea(modbusSlaveApplication, CType(n.Parent, NodoSlave), CType(n, NodoMemoryArea))

			f.ShowDialog(Me)
			End If
		End If
	End Sub

	Private Sub TV_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TV.AfterSelect
		AggiornaGrids()
		aggiornaMenuEdit()
	End Sub

	Private Sub TV_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles TV.DoubleClick
		TV_Proprietà()
	End Sub

  ''' <summary>
  ''' Stores the click count for BeforeCollapse/BeforeExpand. A right click selects the node under
  ''' the pointer, so the context menu acts on that node rather than on the previous selection.
  ''' </summary>
  Private Sub tv_MouseDown(sender As Object, e As MouseEventArgs) Handles TV.MouseDown
    mClicks = e.Clicks
    ActiveControl = TV
    If TV.Nodes.Count = 0 Then Exit Sub

    If e.Button = MouseButtons.Right Then
      Dim loc As Point
      loc.X = e.X
      loc.Y = e.Y
      Dim tn As TreeNode = TV.GetNodeAt(loc)

      If tn IsNot Nothing Then
        TV.SelectedNode = tn
      End If
    End If

  End Sub

  ''' <summary>
  ''' A double click normally toggles expansion; when mClicks is 2 the toggle is cancelled so the
  ''' double click only opens properties. Resetting to 0 blocks just that one toggle.
  ''' </summary>
  Private Sub tv_BeforeCollapse(sender As Object, e As TreeViewCancelEventArgs) Handles TV.BeforeCollapse
    If mClicks = 2 Then
      mClicks = 0
      e.Cancel = True
    End If
  End Sub

  Private Sub tv_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles TV.BeforeExpand
    If mClicks = 2 Then
      mClicks = 0
      e.Cancel = True
    End If
  End Sub
#End Region

#Region " Variables Grid "

	''' <summary>
	''' bsVariable is re-pointed at mVariables on every call. The list is refilled only when the
	''' selected memory area changes or forceUpdate is True, so repeated calls for the same node
	''' keep the current order. Refilling restores the memory area's own order. Any other node, or
	''' no selection, empties the grid and detaches ctlMA. ResetBindings(False) makes the grid
	''' reread values without rebuilding its columns.
	''' </summary>
	Public Sub AggiornaGrids(Optional ByVal forceUpdate As Boolean = False)
		Dim nodo As TreeNode = TV.SelectedNode

		bsVariable.DataSource = mVariables

		If IsNodoMemoryArea(nodo) Then
			If (ctlMA.NodoMemoryArea IsNot nodo) OrElse forceUpdate Then
				ctlMA.NodoMemoryArea = CType(nodo, NodoMemoryArea)
				mVariables.Clear()
				mVariables.AddRange(CType(nodo, NodoMemoryArea).MemoryArea.Variables)
			End If
		Else
			ctlMA.NodoMemoryArea = Nothing
			mVariables.Clear()
		End If

		bsVariable.ResetBindings(False)
	End Sub

  ''' <summary>
  ''' A right click moves the current cell to the clicked data row only when that row is outside the
  ''' current selection, so a multi-row selection survives for the context menu. Header rows (below
  ''' Rows.Fixed) are ignored.
  ''' </summary>
  Private Sub grdVariabili_MouseDown(sender As Object, e As MouseEventArgs) Handles grdVariabili.MouseDown
    Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)

    If e.Button = MouseButtons.Right Then

      With grid
        .Focus()

        Dim ht As HitTestInfo = .HitTest(e.X, e.Y)

        If ht.Row >= .Rows.Fixed Then
          If Not .Selection.ContainsRow(ht.Row) Then
            .Col = ht.Column
            .Row = ht.Row
          End If
        End If
      End With
    End If
  End Sub

  ''' <summary>
  ''' Cancels the grid's default double-click behaviour on data cells and opens the variable's
  ''' property dialog instead.
  ''' </summary>
  Private Sub grdVariabili_BeforeDoubleClick(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs) Handles grdVariabili.BeforeDoubleClick
    Dim grid As C1FlexGrid = CType(sender, C1FlexGrid)
    Dim ht As HitTestInfo = grid.HitTest(e.X, e.Y)

    If ht.Type = HitTestTypeEnum.Cell Then
      e.Cancel = True
      If grid Is grdVariabili Then varPropertyFromRow(ht.Row)
    End If
  End Sub

  ''' <summary>
  ''' Draws the sort arrow on the column the grid reports after sorting.
  ''' </summary>
  Private Sub grdVariabili_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles grdVariabili.AfterSort
    grdVariabili.ShowSortAt(e.Order, e.Col)
  End Sub

  ''' <summary>
  ''' Sorting is done on mVariables with the shared VariableComparer.Default rather than by the
  ''' grid. Each supported column sets the comparer key and jumps to the shared sort label; Name
  ''' falls straight into it. Any other column cancels the sort. mSortingCol is kept so gridShowSort
  ''' can redraw the arrow after later refreshes.
  ''' </summary>
  Private Sub grdVariabili_BeforeSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles grdVariabili.BeforeSort
    mSortingCol = e.Col

    Dim h = VariableComparer.Default

    Select Case CType(e.Col, grdVariabiliCols)
      Case grdVariabiliCols.Indirizzo
        h.SortBy(VariableComparer.ComparerType.TIPO_INDIRIZZO)
        GoTo sort
      Case grdVariabiliCols.TipoDati
        h.SortBy(VariableComparer.ComparerType.TIPO_DATI)
        GoTo sort
      Case grdVariabiliCols.Valore
        h.SortBy(VariableComparer.ComparerType.VALORE)
        GoTo sort
      Case grdVariabiliCols.Name
        h.SortBy(VariableComparer.ComparerType.NOME)
sort:
        mVariables.Sort(VariableComparer.Default)
        grdVariabili.Refresh()
      Case Else
        e.Cancel = True
    End Select
    End Sub

  ''' <summary>
  ''' Redraws the sort arrow from the comparer's current direction. A mSortingCol of 0 draws
  ''' nothing.
  ''' </summary>
  Private Sub gridShowSort()
    If mSortingCol > 0 Then
      If VariableComparer.Default.IsAscending Then
        grdVariabili.ShowSortAt(SortFlags.Ascending, mSortingCol)
      Else
        grdVariabili.ShowSortAt(SortFlags.Descending, mSortingCol)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Fills unbound columns 4–7 with server, group or subscription, item, and connection state,
  ''' taken from the variable's Map1. Variables without a mapping stay blank. The AE and DA types
  ''' are tested explicitly, and anything else is cast as OpcUaMap. Example: for a DA mapping,
  ''' column 4 shows da.Item.Parent.Parent.ServerName and column 6 shows the ItemID.
  ''' </summary>
  Private Sub grdVariabili_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles grdVariabili.GetUnboundValue
    Dim grid As C1FlexGrid = grdVariabili
    If e.Row >= grdVariabili.Rows.Fixed Then
      Dim var As Modbus.Variable = CType(grdVariabili.Rows(e.Row).DataSource, Modbus.Variable)
      If mLandadorApplication.Progetto.DictionaryVars.ContainsKey(var) Then
        Dim mapping As Mapping.Mapping = mLandadorApplication.Progetto.DictionaryVars(var)
        If TypeOf mapping.Map1 Is OpcAeMap Then
          Dim ae As OpcAeMap = CType(mapping.Map1, OpcAeMap)

          Select Case e.Col
            Case 4
              e.Value = ae.Condition.Server.ServerName
            Case 5
              e.Value = ae.Subscription.Name
            Case 6
              e.Value = ae.Condition.UniqueName
            Case 7
              e.Value = ae.ConnectedProperty.ToString()

          End Select

        ElseIf TypeOf mapping.Map1 Is OpcDaMap Then
          Dim da As OpcDaMap = CType(mapping.Map1, OpcDaMap)

          Select Case e.Col
            Case 4
              e.Value = da.Item.Parent.Parent.ServerName
            Case 5
              e.Value = da.Item.Parent.Name
            Case 6
              e.Value = da.Item.ItemID
            Case 7
              e.Value = da.ConnectedProperty.ToString()
          End Select

        Else   ' OpcUa
          Dim da As OpcUaMap = CType(mapping.Map1, OpcUaMap)

          Select Case e.Col
            Case 4
              e.Value = da.Item.Parent.Parent.Name
            Case 5
              e.Value = da.Item.Parent.Name
            Case 6
              e.Value = da.Item.FullName
            Case 7
              e.Value = da.ConnectedProperty.ToString()
          End Select
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Refreshes only when the selected node is the given slave node or one of its memory areas, and
  ''' never while a column is being resized. Refreshes are throttled by mOraUltimoRefreshGrid: with
  ''' the last refresh at 0 ms, calls at 300 ms and 500 ms give only one refresh, at 500 ms.
  ''' </summary>
  Public Sub VariablesUpdate(nodo As NodoSlave) Implements ModbusUI.IModbusSlaveForm.VariablesUpdate
    If TV.SelectedNode IsNot Nothing Then
      If mIsColumnResizing Then Exit Sub
      Dim nodoMA As TreeNode = TV.SelectedNode
      If Object.ReferenceEquals(nodoMA, nodo) OrElse (nodoMA.Parent IsNot Nothing) AndAlso Object.ReferenceEquals(nodoMA.Parent, nodo) Then

        Dim ora As Date = Now
        ' ogni 400 millisecondi aggiorno la grid
        If (ora - mOraUltimoRefreshGrid).TotalMilliseconds > 400 Then
          bsVariable.ResetBindings(False)
          gridShowSort()
          mOraUltimoRefreshGrid = ora
        End If
      End If

    End If
  End Sub

  ''' <summary>
  ''' Clears the flag so VariablesUpdate resumes refreshing once the drag ends.
  ''' </summary>
  Private Sub grdVariabili_AfterResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grdVariabili.AfterResizeColumn
    mIsColumnResizing = False
  End Sub

  ''' <summary>
  ''' Pauses the periodic refreshes in VariablesUpdate while the user drags a column divider.
  ''' </summary>
  Private Sub grdVariabili_BeforeResizeColumn(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles grdVariabili.BeforeResizeColumn
    mIsColumnResizing = True
  End Sub

	''' <summary>
	''' The grid has rows only when a memory area is selected, which is what the NodoMemoryArea cast
	''' relies on. The dialog always opens with OpcType.DA. After it closes, AggiornaGrids(True)
	''' forces a refill so edits appear even though the node is unchanged.
	''' </summary>
	Private Sub varPropertyFromRow(ByVal row As Integer)
		Dim var As Modbus.Variable = CType(grdVariabili.Rows(row).DataSource, Modbus.Variable)
		Dim f As New frmVariabili(mLandadorApplication, CType(TV.SelectedNode, NodoMemoryArea).MemoryArea, var, OpcType.DA)

		f.ShowDialog(Me)
		AggiornaGrids(True)
	End Sub
#End Region


#Region " Methods "
	''' <summary>
	''' Builds the title as " Descrizione - name", using the localized untitled text when mNomeFile
	''' is NO_NAME, and appends "*" while the project has unsaved changes.
	''' </summary>
	Sub SetText() Implements ILandadorFormMain.SetText
		Dim n As String

		If mNomeFile = NO_NAME Then
			n = TestiCommon.SenzaNome
		Else
			n = mNomeFile
		End If
		Text = " " & Configurazione.App.Descrizione & " - " & n

		If mLandadorApplication.Modificato Then
			Text = Text & "*"
		End If
	End Sub

	''' <summary>
	''' With update False (first load), each context-menu item copies text, image and visibility
	''' from its main-menu twin and gets the same Click handler. With update True, only the texts
	''' are recopied. Calling with False again would attach the handlers a second time, so each
	''' command would run twice.
	''' </summary>
	Private Sub loadMenuIcons(Optional ByVal update As Boolean = False)
		TV.ImageKey = "Disconnesso"

		If update Then
			With cmElimina
				.Text = msEditElimina.Text
			End With

			With cmProprietà
				.Text = msEditProprietà.Text
			End With
			With cmConnessione
				.Text = msAddConnessione.Text
			End With
			With cmDispositivo
				.Text = msAddDispositivo.Text
			End With
			With cmVariabileDA
				.Text = msAddVariabileDA.Text
			End With
			With cmVariabileAE
				.Text = msAddVariabileAE.Text
			End With
			With cmVariabileUA
				.Text = msAddVariabileUA.Text
			End With
		Else

			TV.ImageList = MyImageList1.ImageList
			With cmTaglia
				.Text = msEditTaglia.Text
				.Image = msEditTaglia.Image
				.Visible = msEditTaglia.Visible
				AddHandler .Click, AddressOf msEditTaglia_Click
			End With
			tsTaglia.Visible = msEditTaglia.Visible
			With cmCopia
				.Text = msEditCopia.Text
				.Image = msEditCopia.Image
				.Visible = msEditCopia.Visible
				AddHandler .Click, AddressOf msEditCopia_Click
			End With
			tsCopia.Visible = msEditCopia.Visible

			With cmIncolla
				.Text = msEditIncolla.Text
				.Image = msEditIncolla.Image
				.Visible = msEditIncolla.Visible
				AddHandler .Click, AddressOf msEditIncolla_Click
			End With
			tsIncolla.Visible = msEditIncolla.Visible

			With cmElimina
				.Text = msEditElimina.Text
				.Image = msEditElimina.Image
				AddHandler .Click, AddressOf msEditElimina_Click
			End With

			With cmProprietà
				.Text = msEditProprietà.Text
				.Image = msEditProprietà.Image
				AddHandler .Click, AddressOf msEditProprietà_Click
			End With

			With cmConnessione
				.Text = msAddConnessione.Text
				.Image = msAddConnessione.Image
				AddHandler .Click, AddressOf msAddConnessione_Click
			End With
			With cmDispositivo
				.Text = msAddDispositivo.Text
				.Image = msAddDispositivo.Image
				AddHandler .Click, AddressOf msAddDispositivo_Click
			End With
			With cmVariabileDA
				.Text = msAddVariabileDA.Text
				.Image = msAddVariabileDA.Image
				AddHandler .Click, AddressOf msAddVariabile_Click
			End With
			With cmVariabileAE
				.Text = msAddVariabileAE.Text
				.Image = msAddVariabileAE.Image
				AddHandler .Click, AddressOf msAddVariabileAE_Click
			End With
			With cmVariabileUA
				.Text = msAddVariabileUA.Text
				.Image = msAddVariabileUA.Image
				AddHandler .Click, AddressOf msAddVariabileUA_Click
			End With
		End If
	End Sub

	''' <summary>
	''' Switches tool strips to the Office2007 renderer and derives every background from its
	''' toolbar colour. The splitter is drawn 30 units darker than that colour.
	''' </summary>
	Private Sub rendering()
		Dim bkgColor As System.Drawing.Color

		Controlli.Renderer.Utils.SetManagerRenderer(Controlli.Renderer.Utils.RendererType.Office2007)
		bkgColor = CType(ToolStripManager.Renderer, Controlli.Renderer.Office2007Renderer).Toolstrip.BackgroundTop
		Controlli.Drawing.Colors.DarkColor(bkgColor, 15)
		Splitter.BackColor = Controlli.Drawing.Colors.DarkColor(bkgColor, 30)

		With grdVariabili.Styles
			.EmptyArea.BackColor = SystemColors.Window
			.Normal.Border.Color = SystemColors.ControlDark
		End With

		With ctlMA.grd.Styles
			.EmptyArea.BackColor = SystemColors.Window
			.Fixed.BackColor = bkgColor
		End With

		BackColor = bkgColor
		mnuStrip.BackColor = bkgColor
		ss.BackColor = bkgColor
		LogControl.HeaderBackColor = TabControl.SelectedTabColor
	End Sub

	''' <summary>
	''' The cut, copy and paste items are hidden here, after loadMenuIcons has already copied their
	''' visibility. The grid header row is made 20% taller, so a 20-pixel header becomes 24.
	''' </summary>
	Private Sub init()
		Icon = AssemblyVersion.Icon
		NI.Icon = Icon
		MyImageList1.ImageList.Images.Add("AppIcon", Icon)
		slVer.Text = Configurazione.App.VersioneFormattata

		msEditCopia.Visible = False
		msEditIncolla.Visible = False
		msEditTaglia.Visible = False
		TabControl.TabPages.Remove(tpGenerale)

		ctlMA.ModbusSlaveApplication = modbusSlaveApplication

		Dim h As Integer = CInt(grdVariabili.Rows(0).HeightDisplay * 1.2)
		grdVariabili.Rows(0).HeightDisplay = h

		SetText()

		NI.Text = Configurazione.App.Descrizione

		setLanguage(mLandadorApplication.Setting.Language)
	End Sub

  ''' <summary>
  ''' Copies the project's date-time format to the logger and to the application settings, so log
  ''' entries and the status bar use the same format.
  ''' </summary>
  Private Sub UpdateDateTimeFormat() Implements ILandadorFormMain.UpdateDateTimeFormat
    With mLandadorApplication
      .Logger.DateTimeFormat = .Progetto.OpzioniProgetto.DateTimeFormat.DateTimeMs
      .Setting.DateTimeFormat.Index = .Progetto.OpzioniProgetto.DateTimeFormat.Index
    End With
  End Sub
#End Region


#Region " Events "

	''' <summary>
	''' Order matters: menus, icons and colours are set up before settings are applied and a project
	''' is loaded. If "load last project" is set but there are no recent files, both it and reduced
	''' start are switched off, so a new project is created instead. The gateway is started
	''' automatically only when both auto-start and "load last project" are checked.
	''' </summary>
	Private Sub frm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		loadMenuIcons()
		init()
		rendering()
		msFileSep2.Visible = AssemblyVersion.ImportEnabled
		msFileImporta.Visible = AssemblyVersion.ImportEnabled
		msFileEsporta.Visible = AssemblyVersion.ImportEnabled

		With mLandadorApplication.Setting
			FileRecenti = .FileRecenti

			msStrumentiAvvio.Checked = .Avviato
			If .CaricaUltimaConf Then
				If .FileRecenti.Count > 0 Then
					mNomeFile = .FileRecenti(0).ToString()
				Else
					.CaricaUltimaConf = False
					.AvviaRidotto = False
				End If
			End If
			msStrumentiUltimoProgetto.Checked = .CaricaUltimaConf
			msStrumentiRidotto.Checked = .AvviaRidotto
			msStrumentiTopMost.Checked = .TopMost
			MyBase.TopMost = .TopMost
		End With

		' A reduced start moves the window far off-screen and skips the saved layout.
		' mSettingsReaded then stays False, so closing will not overwrite the stored window
		' settings.
		If mLandadorApplication.Setting.AvviaRidotto Then
			Left = -32000
			Top = -32000
			WindowState = FormWindowState.Normal
		Else
			mSettingsReaded = True
			Try
				If mLandadorApplication.Setting.SettingsFinestra IsNot Nothing Then
					Impostazioni = mLandadorApplication.Setting.SettingsFinestra
				Else
					StartPosition = FormStartPosition.WindowsDefaultLocation
					WindowState = FormWindowState.Normal
				End If
			Catch ex As Exception
			End Try
		End If

		If msStrumentiUltimoProgetto.Checked Then
			fileApri(mNomeFile)
		Else
			fileNuovo()
		End If

		If msStrumentiAvvio.Checked AndAlso msStrumentiUltimoProgetto.Checked Then
			msStart.PerformClick()
		End If
	End Sub

	''' <summary>
	''' Closing is cancelled if checkModificato returns False. Otherwise the gateway is stopped
	''' first, so connections close before settings are saved.
	''' </summary>
	Private Sub frm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.FormClosing
		If Not checkModificato() Then
			e.Cancel = True
			Exit Sub
		End If

		If mLandadorApplication.DriverAvviato Then
			msStop.PerformClick()
		End If

		If mOPCClientGUI IsNot Nothing Then
			mOPCClientGUI.Dispose()
		End If

		With mLandadorApplication.Setting
			.SettingsLog = mLandadorApplication.Logger.Impostazioni
			If mSettingsReaded Then
				.SettingsFinestra = Impostazioni
			End If

			.FileRecenti = FileRecenti
			.Avviato = msStrumentiAvvio.Checked
			.CaricaUltimaConf = msStrumentiUltimoProgetto.Checked
			.AvviaRidotto = msStrumentiRidotto.Checked
			.TopMost = msStrumentiTopMost.Checked
			.Save(mLandadorApplication.FileImpostazioni)
		End With
	End Sub

	''' <summary>
	''' Keeps both panes above their minimum widths: the tab side first, then the tree side.
	''' </summary>
	Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
		If TabControl.Width < Splitter.MinExtra Then
			Splitter.SplitPosition = Me.Width - Splitter.MinExtra
		End If

		If TV.Width < Splitter.MinSize Then
			Splitter.SplitPosition = Splitter.MinSize
		End If
	End Sub

	''' <summary>
	''' Uses the configured time and date formats when settings exist, and falls back to the
	''' system's long time and short date otherwise.
	''' </summary>
	Private Sub updateDataOra()
		If mLandadorApplication.Setting IsNot Nothing Then
			With mLandadorApplication.Setting.DateTimeFormat
				slOra.Text = Now.ToString(.Time)
				slData.Text = Now.ToString(.Date)
			End With
		Else
			slOra.Text = Now.ToLongTimeString
			slData.Text = Now.ToShortDateString
		End If
	End Sub

	Private Sub Timer1Secondo_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1Secondo.Tick
		updateDataOra()
	End Sub

	''' <summary>
	''' Every start, open and add command is enabled exactly when the driver is stopped. Edit-menu
	''' state is then recomputed separately.
	''' </summary>
	Private Sub aggiornaMenu()
		With mLandadorApplication
			msStart.Visible = Not .DriverAvviato
			msStop.Visible = .DriverAvviato
			tsStart.Enabled = Not .DriverAvviato
			tsStop.Enabled = .DriverAvviato
			msFileNuovo.Enabled = Not .DriverAvviato
			msFileApri.Enabled = Not .DriverAvviato
			msFileProgettiRecenti.Enabled = Not .DriverAvviato
			tsNuovo.Enabled = Not .DriverAvviato
			tsApri.Enabled = Not .DriverAvviato
			tsConnessione.Enabled = Not .DriverAvviato
			tsDispositivo.Enabled = Not .DriverAvviato
			cmConnessione.Enabled = Not .DriverAvviato
			cmDispositivo.Enabled = Not .DriverAvviato
			tsVariabileDA.Enabled = Not .DriverAvviato
			cmVariabileDA.Enabled = Not .DriverAvviato
			cmVariabileAE.Enabled = Not .DriverAvviato
			cmVariabileUA.Enabled = Not .DriverAvviato
			msAddConnessione.Enabled = Not .DriverAvviato
			msAddDispositivo.Enabled = Not .DriverAvviato
			msAddVariabileDA.Enabled = Not .DriverAvviato
			msAddVariabileAE.Enabled = Not .DriverAvviato
			msAddVariabileUA.Enabled = Not .DriverAvviato
		End With

		aggiornaMenuEdit()
	End Sub

#End Region

End Class
End Namespace
