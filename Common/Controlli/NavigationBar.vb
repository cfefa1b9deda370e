Namespace Controlli

    ''' <summary>
    ''' Bottom bar of the property forms: OK, Cancel, Apply and Help on the right, and on the left the
    ''' buttons that move to the first, previous, next and last element (handed to PerformScroll).
    ''' </summary>
    Public Class NavigationBar
        Inherits UserControl

        ''' <summary>
        ''' One value per scroll button; the bar passes it to PerformScroll to say which move was
        ''' asked for.
        ''' </summary>
        Public Enum PerformScrollType
            First
            Previous
            [Next]
            Last
        End Enum

        ''' <summary>
        ''' The form supplies a method of this shape to move its own selection; the bar only reports
        ''' the request and tracks no index itself.
        ''' </summary>
        Public Delegate Sub PerformScrollDelegate(type As PerformScrollType)

        ''' <summary>
        ''' Raised with the bar, not the button, as sender.
        ''' </summary>
        Public Event ButtonOkClick As EventHandler
        Public Event ButtonApplyClick As EventHandler
        Public Event ButtonHelpClick As EventHandler

        ''' <summary>
        ''' The buttons are public so a form can reach them directly, for example to set
        ''' AcceptButton or change a text.
        ''' </summary>
        Public WithEvents btnOK As New Button
        Public WithEvents btnCancel As New Button
        Public WithEvents btnApply As New Button
        Public WithEvents btnHelp As New Button
        Public WithEvents btnFirst As New Button
        Public WithEvents btnPrevious As New Button
        Public WithEvents btnNext As New Button
        Public WithEvents btnLast As New Button
        ''' <summary>
        ''' With right-to-left flow the first control added sits at the far right, so the AddRange
        ''' order Help, Apply, Cancel, OK reads OK, Cancel, Apply, ? from left to right.
        ''' </summary>
        Private ReadOnly mPnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Right, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True, .WrapContents = False}
        ''' <summary>
        ''' Default left-to-right flow, so the scroll buttons read |&lt; &lt; &gt; &gt;| in the
        ''' order they are added.
        ''' </summary>
        Private ReadOnly mPnlNav As New FlowLayoutPanel With {.Dock = DockStyle.Left, .AutoSize = True, .WrapContents = False}

        ''' <summary>Called with the kind of move when a scroll button is pressed.</summary>
        Public Property PerformScroll As PerformScrollDelegate

        Public Sub New()
            ' An Italian UI culture gives Italian texts; any other language gives English. OK, ?
            ' and the arrows are the same in both.
            Dim it As Boolean = Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName = "it"
            setButton(btnOK, "OK", 75)
            setButton(btnCancel, If(it, "Annulla", "Cancel"), 75)
            setButton(btnApply, If(it, "Applica", "Apply"), 75)
            setButton(btnHelp, "?", 30)
            setButton(btnFirst, "|<", 30)
            setButton(btnPrevious, "<", 30)
            setButton(btnNext, ">", 30)
            setButton(btnLast, ">|", 30)
            ' In a modal form this alone closes the form with Cancel; btnCancel_Click handles the
            ' other case.
            btnCancel.DialogResult = DialogResult.Cancel
            mPnlButtons.Controls.AddRange(New Control() {btnHelp, btnApply, btnCancel, btnOK})
            mPnlNav.Controls.AddRange(New Control() {btnFirst, btnPrevious, btnNext, btnLast})
            Controls.Add(mPnlButtons)
            Controls.Add(mPnlNav)
            ' Starting size only; the two panels are docked to the sides and size themselves to
            ' their buttons.
            Size = New Size(400, 32)
        End Sub

        ''' <summary>
        ''' Every button gets the same height of 23; only the width differs, 75 for text buttons and
        ''' 30 for symbols.
        ''' </summary>
        Private Shared Sub setButton(b As Button, text As String, width As Integer)
            b.Text = text
            b.Size = New Size(width, 23)
            b.UseVisualStyleBackColor = True
        End Sub

        Public Property HelpButtonVisible As Boolean
            Get
                Return btnHelp.Visible
            End Get
            Set(value As Boolean)
                btnHelp.Visible = value
            End Set
        End Property

        ''' <summary>Shows the four scroll buttons.</summary>
        Public Property NavigationBarVisible As Boolean
            Get
                Return mPnlNav.Visible
            End Get
            Set(value As Boolean)
                mPnlNav.Visible = value
            End Set
        End Property

        ''' <summary>OK needs valid data; Apply needs valid data not yet applied.</summary>
        Public Sub UpdateNavButtons(isOk As Boolean, modified As Boolean)
            btnOK.Enabled = isOk
            ' For example, isOk True and modified False enable OK but leave Apply off.
            btnApply.Enabled = isOk AndAlso modified
        End Sub

        ''' <summary>As above; moving to another element of count is possible only with valid data.</summary>
        Public Sub UpdateNavButtons(index As Integer, count As Integer, isOk As Boolean, modified As Boolean)
            UpdateNavButtons(isOk, modified)
            ' With count 5, index 0 turns First and Previous off and Next and Last on, while index
            ' 4 does the reverse. With count 1 or 0 all four are off.
            btnFirst.Enabled = isOk AndAlso index > 0
            ' Previous always follows First, and Last follows Next.
            btnPrevious.Enabled = btnFirst.Enabled
            btnNext.Enabled = isOk AndAlso index < count - 1
            btnLast.Enabled = btnNext.Enabled
        End Sub

        Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
            RaiseEvent ButtonOkClick(Me, e)
        End Sub

        Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
            RaiseEvent ButtonApplyClick(Me, e)
        End Sub

        Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
            RaiseEvent ButtonHelpClick(Me, e)
        End Sub

        ''' <summary>A modal form closes through the button's DialogResult; another form is closed here.</summary>
        Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
            ' FindForm gives Nothing while the bar is not on a form; then nothing is closed.
            Dim f As Form = FindForm()
            If f IsNot Nothing AndAlso Not f.Modal Then f.Close()
        End Sub

        Private Sub scroll_Click(sender As Object, e As EventArgs) Handles btnFirst.Click, btnPrevious.Click, btnNext.Click, btnLast.Click
            ' Without a delegate the scroll buttons do nothing.
            If PerformScroll Is Nothing Then Return
            If sender Is btnFirst Then
                PerformScroll.Invoke(PerformScrollType.First)
            ElseIf sender Is btnPrevious Then
                PerformScroll.Invoke(PerformScrollType.Previous)
            ElseIf sender Is btnNext Then
                PerformScroll.Invoke(PerformScrollType.Next)
            Else
                PerformScroll.Invoke(PerformScrollType.Last)
            End If
        End Sub

    End Class

End Namespace
