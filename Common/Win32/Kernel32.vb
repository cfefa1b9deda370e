Imports System.Runtime.InteropServices

Namespace Win32

    ''' <summary>
    ''' Functions of kernel32.dll (Windows only).
    ''' </summary>
    Public NotInheritable Class Kernel32

        ''' <summary>
        ''' The private constructor keeps callers from creating instances, so only the shared
        ''' declarations are used.
        ''' </summary>
        Private Sub New()
        End Sub

        ''' <summary>
        ''' SetLastError keeps the Win32 error code for Marshal.GetLastWin32Error when one of these
        ''' functions returns False.
        ''' </summary>
        <DllImport("kernel32.dll", SetLastError:=True)>
        Public Shared Function AllocConsole() As Boolean
        End Function

        <DllImport("kernel32.dll", SetLastError:=True)>
        Public Shared Function FreeConsole() As Boolean
        End Function

        <DllImport("kernel32.dll", SetLastError:=True)>
        Public Shared Function CloseHandle(handle As IntPtr) As Boolean
        End Function

    End Class

End Namespace
