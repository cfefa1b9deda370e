' Connects the tree of DA servers, groups and items, the DA item grid and the AE event and
' condition grids to their context menus, and switches the interface language. DA server tree
' nodes listen to their server's events and pass connection changes, errors, log messages and
' shutdown requests to the form's logger and ShowError. Grid refreshes go through updateGrid,
' which stays idle while mIsResizeColumn is set or mRefreshGridEnabled is False. Sorting relies on
' the shared GridItem.ComparaGridItem.Default comparer: BeforeSort updates it, and gridShowSort
' reads it back to draw the sort glyph. setLanguage changes culture and help file, then reapplies
' icons, captions and title.
Imports System.Globalization
Imports System.Runtime.InteropServices

Imports Landador.Extensions
Imports Landador.OPC.Common
Imports Landador.Utils
Imports Landador.OPC
Imports Landador.OPC.AE
Imports Landador.OPC.DA
Imports Landador.Risorse

Partial Class frmClientOPC
  Inherits Form

  ''' <summary>
  ''' Logs an exception through the client logger and, unless showTab is False, moves the tab
  ''' control to index 5. A non-empty msg gets ": " appended, so "Item1 - AsyncWrite" becomes the
  ''' prefix "Item1 - AsyncWrite: ". An empty msg leaves only the code and exception text. ex must
  ''' not be Nothing, because ToString is called on it first.
  ''' </summary>
  Sub ShowError(ByVal msg As String, ByVal ex As Exception, Optional showTab As Boolean = True)
    If (String.IsNullOrEmpty(msg) = False) Then
      msg &= ": "
    End If
    Dim eStr As String = ex.ToString

    ' The test is an exact type match, so an exception derived from OPCException or COMException
    ' is logged through the last branch, without the hex error code.
    If (ex.GetType Is GetType(OPC.OPCException)) Then
      ' OPC and COM errors put their ErrorCode, in the hex form UtilityOPC.IntegerToHex gives, in
      ' parentheses ahead of the full exception text.
      mOPCClientGUI.Logger.WriteError(msg & "(" & UtilityOPC.IntegerToHex(CType(ex, OPCException).ErrorCode) & ") - " & eStr, True)
    ElseIf (ex.GetType Is GetType(Runtime.InteropServices.COMException)) Then
      mOPCClientGUI.Logger.WriteError(msg & "(" & UtilityOPC.IntegerToHex(CType(ex, Runtime.InteropServices.COMException).ErrorCode) & ") - " & eStr, True)
    Else
      mOPCClientGUI.Logger.WriteError(msg & eStr, True)
    End If
    If showTab Then
      TabControl.SelectedIndex = 5
    End If
  End Sub

  ''' <summary>
  ''' Tree node for one DA server. Text shows the ProgID, Name holds the server ID string so the
  ''' node can be found by key, and the icon follows the connection state. mServer is WithEvents, so
  ''' the Handles clauses below attach the four server handlers when the field is assigned.
  ''' </summary>
  <System.Reflection.Obfuscation(Exclude:=True)>
  Public Class NodoServerDA
    Inherits TreeNode
    Private WithEvents mServer As DA.OPCServerDA
    Private ReadOnly mOPCClientGUI As OPC.OPCClientGUI

    Sub New(server As DA.OPCServerDA, opcClient As OPC.OPCClientGUI)
      mOPCClientGUI = opcClient
      mServer = server
      Me.Text = server.ServerNameProgID
      Me.Name = server.ID.ToString
      ' The constructor reads the current Connected value once; after that the icon changes only
      ' when ConnectedChanged fires.
      upadateImage(mServer.Connected)
    End Sub

    ''' <summary>
    ''' The handlers call this first. Once there is no client GUI or main form, it detaches
    ''' ConnectedChanged, Error, Log and ShutdownRequested and returns False, so a server that outlives the window
    ''' stops updating it.
    ''' </summary>
    Private Function checkGUI() As Boolean
      If (mOPCClientGUI Is Nothing) OrElse (mOPCClientGUI.FormMain Is Nothing) Then
        RemoveHandler mServer.ConnectedChanged, AddressOf mServer_ConnectedChanged
        RemoveHandler mServer.Error, AddressOf mServer_Error
        RemoveHandler mServer.Log, AddressOf mServer_Log
        RemoveHandler mServer.ShutdownRequested, AddressOf mServer_ShutdownRequested
        Return False
      Else
        Return True
      End If
    End Function

    ''' <summary>
    ''' Sets index 3 when connected and 2 when not, on both ImageIndex and SelectedImageIndex, so
    ''' the icon stays the same while the node is selected.
    ''' </summary>
    Private Sub upadateImage(connected As Boolean)
      If connected Then
        Me.SelectedImageIndex = 3
        Me.ImageIndex = 3
      Else
        Me.SelectedImageIndex = 2
        Me.ImageIndex = 2
      End If
    End Sub

    Public ReadOnly Property Server As DA.OPCServerDA
      Get
        Return mServer
      End Get
    End Property

    Private Sub mServer_ConnectedChanged(sender As Object, e As ConnectedChangedEventArgs) Handles mServer.ConnectedChanged
      If checkGUI() Then
        ' Uses the state carried by the event rather than reading mServer again.
        upadateImage(e.Connected)
      End If
    End Sub

    Private Sub mServer_Error(sender As Object, e As System.IO.ErrorEventArgs) Handles mServer.Error
      If checkGUI() Then
        ' Passes an empty message, so ShowError logs only the exception and its code, and True
        ' moves the tab control as well.
        mOPCClientGUI.FormMain.ShowError(String.Empty, e.GetException, True)
      End If
    End Sub

    Private Sub mServer_ShutdownRequested(sender As Object, e As ShutdownRequestEventArgs) Handles mServer.ShutdownRequested
      If checkGUI() Then
        ' Reads the ProgID from the sender, which must be an OPCServerDA for the cast to work. The
        ' server's reason is logged before Disconnect, which runs on the same object through the
        ' Server property.
        mOPCClientGUI.Logger.WriteInfo("Shutdown Server " & CType(sender, OPCServerDA).ServerNameProgID & ": " & e.ShutdownReason, True)
        Server.Disconnect()
      End If
    End Sub

    Private Sub mServer_Log(sender As Object, e As LogEventArgs) Handles mServer.Log
      If checkGUI() Then
        ' Forwards the server's message and its type to the logger unchanged.
        mOPCClientGUI.Logger.Write(e.Message, e.Type, True)
      End If
    End Sub

  End Class

  <System.Reflection.Obfuscation(Exclude:=True)>
  Partial Public Class NodoServerAE
    Inherits TreeNode

    ''' <summary>
    ''' Holds the AE server WithEvents so that handler methods can attach to it with Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents mServer As AE.OPCServerAE
    Private ReadOnly mOPCClientGUI As OPC.OPCClientGUI
  End Class

  ''' <summary>
  ''' Builds the tree context menu for the selected node and cancels the menu when no node is
  ''' selected. For an item, Refresh is hidden and both reads are shown. For a group, all three are
  ''' shown and Refresh is enabled only when the group status is Started. For a DA server, all three
  ''' are hidden. Other node types leave these entries as they are.
  ''' </summary>
  Private Sub cmsTV_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsTV.Opening
    Dim node As TreeNode = Me.getSelectedNode
    If node Is Nothing Then
      e.Cancel = True
      Exit Sub
    End If
    Select Case Me.getTipoNodo(node)
      Case TipoNodo.Item
        cmsTVRefresh.Visible = False
        cmsTVAsyncRead.Visible = True
        cmsTVSyncRead.Visible = True
        ' Both read entries are enabled whenever the item status is not zero.
        cmsTVAsyncRead.Enabled = CType(node, NodoItem).Item.Status <> 0
        cmsTVSyncRead.Enabled = cmsTVAsyncRead.Enabled
      Case TipoNodo.Gruppo
        cmsTVRefresh.Visible = True
        cmsTVAsyncRead.Visible = True
        cmsTVSyncRead.Visible = True
        cmsTVRefresh.Enabled = CType(node, NodoGruppo).Gruppo.Status = ConnectionState.Started
      Case TipoNodo.ServerDA
        cmsTVRefresh.Visible = False
        cmsTVAsyncRead.Visible = False
        cmsTVSyncRead.Visible = False
    End Select
    ' Delete follows NoChanges alone, whatever the node type.
    cmsTVElimina.Enabled = Not mOPCClientGUI.NoChanges
  End Sub

  Private Sub cmsOPCBrowseTutte_Click(sender As Object, e As EventArgs) Handles cmsOPCBrowseTutte.Click
    ctlBrowseDA.AddAllTags()
  End Sub

  Private Sub cmsOPCBrowseTuttoIlRamo_Click(sender As Object, e As EventArgs) Handles cmsOPCBrowseTuttoIlRamo.Click
    ctlBrowseDA.AddBranchTags()
  End Sub

  ''' <summary>
  ''' Finds the DA server that owns the selected node by walking up the tree: a group's parent is
  ''' the server, and an item's grandparent is. It shows the DA browse control, hides the AE one,
  ''' and reloads the list from that server.
  ''' </summary>
  Private Sub cmsOPCBrowseRefresh_Click(sender As Object, e As EventArgs) Handles cmsOPCBrowseRefresh.Click
    Dim node As TreeNode = Me.getSelectedNode
    If node Is Nothing Then
      Exit Sub
    End If
    Select Case Me.getTipoNodo(node)
      Case TipoNodo.ServerDA
        ctlBrowseDA.Visible = True
        ctlBrowseAE.Visible = False
        ctlBrowseDA.UpdateOPCServerList(CType(node, NodoServerDA).Server, True)

      Case TipoNodo.Gruppo
        ctlBrowseDA.Visible = True
        ctlBrowseAE.Visible = False
        ctlBrowseDA.UpdateOPCServerList(CType(node.Parent, NodoServerDA).Server, True)

      Case TipoNodo.Item
        ctlBrowseDA.Visible = True
        ctlBrowseAE.Visible = False
        ctlBrowseDA.UpdateOPCServerList(CType(node.Parent.Parent, NodoServerDA).Server, True)

    End Select

  End Sub

  Private Sub cmsNetBrowseRefresh_Click(sender As Object, e As EventArgs) Handles cmsNetBrowseRefresh.Click
    NetBrowse.Refresh()
  End Sub

  ''' <summary>
  ''' Edits are dropped silently unless the item is connected or started and writeable or read-writeable.
  ''' </summary>
  Private Sub gridItemDA_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridItemDA.SetUnboundValue
    Dim gi As OPCItem = CType(gridItemDA.Rows(e.Row).DataSource, GridItem).Item
    If (gi.Status <> ConnectionState.Connected AndAlso gi.Status <> ConnectionState.Subscribed) Then
      Exit Sub
    End If
    If (gi.AccessRights <> OPC_ACCESS_RIGHTS.OPC_WRITEABLE AndAlso gi.AccessRights <> OPC_ACCESS_RIGHTS.OPC_READWRITEABLE) Then
      Exit Sub
    End If

    ' Splits the typed text on ';'. For an array data type, every piece is converted to the base
    ' VarEnum type and the whole array is written. For a scalar, only the first piece is written.
    ' Example: "1;2;3" on an I4 array writes three elements, while the same text on a scalar
    ' writes "1".
    Dim values() As String = e.Value.ToString.Split(";"c)
    Try
      Dim ris As Integer
      If UtilityOPC.VarEnumIsArray(gi.CanonicalDataType) Then
        Dim varType As VarEnum = UtilityOPC.VarEnumBase(gi.CanonicalDataType)
        Dim obj As Object = UtilityOPC.StringsToSystemType(values, varType)
        ris = gi.AsyncWrite(obj)
      Else
        ris = gi.AsyncWrite(values(0))
      End If
      ' A failure code returned by AsyncWrite is wrapped in an OPCException so it is logged with
      ' its hex code. Conversion or write exceptions go through the Catch with the same prefix.
      ' Success logs the whole typed text at trace level.
      If UtilityOPC.IsOPCError(ris) Then
        ShowError(gi.ItemID & " - AsyncWrite", New OPCException(ris))
      Else
        mOPCClientGUI.Logger.WriteTrace(gi.ItemID & " - Async Write value: " & e.Value.ToString, True)
      End If
    Catch ex As Exception
      ShowError(gi.ItemID & " - AsyncWrite", ex)
    End Try
  End Sub

  ''' <summary>
  ''' Draws the sort glyph from the shared comparer. A negative Colonna means no sort is active, and
  ''' then nothing is drawn.
  ''' </summary>
  Private Sub gridShowSort()
    Dim com As GridItem.ComparaGridItem = GridItem.ComparaGridItem.Default
    If (com.Colonna >= 0) AndAlso (com.Ascendente) Then
      gridItemDA.ShowSortAt(C1.Win.C1FlexGrid.SortFlags.Ascending, com.Colonna)
    ElseIf (com.Colonna >= 0) AndAlso (com.Ascendente = False) Then
      gridItemDA.ShowSortAt(C1.Win.C1FlexGrid.SortFlags.Descending, com.Colonna)
    End If
  End Sub

  Private Sub grid_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridItemDA.AfterSort
    ' Shows the glyph for the order and column the grid reports once the sort is done.
    gridItemDA.ShowSortAt(e.Order, e.Col)
  End Sub

  Private Sub grid_BeforeSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridItemDA.BeforeSort
    ' The sort happens on the backing list rather than in the grid: the shared comparer records
    ' the clicked column, mGlobalGridItems is sorted with that comparer, and the grid is redrawn
    ' from the reordered list.
    GridItem.ComparaGridItem.Default.OrdinaPer(e.Col)
    Me.mGlobalGridItems.Sort(GridItem.ComparaGridItem.Default)
    Me.gridItemDA.Refresh()
  End Sub

  Private Sub updateGrid(Optional force As Boolean = False)
    ' force sets mRefreshGridEnabled to True and leaves it True. A column resize in progress still
    ' blocks the refresh, even when force is True.
    If force Then mRefreshGridEnabled = True
    If mIsResizeColumn OrElse (mRefreshGridEnabled = False) Then Exit Sub
    ' Resets all three binding sources with False, meaning the item schema is unchanged, and then
    ' redraws the sort glyph.
    bsListGridItem.ResetBindings(False)
    bsEventNotification.ResetBindings(False)
    bsCondition.ResetBindings(False)
    gridShowSort()
  End Sub

  Private Sub gridItemDA_Paint(sender As Object, e As PaintEventArgs) Handles gridItemDA.Paint
    ' Each of the three Paint handlers has its own Static flag, so each grid's first paint
    ' refreshes the captions once. Every call sets captions on all three grids.
    Static first As Boolean = True
    If first Then
      updateGridColumnCaption()
      first = False
    End If
  End Sub

  Private Sub grdConditions_Paint(sender As Object, e As PaintEventArgs) Handles grdConditions.Paint
    Static first As Boolean = True
    If first Then
      updateGridColumnCaption()
      first = False
    End If
  End Sub

  Private Sub grdEventi_Paint(sender As Object, e As PaintEventArgs) Handles grdEventi.Paint
    Static first As Boolean = True
    If first Then
      updateGridColumnCaption()
      first = False
    End If
  End Sub

  Private Sub grid_BeforeDoubleClick(sender As Object, e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs) Handles gridItemDA.BeforeDoubleClick
    ' A double-click on a data cell cancels the grid's default handling and runs the click of
    ' msModificaProprietà. Double-clicks outside cells keep the default behaviour.
    Dim ht As C1.Win.C1FlexGrid.HitTestInfo = gridItemDA.HitTest(e.X, e.Y)
    If ht.Type = C1.Win.C1FlexGrid.HitTestTypeEnum.Cell Then
      e.Cancel = True
      msModificaProprietà.PerformClick()
    End If
  End Sub

  Private Sub grid_AfterResizeColumn(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridItemDA.AfterResizeColumn
    ' mIsResizeColumn is True only between BeforeResizeColumn and AfterResizeColumn, and during
    ' that time updateGrid does nothing.
    mIsResizeColumn = False
  End Sub

  Private Sub grid_BeforeResizeColumn(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridItemDA.BeforeResizeColumn
    mIsResizeColumn = True
  End Sub

  Private Sub msStrumentiXX_Click(sender As Object, e As EventArgs) Handles msStrumentiInglese.Click, msStrumentiItaliano.Click
    ' Impostazioni is saved before the language change and assigned back afterwards, so the window
    ' settings in force before the switch are restored after setLanguage rebuilds menus and
    ' rendering.
    Dim imp As OPC.ImpostazioniFinestra = Me.Impostazioni
    If sender Is msStrumentiItaliano Then
      setLanguage(Languages.it_IT)
    Else
      setLanguage(Languages.en_US)
    End If
    Me.Impostazioni = imp
  End Sub

  Private Sub setLanguage(lang As Languages)
    With Me.mOPCClientGUI
      ' Culture and help change only when the form is not used as a library and the language
      ' really differs. English uses the invariant culture for formatting, Italian uses it-IT, and
      ' the help file name is the assembly name followed by "EN.CHM" or "IT.CHM". Everything after
      ' this block runs even when nothing changed.
      If .IsLib = False AndAlso (.Setting.Language <> lang) Then
        .Setting.Language = lang
        .HTMLHelp.Chiudi()

        If .Setting.Language = Landador.Languages.en_US Then
          CultureManager.ApplicationUICulture = New CultureInfo("en")
          Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
          .HTMLHelp = New Configurazione.HTMLHelp(Configurazione.App.Assembly & "EN.CHM")
        Else
          CultureManager.ApplicationUICulture = New CultureInfo("it-IT")
          Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("it-IT")
          .HTMLHelp = New Configurazione.HTMLHelp(Configurazione.App.Assembly & "IT.CHM")
        End If

      End If
      ' Icons are reapplied only when msFileNuovo has an image key. Each item is given back its
      ' current key through the image list's setter. Every top-level entry of mnuStrip is cast to
      ' ToolStripMenuItem in order to reach its drop-down items.
      If msFileNuovo.ImageKey.IsNotEmptyOrWhiteSpace Then
        For Each tsi As ToolStripItem In mnuStrip.Items
          For Each s As ToolStripItem In CType(tsi, ToolStripMenuItem).DropDownItems
            MyImageList1.SetImageKeyTSI(s, MyImageList1.GetImageKeyTSI(s))
          Next s
        Next tsi
        For Each tsi As ToolStripItem In ts.Items
          MyImageList1.SetImageKeyTSI(tsi, MyImageList1.GetImageKeyTSI(tsi))
        Next tsi

        For Each tsi As ToolStripItem In cmsNetBrowse.Items
          MyImageList1.SetImageKeyTSI(tsi, MyImageList1.GetImageKeyTSI(tsi))
        Next tsi

        For Each tsi As ToolStripItem In cmsOPCBrowse.Items
          MyImageList1.SetImageKeyTSI(tsi, MyImageList1.GetImageKeyTSI(tsi))
        Next tsi

        For Each tsi As ToolStripItem In cmsEventiAE.Items
          MyImageList1.SetImageKeyTSI(tsi, MyImageList1.GetImageKeyTSI(tsi))
        Next tsi

        For Each tsi As ToolStripItem In cmsCondAE.Items
          MyImageList1.SetImageKeyTSI(tsi, MyImageList1.GetImageKeyTSI(tsi))
        Next tsi
      End If

      ' The About text is formatted with the assembly description and always gets the "AppIcon"
      ' image.
      msAiutoAbout.Text = Landador.Risorse.TestiComuni.FormAbout.FormatWith(mAttibutiAssembly.Description)
      MyImageList1.SetImageKeyTSI(msAiutoAbout, "AppIcon")

      NetBrowse.Refresh()
      updateGridColumnCaption()
      ' SetText rebuilds the title, so the "*" for unsaved changes has to be appended again after
      ' it.
      SetText()
      If .Modificato Then
        Me.Text &= "*"
      End If
      Me.loadMenuIcons(True)
      msStrumentiInglese.Checked = (.Setting.Language = Languages.en_US)
      msStrumentiItaliano.Checked = (.Setting.Language = Languages.it_IT)

    End With
    Me.rendering()
  End Sub

  Public Sub UpdateLanguage()
    Dim lang As Languages
    ' Only a UI culture named exactly "en" maps to English. Any other name, "en-US" included,
    ' gives Italian. When the stored setting already matches, setLanguage only refreshes menus,
    ' captions and title.
    If (CultureManager.ApplicationUICulture.Name = "en") Then
      lang = Languages.en_US
    Else
      lang = Languages.it_IT
    End If
    setLanguage(lang)
  End Sub

  Private Sub CultureManager1_ApplicationUICultureChanged(ByVal newCulture As System.Globalization.CultureInfo) Handles CultureManager1.ApplicationUICultureChanged
  End Sub

  ''' <summary>
  ''' Captions go to fixed column indices, and columns not listed keep their existing caption. An
  ''' exception, such as an index the grid does not have, is logged instead of thrown, and it stops
  ''' the rest of the captions for that call.
  ''' </summary>
  Private Sub updateGridColumnCaption()
    Try
      With Me.gridItemDA
        .Cols(0).Caption = TestiLoc.State
        .Cols(1).Caption = TestiLoc.ItemName
        .Cols(2).Caption = TestiLoc.Value
        .Cols(3).Caption = TestiLoc.NewValue
        .Cols(4).Caption = TestiLoc.Quality
        .Cols(5).Caption = TestiLoc.TimeStamp
        .Cols(6).Caption = TestiLoc.Group
        .Cols(7).Caption = TestiLoc.Server
      End With
      With Me.grdEventi
        .Cols(1).Caption = TestiComuni.Enabled
        .Cols(2).Caption = TestiComuni.Active
        .Cols(4).Caption = TestiLoc.AckRequired
        .Cols(7).Caption = TestiLoc.Severity
        .Cols(8).Caption = TestiLoc.Quality
        .Cols(9).Caption = TestiLoc.Source
        .Cols(10).Caption = TestiLoc.EventType
        .Cols(12).Caption = TestiLoc.Condition
        .Cols(13).Caption = TestiLoc.SubCondition
        .Cols(14).Caption = TestiComuni.Descrizione
      End With
      With Me.grdConditions
        .Cols(0).Caption = TestiComuni.Enabled
        .Cols(1).Caption = TestiComuni.Active
        .Cols(3).Caption = TestiLoc.AckRequired
        .Cols(4).Caption = TestiLoc.Severity
        .Cols(7).Caption = TestiLoc.Quality
        .Cols(9).Caption = TestiLoc.Condition
        .Cols(11).Caption = TestiLoc.SubCondition
        .Cols(12).Caption = TestiComuni.Descrizione
        .Cols(8).Caption = TestiLoc.Source
      End With
    Catch ex As Exception
      mOPCClientGUI.Logger.WriteException(ex.ToString, True)
    End Try
  End Sub

  Private Sub tpItem_Load(sender As Object, e As EventArgs) Handles tpItemDA.Enter
    ' Entering the DA item tab sets the captions again.
    Me.updateGridColumnCaption()
  End Sub

  Private Sub grdEventi_BeforeDoubleClick(sender As Object, e As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs)
    Dim ht As C1.Win.C1FlexGrid.HitTestInfo = gridItemDA.HitTest(e.X, e.Y)
    If ht.Type = C1.Win.C1FlexGrid.HitTestTypeEnum.Cell Then
      e.Cancel = True
    End If
  End Sub

  Private Sub grd_MouseDown(sender As Object, e As MouseEventArgs) Handles gridItemDA.MouseDown, grdEventi.MouseDown, grdConditions.MouseDown
    ' A right-click focuses the grid and moves the current cell to the clicked cell only when that
    ' row is outside the selection. This keeps a multi-row selection intact and makes the context
    ' menu act on the clicked row.
    If e.Button = Windows.Forms.MouseButtons.Right Then
      With CType(sender, C1.Win.C1FlexGrid.C1FlexGrid)
        .Focus()
        Dim ht As C1.Win.C1FlexGrid.HitTestInfo = .HitTest(e.X, e.Y)
        If .Selection.ContainsRow(ht.Row) = False Then
          .Col = ht.Column
          .Row = ht.Row
        End If
      End With
    End If
  End Sub

  Private Sub cmsEventiAE_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsEventiAE.Opening
    ' The menu is cancelled when the selection starts in a fixed header row, which means no data
    ' row is selected.
    If Me.grdEventi.Selection.TopRow < Me.grdEventi.Rows.Fixed Then
      e.Cancel = True
    End If
  End Sub

  Private Sub cmsEventiAECancella_Click(sender As Object, e As EventArgs) Handles cmsEventiAECancella.Click
    ' Removes the current row's notification from its own subscription's list, then resets both
    ' event and condition bindings so both grids reflect the change.
    Dim en As AE.EventNotification = CType(grdEventi.Rows(grdEventi.Row).DataSource, AE.EventNotification)
    en.Subscription.Notifications.Remove(en)
    bsEventNotification.ResetBindings(False)
    bsCondition.ResetBindings(False)
  End Sub

  Private Sub cmsEventiAECancellaTutti_Click(sender As Object, e As EventArgs) Handles cmsEventiAECancellaTutti.Click
    ' Clears every notification of the subscription that owns the current row; other subscriptions
    ' keep theirs.
    Dim en As AE.EventNotification = CType(grdEventi.Rows(grdEventi.Row).DataSource, AE.EventNotification)
    en.Subscription.Notifications.Clear()
    bsEventNotification.ResetBindings(False)
    bsCondition.ResetBindings(False)
  End Sub

  Private Sub cmsCondAE_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsCondAE.Opening
    If Me.grdConditions.Selection.TopRow < Me.grdConditions.Rows.Fixed Then
      e.Cancel = True
      Exit Sub
    End If
    Dim condition As AE.Condition = CType(grdConditions.Rows(grdConditions.Row).DataSource, AE.Condition)
    ' Acknowledge is enabled only when the condition requires an acknowledgement, and Refresh only
    ' when its server reports that GetConditionState is implemented.
    cmsCondAEAck.Enabled = condition.AckRequired
    cmsCondAERefresh.Enabled = condition.Server.GetConditionStateImplemented
  End Sub

  Private Sub cmsCondAERefresh_Click(sender As Object, e As EventArgs) Handles cmsCondAERefresh.Click
    Dim condition As AE.Condition = CType(grdConditions.Rows(grdConditions.Row).DataSource, AE.Condition)
    ' Reloads the condition from its server, then resets the binding so the row shows the new
    ' state.
    condition.Refresh()
    bsCondition.ResetBindings(False)
  End Sub

  Private Sub cmsCondAEAck_Click(sender As Object, e As EventArgs) Handles cmsCondAEAck.Click
    Dim condition As AE.Condition = CType(grdConditions.Rows(grdConditions.Row).DataSource, AE.Condition)
    ' Acknowledges the current row's condition using two fixed strings.
    condition.Acknowledge("OPC Client Landador", "Landador")
  End Sub

End Class
