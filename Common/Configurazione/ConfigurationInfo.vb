Namespace Configurazione

    ''' <summary>
    ''' Header of a project file: the version of the file's layout, the title and the version of the
    ''' program that wrote it.
    ''' </summary>
    Public Class ConfigurationInfo

        Public Property Version As Integer
        Public Property Title As String
        Public Property AppVersion As String

        Public Sub New()
        End Sub

        Public Sub New(version As Integer, title As String, appVersion As String)
            Me.Version = version
            Me.Title = title
            Me.AppVersion = appVersion
        End Sub

    End Class

    ''' <summary>
    ''' An object written to a project file with its <see cref="ConfigurationInfo"/> header
    ''' (see <see cref="SerializeUtil"/>).
    ''' </summary>
    Public Interface IConfigurationFile
        ReadOnly Property ConfigurationInfo As ConfigurationInfo
        Sub SetConfigurationInfo(ci As ConfigurationInfo)
    End Interface

End Namespace
