Imports System.Security.Principal

Namespace Win32

    ' Stand-in for the Windows logon of advapi32.dll (LogonUser), which cannot be had here: every
    ' logon is refused, so a user is never taken as a Windows account and the OPC UA server checks
    ' it against the internal users of its own configuration.

    Public Enum LogonType
        Interactive = 2
        MSV1_0 = 3
    End Enum

    Public Enum LogonProvider
        [Default] = 0
        WinNT50 = 3
    End Enum

    Public NotInheritable Class Advapi32

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The Windows identity of a user and password; Nothing when the logon is refused (always, here).
        ''' </summary>
        Public Shared Function Login(user As String, password As String, domain As String) As WindowsIdentity
            Return Nothing
        End Function

        ''' <summary>
        ''' Logs a user on and gives its token; False when refused (always, here).
        ''' </summary>
        Public Shared Function LogonUser(user As String, domain As String, password As String,
                                         type As LogonType, provider As LogonProvider, ByRef token As IntPtr) As Boolean
            token = IntPtr.Zero
            Return False
        End Function

    End Class

End Namespace
