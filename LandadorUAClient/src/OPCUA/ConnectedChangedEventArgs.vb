' Carries the connected flag of a connection-state change as event data; the value is fixed when
' the object is built and is only read afterwards.
Namespace OPCUA
Public Class ConnectedChangedEventArgs
    Inherits EventArgs

#Region " PROPERTY "
    Private ReadOnly mConnected As Boolean
#End Region

#Region " PROPERTY PUBBLICHE "
    Public ReadOnly Property Connected() As Boolean
        Get
            Return mConnected
        End Get
    End Property
#End Region

#Region " METODI PUBBLICI "
    Public Sub New(ByVal connected As Boolean)
        MyBase.New()

        mConnected = connected
    End Sub
#End Region


End Class
End Namespace
