' Stand-in for the ComponentOne FlexGrid control (C1.Win.C1FlexGrid.C1FlexGrid), a commercial grid not served here.
' A plain control that draws its cells with GDI+, binds to a list (columns by name, other columns unbound through
' Get/SetUnboundValue), selects rows, sorts through BeforeSort/AfterSort, shows outline rows and edits a cell in a TextBox.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports GRow = C1.Win.C1FlexGrid.Row
Imports BorderStyleEnum = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum

Namespace C1.Win.C1FlexGrid

    Public Class C1FlexGrid
        Inherits Control
        Implements ISupportInitialize

        Public Event AfterEdit(sender As Object, e As RowColEventArgs)
        Public Event AfterResizeColumn(sender As Object, e As RowColEventArgs)
        Public Event AfterSort(sender As Object, e As SortColEventArgs)
        Public Event BeforeDeleteRow(sender As Object, e As RowColEventArgs)
        Public Event BeforeDoubleClick(sender As Object, e As BeforeMouseDownEventArgs)
        Public Event BeforeMouseDown(sender As Object, e As BeforeMouseDownEventArgs)
        Public Event BeforeResizeColumn(sender As Object, e As RowColEventArgs)
        Public Event BeforeSort(sender As Object, e As SortColEventArgs)
        Public Event CellButtonClick(sender As Object, e As RowColEventArgs)
        Public Event GetUnboundValue(sender As Object, e As UnboundValueEventArgs)
        Public Event OwnerDrawCell(sender As Object, e As OwnerDrawCellEventArgs)
        Public Event SelChange(sender As Object, e As EventArgs)
        Public Event SetUnboundValue(sender As Object, e As UnboundValueEventArgs)

        Private ReadOnly mRows As RowCollection
        Private ReadOnly mCols As ColumnCollection
        Private ReadOnly mStyles As New CellStyleCollection
        Private ReadOnly mTree As GridTree
        Private WithEvents mVsb As New VScrollBar With {.Dock = DockStyle.Right, .Visible = False}
        Private WithEvents mHsb As New HScrollBar With {.Dock = DockStyle.Bottom, .Visible = False}
        Private WithEvents mEditor As New TextBox With {.Visible = False, .BorderStyle = Windows.Forms.BorderStyle.None}
        Private mEditRow As Integer = -1, mEditCol As Integer = -1
        Private mRow As Integer = -1, mCol As Integer = -1, mRowSel As Integer = -1, mColSel As Integer = -1
        Private mMouseRow As Integer = -1, mMouseCol As Integer = -1
        Private mSortCol As Integer = -1, mSortOrder As SortFlags
        Private mResizeCol As Integer = -1, mResizeX As Integer, mResizeW As Integer, mDragSel As Boolean
        Private mInit As Boolean, mUpdating As Integer
        Private mDataSource As Object, mList As IList, mProps As PropertyDescriptorCollection
        Private mBorder As BorderStyleEnum = BorderStyleEnum.FixedSingle
        Private mSelectionMode As SelectionModeEnum = SelectionModeEnum.Default
        Private mDropMode As DropModeEnum, mVisualStyle As VisualStyle = VisualStyle.Custom
        Private mStyleInfo As String = ""

        Public Property AllowDelete As Boolean
        ''' <summary>
        ''' This stub stores this but never reads it, so columns cannot be moved by dragging. In
        ''' C1FlexGrid this default lets the user drag column headers to a new place.
        ''' </summary>
        Public Property AllowDragging As AllowDraggingEnum = AllowDraggingEnum.Columns
        Public Property AllowEditing As Boolean = True
        Public Property AllowResizing As AllowResizingEnum = AllowResizingEnum.Columns
        Public Property AllowSorting As AllowSortingEnum = AllowSortingEnum.SingleColumn
        Public Property AutoGenerateColumns As Boolean = True
        Public Property DrawMode As DrawModeEnum
        Public Property ExtendLastCol As Boolean
        Public Property FocusRect As FocusRectEnum = FocusRectEnum.Light
        Public Property KeyActionEnter As KeyActionEnum = KeyActionEnum.MoveDown
        Public Property KeyActionTab As KeyActionEnum = KeyActionEnum.None
        Public Property ScrollBars As ScrollBars = ScrollBars.Both
        ''' <summary>
        ''' This stub never reads this, so no label appears for cells whose text is cut off.
        ''' C1FlexGrid shows such a label when this is True.
        ''' </summary>
        Public Property ShowCellLabels As Boolean
        Public Property UseCompatibleTextRendering As Boolean

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or
                     ControlStyles.UserPaint Or ControlStyles.Selectable Or ControlStyles.StandardDoubleClick, True)
            mRows = New RowCollection(Me)
            mCols = New ColumnCollection(Me)
            mTree = New GridTree(Me)
            Controls.AddRange(New Control() {mVsb, mHsb, mEditor})
            Padding = New Padding(1)
            TabStop = True
        End Sub

