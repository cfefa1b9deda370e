Namespace Log
''' <summary>
''' Messaggio di log emesso da uno slave Modbus.
''' </summary>
Public Class LogEventArgs
    Inherits EventArgs

    Public Sub New(message As String, type As McLog.TipoLog)
        Me.Message = message
        Me.Type = type
    End Sub

    Public ReadOnly Property Message As String
    Public ReadOnly Property Type As McLog.TipoLog
End Class
End Namespace
