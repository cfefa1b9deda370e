' Edits one OPC alarms-and-events subscription: its name, buffer time, maximum size, event-type
' and severity filters, and its category, area and source filters. On Load the form copies the
' subscription's values into the controls, builds the area/source tree from the server's base area
' and ticks the nodes named by the existing filters. User edits land in mCategories, the tree's
' check states and mConditions, passing through controlChanged or the tree's AfterCheck handler;
' both recompute the shown conditions and call modifica to update the navigation buttons. applica
' writes everything back, sends it to the server with UpdateProperties and UpdateConditions, and
' marks the owning client as modified.
Imports Landador.OPC

Friend Class frmPropSottoscrizione

    ''' <summary>
    ''' Subscription being edited; its Parent supplies the server's categories, areas and conditions
    ''' used throughout the form.
    ''' </summary>
    Private mSottoscrizione As OPC.AE.Subscription
    ''' <summary>
    ''' Tree node that stands for the subscription in the main window; applica renames it together
    ''' with the subscription.
    ''' </summary>
    Private mNs As frmClientOPC.NodoSottoscrizione
    ''' <summary>
    ''' Set to True by every control change and to False after Load and after applica; OK applies
    ''' only while it is True.
    ''' </summary>
    Private mModificato As Boolean

    Private mOPCClient As OPCClientGUI

    ''' <summary>
    ''' Shows validation messages beside RegExTextBox2 controls whose text fails their pattern.
    ''' </summary>
    Private mEP As New ErrorProvider

#Region " Enum "
    Private Enum IconsEnum
        Source
        Area
    End Enum

    ''' <summary>
    ''' Column indexes of the category grid in display order; the Check column is unbound and takes
    ''' its value from mCategories.
    ''' </summary>
    Private Enum grdCategoryCols
        Check
        ID
        Evento
        Nome
    End Enum

    Private Enum grdConditionsCols
        Check
        Source
        Nome
    End Enum
#End Region

    ''' <summary>
    ''' Load reads mSottoscrizione and its Parent without checking for Nothing, so ns must carry a
    ''' subscription.
    ''' </summary>
    Public Sub New(ByVal ns As frmClientOPC.NodoSottoscrizione, ByVal opcClient As OPCClientGUI)
        Me.InitializeComponent()
        mOPCClient = opcClient
        mNs = ns
        mSottoscrizione = ns.Sottoscrizione
    End Sub

    Private Sub updateGridColumnCaption()
        With grdCategory
            .Cols(grdCategoryCols.Evento).Caption = Risorse.TestiLoc.EventType
            .Cols(grdCategoryCols.Nome).Caption = Risorse.TestiComuni.Nome
        End With
        With grdConditions
            .Cols(grdConditionsCols.Nome).Caption = Risorse.TestiComuni.Nome
            .Cols(grdConditionsCols.Source).Caption = Risorse.TestiLoc.Source
        End With
    End Sub

    Private Sub rendering()
        ' Owner is read without a Nothing check, so the form has to be shown with an owner.
        If Owner.BackColor <> Drawing.SystemColors.Control Then
            Me.BackColor = Owner.BackColor
        End If
    End Sub

    Private Sub frm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Icon = AssemblyVersion.Icon
        Me.Text = " " & Risorse.TestiLoc.TitoloPSott
        Me.rendering()
        Me.updateGridColumnCaption()

        Dim i As Integer

        With Me.mSottoscrizione
            ' Refresh is enabled only while the subscription's server is connected.
            Me.btnAggiorna.Enabled = Me.mSottoscrizione.Parent.Connected
            Me.bsCategory.DataSource = .Parent.Categories.Values
            Me.txtNome.Text = .Name
            Dim currentState As Integer = .Status
            Me.lblClientHandle.Text = UtilityOPC.IntegerToHex(.ClientHandle)
            Me.txtBufferTime.Text = .BufferTime.ToString
            Me.txtMaxSize.Text = .MaxSize.ToString
            With .Filters
                ' EventTypes is a bit mask and each box mirrors one bit; with only the SIMPLE and
                ' CONDITION bits set, the tracking box starts unchecked.
                Me.chkSimpleEvent.Checked = (.EventTypes And CInt(OPC.AE.EventType.SIMPLE)) <> 0
                Me.chkTrackingEvents.Checked = (.EventTypes And CInt(OPC.AE.EventType.TRACKING)) <> 0
                Me.chkConditionEvents.Checked = (.EventTypes And CInt(OPC.AE.EventType.CONDITION)) <> 0
                Me.txtHighSeverity.Value = .HighSeverity
                Me.txtLowSeverity.Value = .LowSeverity
            End With

            ' A missing or empty category filter means all categories, so every category of a
            ' checked event type is selected; otherwise only IDs the server still knows and whose
            ' type is checked are kept.
            If .Filters.Categories Is Nothing OrElse .Filters.Categories.Length = 0 Then
                Me.addCategories()
            Else
                Me.mCategories.Clear()
                For i = 0 To .Filters.Categories.Length - 1
                    Dim ID As Integer = .Filters.Categories(i)
                    If Me.isIdInAvailableCategories(ID) = True Then
                        Me.mCategories.Add(ID)
                    End If
                Next
            End If
            Me.addAreaSource()
            ' The condition grid lists every server condition; its check column shows which ones
            ' are in mConditions.
            Me.bsCondition.DataSource = Me.mSottoscrizione.Parent.Conditions
            Me.updateConditions()
        End With
        ' Setting the controls above raises the change handlers, which mark the form modified;
        ' this resets the flag so a freshly opened form has nothing to apply.
        Me.modifica(False)
    End Sub

    ''' <summary>
    ''' IDs of the selected categories; it drives the category grid's check column, the category
    ''' filter and the condition list.
    ''' </summary>
    Private mCategories As New List(Of Integer)


    ''' <summary>
    ''' Rebuilds the list from scratch with every category whose event-type box is checked; with
    ''' only Simple checked, only SIMPLE categories remain.
    ''' </summary>
    Private Sub addCategories()
        If Not (mCategories Is Nothing OrElse Me.mSottoscrizione Is Nothing) Then
            mCategories.Clear()
            For Each c As OPC.AE.Category In Me.mSottoscrizione.Parent.Categories.Values
                Select Case c.EventType
                    Case OPC.AE.EventType.SIMPLE
                        If Me.chkSimpleEvent.Checked Then Me.mCategories.Add(c.ID)
                    Case OPC.AE.EventType.TRACKING
                        If Me.chkTrackingEvents.Checked Then Me.mCategories.Add(c.ID)
                    Case OPC.AE.EventType.CONDITION
                        If Me.chkConditionEvents.Checked Then Me.mCategories.Add(c.ID)
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Appends, without clearing, every category of the given type, so turning a type on selects
    ''' all of its categories.
    ''' </summary>
    Private Sub addCategories(ByVal eventType As OPC.AE.EventType)
        If Not (mCategories Is Nothing OrElse Me.mSottoscrizione Is Nothing) Then
            For Each c As OPC.AE.Category In Me.mSottoscrizione.Parent.Categories.Values
                If c.EventType = eventType Then Me.mCategories.Add(c.ID)
            Next
        End If
    End Sub

    ''' <summary>
    ''' True only when the ID belongs to a known category whose event-type box is checked; unknown
    ''' IDs give False.
    ''' </summary>
    Private Function isIdInAvailableCategories(ByVal ID As Integer) As Boolean
        For Each c As OPC.AE.Category In Me.mSottoscrizione.Parent.Categories.Values
            If c.ID = ID Then
                Select Case c.EventType
                    Case OPC.AE.EventType.SIMPLE
                        Return chkSimpleEvent.Checked
                    Case OPC.AE.EventType.TRACKING
                        Return chkTrackingEvents.Checked
                    Case OPC.AE.EventType.CONDITION
                        Return chkConditionEvents.Checked
                End Select
            End If
        Next
        Return False
    End Function

    Private Sub NavigationBar_ButtonOkClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonOkClick
        ' Closing without pending changes, or with invalid text boxes, discards the form's edits.
        If mModificato AndAlso mIsOK Then
            Me.applica()
        End If
        Me.Close()
    End Sub

    Private Sub NavigationBar_ButtonApplyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NavigationBar.ButtonApplyClick
        Me.applica()
    End Sub

    Private Sub applica()
        If mModificato Then
            With mSottoscrizione
                ' A rename also updates the main window node's text and key.
                If .Name <> Me.txtNome.Text Then
                    .Name = Me.txtNome.Text
                    mNs.Text = Me.txtNome.Text
                    mNs.Name = Me.txtNome.Text
                End If
                ' The values are read back into the boxes so they show what the subscription holds
                ' after assignment.
                .BufferTime = CInt(Me.txtBufferTime.Text)
                .MaxSize = CInt(Me.txtMaxSize.Text)
                Me.txtBufferTime.Text = .BufferTime.ToString
                Me.txtMaxSize.Text = .MaxSize.ToString

                'gestione del tipo di eventi
                .Filters.EventTypes = 0
                ' The mask is rebuilt from zero so unchecked types are cleared; Simple and
                ' Condition checked gives SIMPLE Or CONDITION.
                If chkSimpleEvent.Checked Then .Filters.EventTypes = .Filters.EventTypes Or CInt(OPC.AE.EventType.SIMPLE)
                If chkTrackingEvents.Checked Then .Filters.EventTypes = .Filters.EventTypes Or CInt(OPC.AE.EventType.TRACKING)
                If chkConditionEvents.Checked Then .Filters.EventTypes = .Filters.EventTypes Or CInt(OPC.AE.EventType.CONDITION)

                .Filters.HighSeverity = CInt(Me.txtHighSeverity.Value)
                .Filters.LowSeverity = CInt(Me.txtLowSeverity.Value)

                'END gestione del tipo di eventi

                If Me.mCategories.Count = .Parent.Categories.Count Then
                    ' When every category is selected, for example 12 of 12, no category filter is
                    ' sent; otherwise the selected IDs are sent.
                    .Filters.Categories = Nothing
                Else
                    .Filters.Categories = Me.mCategories.ToArray
                End If

                ' Areas and Sources must be written into Filters before UpdateProperties sends
                ' them.
                Me.updateAreaSource()

                .UpdateProperties()
                .UpdateConditions()
            End With
            modifica(False)
            mOPCClient.Modificato = True
        End If
    End Sub

    ''' <summary>
    ''' Shared handler for every edit except the area/source tree.
    ''' </summary>
    Private Sub controlChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles _
        txtNome.TextChanged, txtHighSeverity.ValueChanged, txtLowSeverity.ValueChanged, _
        txtBufferTime.TextChanged, txtMaxSize.TextChanged, _
        chkSimpleEvent.CheckedChanged, chkTrackingEvents.CheckedChanged, chkConditionEvents.CheckedChanged, _
        grdCategory.AfterEdit


        ' The handler re-checks the event boxes itself, which raises CheckedChanged again; the
        ' flag makes those nested calls do nothing.
        Static running As Boolean = False
        If Not running Then
            running = True

            If sender.GetType Is GetType(Controlli.RegExTextBox2) Then
                Dim c As Controlli.RegExTextBox2 = CType(sender, Controlli.RegExTextBox2)
                If c.IsValid Then
                    Me.mEP.SetError(c, String.Empty)
                Else
                    Me.mEP.SetError(c, c.GetErrorMessage())
                End If
            End If

            ' Turning a type on selects all its categories; turning one off is handled by the
            ' pruning loop below.
            If sender Is chkSimpleEvent Then
                If chkSimpleEvent.Checked Then
                    Me.addCategories(OPC.AE.EventType.SIMPLE)
                End If
            End If

            If sender Is chkConditionEvents Then
                If chkConditionEvents.Checked Then
                    Me.addCategories(OPC.AE.EventType.CONDITION)
                End If
            End If

            If sender Is chkTrackingEvents Then
                If chkTrackingEvents.Checked Then
                    Me.addCategories(OPC.AE.EventType.TRACKING)
                End If
            End If

            ' At least one event type must stay checked: clearing the last one re-checks all three
            ' and reselects every category.
            If Not (Me.chkConditionEvents.Checked OrElse chkSimpleEvent.Checked OrElse chkTrackingEvents.Checked) Then
                Me.chkTrackingEvents.Checked = True
                Me.chkSimpleEvent.Checked = True
                Me.chkConditionEvents.Checked = True
                addCategories()
            End If

            ' Walks backwards so RemoveAt does not skip items; with [3, 7, 9] where 7 is a
            ' TRACKING category and Tracking is unchecked, index 1 goes and [3, 9] remains.
            For i As Integer = mCategories.Count - 1 To 0 Step -1
                If Not isIdInAvailableCategories(mCategories.Item(i)) Then
                    mCategories.RemoveAt(i)
                End If
                Me.grdCategory.Invalidate()
            Next

            ' Conditions depend on the categories, so they are recomputed after pruning.
            Me.updateConditions()

            modifica(True)
            running = False
        End If
    End Sub

    Private mIsOK As Boolean
    ''' <summary>
    ''' Records the modified flag and enables OK/Apply by the validity of the name, buffer time and
    ''' max size boxes; the severity controls are not part of this check.
    ''' </summary>
    Private Sub modifica(ByVal modificato As Boolean)
        mModificato = modificato
        Dim isOk As Boolean = txtMaxSize.IsValid AndAlso txtBufferTime.IsValid AndAlso
                              txtNome.IsValid

        Me.mIsOK = isOk
        NavigationBar.UpdateNavButtons(isOk, modificato)
    End Sub

    'CATEGORIES
    Private Sub grdCategory_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles grdCategory.GetUnboundValue
        ' With no selected category, e.Value is left untouched.
        If mCategories.Count > 0 Then
            e.Value = mCategories.Contains(CInt(grdCategory.GetData(e.Row, "ID")))
        End If
    End Sub

    Private Sub grdCategory_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles grdCategory.SetUnboundValue
        ' If the user unticks the last category, every category of a checked type is selected
        ' again, so the list never stays empty.
        If CBool(e.Value) Then
            mCategories.Add(CInt(grdCategory.GetData(e.Row, "ID")))
        Else
            mCategories.Remove(CInt(grdCategory.GetData(e.Row, "ID")))
        End If

        If mCategories.Count = 0 Then
            addCategories()
            grdCategory.Invalidate()
        End If
    End Sub

    'AREAS
    Private Sub addAreaSource()
        ' Builds the tree, then ticks the nodes named by the current Areas and Sources filters.
        addArea(tvAreasSources.Nodes, mSottoscrizione.Parent.BaseArea)
        tvAreasSources.ExpandAll()
        With mSottoscrizione.Filters
            If Not .Areas Is Nothing Then
                For Each l As String In .Areas
                    checkString(l)
                Next
            End If
            If Not .Sources Is Nothing Then
                For Each l As String In .Sources
                    checkString(l)
                Next
            End If

            ' No area or source filter means everything: ticking the top nodes checks their
            ' subtrees through AfterCheck.
            If .Areas Is Nothing AndAlso .Sources Is Nothing Then
                For Each n As TreeNode In tvAreasSources.Nodes
                    n.Checked = True
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Recursive; the node key is the plain name used by checkString and isChecked, and Tag holds
    ''' the qualified name sent back in the filter. updateArea tells areas from sources by the red
    ''' colour, so the colours must stay as they are.
    ''' </summary>
    Private Sub addArea(ByVal nodes As TreeNodeCollection, ByVal area As OPC.AE.Area)
        For Each a As OPC.AE.Area In area.Areas
            Dim nNode As New TreeNode(a.Name)
            With nNode
                .Name = a.Name
                .Tag = a.QualifiedName
                .ForeColor = Drawing.Color.Red
            End With
            nodes.Add(nNode)
            addArea(nNode.Nodes, a)
        Next
        For Each a As OPC.AE.Source In area.Sources
            Dim nNode As New TreeNode(a.Name)
            With nNode
                .Name = a.Name
                .Tag = a.QualifiedName
                If a.Conditions.Count > 0 Then
                    .ForeColor = Drawing.Color.Blue
                Else
                    .ForeColor = Drawing.Color.DarkGreen
                End If
            End With
            nodes.Add(nNode)
        Next
    End Sub

    ''' <summary>
    ''' Splits a qualified name on dots and walks the tree by node key; "Plant.Line1.Pump" finds
    ''' Plant at the root, Line1 under it, and ticks Pump. A segment that is not found leaves the
    ''' search at the current level for the next segment.
    ''' </summary>
    Private Sub checkString(ByVal s As String)
        Dim keys As String() = s.Split("."c)
        Dim treeNodeCollection As TreeNodeCollection = tvAreasSources.Nodes
        Dim nodo As TreeNode
        For i As Integer = 0 To keys.Length - 1
            If treeNodeCollection.ContainsKey(keys(i)) Then
                nodo = treeNodeCollection.Item(keys(i))
                If i = keys.Length - 1 Then
                    nodo.Checked = True
                Else
                    treeNodeCollection = nodo.Nodes
                End If
            End If
        Next
    End Sub

    Private Sub tvAreasSources_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvAreasSources.AfterCheck
        ' Ticking a node ticks its children, and each child's AfterCheck ticks its own, covering
        ' the subtree; unticking clears the parent, and so on up to the root.
        If e.Node.Checked Then
            For Each nodo As TreeNode In e.Node.Nodes
                nodo.Checked = True
            Next
        Else
            If e.Node.Parent IsNot Nothing Then e.Node.Parent.Checked = False
        End If

        updateConditions()
        modifica(True)
    End Sub

    Private mAreas As New List(Of String)
    Private mSources As New List(Of String)
    Private mAllAreas As Boolean
    Private mAllSources As Boolean
    ''' <summary>
    ''' Collects the ticked nodes into Areas and Sources; the two flags stay True only while no
    ''' unticked node of that kind is visited.
    ''' </summary>
    Private Sub updateAreaSource()
        mAreas.Clear()
        mSources.Clear()
        mAllAreas = True
        mAllSources = True

        updateArea(tvAreasSources.Nodes)
        With Me.mSottoscrizione.Filters
            ' Nothing selected, or nothing left out, both yield no filter.
            If mAllAreas OrElse mAreas.Count = 0 Then
                .Areas = Nothing
            Else
                .Areas = mAreas.ToArray
            End If

            If mAllSources OrElse mSources.Count = 0 Then
                .Sources = Nothing
            Else
                .Sources = mSources.ToArray
            End If
        End With
    End Sub

    ''' <summary>
    ''' A ticked area is sent by its qualified name and its subtree is not visited; an unticked one
    ''' is searched for ticked children.
    ''' </summary>
    Private Sub updateArea(ByVal nodes As TreeNodeCollection)
        For Each n As TreeNode In nodes
            If n.ForeColor = Drawing.Color.Red Then
                If n.Checked Then
                    mAreas.Add(n.Tag.ToString)
                Else
                    mAllAreas = False
                    updateArea(n.Nodes)
                End If
            Else
                If n.Checked Then
                    mSources.Add(n.Tag.ToString)
                Else
                    mAllSources = False
                End If
            End If
        Next
    End Sub

    'CONDITION
    Private mConditions As New List(Of OPC.AE.Condition)
    ''' <summary>
    ''' A condition row is ticked when that condition is in mConditions.
    ''' </summary>
    Private Sub grdConditions_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) _
        Handles grdConditions.GetUnboundValue
        e.Value = Me.mConditions.Contains(CType(Me.grdConditions.Rows(e.Row).DataSource, OPC.AE.Condition))
    End Sub

    ''' <summary>
    ''' Same walk as checkString, but returns the node's check state; False when the last segment is
    ''' not found.
    ''' </summary>
    Private Function isChecked(ByVal s As String) As Boolean
        Dim keys As String() = s.Split("."c)
        Dim treeNodeCollection As TreeNodeCollection = tvAreasSources.Nodes
        Dim nodo As TreeNode
        For i As Integer = 0 To keys.Length - 1
            If treeNodeCollection.ContainsKey(keys(i)) Then
                nodo = treeNodeCollection.Item(keys(i))
                If i = keys.Length - 1 Then
                    Return nodo.Checked
                Else
                    treeNodeCollection = nodo.Nodes
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' A condition is listed only while Condition events are checked, its category is selected and
    ''' the tree node named by its Source is ticked.
    ''' </summary>
    Private Sub updateConditions()
        Me.mConditions.Clear()
        If mSottoscrizione IsNot Nothing Then
            If Me.chkConditionEvents.Checked Then
                For Each c As OPC.AE.Condition In Me.mSottoscrizione.Parent.Conditions
                    If mCategories.Contains(c.Category.ID) AndAlso Me.isChecked(c.Source) Then
                        mConditions.Add(c)
                    End If
                Next
            End If
            grdConditions.Invalidate()
        End If
    End Sub

    Private Sub btnAggiorna_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnAggiorna.Click
        ' Asks the server object to reload categories and areas; this handler does not rebuild the
        ' tree or grids.
        Me.mSottoscrizione.Parent.UpdateCategoriesAreas()
    End Sub
End Class
