' Stand-in for the ComponentOne FlexGrid (C1.Win.C1FlexGrid), a commercial control not served here:
' the object model the parts use (rows, columns, styles, cell ranges, tree nodes, event arguments, enums).
Imports System.ComponentModel

Namespace C1.Win.C1FlexGrid

    ''' <summary>
    ''' Declares the FlexGrid enums and the object model that the grid class works through: columns,
    ''' rows, outline nodes, styles, cell ranges, the tree settings, hit-test results and event
    ''' arguments. Columns and rows live in plain lists inside their collections, and each one finds
    ''' its own Index by searching its grid's list, so any lookup by index scans that list. Changing
    ''' a column, row, node, style or tree setting calls back into the grid through Redraw, and
    ''' changing the row count or fixed rows calls RowsChanged. A node finds its parent and whether
    ''' it has children by walking the neighbouring rows, so these results depend only on row order
    ''' and levels. Named styles are kept in a case-insensitive dictionary that starts with Normal,
    ''' Fixed, Highlight and EmptyArea. A CellRange keeps its anchor corner as given, and its
    ''' TopRow, BottomRow, LeftCol and RightCol take the minimum and maximum of the two corners.
    ''' </summary>
    Public Enum AllowDraggingEnum
        None
        Columns
        Rows
        Both
    End Enum
    Public Enum AllowResizingEnum
        None
        Columns
        Rows
        Both
    End Enum
    Public Enum AllowSortingEnum
        None
        SingleColumn
        MultiColumn
    End Enum
    Public Enum DrawModeEnum
        Normal
        OwnerDraw
    End Enum
    Public Enum DropModeEnum
        None
        Manual
    End Enum
    Public Enum FocusRectEnum
        None
        Light
        Solid
        Heavy
        Inset
        Raised
        Bold
    End Enum
    Public Enum HitTestTypeEnum
        None
        Cell
        ColumnHeader
        ColumnResize
        Checkbox
        OutlineTree
        EditButton
    End Enum
    Public Enum ImageAlignEnum
        LeftCenter
        CenterCenter
        RightCenter
    End Enum
    Public Enum KeyActionEnum
        None
        MoveDown
        MoveAcross
        MoveAcrossOut
    End Enum
    Public Enum SelectionModeEnum
        [Default]
        Cell
        CellRange
        Row
        RowRange
        Column
        ColumnRange
        ListBox
    End Enum
    <Flags>
    Public Enum SortFlags
        None = 0
        Ascending = 1
        Descending = 2
    End Enum
    Public Enum TextAlignEnum
        LeftTop
        LeftCenter
        LeftBottom
        CenterTop
        CenterCenter
        CenterBottom
        RightTop
        RightCenter
        RightBottom
        GeneralTop
        GeneralCenter
        GeneralBottom
    End Enum
    <Flags>
    Public Enum TreeStyleFlags
        None = 0
        Lines = 1
        Symbols = 2
        Simple = 3
    End Enum
    Public Enum VisualStyle
        Custom
        System
        Office2007Blue
        Office2007Silver
        Office2007Black
        Office2010Blue
        Office2010Silver
        Office2010Black
    End Enum

    ''' <summary>One column: bound to the data source's property of the same Name, else unbound.</summary>
    Public Class Column
        Friend mGrid As C1FlexGrid
        Private mWidth As Integer = -1
        Private mCaption As String = ""
        Public Property Name As String = ""
        Public Property DataType As Type
        Public Property TextAlign As TextAlignEnum = TextAlignEnum.GeneralCenter
        Public Property ImageMap As IDictionary
        Public Property ImageAndText As Boolean = True
        Public Property ImageAlign As ImageAlignEnum = ImageAlignEnum.LeftCenter
        ''' <summary>"..." shows a button in the current cell that raises CellButtonClick.</summary>
        Public Property ComboList As String = ""
        Public Property AllowEditing As Boolean = True

        Friend Sub New(grid As C1FlexGrid)
            mGrid = grid
        End Sub
        Public Property Caption As String
            Get
                Return mCaption
            End Get
            Set(value As String)
                mCaption = If(value, "")
                mGrid.Redraw()
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return If(mWidth < 0, 75, mWidth)
            End Get
            Set(value As Integer)
                mWidth = Math.Max(0, value)
                mGrid.Redraw()
            End Set
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return mGrid.Cols.mList.IndexOf(Me)
            End Get
        End Property
    End Class

    Public Class ColumnCollection
        Implements IEnumerable
        Friend mGrid As C1FlexGrid
        Friend mList As New List(Of Column)
        Private mFixed As Integer = 1

        Friend Sub New(grid As C1FlexGrid)
            mGrid = grid
            mList.Add(New Column(grid))
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return mList(index)
            End Get
        End Property
        Default Public ReadOnly Property Item(name As String) As Column
            Get
                Return mList.Find(Function(c) c.Name = name)
            End Get
        End Property
        Public Property Count As Integer
            Get
                Return mList.Count
            End Get
            Set(value As Integer)
                While mList.Count < value
                    mList.Add(New Column(mGrid))
                End While
                If mList.Count > value Then mList.RemoveRange(value, mList.Count - value)
                mGrid.Redraw()
            End Set
        End Property
        Public Property Fixed As Integer
            Get
                Return mFixed
            End Get
            Set(value As Integer)
                mFixed = value
                If Count < value Then Count = value
                mGrid.Redraw()
            End Set
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.GetEnumerator()
        End Function
    End Class

    ''' <summary>One row: holds the unbound cell values, cell user data and cell styles.</summary>
    Public Class Row
        Friend mGrid As C1FlexGrid
        Friend mData As New Dictionary(Of Integer, Object)
        Friend mUserData As New Dictionary(Of Integer, Object)
        Friend mCellStyles As New Dictionary(Of Integer, CellStyle)
        Friend mSelected As Boolean
        Friend mHeight As Integer = -1
        Private mStyle As CellStyle
        Private mNode As Node
        Public Property UserData As Object

        Friend Sub New(grid As C1FlexGrid)
            mGrid = grid
        End Sub
        Public ReadOnly Property Grid As C1FlexGrid
            Get
                Return mGrid
            End Get
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return mGrid.Rows.mList.IndexOf(Me)
            End Get
        End Property
        ''' <summary>The bound item shown by this row (Nothing for fixed rows or an unbound grid).</summary>
        Public ReadOnly Property DataSource As Object
            Get
                Return mGrid.BoundItem(Index)
            End Get
        End Property
        Public Property Selected As Boolean
            Get
                If mGrid.SelectionMode = SelectionModeEnum.ListBox Then Return mSelected
                Dim i As Integer = Index
                Return i >= mGrid.Rows.Fixed AndAlso mGrid.Selection.IsValid AndAlso mGrid.Selection.ContainsRow(i)
            End Get
            Set(value As Boolean)
                If mGrid.SelectionMode = SelectionModeEnum.ListBox Then
                    If mSelected = value Then Return
                    mSelected = value
                    mGrid.Redraw()
                    mGrid.OnSelChange()
                ElseIf value Then
                    mGrid.Row = Index
                End If
            End Set
        End Property
        ''' <summary>The row's style; Normal (or Fixed for header rows) when none was given.</summary>
        Public Property Style As CellStyle
            Get
                If mStyle IsNot Nothing Then Return mStyle
                Return If(Index < mGrid.Rows.Fixed, mGrid.Styles.Fixed, mGrid.Styles.Normal)
            End Get
            Set(value As CellStyle)
                mStyle = value
                mGrid.Redraw()
            End Set
        End Property
        Friend ReadOnly Property OwnStyle As CellStyle
            Get
                Return mStyle
            End Get
        End Property
        Public Property HeightDisplay As Integer
            Get
                Return If(mHeight < 0, mGrid.Rows.DefaultSize, mHeight)
            End Get
            Set(value As Integer)
                If mGrid.Rows.MinSize > 0 Then value = Math.Max(value, mGrid.Rows.MinSize)
                If mGrid.Rows.MaxSize > 0 Then value = Math.Min(value, mGrid.Rows.MaxSize)
                mHeight = value
                mGrid.Redraw()
            End Set
        End Property
        ''' <summary>Y of the row in the grid's content, before scrolling.</summary>
        Public ReadOnly Property Top As Integer
            Get
                Dim tops() As Integer = Nothing, hts() As Integer = Nothing
                mGrid.CalcRows(tops, hts)
                Return tops(Index)
            End Get
        End Property
        Public Property IsNode As Boolean
            Get
                Return mNode IsNot Nothing
            End Get
            Set(value As Boolean)
                mNode = If(value, If(mNode, New Node(Me)), Nothing)
                mGrid.Redraw()
            End Set
        End Property
        Public ReadOnly Property Node As Node
            Get
                Return mNode
            End Get
        End Property
        Default Public Property Item(col As Integer) As Object
            Get
                Return mGrid.GetData(Index, col)
            End Get
            Set(value As Object)
                mGrid.SetData(Index, col, value)
            End Set
        End Property
    End Class

    ''' <summary>Outline node of a row; the parent is the nearest node row above with a lower level.</summary>
    Public Class Node
        Private mRow As Row
        Private mLevel As Integer
        Private mCollapsed As Boolean
        Friend Sub New(r As Row)
            mRow = r
        End Sub
        Public ReadOnly Property Row As Row
            Get
                Return mRow
            End Get
        End Property
        Public Property Level As Integer
            Get
                Return mLevel
            End Get
            Set(value As Integer)
                mLevel = value
                mRow.mGrid.Redraw()
            End Set
        End Property
        Public Property Collapsed As Boolean
            Get
                Return mCollapsed
            End Get
            Set(value As Boolean)
                mCollapsed = value
                mRow.mGrid.Redraw()
            End Set
        End Property
        Public ReadOnly Property Parent As Node
            Get
                Dim rows As List(Of Row) = mRow.mGrid.Rows.mList
                For i As Integer = rows.IndexOf(mRow) - 1 To 0 Step -1
                    If rows(i).IsNode AndAlso rows(i).Node.Level < mLevel Then Return rows(i).Node
                Next
                Return Nothing
            End Get
        End Property
        Friend ReadOnly Property HasChildren As Boolean
            Get
                Dim rows As List(Of Row) = mRow.mGrid.Rows.mList
                Dim i As Integer = rows.IndexOf(mRow) + 1
                Return i < rows.Count AndAlso (Not rows(i).IsNode OrElse rows(i).Node.Level > mLevel)
            End Get
        End Property
    End Class

    Public Class RowCollection
        Implements IEnumerable
        Friend mGrid As C1FlexGrid
        Friend mList As New List(Of Row)
        Private mFixed As Integer = 1
        Public Property Frozen As Integer
        Public Property DefaultSize As Integer = 18
        Public Property MinSize As Integer
        Public Property MaxSize As Integer

        Friend Sub New(grid As C1FlexGrid)
            mGrid = grid
            SetCount(1)
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return mList(index)
            End Get
        End Property
        ''' <summary>Rows including the fixed ones. On a bound grid the count follows the list.</summary>
        Public Property Count As Integer
            Get
                Return mList.Count
            End Get
            Set(value As Integer)
                If mGrid.IsBound Then Return
                SetCount(value)
                mGrid.RowsChanged()
            End Set
        End Property
        Friend Sub SetCount(value As Integer)
            While mList.Count < value
                mList.Add(New Row(mGrid))
            End While
            If mList.Count > value Then mList.RemoveRange(value, mList.Count - value)
        End Sub
        Public Property Fixed As Integer
            Get
                Return mFixed
            End Get
            Set(value As Integer)
                mFixed = value
                If Count < value Then SetCount(value)
                mGrid.RowsChanged()
            End Set
        End Property
        Public Function Add() As Row
            Dim r As New Row(mGrid)
            mList.Add(r)
            mGrid.RowsChanged()
            Return r
        End Function
        Public Sub InsertRange(index As Integer, count As Integer)
            For i As Integer = 1 To count
                mList.Insert(index, New Row(mGrid))
            Next
            mGrid.RowsChanged()
        End Sub
        ''' <summary>The selected data rows, top to bottom.</summary>
        Public ReadOnly Property Selected As List(Of Row)
            Get
                Return mList.Where(Function(r) r.Selected).ToList()
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.GetEnumerator()
        End Function
    End Class

    Public Class CellBorder
        Public Property Color As Color = SystemColors.ControlLight
    End Class

    Public Class CellStyle
        Private mName As String
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property Font As Font
        Public Property TextAlign As TextAlignEnum = TextAlignEnum.GeneralCenter
        Public ReadOnly Property Border As New CellBorder
        ''' <summary>
        ''' This stub copies the base style's colours, font, alignment and border colour once, when
        ''' the style is created, so later changes to the base style do not reach the new style; in
        ''' ComponentOne FlexGrid, a style keeps inheriting every element it does not set from its
        ''' parent style.
        ''' </summary>
        Friend Sub New(name As String, basedOn As CellStyle)
            mName = name
            If basedOn IsNot Nothing Then
                BackColor = basedOn.BackColor
                ForeColor = basedOn.ForeColor
                Font = basedOn.Font
                TextAlign = basedOn.TextAlign
                Border.Color = basedOn.Border.Color
            End If
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property
    End Class

    Public Class CellStyleCollection
        Private mStyles As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)
        Friend Sub New()
            Add("Normal").BackColor = SystemColors.Window
            Normal.ForeColor = SystemColors.WindowText
            Add("Fixed").BackColor = SystemColors.Control
            Fixed.ForeColor = SystemColors.ControlText
            Add("Highlight").BackColor = SystemColors.Highlight
            Highlight.ForeColor = SystemColors.HighlightText
            Add("EmptyArea").BackColor = SystemColors.AppWorkspace
        End Sub
        Default Public ReadOnly Property Item(name As String) As CellStyle
            Get
                Dim s As CellStyle = Nothing
                mStyles.TryGetValue(name, s)
                Return s
            End Get
        End Property
        Public ReadOnly Property Normal As CellStyle
            Get
                Return Item("Normal")
            End Get
        End Property
        Public ReadOnly Property Fixed As CellStyle
            Get
                Return Item("Fixed")
            End Get
        End Property
        Public ReadOnly Property Highlight As CellStyle
            Get
                Return Item("Highlight")
            End Get
        End Property
        Public ReadOnly Property EmptyArea As CellStyle
            Get
                Return Item("EmptyArea")
            End Get
        End Property
        Public Function Add(name As String) As CellStyle
            Return Add(name, CType(Nothing, CellStyle))
        End Function
        Public Function Add(name As String, basedOn As String) As CellStyle
            Return Add(name, Item(basedOn))
        End Function
        ''' <summary>A new style (replacing one of the same name) starting from a copy of basedOn.</summary>
        Public Function Add(name As String, basedOn As CellStyle) As CellStyle
            Dim s As New CellStyle(name, basedOn)
            mStyles(name) = s
            Return s
        End Function
    End Class

    ''' <summary>A block of cells; r1/c1 is the anchor, r2/c2 the other corner.</summary>
    Public Structure CellRange
        Friend mGrid As C1FlexGrid
        Public r1 As Integer
        Public c1 As Integer
        Public r2 As Integer
        Public c2 As Integer
        Friend Sub New(grid As C1FlexGrid, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
            mGrid = grid
            r1 = row1 : c1 = col1 : r2 = row2 : c2 = col2
        End Sub
        Public ReadOnly Property TopRow As Integer
            Get
                Return Math.Min(r1, r2)
            End Get
        End Property
        Public ReadOnly Property BottomRow As Integer
            Get
                Return Math.Max(r1, r2)
            End Get
        End Property
        Public ReadOnly Property LeftCol As Integer
            Get
                Return Math.Min(c1, c2)
            End Get
        End Property
        Public ReadOnly Property RightCol As Integer
            Get
                Return Math.Max(c1, c2)
            End Get
        End Property
        Public ReadOnly Property IsValid As Boolean
            Get
                Return mGrid IsNot Nothing AndAlso TopRow >= 0 AndAlso LeftCol >= 0 AndAlso
                    BottomRow < mGrid.Rows.Count AndAlso RightCol < mGrid.Cols.Count
            End Get
        End Property
        Public Function ContainsRow(row As Integer) As Boolean
            Return row >= TopRow AndAlso row <= BottomRow
        End Function
        ''' <summary>Style of the anchor cell; setting it gives every cell of the range that style.</summary>
        Public Property Style As CellStyle
            Get
                Dim s As CellStyle = Nothing
                mGrid.Rows(r1).mCellStyles.TryGetValue(c1, s)
                Return s
            End Get
            Set(value As CellStyle)
                For r As Integer = TopRow To BottomRow
                    For c As Integer = LeftCol To RightCol
                        mGrid.Rows(r).mCellStyles(c) = value
                    Next
                Next
                mGrid.Redraw()
            End Set
        End Property
    End Structure

    Public Class GridTree
        Private mGrid As C1FlexGrid
        Private mColumn As Integer = -1
        Private mStyle As TreeStyleFlags = TreeStyleFlags.Simple
        Private mIndent As Integer = 15
        Friend Sub New(grid As C1FlexGrid)
            mGrid = grid
        End Sub
        ''' <summary>The column that shows the outline (-1: none).</summary>
        Public Property Column As Integer
            Get
                Return mColumn
            End Get
            Set(value As Integer)
                mColumn = value
                mGrid.Redraw()
            End Set
        End Property
        Public Property Style As TreeStyleFlags
            Get
                Return mStyle
            End Get
            Set(value As TreeStyleFlags)
                mStyle = value
                mGrid.Redraw()
            End Set
        End Property
        Public Property Indent As Integer
            Get
                Return mIndent
            End Get
            Set(value As Integer)
                mIndent = value
                mGrid.Redraw()
            End Set
        End Property
        ''' <summary>Expands the nodes above the given level and collapses the others.</summary>
        Public Sub Show(level As Integer)
            For Each r As Row In mGrid.Rows.mList
                If r.IsNode Then r.Node.Collapsed = r.Node.Level >= level
            Next
        End Sub
    End Class

    Public Class HitTestInfo
        Friend Sub New(row As Integer, column As Integer, type As HitTestTypeEnum)
            Me.Row = row
            Me.Column = column
            Me.Type = type
        End Sub
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public ReadOnly Property Type As HitTestTypeEnum
    End Class

    Public Class RowColEventArgs
        Inherits EventArgs
        Public Sub New(row As Integer, col As Integer)
            Me.Row = row
            Me.Col = col
        End Sub
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public Property Cancel As Boolean
    End Class

    Public Class SortColEventArgs
        Inherits EventArgs
        Public Sub New(col As Integer, order As SortFlags)
            Me.Col = col
            Me.Order = order
        End Sub
        Public ReadOnly Property Col As Integer
        Public ReadOnly Property Order As SortFlags
        Public Property Cancel As Boolean
    End Class

    Public Class UnboundValueEventArgs
        Inherits EventArgs
        Public Sub New(row As Integer, col As Integer, value As Object)
            Me.Row = row
            Me.Col = col
            Me.Value = value
        End Sub
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public Property Value As Object
    End Class

    Public Class BeforeMouseDownEventArgs
        Inherits MouseEventArgs
        Public Sub New(button As MouseButtons, clicks As Integer, x As Integer, y As Integer, delta As Integer)
            MyBase.New(button, clicks, x, y, delta)
        End Sub
        Public Property Cancel As Boolean
    End Class

    Public Class OwnerDrawCellEventArgs
        Inherits EventArgs
        Public Sub New(row As Integer, col As Integer, text As String, style As CellStyle)
            Me.Row = row
            Me.Col = col
            Me.Text = text
            Me.Style = style
        End Sub
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public Property Text As String
        Public Property Style As CellStyle
    End Class

End Namespace

Namespace C1.Win.C1FlexGrid.Util.BaseControls
    Public Enum BorderStyleEnum
        None
        FixedSingle
        Fixed3D
        Light3D
        [Static]
    End Enum
End Namespace
