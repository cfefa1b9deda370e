' Stand-in for the licence form of the maker's licence system, which can't be had: it only says that the
' licence is not valid, and why.
Namespace Landador.Licensing

    Friend Class frmLicense
        Inherits Form

        Public Sub New(message As String)
            Dim it As Boolean = Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName = "it"
            Text = If(it, "Licenza", "Licence")
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            ClientSize = New Size(420, 150)

            Dim lblTitle As New Label With {.Name = "lblTitle", .Text = If(it, "La licenza non è valida.", "The licence is not valid."),
                .ForeColor = Color.Red, .Font = New Font(Font, FontStyle.Bold), .Location = New Point(12, 12), .Size = New Size(396, 20)}
            Dim lblMessage As New Label With {.Name = "lblMessage", .Text = message, .Location = New Point(12, 38), .Size = New Size(396, 66)}
            Dim btnOk As New Button With {.Name = "btnOk", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(333, 114), .Size = New Size(75, 24)}
            Controls.AddRange(New Control() {lblTitle, lblMessage, btnOk})
            AcceptButton = btnOk
            CancelButton = btnOk
        End Sub

    End Class

End Namespace