#Region " Object model "
        Public ReadOnly Property Rows As RowCollection
            Get
                Return mRows
            End Get
        End Property
        Public ReadOnly Property Cols As ColumnCollection
            Get
                Return mCols
            End Get
        End Property
        Public ReadOnly Property Styles As CellStyleCollection
            Get
                Return mStyles
            End Get
        End Property
        Public ReadOnly Property Tree As GridTree
            Get
                Return mTree
            End Get
        End Property
        Public Property BorderStyle As BorderStyleEnum
            Get
                Return mBorder
            End Get
            Set(value As BorderStyleEnum)
                mBorder = value
                Padding = New Padding(If(value = BorderStyleEnum.None, 0, 1))
                Redraw()
            End Set
        End Property
        Public Property SelectionMode As SelectionModeEnum
            Get
                Return mSelectionMode
            End Get
            Set(value As SelectionModeEnum)
                mSelectionMode = value
                Redraw()
            End Set
        End Property
        ''' <summary>Manual lets the form handle DragOver/DragDrop on the grid.</summary>
        Public Property DropMode As DropModeEnum
            Get
                Return mDropMode
            End Get
            Set(value As DropModeEnum)
                mDropMode = value
                AllowDrop = value = DropModeEnum.Manual
            End Set
        End Property
        ''' <summary>Office styles give blue header and selection colours, System the system colours.</summary>
        Public Property VisualStyle As VisualStyle
            Get
                Return mVisualStyle
            End Get
            Set(value As VisualStyle)
                mVisualStyle = value
                Select Case value
                    Case VisualStyle.Custom
                    Case VisualStyle.System
                        mStyles.Fixed.BackColor = SystemColors.Control
                        mStyles.Highlight.BackColor = SystemColors.Highlight
                        mStyles.Highlight.ForeColor = SystemColors.HighlightText
                    Case Else
                        mStyles.Fixed.BackColor = Color.FromArgb(221, 235, 250)
                        mStyles.Fixed.ForeColor = Color.FromArgb(21, 66, 139)
                        mStyles.Highlight.BackColor = Color.FromArgb(190, 215, 245)
                        mStyles.Highlight.ForeColor = Color.Black
                End Select
                Redraw()
            End Set
        End Property

        ''' <summary>Column layout, "cols,fixed,0,0,0,rowHeight,Columns:" then "i{Key:value;...}" entries ended by a tab.</summary>
        <Localizable(True)>
        Public Property ColumnInfo As String
            Get
                Dim sb As New System.Text.StringBuilder($"{mCols.Count},{mCols.Fixed},0,0,0,{mRows.DefaultSize},Columns:")
                For i As Integer = 0 To mCols.Count - 1
                    Dim c As Column = mCols(i)
                    sb.Append($"{i}{{Width:{c.Width};Name:""{c.Name}"";Caption:""{c.Caption}"";")
                    If c.DataType IsNot Nothing Then sb.Append($"DataType:{c.DataType.FullName};")
                    sb.Append($"TextAlign:{c.TextAlign};}}" & vbTab)
                Next
                Return sb.ToString()
            End Get
            Set(value As String)
                If String.IsNullOrEmpty(value) Then Return
                Dim k As Integer = value.IndexOf("Columns:")
                Dim head() As String = If(k < 0, value, value.Substring(0, k)).Split(","c)
                mCols.Count = CInt(head(0))
                If head.Length > 1 AndAlso head(1).Trim <> "" Then mCols.Fixed = CInt(head(1))
                If head.Length > 5 AndAlso Val(head(5)) > 0 Then mRows.DefaultSize = CInt(Val(head(5)))
                If k < 0 Then Return
                For Each m As Match In Regex.Matches(value.Substring(k + 8), "(\d+)\{((?:""[^""]*""|[^}""])*)\}")
                    Dim i As Integer = CInt(m.Groups(1).Value)
                    If i >= mCols.Count Then Continue For
                    Dim c As Column = mCols(i)
                    For Each kv As Match In Regex.Matches(m.Groups(2).Value, "(\w+):(""[^""]*""|[^;]*);")
                        Dim v As String = kv.Groups(2).Value.Trim(""""c)
                        Select Case kv.Groups(1).Value
                            Case "Width" : c.Width = CInt(Val(v))
                            Case "Name" : c.Name = v
                            Case "Caption" : c.Caption = v
                            Case "DataType" : c.DataType = Type.GetType(v)
                            Case "TextAlign" : c.TextAlign = CType([Enum].Parse(GetType(TextAlignEnum), v), TextAlignEnum)
                            Case "ComboList" : c.ComboList = v
                            Case "AllowEditing" : c.AllowEditing = CBool(v)
                        End Select
                    Next
                Next
                Redraw()
            End Set
        End Property

        ''' <summary>Styles, "Name{Key:value;...}" entries separated by tabs (BackColor, ForeColor, Font, TextAlign, Border).</summary>
        <Localizable(True)>
        Public Property StyleInfo As String
            Get
                Return mStyleInfo
            End Get
            Set(value As String)
                mStyleInfo = If(value, "")
                Dim cc As New ColorConverter
                For Each m As Match In Regex.Matches(mStyleInfo, "(\w+)\{([^}]*)\}")
                    Dim st As CellStyle = If(mStyles(m.Groups(1).Value), mStyles.Add(m.Groups(1).Value, mStyles.Normal))
                    For Each kv As Match In Regex.Matches(m.Groups(2).Value, "(\w+):([^;]*);")
                        Dim v As String = kv.Groups(2).Value.Trim()
                        Select Case kv.Groups(1).Value
                            Case "BackColor" : st.BackColor = CType(cc.ConvertFromInvariantString(v), Color)
                            Case "ForeColor" : st.ForeColor = CType(cc.ConvertFromInvariantString(v), Color)
                            Case "Font" : st.Font = CType(New FontConverter().ConvertFromInvariantString(v), Font)
                            Case "TextAlign" : st.TextAlign = CType([Enum].Parse(GetType(TextAlignEnum), v), TextAlignEnum)
                            ' Of a Border entry, this stub keeps only the third comma-separated
                            ' part, the colour. C1FlexGrid also reads the style, width and
                            ' direction. DrawCell here draws the grid lines of every non-fixed
                            ' cell one pixel wide in the Normal style's border colour.
                            Case "Border"
                                Dim p() As String = v.Split(","c)
                                If p.Length > 2 Then st.Border.Color = CType(cc.ConvertFromInvariantString(p(2).Trim), Color)
                        End Select
                    Next
                Next
                Redraw()
            End Set
        End Property
#End Region

