Namespace McLog

    ''' <summary>
    ''' Shows the entries of a <see cref="Log"/> in a list: time, kind and message, errors in red and
    ''' warnings in orange. The newest entry is at the top when the log's OrderInverted is set, and the
    ''' list keeps at most the log's RigheMassime lines.
    ''' </summary>
    Public Class LoggerControl
        Inherits UserControl
        Implements ILogControl

        ''' <summary>
        ''' Owner drawing is on only so the column headers can be painted in HeaderBackColor; the
        ''' item handlers below hand rows back to default drawing.
        ''' </summary>
        Private WithEvents mLv As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True,
            .HideSelection = False, .OwnerDraw = True, .HeaderStyle = ColumnHeaderStyle.Nonclickable}
        ''' <summary>
        ''' Supplies the date format, the order and the line limit; while it is Nothing, AddLine
        ''' uses built-in defaults instead.
        ''' </summary>
        Private mLog As Log
        Private mHeaderBackColor As Color = SystemColors.Control

        Public Sub New()
            ' The UI culture is read once here, so the header texts stay in the language active at
            ' construction.
            Dim it As Boolean = Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName = "it"
            mLv.Columns.Add(If(it, "Data/Ora", "Time"), 150)
            mLv.Columns.Add(If(it, "Tipo", "Type"), 80)
            mLv.Columns.Add(If(it, "Messaggio", "Message"), 600)
            Controls.Add(mLv)
        End Sub

        ''' <summary>The log shown; setting it binds the log to this control.</summary>
        Public Property Log As Log Implements ILogControl.Log
            Get
                Return mLog
            End Get
            Set(value As Log)
                mLog = value
                ' Binds back only when the log is not already bound to this control, so assigning
                ' a log already bound here does nothing more.
                If value IsNot Nothing AndAlso value.LogControl IsNot Me Then value.LogControl = Me
            End Set
        End Property

        ''' <summary>Colour of the column headers.</summary>
        Public Property HeaderBackColor As Color Implements ILogControl.HeaderBackColor
            Get
                Return mHeaderBackColor
            End Get
            Set(value As Color)
                mHeaderBackColor = value
                ' Repaints so the owner-drawn headers pick up the new colour.
                mLv.Invalidate()
            End Set
        End Property

        ''' <summary>Widths of the columns; a list of another length is ignored.</summary>
        Public Property ColumnsWidth As List(Of Integer)
            Get
                Return mLv.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Width).ToList()
            End Get
            Set(value As List(Of Integer))
                If value Is Nothing OrElse value.Count <> mLv.Columns.Count Then Return
                For i As Integer = 0 To value.Count - 1
                    mLv.Columns(i).Width = value(i)
                Next
            End Set
        End Property

        Public Sub AddLine(time As DateTime, type As TipoLog, message As String) Implements ILogControl.AddLine
            ' Without a bound log, dates are written day/month/year with milliseconds.
            Dim format As String = If(mLog Is Nothing, "dd/MM/yyyy HH:mm:ss.fff", mLog.DateTimeFormat)
            Dim lvi As New ListViewItem(New String() {time.ToString(format), type.ToString(), message})
            Select Case type
                Case TipoLog.Errore, TipoLog.Exception, TipoLog.Fatale : lvi.ForeColor = Color.Red
                Case TipoLog.Warning : lvi.ForeColor = Color.DarkOrange
            End Select
            Dim inverted As Boolean = mLog IsNot Nothing AndAlso mLog.OrderInverted
            Dim max As Integer = If(mLog Is Nothing, 1000, mLog.Impostazioni.RigheMassime)
            ' Suspends repainting so the insert and any trimming appear as one change.
            mLv.BeginUpdate()
            If inverted Then mLv.Items.Insert(0, lvi) Else mLv.Items.Add(lvi)
            ' Trims the oldest entries: with the newest at the top they are at the end, otherwise
            ' at index 0. For example, with max 3 and 3 rows shown, the fourth row is added, then
            ' one oldest row is removed.
            While mLv.Items.Count > max
                mLv.Items.RemoveAt(If(inverted, mLv.Items.Count - 1, 0))
            End While
            mLv.EndUpdate()
            ' Scrolls to the new row only when rows are appended at the bottom.
            If Not inverted Then lvi.EnsureVisible()
        End Sub

        Public Sub Clear()
            mLv.Items.Clear()
        End Sub

        ''' <summary>
        ''' Fills the header with HeaderBackColor, draws a border, and writes the title inset 3 px,
        ''' cut with an ellipsis when it is too wide.
        ''' </summary>
        Private Sub mLv_DrawColumnHeader(sender As Object, e As DrawListViewColumnHeaderEventArgs) Handles mLv.DrawColumnHeader
            Using b As New SolidBrush(mHeaderBackColor)
                e.Graphics.FillRectangle(b, e.Bounds)
            End Using
            ControlPaint.DrawBorder(e.Graphics, e.Bounds, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            TextRenderer.DrawText(e.Graphics, e.Header.Text, mLv.Font, Rectangle.Inflate(e.Bounds, -3, 0), SystemColors.ControlText,
                                  TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        End Sub

        Private Sub mLv_DrawItem(sender As Object, e As DrawListViewItemEventArgs) Handles mLv.DrawItem
            ' Needed because OwnerDraw is on: rows and cells are drawn by the list view itself.
            e.DrawDefault = True
        End Sub

        Private Sub mLv_DrawSubItem(sender As Object, e As DrawListViewSubItemEventArgs) Handles mLv.DrawSubItem
            e.DrawDefault = True
        End Sub

    End Class

End Namespace
