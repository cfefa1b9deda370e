Namespace McLog

    ''' <summary>
    ''' A control that shows the entries of a <see cref="Log"/>: the log calls AddLine for each entry
    ''' it writes.
    ''' </summary>
    Public Interface ILogControl
        Property HeaderBackColor As Color
        Sub AddLine(time As DateTime, type As TipoLog, message As String)
        Property Log As Log
    End Interface

End Namespace
