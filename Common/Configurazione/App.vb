Imports System.IO

Namespace Configurazione

    ''' <summary>
    ''' The running program: names, version and the places of its settings and log files.
    ''' </summary>
    Public NotInheritable Class App

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The program's assembly (the entry assembly; this library when there is none, as in some hosts).
        ''' </summary>
        Private Shared ReadOnly Property ProgramAssembly As Reflection.Assembly
            Get
                Return If(Reflection.Assembly.GetEntryAssembly(), GetType(App).Assembly)
            End Get
        End Property

        Private Shared ReadOnly Property Attributi As AssemblyAttributes
            Get
                Return New AssemblyAttributes(ProgramAssembly)
            End Get
        End Property

        ''' <summary>
        ''' Name of the program's assembly without extension, e.g. "LandadorOPCClient".
        ''' </summary>
        Public Shared ReadOnly Property Assembly As String
            Get
                Return ProgramAssembly.GetName().Name
            End Get
        End Property

        ''' <summary>
        ''' Full path of the program's executable.
        ''' </summary>
        Public Shared ReadOnly Property Path As String
            Get
                Return ProgramAssembly.Location
            End Get
        End Property

        ''' <summary>
        ''' Short name of the product (assembly title), e.g. the client name given to servers.
        ''' </summary>
        Public Shared ReadOnly Property Nome As String
            Get
                Return Attributi.Title
            End Get
        End Property

        ''' <summary>
        ''' Description of the product, used as window title.
        ''' </summary>
        Public Shared ReadOnly Property Descrizione As String
            Get
                Return Attributi.Description
            End Get
        End Property

        ''' <summary>
        ''' Major.Minor.
        ''' </summary>
        Public Shared ReadOnly Property Versione As String
            Get
                Return Attributi.Version
            End Get
        End Property

        ''' <summary>
        ''' "Ver. Major.Minor".
        ''' </summary>
        Public Shared ReadOnly Property VersioneFormattata As String
            Get
                Return Attributi.VersionFormatted
            End Get
        End Property

        ''' <summary>
        ''' All four parts of the version.
        ''' </summary>
        Public Shared ReadOnly Property VersioneConRevisione As String
            Get
                Return Attributi.VersionWithBuild
            End Get
        End Property

        ''' <summary>
        ''' "Ver. " and all four parts of the version.
        ''' </summary>
        Public Shared ReadOnly Property FullVersionFormatted As String
            Get
                Return "Ver. " & Attributi.VersionWithBuild
            End Get
        End Property

        ''' <summary>
        ''' Folder of the settings and logs of the program (in the user's application data), created
        ''' when missing. It ends with a directory separator, so a file name can be appended directly.
        ''' </summary>
        Public Shared ReadOnly Property CartellaImpostazioni As String
            Get
                Dim dir As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Landador", Assembly)
                If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
                Return dir & IO.Path.DirectorySeparatorChar
            End Get
        End Property

        ''' <summary>
        ''' Default log file: the assembly's name with extension .log in the settings folder.
        ''' </summary>
        Public Shared ReadOnly Property FileLog As String
            Get
                Return CartellaImpostazioni & Assembly & ".log"
            End Get
        End Property

        ''' <summary>
        ''' Default settings file: the assembly's name with extension .ini in the settings folder.
        ''' </summary>
        Public Shared ReadOnly Property FileImpostazioni As String
            Get
                Return CartellaImpostazioni & Assembly & ".ini"
            End Get
        End Property

    End Class

End Namespace
