' Connection lifecycle states, valued 0 (Stopped) through 2 (Connected).
Namespace OPCUA

Public Enum ConnectionState
    Stopped
    Connecting
    Connected
End Enum 'ConnectionState

End Namespace
