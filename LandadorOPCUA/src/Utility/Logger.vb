Imports Landador.McLog

Namespace Utility
''' <summary>
''' Trace of the OPC UA server and client: written to the log the host sets in Log (nothing is
''' written while it is Nothing).
''' </summary>
Public NotInheritable Class Logger

    Private Sub New()
    End Sub

    Public Shared Property Log As Log

    ''' <summary>
    ''' A trace line; format is filled with args when there are any.
    ''' </summary>
    Public Shared Sub Trace(ByVal format As String, ByVal ParamArray args() As Object)
        Dim message As String = format
        If args IsNot Nothing AndAlso args.Length > 0 Then message = String.Format(format, args)
        Log?.Write(message, TipoLog.Trace, True)
    End Sub

    ''' <summary>
    ''' An error line with the message of the exception.
    ''' </summary>
    Public Shared Sub Trace(ByVal message As String, ByVal ex As Exception)
        Log?.Write(GetExceptionMessage(message, ex), TipoLog.Errore, True)
    End Sub

    ''' <summary>
    ''' The message followed by the messages of the exception and of its inner exceptions, e.g.
    ''' "Write: BadUserAccessDenied -> ...".
    ''' </summary>
    Public Shared Function GetExceptionMessage(ByVal message As String, ByVal ex As Exception) As String
        Dim parts As New List(Of String)
        Dim e As Exception = ex
        While e IsNot Nothing
            ' An AggregateException (from Task.Result) only repeats its inner message.
            If Not TypeOf e Is AggregateException AndAlso Not parts.Contains(e.Message) Then parts.Add(e.Message)
            e = e.InnerException
        End While
        Dim text As String = String.Join(" -> ", parts)
        If String.IsNullOrEmpty(message) Then Return text
        If text.Length = 0 Then Return message
        Return message & ": " & text
    End Function

End Class
End Namespace
