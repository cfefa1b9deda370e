Module modMain
    Private mLandadorApplication As New LandadorApplication
    ReadOnly Property LandadorApplication() As LandadorApplication
        Get
            Return mLandadorApplication
        End Get
    End Property

    Friend Test As Boolean

    Private Function isProcessCommandLine() As Boolean
        Return False
    End Function

    <STAThread>
    Sub Main()
        ' A non-interactive process runs as a service, so the forms application is skipped and the
        ' service is initialized directly. Mono always reports a non-interactive process: there the
        ' service host (mono-service) runs the program in an application domain of its own.
        If Environment.UserInteractive OrElse (Type.GetType("Mono.Runtime") IsNot Nothing AndAlso AppDomain.CurrentDomain.IsDefaultAppDomain()) Then
            If Not isProcessCommandLine() Then
                Try
                    Dim appl As My.MyApp = New My.MyApp
                    appl.Run(Environment.GetCommandLineArgs())
                Catch ex As Exception
                    ' Logger is checked because the failure can happen before it is created.
                    If LandadorApplication.Logger IsNot Nothing Then LandadorApplication.Logger.WriteException(ex.ToString, True)
                    MsgBox(ex.ToString)
                End Try
            End If
        Else
            mLandadorApplication.InitService(True, True)
        End If
    End Sub
End Module
