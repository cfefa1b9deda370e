Namespace Controlli

    ''' <summary>
    ''' Tab control that draws its tabs in the colours of the form, and can hide a page and show it
    ''' again (a hidden page is kept, not disposed).
    ''' </summary>
    Public Class TabControlEx
        Inherits TabControl

        Private mTabColorDarker As Boolean

        Public Sub New()
            DrawMode = TabDrawMode.OwnerDrawFixed
        End Sub

        ''' <summary>Draws a raised edge around the selected tab.</summary>
        Public Property Bevel As Boolean

        ''' <summary>The selected tab is drawn darker than the form.</summary>
        Public Property TabColorDarker As Boolean
            Get
                Return mTabColorDarker
            End Get
            Set(value As Boolean)
                mTabColorDarker = value
                Invalidate()
            End Set
        End Property

        ''' <summary>The tabs not selected take the form's colour.</summary>
        Public Property UseBackColorBehindTabs As Boolean

        Private ReadOnly Property baseColor As Color
            Get
                Return If(Parent Is Nothing, SystemColors.Control, Parent.BackColor)
            End Get
        End Property

        ''' <summary>Colour of the selected tab: the form's colour, 15% darker when TabColorDarker.</summary>
        Public ReadOnly Property SelectedTabColor As Color
            Get
                Return If(mTabColorDarker, Drawing.Colors.DarkColor(baseColor, 15), baseColor)
            End Get
        End Property

        Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
            Dim rc As Rectangle = GetTabRect(e.Index)
            Dim selected As Boolean = e.Index = SelectedIndex
            Dim back As Color = If(selected, SelectedTabColor, If(UseBackColorBehindTabs, baseColor, SystemColors.Control))
            Using b As New SolidBrush(back)
                e.Graphics.FillRectangle(b, rc)
            End Using
            If selected AndAlso Bevel Then ControlPaint.DrawBorder3D(e.Graphics, rc, Border3DStyle.RaisedInner)
            Dim page As TabPage = TabPages(e.Index)
            Dim textRect As Rectangle = rc
            If ImageList IsNot Nothing AndAlso (page.ImageIndex >= 0 OrElse page.ImageKey <> String.Empty) Then
                Dim img As Image = If(page.ImageIndex >= 0 AndAlso page.ImageIndex < ImageList.Images.Count, ImageList.Images(page.ImageIndex), ImageList.Images(page.ImageKey))
                If img IsNot Nothing Then
                    e.Graphics.DrawImage(img, rc.X + 4, rc.Y + (rc.Height - img.Height) \ 2)
                    textRect = New Rectangle(rc.X + img.Width + 4, rc.Y, rc.Width - img.Width - 4, rc.Height)
                End If
            End If
            TextRenderer.DrawText(e.Graphics, page.Text, Font, textRect, SystemColors.ControlText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            MyBase.OnDrawItem(e)
        End Sub

        ''' <summary>Takes the page out of the tabs (if shown).</summary>
        Public Sub HideTabPage(page As TabPage)
            If TabPages.Contains(page) Then TabPages.Remove(page)
        End Sub

        ''' <summary>Puts a hidden page back at the given position; a page already shown stays where it is.</summary>
        Public Sub ShowTabPage(page As TabPage, index As Integer)
            If TabPages.Contains(page) Then Return
            TabPages.Insert(Math.Max(0, Math.Min(index, TabPages.Count)), page)
        End Sub

    End Class

End Namespace
