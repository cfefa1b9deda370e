Namespace McLog

    ''' <summary>
    ''' Kind of a log entry. The numbers match Landador.OPC.Common.LogType, because the parts pass a
    ''' LogType where a TipoLog is expected.
    ''' </summary>
    Public Enum TipoLog
        Info = 0
        Warning = 1
        Errore = 2
        Exception = 3
        Trace = 4
        Data = 5
        Debug = 6
        Fatale = 7
    End Enum

End Namespace
