Imports System.Security.Principal

Namespace Utils

    Public NotInheritable Class UserUtils

        Private Sub New()
        End Sub

        ''' <summary>
        ''' True when the program runs as an administrator.
        ''' </summary>
        Public Shared Function IsAdministrator() As Boolean
            Using identity As WindowsIdentity = WindowsIdentity.GetCurrent()
                Return New WindowsPrincipal(identity).IsInRole(WindowsBuiltInRole.Administrator)
            End Using
        End Function

    End Class

    ''' <summary>
    ''' Switch of the debug output: the logs keep their Debug entries only while it is set.
    ''' </summary>
    Public NotInheritable Class Debug

        Private Sub New()
        End Sub

        Public Shared Property DebugEnabled As Boolean

    End Class

End Namespace
