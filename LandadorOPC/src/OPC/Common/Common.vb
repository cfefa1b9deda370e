Namespace OPC.Common

    ''' <summary>
    ''' State of a server object, group, item or subscription. The library's own names (Stopped,
    ''' Started) and the client programs' names (Disconnected, Subscribed, Active, NotConnected) are
    ''' aliases of the same values.
    ''' </summary>
    Public Enum ConnectionState
        Disconnected = 0
        Connected = 1
        Subscribed = 2
        Unknown = 3
        ConnectException = 4
        Stopped = Disconnected
        NotConnected = Disconnected
        Started = Subscribed
        Active = Subscribed
    End Enum

    ''' <summary>
    ''' Kind of OPC server, one for each component category a server list reports.
    ''' </summary>
    Public Enum ServerType
        Data_Access_1_0
        Data_Access_2_0
        Data_Access_3_0
        Alarm_Condition
    End Enum

    ''' <summary>
    ''' Log levels; the numbers are those of the suite's log writer (McLog.TipoLog), which receives
    ''' them unchanged.
    ''' </summary>
    Public Enum LogType
        Info = 0
        Warning = 1
        [Error] = 2
        Exception = 3
        Trace = 4
        Data = 5
    End Enum

    ''' <summary>
    ''' UI culture captured when a server object is built, applied on callback and timer threads.
    ''' </summary>
    Public NotInheritable Class LanguageMod
        Private Sub New()
        End Sub
        Public Shared Property CultureInfo As Globalization.CultureInfo = Globalization.CultureInfo.CurrentUICulture
    End Class

    ''' <summary>
    ''' Identity of an OPC server: ProgID, description and CLSID (Guid.Empty when unknown).
    ''' </summary>
    Public Class OPCServerName
        Public Property ProgID As String = String.Empty
        Public Property ServerName As String = String.Empty
        Public Property CLSID As Guid = Global.System.Guid.Empty
        Public ReadOnly Property VendorInfo As String = String.Empty

        Public Sub New()
        End Sub

        Public Sub New(progID As String, name As String, clsid As Guid, vendorInfo As String)
            Me.ProgID = progID
            ServerName = name
            Me.CLSID = clsid
            Me.VendorInfo = vendorInfo
        End Sub

        Public ReadOnly Property CLSIDIsValid As Boolean
            Get
                Return CLSID <> Global.System.Guid.Empty
            End Get
        End Property

        Public Overrides Function ToString() As String
            If String.IsNullOrEmpty(ServerName) Then Return ProgID
            Return ServerName
        End Function
    End Class

    Public Class ShutdownRequestEventArgs
        Inherits EventArgs
        Public ReadOnly Property ShutdownReason As String
        Public Sub New(shutdownReason As String)
            Me.ShutdownReason = shutdownReason
        End Sub
    End Class

    Public Class ConnectedChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Connected As Boolean
        Public Sub New(connected As Boolean)
            Me.Connected = connected
        End Sub
    End Class

    Public Class LogEventArgs
        Inherits EventArgs
        Public ReadOnly Property Message As String
        Public ReadOnly Property Type As LogType
        Public Sub New(message As String, type As LogType)
            Me.Message = message
            Me.Type = type
        End Sub
    End Class

    Public Delegate Sub ShutdownRequestEventHandler(sender As Object, e As ShutdownRequestEventArgs)
    Public Delegate Sub ConnectedChangedEventHandler(sender As Object, e As ConnectedChangedEventArgs)
    Public Delegate Sub LogEventHandler(sender As Object, e As LogEventArgs)

End Namespace
