Namespace McLog

    Public Delegate Sub LogEventHandler(sender As Object, e As LogEventArgs)

    ''' <summary>
    ''' A message to log and its kind, raised by objects that leave the writing to their owner.
    ''' </summary>
    Public Class LogEventArgs
        Inherits EventArgs

        Private ReadOnly mMessage As String
        Private ReadOnly mType As TipoLog

        Public Sub New(message As String, type As TipoLog)
            mMessage = message
            mType = type
        End Sub

        Public ReadOnly Property Message As String
            Get
                Return mMessage
            End Get
        End Property

        Public ReadOnly Property Type As TipoLog
            Get
                Return mType
            End Get
        End Property

    End Class

End Namespace
