Imports System.Runtime.CompilerServices

Namespace Extensions

    ''' <summary>
    ''' Typed values and limits of a NumericUpDown.
    ''' </summary>
    Public Module ControlExtensions

        ''' <summary>
        ''' Appends the control's limits to its tooltip, e.g. "Valori ammessi: (1 - 120)".
        ''' </summary>
        <Extension>
        Public Sub AddMinMaxToToolTip(ctl As NumericUpDown, tt As ToolTip)
            Dim tip As String = tt.GetToolTip(ctl)
            Dim limiti As String = "(" & ctl.Minimum.ToString() & " - " & ctl.Maximum.ToString() & ")"
            tt.SetToolTip(ctl, If(String.IsNullOrEmpty(tip), limiti, tip & " " & limiti))
        End Sub

        ''' <summary>
        ''' Sets the control's limits, then appends them to its tooltip.
        ''' </summary>
        <Extension>
        Public Sub AddMinMaxToToolTip(ctl As NumericUpDown, tt As ToolTip, min As Decimal, max As Decimal)
            ctl.Minimum = min
            ctl.Maximum = max
            ctl.AddMinMaxToToolTip(tt)
        End Sub

        ''' <summary>
        ''' Sets the value, clamped to the control's limits.
        ''' </summary>
        <Extension>
        Public Sub SetValue(ctl As NumericUpDown, value As Decimal)
            ctl.Value = Math.Min(ctl.Maximum, Math.Max(ctl.Minimum, value))
        End Sub

        <Extension>
        Public Function IntegerValue(ctl As NumericUpDown) As Integer
            Return CInt(ctl.Value)
        End Function

        <Extension>
        Public Function UIntegerValue(ctl As NumericUpDown) As UInteger
            Return CUInt(ctl.Value)
        End Function

        <Extension>
        Public Function ByteValue(ctl As NumericUpDown) As Byte
            Return CByte(ctl.Value)
        End Function

    End Module

End Namespace
