Namespace Utils

    Public NotInheritable Class Converter

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Text of any value for the log: Nothing gives an empty string, an array gives its elements
        ''' in braces separated by "; ", a date is written with milliseconds.
        ''' </summary>
        Public Shared Function AllToString(value As Object) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return String.Empty
            If TypeOf value Is String Then Return CStr(value)
            If TypeOf value Is DateTime Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss.fff")
            Dim arr = TryCast(value, Array)
            If arr IsNot Nothing Then
                Dim parti As New List(Of String)
                For Each o As Object In arr
                    parti.Add(AllToString(o))
                Next
                Return "{" & String.Join("; ", parti) & "}"
            End If
            Return value.ToString()
        End Function

    End Class

End Namespace
