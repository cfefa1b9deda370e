Namespace OPCUA

    ' States of the earlier client classes that the property windows still compare with the State of
    ' a session, subscription or item (a ConnectionState): each name stands for Stopped, value 0.

    Public Enum ClientSessionState
        Idle = ConnectionState.Stopped
    End Enum

    Public Enum SubscriptionState
        Created = ConnectionState.Stopped
    End Enum

    Public NotInheritable Class SubscriptionEX
        Private Sub New()
        End Sub

        Public Enum States
            Offline = ConnectionState.Stopped
        End Enum
    End Class

End Namespace
