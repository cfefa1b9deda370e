Imports Opc.Ua.Server


Namespace Server
''' <summary>
''' Wraps a live session for display; every property reads the session again, so values are never
''' cached.
''' </summary>
Friend Class SessionRow

#Region "Proprietà"

    Public ReadOnly Property Name() As String
        Get
            Return mSession.SessionDiagnostics.SessionName
        End Get
    End Property
    Private ReadOnly mSession As Session


    Public ReadOnly Property ID() As String
        Get
            Return mSession.Id.ToString
        End Get
    End Property
    Private ReadOnly mID As String

    Public ReadOnly Property User() As String
        Get
            ' A session that has no identity yet shows an empty user rather than Nothing.
            Dim identity As Opc.Ua.IUserIdentity = mSession.Identity
            If identity Is Nothing Then
                Return String.Empty
            Else
                Return identity.DisplayName
            End If
        End Get
    End Property

    Public ReadOnly Property AppName() As String
        Get
            Return mSession.SessionDiagnostics.ClientDescription.ApplicationName.Text
        End Get
    End Property

    Public ReadOnly Property LastContactTime() As DateTime
        Get
            ' The diagnostics time is converted to local time before any formatting.
            Return mSession.SessionDiagnostics.ClientLastContactTime.ToLocalTime
        End Get
    End Property

    Public ReadOnly Property LastContactTimeToString() As String
        Get
            ' Formats with the owning server's current DateTimeFormat, so changing that setting
            ' affects every row.
            Return LastContactTime.ToString(mServer.DateTimeFormat)
        End Get
    End Property
#End Region

#Region "Costruttore"
    Public Sub New(ByVal server As LandadorServer, ByVal session As Session)
        mServer = server
        mSession = session
    End Sub
    Private ReadOnly mServer As LandadorServer

#End Region

End Class
End Namespace
