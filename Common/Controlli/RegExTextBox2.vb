Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Landador.RegularExpressions

Namespace Controlli

    ''' <summary>
    ''' Text box that checks its text against a regular expression and, for numbers, against a
    ''' minimum and a maximum. The forms read IsValid and show GetErrorMessage.
    ''' </summary>
    Public Class RegExTextBox2
        Inherits TextBox

        Private mPattern As String = String.Empty
        Private mRegExType As RegExp.Patterns = RegExp.Patterns.RegularString

        ''' <summary>The expression the whole text must match; empty accepts any text.</summary>
        Public Property Pattern As String
            Get
                Return mPattern
            End Get
            Set(value As String)
                mPattern = If(value, String.Empty)
            End Set
        End Property

        ''' <summary>Kind of input; it gives the expression when no Pattern was set.</summary>
        Public Property RegExType As RegExp.Patterns
            Get
                Return mRegExType
            End Get
            Set(value As RegExp.Patterns)
                mRegExType = value
                If mPattern = String.Empty Then mPattern = RegExp.GetPattern(value)
            End Set
        End Property

        ''' <summary>Kind of input whose message GetErrorMessage gives.</summary>
        Public Property RegExMsgType As RegExp.Patterns = RegExp.Patterns.RegularString

        ''' <summary>Smallest number accepted (empty: no limit).</summary>
        Public Property MinValue As String = String.Empty

        ''' <summary>Largest number accepted (empty: no limit).</summary>
        Public Property MaxValue As String = String.Empty

        ''' <summary>An empty text is accepted too.</summary>
        Public Property ZeroOrOne As Boolean

        Public ReadOnly Property IsValid As Boolean
            Get
                If ZeroOrOne AndAlso Text = String.Empty Then Return True
                If mPattern <> String.Empty AndAlso Not Regex.IsMatch(Text, mPattern) Then Return False
                Return inRange()
            End Get
        End Property

        Private Function inRange() As Boolean
            Dim v As Decimal, limit As Decimal
            If Not Decimal.TryParse(Text, NumberStyles.Number, CultureInfo.CurrentCulture, v) Then Return True
            If Decimal.TryParse(MinValue, NumberStyles.Number, CultureInfo.InvariantCulture, limit) AndAlso v < limit Then Return False
            If Decimal.TryParse(MaxValue, NumberStyles.Number, CultureInfo.InvariantCulture, limit) AndAlso v > limit Then Return False
            Return True
        End Function

        ''' <summary>The message of RegExMsgType, followed by the limits when there are any.</summary>
        Public Function GetErrorMessage() As String
            Dim msg As String = RegExp.GetErrorMessage(RegExMsgType)
            If MinValue <> String.Empty OrElse MaxValue <> String.Empty Then msg &= " [" & MinValue & " .. " & MaxValue & "]"
            Return msg
        End Function

    End Class

End Namespace
