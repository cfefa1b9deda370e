Imports System.IO
Imports System.Xml.Serialization

Namespace Configurazione

    ''' <summary>
    ''' Settings kept in an XML file (XmlSerializer of the derived class). Restore reads them and
    ''' binds the result to the file, so that Save writes back there.
    ''' </summary>
    Public MustInherit Class UserSettingsBase

        Private mFile As String = String.Empty
        Private ReadOnly mUsaFileDefault As Boolean = True

        Protected Sub New()
        End Sub

        Protected Sub New(file As String)
            mFile = file
        End Sub

        ''' <param name="usaFileDefault">True when, with no file given, the program's settings file
        ''' (<see cref="App.FileImpostazioni"/>) is meant; False for settings that must always be given
        ''' their own file (e.g. a project).</param>
        Protected Sub New(usaFileDefault As Boolean)
            mUsaFileDefault = usaFileDefault
        End Sub

        Protected Sub New(file As String, usaFileDefault As Boolean)
            mFile = file
            mUsaFileDefault = usaFileDefault
        End Sub

        ''' <summary>
        ''' The file the settings are bound to (not itself stored in the file).
        ''' </summary>
        <XmlIgnore>
        Public Property File As String
            Get
                Return mFile
            End Get
            Set(value As String)
                mFile = value
            End Set
        End Property

        Private Shared Function fileOrDefault(file As String, usaFileDefault As Boolean) As String
            If Not String.IsNullOrWhiteSpace(file) Then Return file
            If usaFileDefault Then Return App.FileImpostazioni
            Throw New ArgumentException("No file given for the settings.", NameOf(file))
        End Function

        ''' <summary>
        ''' Reads settings of type T from a file (the default file when none is given, for the types
        ''' that have one) and binds them to it. Throws when the file is missing or not valid.
        ''' </summary>
        Public Shared Function Restore(Of T As {UserSettingsBase, New})(file As String) As T
            If String.IsNullOrWhiteSpace(file) Then file = fileOrDefault(file, New T().mUsaFileDefault)
            Dim result As T
            Using stream As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read)
                result = CType(New XmlSerializer(GetType(T)).Deserialize(stream), T)
            End Using
            result.mFile = file
            Return result
        End Function

        Public Shared Function Restore(Of T As {UserSettingsBase, New})() As T
            Return Restore(Of T)(String.Empty)
        End Function

        ''' <summary>
        ''' Writes the settings to the file they are bound to.
        ''' </summary>
        Public Sub Save()
            Save(mFile)
        End Sub

        ''' <summary>
        ''' Writes the settings to the given file and binds them to it. The folder is created when missing.
        ''' </summary>
        Public Sub Save(file As String)
            file = fileOrDefault(file, mUsaFileDefault)
            Dim dir As String = Path.GetDirectoryName(Path.GetFullPath(file))
            If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            Using stream As New FileStream(file, FileMode.Create, FileAccess.Write)
                Call New XmlSerializer(Me.GetType()).Serialize(stream, Me)
            End Using
            mFile = file
        End Sub

    End Class

End Namespace
