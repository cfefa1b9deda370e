Namespace Controlli.Drawing

    Public NotInheritable Class Colors

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The colour darkened by the given percent: each of red, green and blue is reduced by that
        ''' share (15 turns 200 into 170); alpha is kept.
        ''' </summary>
        Public Shared Function DarkColor(color As System.Drawing.Color, percent As Integer) As System.Drawing.Color
            Dim f As Double = Math.Max(0, Math.Min(100, 100 - percent)) / 100.0
            Return System.Drawing.Color.FromArgb(color.A, CInt(color.R * f), CInt(color.G * f), CInt(color.B * f))
        End Function

    End Class

End Namespace
