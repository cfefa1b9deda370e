Imports System.IO
Imports System.Runtime.InteropServices

Namespace Configurazione

    ''' <summary>
    ''' The program's compiled help (.chm): opens its topics through WinForms' Help.ShowHelp.
    ''' </summary>
    Public Class HTMLHelp

        Private ReadOnly mFile As String

        ''' <param name="file">The help file; a relative name is taken from the program's folder.</param>
        Public Sub New(file As String)
            If Not String.IsNullOrEmpty(file) AndAlso Not IO.Path.IsPathRooted(file) Then
                Dim dir As String = IO.Path.GetDirectoryName(App.Path)
                If Not String.IsNullOrEmpty(dir) Then file = IO.Path.Combine(dir, file)
            End If
            mFile = file
        End Sub

        Public ReadOnly Property File As String
            Get
                Return mFile
            End Get
        End Property

        ''' <summary>
        ''' Shows a topic of the help (a page name such as "Default.htm").
        ''' </summary>
        Public Sub VisualizzaTopic(topic As String, Optional parent As Control = Nothing)
            If String.IsNullOrEmpty(topic) Then
                Help.ShowHelp(parent, mFile)
            Else
                Help.ShowHelp(parent, mFile, HelpNavigator.Topic, topic)
            End If
        End Sub

        <DllImport("hhctrl.ocx", CharSet:=CharSet.Unicode, EntryPoint:="HtmlHelpW")>
        Private Shared Function HtmlHelp(hwndCaller As IntPtr, pszFile As String, uCommand As Integer, dwData As IntPtr) As IntPtr
        End Function

        Private Const HH_CLOSE_ALL As Integer = &H12

        ''' <summary>
        ''' Closes the help windows opened by the program (HTML Help exists on Windows only).
        ''' </summary>
        Public Sub Chiudi()
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                HtmlHelp(IntPtr.Zero, Nothing, HH_CLOSE_ALL, IntPtr.Zero)
            End If
        End Sub

    End Class

End Namespace