#Region " Data "
        ''' <summary>A list (BindingSource, IBindingList, IList); each data row shows one item.</summary>
        Public Property DataSource As Object
            Get
                Return mDataSource
            End Get
            Set(value As Object)
                mDataSource = value
                Bind()
            End Set
        End Property

        Friend ReadOnly Property IsBound As Boolean
            Get
                Return mList IsNot Nothing
            End Get
        End Property

        Private Sub Bind()
            If mInit Then Return
            Dim bl As IBindingList = TryCast(mList, IBindingList)
            If bl IsNot Nothing Then RemoveHandler bl.ListChanged, AddressOf OnListChanged
            mList = If(mDataSource Is Nothing, Nothing, TryCast(ListBindingHelper.GetList(mDataSource), IList))
            bl = TryCast(mList, IBindingList)
            If bl IsNot Nothing Then AddHandler bl.ListChanged, AddressOf OnListChanged
            mProps = If(mList Is Nothing, Nothing, ListBindingHelper.GetListItemProperties(mList))
            If AutoGenerateColumns AndAlso mProps IsNot Nothing Then
                mCols.Count = mCols.Fixed
                For Each pd As PropertyDescriptor In mProps
                    mCols.Count += 1
                    With mCols(mCols.Count - 1)
                        .Name = pd.Name : .Caption = pd.DisplayName : .DataType = pd.PropertyType
                    End With
                Next
            End If
            SyncRows()
        End Sub

        Private Sub OnListChanged(sender As Object, e As ListChangedEventArgs)
            Select Case e.ListChangedType
                Case ListChangedType.ItemAdded
                    If mRows.Count - mRows.Fixed < mList.Count Then mRows.mList.Insert(mRows.Fixed + e.NewIndex, New GRow(Me))
                Case ListChangedType.ItemDeleted
                    If mRows.Count - mRows.Fixed > mList.Count Then mRows.mList.RemoveAt(mRows.Fixed + e.NewIndex)
                Case ListChangedType.Reset, ListChangedType.PropertyDescriptorChanged
                    mProps = ListBindingHelper.GetListItemProperties(mList)
            End Select
            SyncRows()
        End Sub

        Private Sub SyncRows()
            If mList IsNot Nothing Then mRows.SetCount(mRows.Fixed + mList.Count)
            RowsChanged()
        End Sub

        ''' <summary>Keeps the cursor inside the rows after they change.</summary>
        Friend Sub RowsChanged()
            Dim last As Integer = mRows.Count - 1
            If mRow > last OrElse mRowSel > last OrElse (mRow < mRows.Fixed AndAlso last >= mRows.Fixed) Then
                Dim r As Integer = If(last >= mRows.Fixed, Math.Min(Math.Max(mRow, mRows.Fixed), last), -1)
                SelectRange(r, Math.Max(mCol, mCols.Fixed), r, Math.Max(mCol, mCols.Fixed))
            End If
            Redraw()
        End Sub

        Friend Function BoundItem(row As Integer) As Object
            If mList Is Nothing OrElse row < mRows.Fixed OrElse row - mRows.Fixed >= mList.Count Then Return Nothing
            Return mList(row - mRows.Fixed)
        End Function

        Private Function BoundProperty(col As Integer) As PropertyDescriptor
            If mProps Is Nothing OrElse col < 0 OrElse col >= mCols.Count OrElse mCols(col).Name = "" Then Return Nothing
            Return mProps.Find(mCols(col).Name, False)
        End Function

        ''' <summary>Header rows give the caption; bound rows the item's property, or GetUnboundValue for other columns.</summary>
        Public Function GetData(row As Integer, col As Integer) As Object
            If row < 0 OrElse row >= mRows.Count OrElse col < 0 OrElse col >= mCols.Count Then Return Nothing
            Dim r As GRow = mRows(row)
            If row = 0 AndAlso mRows.Fixed > 0 Then Return mCols(col).Caption
            Dim item As Object = BoundItem(row)
            Dim v As Object = Nothing
            r.mData.TryGetValue(col, v)
            If item Is Nothing Then Return v
            Dim pd As PropertyDescriptor = BoundProperty(col)
            If pd IsNot Nothing Then Return pd.GetValue(item)
            Dim e As New UnboundValueEventArgs(row, col, v)
            RaiseEvent GetUnboundValue(Me, e)
            Return e.Value
        End Function
        Public Function GetData(row As Integer, colName As String) As Object
            Dim c As Column = mCols(colName)
            Return If(c Is Nothing, Nothing, GetData(row, c.Index))
        End Function

        Public Function SetData(row As Integer, col As Integer, value As Object) As Boolean
            If row = 0 AndAlso mRows.Fixed > 0 Then
                mCols(col).Caption = Convert.ToString(value)
                Return True
            End If
            Dim item As Object = BoundItem(row)
            Dim pd As PropertyDescriptor = If(item Is Nothing, Nothing, BoundProperty(col))
            If pd IsNot Nothing Then
                If pd.IsReadOnly Then Return False
                If value IsNot Nothing AndAlso Not pd.PropertyType.IsInstanceOfType(value) Then value = pd.Converter.ConvertFrom(Nothing, CultureInfo.CurrentCulture, value)
                pd.SetValue(item, value)
            Else
                mRows(row).mData(col) = value
                If item IsNot Nothing Then RaiseEvent SetUnboundValue(Me, New UnboundValueEventArgs(row, col, value))
            End If
            Redraw()
            Return True
        End Function

        Public Function GetDataDisplay(row As Integer, col As Integer) As String
            Return Convert.ToString(GetData(row, col), CultureInfo.CurrentCulture)
        End Function
        Public Function GetUserData(row As Integer, col As Integer) As Object
            Dim v As Object = Nothing
            If row >= 0 AndAlso row < mRows.Count Then mRows(row).mUserData.TryGetValue(col, v)
            Return v
        End Function
        Public Sub SetUserData(row As Integer, col As Integer, value As Object)
            mRows(row).mUserData(col) = value
        End Sub
        Public Function GetCellRange(row As Integer, col As Integer) As CellRange
            Return New CellRange(Me, row, col, row, col)
        End Function
        Public Function GetCellRange(row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer) As CellRange
            Return New CellRange(Me, row1, col1, row2, col2)
        End Function
#End Region

#Region " Selection "
        ''' <summary>The cursor row; setting it selects that row (in ListBox mode only that row).</summary>
        Public Property Row As Integer
            Get
                Return mRow
            End Get
            Set(value As Integer)
                [Select](value, If(mCol < 0, mCols.Fixed, mCol))
            End Set
        End Property
        Public Property Col As Integer
            Get
                Return mCol
            End Get
            Set(value As Integer)
                [Select](mRow, value)
            End Set
        End Property
        Public ReadOnly Property MouseRow As Integer
            Get
                Return mMouseRow
            End Get
        End Property
        Public ReadOnly Property MouseCol As Integer
            Get
                Return mMouseCol
            End Get
        End Property

        Public ReadOnly Property Selection As CellRange
            Get
                Select Case mSelectionMode
                    Case SelectionModeEnum.Row, SelectionModeEnum.ListBox
                        Return New CellRange(Me, mRow, mCols.Fixed, mRow, mCols.Count - 1)
                    Case SelectionModeEnum.RowRange
                        Return New CellRange(Me, mRow, mCols.Fixed, mRowSel, mCols.Count - 1)
                    Case SelectionModeEnum.Column, SelectionModeEnum.ColumnRange
                        Return New CellRange(Me, mRows.Fixed, mCol, mRows.Count - 1, If(mSelectionMode = SelectionModeEnum.Column, mCol, mColSel))
                    Case SelectionModeEnum.Cell
                        Return New CellRange(Me, mRow, mCol, mRow, mCol)
                    Case Else
                        Return New CellRange(Me, mRow, mCol, mRowSel, mColSel)
                End Select
            End Get
        End Property

        Public Overloads Sub [Select](row As Integer, col As Integer)
            SelectRange(row, col, row, col)
        End Sub
        Public Overloads Sub [Select](range As CellRange)
            SelectRange(range.r1, range.c1, range.r2, range.c2)
        End Sub

        Private Sub SelectRange(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            Dim changed As Boolean = r1 <> mRow OrElse c1 <> mCol OrElse r2 <> mRowSel OrElse c2 <> mColSel
            If mSelectionMode = SelectionModeEnum.ListBox Then
                For i As Integer = 0 To mRows.Count - 1
                    Dim sel As Boolean = i >= mRows.Fixed AndAlso i >= Math.Min(r1, r2) AndAlso i <= Math.Max(r1, r2)
                    changed = changed OrElse mRows(i).mSelected <> sel
                    mRows(i).mSelected = sel
                Next
            End If
            mRow = r1 : mCol = c1 : mRowSel = r2 : mColSel = c2
            If changed Then
                Redraw()
                OnSelChange()
            End If
        End Sub

        Friend Sub OnSelChange()
            RaiseEvent SelChange(Me, EventArgs.Empty)
        End Sub
#End Region

#Region " Layout "
        ''' <summary>Content Y and height of every row; rows under a collapsed node get height 0.</summary>
        Friend Sub CalcRows(ByRef tops() As Integer, ByRef hts() As Integer)
            Dim n As Integer = mRows.Count
            ReDim tops(n), hts(n)
            Dim y As Integer = 0, hideBelow As Integer = -1
            For i As Integer = 0 To n - 1
                Dim r As GRow = mRows(i)
                Dim visible As Boolean = True
                If hideBelow >= 0 Then
                    If r.IsNode AndAlso r.Node.Level <= hideBelow Then hideBelow = -1 Else visible = False
                End If
                If visible AndAlso r.IsNode AndAlso r.Node.Collapsed Then hideBelow = r.Node.Level
                tops(i) = y
                hts(i) = If(visible, r.HeightDisplay, 0)
                y += hts(i)
            Next
            tops(n) = y
        End Sub

        Private Function ColLefts() As Integer()
            Dim l(mCols.Count) As Integer
            For i As Integer = 0 To mCols.Count - 1
                l(i + 1) = l(i) + mCols(i).Width
            Next
            Return l
        End Function

        ''' <summary>The cell area: the client area inside the border without the scroll bars.</summary>
        Private ReadOnly Property DataArea As Rectangle
            Get
                Dim r As Rectangle = DisplayRectangle
                If mVsb.Visible Then r.Width -= mVsb.Width
                If mHsb.Visible Then r.Height -= mHsb.Height
                Return r
            End Get
        End Property

        Private Function FixedHeight(tops() As Integer) As Integer
            Return tops(Math.Min(mRows.Fixed + mRows.Frozen, mRows.Count))
        End Function
        Private Function FixedWidth(lefts() As Integer) As Integer
            Return lefts(Math.Min(mCols.Fixed, mCols.Count))
        End Function

        ''' <summary>Scroll offset, zero or negative as in the original grid.</summary>
        Public Property ScrollPosition As Point
            Get
                Return New Point(If(mHsb.Visible, -mHsb.Value, 0), If(mVsb.Visible, -mVsb.Value, 0))
            End Get
            Set(value As Point)
                UpdateScrollBars()
                If mHsb.Visible Then mHsb.Value = Math.Max(0, Math.Min(-value.X, mHsb.Maximum - mHsb.LargeChange + 1))
                If mVsb.Visible Then mVsb.Value = Math.Max(0, Math.Min(-value.Y, mVsb.Maximum - mVsb.LargeChange + 1))
                Invalidate()
            End Set
        End Property

        ''' <summary>The part of the cell area that scrolls (below the fixed and frozen rows, right of the fixed columns).</summary>
        Public ReadOnly Property ScrollableRectangle As Rectangle
            Get
                Dim tops() As Integer = Nothing, hts() As Integer = Nothing
                CalcRows(tops, hts)
                Dim a As Rectangle = DataArea
                Dim fh As Integer = FixedHeight(tops), fw As Integer = FixedWidth(ColLefts())
                Return New Rectangle(a.X + fw, a.Y + fh, Math.Max(0, a.Width - fw), Math.Max(0, a.Height - fh))
            End Get
        End Property

        Private Sub UpdateScrollBars()
            If mInit Then Return
            Dim tops() As Integer = Nothing, hts() As Integer = Nothing
            CalcRows(tops, hts)
            Dim lefts() As Integer = ColLefts()
            Dim area As Rectangle = DisplayRectangle
            Dim fh As Integer = FixedHeight(tops), fw As Integer = FixedWidth(lefts)
            Dim contentH As Integer = tops(mRows.Count) - fh, contentW As Integer = lefts(mCols.Count) - fw
            Dim allowV As Boolean = ScrollBars = ScrollBars.Vertical OrElse ScrollBars = ScrollBars.Both
            Dim allowH As Boolean = ScrollBars = ScrollBars.Horizontal OrElse ScrollBars = ScrollBars.Both
            Dim needV As Boolean = allowV AndAlso contentH > area.Height - fh
            Dim needH As Boolean = allowH AndAlso contentW > area.Width - fw - If(needV, mVsb.Width, 0)
            needV = allowV AndAlso contentH > area.Height - fh - If(needH, mHsb.Height, 0)
            SetBar(mVsb, needV, contentH, area.Height - fh - If(needH, mHsb.Height, 0), mRows.DefaultSize)
            SetBar(mHsb, needH, contentW, area.Width - fw - If(needV, mVsb.Width, 0), 20)
        End Sub

        Private Shared Sub SetBar(sb As ScrollBar, need As Boolean, content As Integer, view As Integer, small As Integer)
            sb.Visible = need
            If Not need Then
                sb.Value = 0
                Return
            End If
            sb.Minimum = 0
            sb.Maximum = content
            sb.LargeChange = Math.Max(1, view)
            sb.SmallChange = Math.Max(1, small)
            sb.Value = Math.Max(0, Math.Min(sb.Value, content - sb.LargeChange + 1))
        End Sub

        Private Sub Scrolled(sender As Object, e As ScrollEventArgs) Handles mVsb.Scroll, mHsb.Scroll
            FinishEditing(True)
            Invalidate()
        End Sub

        ''' <summary>Screen rectangle of a cell (unclipped).</summary>
        Private Function CellRect(row As Integer, col As Integer, tops() As Integer, hts() As Integer, lefts() As Integer) As Rectangle
            Dim a As Rectangle = DataArea
            Dim sp As Point = ScrollPosition
            Dim x As Integer = a.X + lefts(col) + If(col >= mCols.Fixed, sp.X, 0)
            Dim y As Integer = a.Y + tops(row) + If(row >= mRows.Fixed + mRows.Frozen, sp.Y, 0)
            Dim w As Integer = lefts(col + 1) - lefts(col)
            If ExtendLastCol AndAlso col = mCols.Count - 1 Then w = Math.Max(w, a.Right - x)
            Return New Rectangle(x, y, w, hts(row))
        End Function

        Public Function HitTest(x As Integer, y As Integer) As HitTestInfo
            Dim tops() As Integer = Nothing, hts() As Integer = Nothing
            CalcRows(tops, hts)
            Dim lefts() As Integer = ColLefts()
            Dim a As Rectangle = DataArea
            If Not a.Contains(x, y) Then Return New HitTestInfo(-1, -1, HitTestTypeEnum.None)
            Dim fh As Integer = FixedHeight(tops), fw As Integer = FixedWidth(lefts)
            Dim row As Integer = -1, col As Integer = -1
            For i As Integer = 0 To mRows.Count - 1
                Dim rc As Rectangle = CellRect(i, 0, tops, hts, lefts)
                If hts(i) > 0 AndAlso y >= rc.Y AndAlso y < rc.Bottom AndAlso (i < mRows.Fixed + mRows.Frozen OrElse y >= a.Y + fh) Then row = i : Exit For
            Next
            Dim onBorder As Boolean = False
            For i As Integer = 0 To mCols.Count - 1
                Dim rc As Rectangle = CellRect(0, i, tops, hts, lefts)
                If x >= rc.X AndAlso x < rc.Right AndAlso (i < mCols.Fixed OrElse x >= a.X + fw) Then
                    col = i
                    onBorder = rc.Right - x <= 3 OrElse (x - rc.X < 3 AndAlso i > 0)
                    If x - rc.X < 3 AndAlso i > 0 Then col = i - 1
                    Exit For
                End If
            Next
            If row < 0 OrElse col < 0 Then Return New HitTestInfo(row, col, HitTestTypeEnum.None)
            If row < mRows.Fixed Then Return New HitTestInfo(row, col, If(onBorder, HitTestTypeEnum.ColumnResize, HitTestTypeEnum.ColumnHeader))
            Dim cell As Rectangle = CellRect(row, col, tops, hts, lefts)
            Dim r As GRow = mRows(row)
            If col = mTree.Column AndAlso r.IsNode Then
                Dim gx As Integer = cell.X + r.Node.Level * mTree.Indent
                If x >= gx AndAlso x < gx + mTree.Indent Then Return New HitTestInfo(row, col, HitTestTypeEnum.OutlineTree)
            End If
            If IsBoolCell(row, col) Then Return New HitTestInfo(row, col, HitTestTypeEnum.Checkbox)
            If HasButton(row, col) AndAlso x >= cell.Right - cell.Height Then Return New HitTestInfo(row, col, HitTestTypeEnum.EditButton)
            Return New HitTestInfo(row, col, HitTestTypeEnum.Cell)
        End Function

        Private Function IsBoolCell(row As Integer, col As Integer) As Boolean
            Return row >= mRows.Fixed AndAlso (mCols(col).DataType Is GetType(Boolean) OrElse TypeOf GetData(row, col) Is Boolean)
        End Function
        Private Function CanEdit(row As Integer, col As Integer) As Boolean
            Return AllowEditing AndAlso mCols(col).AllowEditing AndAlso row >= mRows.Fixed AndAlso col >= mCols.Fixed
        End Function
        Private Function HasButton(row As Integer, col As Integer) As Boolean
            Return CanEdit(row, col) AndAlso row = mRow AndAlso col = mCol AndAlso mCols(col).ComboList = "..."
        End Function

        Private Sub ShowCell(row As Integer)
            If row < mRows.Fixed + mRows.Frozen OrElse Not mVsb.Visible Then Return
            Dim tops() As Integer = Nothing, hts() As Integer = Nothing
            CalcRows(tops, hts)
            Dim y As Integer = tops(row) - FixedHeight(tops)
            If y < mVsb.Value Then
                mVsb.Value = y
            ElseIf y + hts(row) > mVsb.Value + mVsb.LargeChange Then
                mVsb.Value = Math.Min(y + hts(row) - mVsb.LargeChange, mVsb.Maximum - mVsb.LargeChange + 1)
            End If
            Invalidate()
        End Sub

        Public Sub BeginUpdate()
            mUpdating += 1
        End Sub
        Public Sub EndUpdate()
            mUpdating = Math.Max(0, mUpdating - 1)
            Redraw()
        End Sub
        Friend Sub Redraw()
            If mUpdating > 0 OrElse mInit Then Return
            UpdateScrollBars()
            Invalidate()
        End Sub
        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            Redraw()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            mInit = True
        End Sub
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            mInit = False
            Bind()
        End Sub
#End Region

#Region " Painting "
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g As Graphics = e.Graphics
            Dim a As Rectangle = DataArea
            Using b As New SolidBrush(mStyles.EmptyArea.BackColor)
                g.FillRectangle(b, ClientRectangle)
            End Using
            Dim tops() As Integer = Nothing, hts() As Integer = Nothing
            CalcRows(tops, hts)
            Dim lefts() As Integer = ColLefts()
            Dim fh As Integer = FixedHeight(tops), fw As Integer = FixedWidth(lefts)
            For pass As Integer = 0 To 3
                ' Scrolling cells first, then the fixed columns, the fixed rows and their corner over them.
                Dim fixedRows As Boolean = pass >= 2, fixedCols As Boolean = pass = 1 OrElse pass = 3
                Dim clip As New Rectangle(If(fixedCols, a.X, a.X + fw), If(fixedRows, a.Y, a.Y + fh),
                                          If(fixedCols, fw, a.Width - fw), If(fixedRows, fh, a.Height - fh))
                clip.Intersect(a)
                If clip.Width <= 0 OrElse clip.Height <= 0 Then Continue For
                g.SetClip(clip)
                For r As Integer = If(fixedRows, 0, mRows.Fixed + mRows.Frozen) To If(fixedRows, mRows.Fixed + mRows.Frozen, mRows.Count) - 1
                    If r >= mRows.Count OrElse hts(r) = 0 Then Continue For
                    For c As Integer = If(fixedCols, 0, mCols.Fixed) To If(fixedCols, mCols.Fixed, mCols.Count) - 1
                        If c >= mCols.Count Then Exit For
                        Dim rc As Rectangle = CellRect(r, c, tops, hts, lefts)
                        If rc.IntersectsWith(clip) AndAlso rc.Width > 0 Then DrawCell(g, r, c, rc)
                    Next
                Next
            Next
            g.ResetClip()
            If mBorder <> BorderStyleEnum.None Then ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            MyBase.OnPaint(e)
        End Sub

        Private Sub DrawCell(g As Graphics, r As Integer, c As Integer, rc As Rectangle)
            Dim row As GRow = mRows(r)
            Dim fixedCell As Boolean = r < mRows.Fixed OrElse c < mCols.Fixed
            Dim st As CellStyle = Nothing
            row.mCellStyles.TryGetValue(c, st)
            st = If(st, If(row.OwnStyle, If(fixedCell, mStyles.Fixed, mStyles.Normal)))
            Dim selected As Boolean = Not fixedCell AndAlso IsSelected(r, c)
            Dim back As Color = If(selected, mStyles.Highlight.BackColor, st.BackColor)
            Dim fore As Color = If(selected, mStyles.Highlight.ForeColor, st.ForeColor)
            If back.IsEmpty Then back = mStyles.Normal.BackColor
            If fore.IsEmpty Then fore = ForeColor
            Using b As New SolidBrush(back)
                g.FillRectangle(b, rc)
            End Using
            Using p As New Pen(If(fixedCell, SystemColors.ControlDark, mStyles.Normal.Border.Color))
                g.DrawLine(p, rc.Right - 1, rc.Y, rc.Right - 1, rc.Bottom - 1)
                g.DrawLine(p, rc.X, rc.Bottom - 1, rc.Right - 1, rc.Bottom - 1)
            End Using
            Dim value As Object = GetData(r, c)
            Dim text As String = Convert.ToString(value, CultureInfo.CurrentCulture)
            ' The handler gets no Graphics or bounds, and only its Text is read back, so it cannot
            ' paint the cell itself. C1FlexGrid's OwnerDrawCell hands over the graphics and cell
            ' bounds and lets the handler take over drawing.
            If DrawMode = DrawModeEnum.OwnerDraw Then
                Dim e As New OwnerDrawCellEventArgs(r, c, text, st)
                RaiseEvent OwnerDrawCell(Me, e)
                text = e.Text
            End If
            Dim inner As Rectangle = Rectangle.Inflate(rc, -2, 0)
            If c = mTree.Column AndAlso row.IsNode Then
                Dim gx As Integer = inner.X + row.Node.Level * mTree.Indent
                If row.Node.HasChildren Then
                    Dim box As New Rectangle(gx + (mTree.Indent - 9) \ 2, rc.Y + (rc.Height - 9) \ 2, 8, 8)
                    g.DrawRectangle(SystemPens.ControlDark, box)
                    g.DrawLine(SystemPens.ControlText, box.X + 2, box.Y + 4, box.Right - 2, box.Y + 4)
                    If row.Node.Collapsed Then g.DrawLine(SystemPens.ControlText, box.X + 4, box.Y + 2, box.X + 4, box.Bottom - 2)
                End If
                inner = New Rectangle(gx + mTree.Indent, inner.Y, Math.Max(0, inner.Right - gx - mTree.Indent), inner.Height)
            End If
            Dim col As Column = mCols(c)
            If Not fixedCell AndAlso col.ImageMap IsNot Nothing AndAlso value IsNot Nothing AndAlso col.ImageMap.Contains(value) Then
                Dim img As Image = TryCast(col.ImageMap(value), Image)
                If img IsNot Nothing Then
                    Dim ix As Integer = If(col.ImageAlign = ImageAlignEnum.CenterCenter, inner.X + (inner.Width - img.Width) \ 2,
                                           If(col.ImageAlign = ImageAlignEnum.RightCenter, inner.Right - img.Width, inner.X))
                    g.DrawImage(img, ix, rc.Y + (rc.Height - img.Height) \ 2, img.Width, img.Height)
                    If Not col.ImageAndText Then text = "" Else inner = New Rectangle(inner.X + img.Width + 2, inner.Y, Math.Max(0, inner.Width - img.Width - 2), inner.Height)
                End If
            End If
            If IsBoolCell(r, c) Then
                Dim cb As New Rectangle(rc.X + (rc.Width - 13) \ 2, rc.Y + (rc.Height - 13) \ 2, 13, 13)
                ControlPaint.DrawCheckBox(g, cb, If(TypeOf value Is Boolean AndAlso CBool(value), ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                text = ""
            End If
            If HasButton(r, c) Then
                Dim bt As New Rectangle(rc.Right - rc.Height, rc.Y, rc.Height - 1, rc.Height - 1)
                ControlPaint.DrawButton(g, bt, ButtonState.Normal)
                TextRenderer.DrawText(g, "...", Font, bt, SystemColors.ControlText)
                inner.Width = Math.Max(0, inner.Width - bt.Width)
            End If
            If r < mRows.Fixed AndAlso c = mSortCol AndAlso mSortOrder <> SortFlags.None Then
                Dim cx As Integer = rc.Right - 10, cy As Integer = rc.Y + rc.Height \ 2
                Dim pts() As Point = If(mSortOrder = SortFlags.Ascending,
                    {New Point(cx - 4, cy + 2), New Point(cx + 4, cy + 2), New Point(cx, cy - 3)},
                    {New Point(cx - 4, cy - 2), New Point(cx + 4, cy - 2), New Point(cx, cy + 3)})
                g.FillPolygon(SystemBrushes.ControlDark, pts)
                inner.Width = Math.Max(0, inner.Width - 14)
            End If
            If text <> "" Then TextRenderer.DrawText(g, text, If(st.Font, Font), inner, fore, AlignFlags(If(fixedCell, st.TextAlign, col.TextAlign), value))
            If Focused AndAlso r = mRow AndAlso c = mCol AndAlso FocusRect <> FocusRectEnum.None AndAlso mSelectionMode <> SelectionModeEnum.ListBox Then
                Using p As New Pen(SystemColors.ControlText, If(FocusRect = FocusRectEnum.Heavy OrElse FocusRect = FocusRectEnum.Bold, 2, 1))
                    g.DrawRectangle(p, rc.X + 1, rc.Y + 1, rc.Width - 3, rc.Height - 3)
                End Using
            End If
        End Sub

        Private Shared Function AlignFlags(a As TextAlignEnum, value As Object) As TextFormatFlags
            Dim f As TextFormatFlags = TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix Or TextFormatFlags.SingleLine
            Dim n As String = a.ToString()
            If n.StartsWith("Center") Then
                f = f Or TextFormatFlags.HorizontalCenter
            ElseIf n.StartsWith("Right") OrElse (n.StartsWith("General") AndAlso value IsNot Nothing AndAlso
                    (TypeOf value Is Integer OrElse TypeOf value Is Double OrElse TypeOf value Is Decimal OrElse TypeOf value Is Single OrElse TypeOf value Is Long OrElse TypeOf value Is Short)) Then
                f = f Or TextFormatFlags.Right
            End If
            If n.EndsWith("Top") Then Return f
            Return f Or If(n.EndsWith("Bottom"), TextFormatFlags.Bottom, TextFormatFlags.VerticalCenter)
        End Function

        Private Function IsSelected(r As Integer, c As Integer) As Boolean
            If mSelectionMode = SelectionModeEnum.ListBox Then Return mRows(r).mSelected
            Dim s As CellRange = Selection
            Return s.IsValid AndAlso r >= s.TopRow AndAlso r <= s.BottomRow AndAlso c >= s.LeftCol AndAlso c <= s.RightCol AndAlso
                Not (mSelectionMode <= SelectionModeEnum.CellRange AndAlso r = mRow AndAlso c = mCol)
        End Function

        Public Sub ShowSortAt(order As SortFlags, col As Integer)
            mSortOrder = order
            mSortCol = col
            Invalidate()
        End Sub
#End Region

#Region " Mouse and keyboard "
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            FinishEditing(True)
            If Not Focused Then Focus()
            Dim ht As HitTestInfo = HitTest(e.X, e.Y)
            mMouseRow = ht.Row : mMouseCol = ht.Column
            Dim be As New BeforeMouseDownEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta)
            RaiseEvent BeforeMouseDown(Me, be)
            If Not be.Cancel AndAlso e.Button = MouseButtons.Left Then
                Select Case ht.Type
                    Case HitTestTypeEnum.ColumnResize
                        ' This stub only resizes columns: with Rows or Both, dragging a row border
                        ' does nothing here. C1FlexGrid lets the user resize rows with those
                        ' values.
                        If AllowResizing = AllowResizingEnum.Columns OrElse AllowResizing = AllowResizingEnum.Both Then
                            Dim re As New RowColEventArgs(-1, ht.Column)
                            RaiseEvent BeforeResizeColumn(Me, re)
                            If Not re.Cancel Then mResizeCol = ht.Column : mResizeX = e.X : mResizeW = mCols(ht.Column).Width
                        End If
                    Case HitTestTypeEnum.ColumnHeader
                        If AllowSorting <> AllowSortingEnum.None AndAlso ht.Column >= mCols.Fixed Then DoSort(ht.Column)
                    Case HitTestTypeEnum.OutlineTree
                        mRows(ht.Row).Node.Collapsed = Not mRows(ht.Row).Node.Collapsed
                    Case HitTestTypeEnum.Cell, HitTestTypeEnum.Checkbox, HitTestTypeEnum.EditButton
                        If ht.Type = HitTestTypeEnum.EditButton Then RaiseEvent CellButtonClick(Me, New RowColEventArgs(ht.Row, ht.Column))
                        ClickCell(ht.Row, ht.Column)
                        If ht.Type = HitTestTypeEnum.Checkbox Then ToggleCheck(ht.Row, ht.Column)
                End Select
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Private Sub ClickCell(r As Integer, c As Integer)
            Dim ctrl As Boolean = (ModifierKeys And Keys.Control) <> 0, shift As Boolean = (ModifierKeys And Keys.Shift) <> 0
            If mSelectionMode = SelectionModeEnum.ListBox AndAlso (ctrl OrElse shift) Then
                If shift AndAlso mRow >= mRows.Fixed Then
                    For i As Integer = Math.Min(mRow, r) To Math.Max(mRow, r)
                        mRows(i).mSelected = True
                    Next
                Else
                    mRows(r).mSelected = Not mRows(r).mSelected
                End If
                mRow = r : mCol = c : mRowSel = r : mColSel = c
                Redraw()
                OnSelChange()
            ElseIf shift AndAlso mRow >= 0 Then
                SelectRange(mRow, mCol, r, c)
            Else
                [Select](r, c)
                mDragSel = True
            End If
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            Dim ht As HitTestInfo = HitTest(e.X, e.Y)
            mMouseRow = ht.Row : mMouseCol = ht.Column
            If mResizeCol >= 0 Then
                mCols(mResizeCol).Width = Math.Max(4, mResizeW + e.X - mResizeX)
            ElseIf mDragSel AndAlso e.Button = MouseButtons.Left AndAlso ht.Row >= mRows.Fixed AndAlso ht.Column >= 0 AndAlso
                    mSelectionMode <> SelectionModeEnum.ListBox AndAlso mSelectionMode <> SelectionModeEnum.Row Then
                SelectRange(mRow, mCol, ht.Row, ht.Column)
            End If
            Cursor = If(mResizeCol >= 0 OrElse ht.Type = HitTestTypeEnum.ColumnResize, Cursors.VSplit, Cursors.Default)
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            mDragSel = False
            If mResizeCol >= 0 Then
                Dim c As Integer = mResizeCol
                mResizeCol = -1
                RaiseEvent AfterResizeColumn(Me, New RowColEventArgs(-1, c))
            End If
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            Dim be As New BeforeMouseDownEventArgs(e.Button, e.Clicks, e.X, e.Y, e.Delta)
            RaiseEvent BeforeDoubleClick(Me, be)
            If Not be.Cancel Then
                Dim ht As HitTestInfo = HitTest(e.X, e.Y)
                If ht.Type = HitTestTypeEnum.Cell Then StartEditing(ht.Row, ht.Column)
            End If
            MyBase.OnMouseDoubleClick(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            If mVsb.Visible Then
                mVsb.Value = Math.Max(0, Math.Min(mVsb.Value - Math.Sign(e.Delta) * 3 * mRows.DefaultSize, mVsb.Maximum - mVsb.LargeChange + 1))
                Invalidate()
            End If
            MyBase.OnMouseWheel(e)
        End Sub

        Protected Overrides Sub OnDragOver(e As DragEventArgs)
            Dim p As Point = PointToClient(New Point(e.X, e.Y))
            mMouseRow = HitTest(p.X, p.Y).Row
            MyBase.OnDragOver(e)
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            Invalidate()
            MyBase.OnGotFocus(e)
        End Sub
        Protected Overrides Sub OnLostFocus(e As EventArgs)
            Invalidate()
            MyBase.OnLostFocus(e)
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.PageUp, Keys.PageDown, Keys.Home, Keys.End
                    Return True
                Case Keys.Enter
                    Return KeyActionEnter <> KeyActionEnum.None
                Case Keys.Tab
                    Return KeyActionTab <> KeyActionEnum.None
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled OrElse mRows.Count <= mRows.Fixed Then Return
            Dim r As Integer = Math.Max(mRow, mRows.Fixed), c As Integer = Math.Max(mCol, mCols.Fixed)
            Dim page As Integer = Math.Max(1, ScrollableRectangle.Height \ Math.Max(1, mRows.DefaultSize))
            Select Case e.KeyCode
                Case Keys.Up : r -= 1
                Case Keys.Down : r += 1
                Case Keys.PageUp : r -= page
                Case Keys.PageDown : r += page
                Case Keys.Home : r = mRows.Fixed
                Case Keys.End : r = mRows.Count - 1
                Case Keys.Left : c -= 1
                Case Keys.Right : c += 1
                Case Keys.F2
                    StartEditing(r, c) : Return
                Case Keys.Space
                    If IsBoolCell(r, c) Then ToggleCheck(r, c)
                    Return
                Case Keys.Delete
                    If AllowDelete Then DeleteRows()
                    Return
                Case Keys.Enter
                    If KeyActionEnter = KeyActionEnum.MoveDown Then r += 1 Else If KeyActionEnter <> KeyActionEnum.None Then c += 1
                Case Keys.Tab
                    If KeyActionTab = KeyActionEnum.None Then Return
                    c += If(e.Shift, -1, 1)
                    If c >= mCols.Count Then c = mCols.Fixed : r += 1
                    If c < mCols.Fixed Then c = mCols.Count - 1 : r -= 1
                    If (r >= mRows.Count OrElse r < mRows.Fixed) AndAlso KeyActionTab = KeyActionEnum.MoveAcrossOut Then
                        Parent?.SelectNextControl(Me, Not e.Shift, True, True, True)
                        Return
                    End If
                Case Else
                    Return
            End Select
            r = Math.Max(mRows.Fixed, Math.Min(r, mRows.Count - 1))
            c = Math.Max(mCols.Fixed, Math.Min(c, mCols.Count - 1))
            If e.Shift AndAlso e.KeyCode <> Keys.Tab AndAlso mSelectionMode <> SelectionModeEnum.ListBox AndAlso mRow >= 0 Then SelectRange(mRow, mCol, r, c) Else [Select](r, c)
            ShowCell(r)
            e.Handled = True
        End Sub

        Private Sub DoSort(col As Integer)
            Dim order As SortFlags = If(mSortCol = col AndAlso mSortOrder = SortFlags.Ascending, SortFlags.Descending, SortFlags.Ascending)
            Dim e As New SortColEventArgs(col, order)
            RaiseEvent BeforeSort(Me, e)
            If e.Cancel Then Return
            Dim bl As IBindingList = TryCast(mList, IBindingList)
            Dim pd As PropertyDescriptor = BoundProperty(col)
            If bl IsNot Nothing AndAlso bl.SupportsSorting AndAlso pd IsNot Nothing Then
                bl.ApplySort(pd, If(order = SortFlags.Ascending, ListSortDirection.Ascending, ListSortDirection.Descending))
            ElseIf mList Is Nothing Then
                Dim data As List(Of GRow) = mRows.mList.Skip(mRows.Fixed).ToList()
                Dim keys As Dictionary(Of GRow, Object) = data.ToDictionary(Function(x) x, Function(x) GetData(mRows.mList.IndexOf(x), col))
                data.Sort(Function(x, y) If(order = SortFlags.Ascending, 1, -1) * Comparer.Default.Compare(keys(x), keys(y)))
                mRows.mList.RemoveRange(mRows.Fixed, data.Count)
                mRows.mList.AddRange(data)
            End If
            ShowSortAt(order, col)
            Redraw()
            RaiseEvent AfterSort(Me, New SortColEventArgs(col, order))
        End Sub

        Private Sub DeleteRows()
            Dim e As New RowColEventArgs(mRow, mCol)
            RaiseEvent BeforeDeleteRow(Me, e)
            If e.Cancel Then Return
            Dim sel As List(Of GRow) = mRows.Selected
            For i As Integer = sel.Count - 1 To 0 Step -1
                Dim idx As Integer = sel(i).Index
                If mList Is Nothing Then
                    mRows.mList.RemoveAt(idx)
                ElseIf Not mList.IsFixedSize AndAlso Not mList.IsReadOnly Then
                    mList.RemoveAt(idx - mRows.Fixed)
                End If
            Next
            SyncRows()
        End Sub
#End Region

#Region " Editing "
        Private Sub ToggleCheck(r As Integer, c As Integer)
            If Not CanEdit(r, c) Then Return
            Dim v As Object = GetData(r, c)
            If SetData(r, c, Not (TypeOf v Is Boolean AndAlso CBool(v))) Then RaiseEvent AfterEdit(Me, New RowColEventArgs(r, c))
        End Sub

        ''' <summary>Shows a TextBox over the cell; Enter or leaving it stores the text, Esc drops it.</summary>
        Private Sub StartEditing(r As Integer, c As Integer)
            ' Every edit uses the one TextBox. A ComboList of "|"-separated items gives no
            ' drop-down list here, as it does in C1FlexGrid, and "..." only adds the cell button.
            If r < 0 OrElse c < 0 OrElse r >= mRows.Count OrElse c >= mCols.Count OrElse Not CanEdit(r, c) OrElse IsBoolCell(r, c) Then Return
            Dim pd As PropertyDescriptor = If(BoundItem(r) Is Nothing, Nothing, BoundProperty(c))
            If pd IsNot Nothing AndAlso pd.IsReadOnly Then Return
            ShowCell(r)
            Dim tops() As Integer = Nothing, hts() As Integer = Nothing
            CalcRows(tops, hts)
            mEditRow = r : mEditCol = c
            mEditor.Bounds = Rectangle.Inflate(CellRect(r, c, tops, hts, ColLefts()), -1, -1)
            mEditor.Font = Font
            mEditor.Text = GetDataDisplay(r, c)
            mEditor.Visible = True
            mEditor.Focus()
            mEditor.SelectAll()
        End Sub

        Private Sub FinishEditing(commit As Boolean)
            If mEditRow < 0 Then Return
            Dim r As Integer = mEditRow, c As Integer = mEditCol
            mEditRow = -1 : mEditCol = -1
            mEditor.Visible = False
            If commit AndAlso mEditor.Text <> GetDataDisplay(r, c) Then
                Dim ok As Boolean
                Try
                    ok = SetData(r, c, mEditor.Text)
                Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex.InnerException Is FormatException OrElse TypeOf ex Is NotSupportedException
                    ok = False
                End Try
                If ok Then RaiseEvent AfterEdit(Me, New RowColEventArgs(r, c))
            End If
            Focus()
        End Sub

        Private Sub mEditor_KeyDown(sender As Object, e As KeyEventArgs) Handles mEditor.KeyDown
            If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape Then
                FinishEditing(e.KeyCode = Keys.Enter)
                e.Handled = True
                e.SuppressKeyPress = True
            End If
        End Sub
        Private Sub mEditor_Leave(sender As Object, e As EventArgs) Handles mEditor.Leave
            FinishEditing(True)
        End Sub
#End Region

    End Class

End Namespace
