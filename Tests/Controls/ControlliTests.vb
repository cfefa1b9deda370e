Imports Landador.Controlli

Public Class ControlliTests

    <Fact>
    Public Sub RegExTextBoxChecksPatternAndLimits()
        ' The pattern takes an optional minus sign and digits; the limits 10 and 1000 are given as
        ' strings.
        Using txt As New RegExTextBox2 With {.Pattern = "^((-?[0-9]+))$", .MinValue = "10", .MaxValue = "1000"}
            txt.Text = "50"
            Assert.True(txt.IsValid)
            txt.Text = "5"
            ' "5" matches the pattern but is below the minimum of 10.
            Assert.False(txt.IsValid)
            txt.Text = "5a"
            ' "5a" fails the pattern.
            Assert.False(txt.IsValid)
            txt.Text = ""
            ' Empty text is invalid by default.
            Assert.False(txt.IsValid)
            txt.ZeroOrOne = True
            ' ZeroOrOne makes the empty text valid.
            Assert.True(txt.IsValid)
        End Using
    End Sub

    <Fact>
    Public Sub AHiddenTabPageComesBackWhereAsked()
        Using tc As New TabControlEx
            Dim a As New TabPage("a"), b As New TabPage("b"), c As New TabPage("c")
            tc.TabPages.AddRange({a, b, c})
            tc.HideTabPage(b)
            tc.HideTabPage(a)
            ' Hiding b and then a leaves only c.
            Assert.Equal({c}, tc.TabPages.Cast(Of TabPage)())
            tc.ShowTabPage(b, 0)
            tc.ShowTabPage(a, 0)
            ' b at 0 gives b, c; a at 0 gives a, b, c; showing a again at 2 neither moves nor
            ' duplicates it.
            tc.ShowTabPage(a, 2)
            Assert.Equal({a, b, c}, tc.TabPages.Cast(Of TabPage)())
        End Using
    End Sub

End Class
