' These user settings persist through the shared base settings class: log settings, window layout,
' recent files, language, always-on-top and date/time format. Assigning DateTimeFormat also pushes
' its millisecond format into UtilityOPC, so formatting done there follows the setting. The
' Restore overloads delegate to the base class's generic Restore. RestoreOrEmpty always returns an
' instance bound to the given path, even when the file is missing or unreadable.
Imports Landador.OPC

Namespace OPC
Partial Public Class Settings
    Inherits Configurazione.UserSettingsBase
    Public Property SettingsLog As McLog.ImpostazioniLog
    Public Property SettingsFinestra As ImpostazioniFinestra
    Public Property FileRecenti As List(Of String)

    ''' <summary>
    ''' Language starts as English until it is set or restored.
    ''' </summary>
    Private mLanguage As Languages = Languages.English
    Public Overloads Property Language As Languages
        Get
            Return mLanguage
        End Get
        Set(value As Languages)
            mLanguage = value
        End Set
    End Property

    Private mTopMost As Boolean = False
    Public Property TopMost As Boolean
        Get
            Return mTopMost
        End Get
        Set(value As Boolean)
            mTopMost = value
        End Set
    End Property

    ''' <summary>
    ''' This initial instance is assigned directly to the field, so it does not run the setter and
    ''' does not update UtilityOPC.
    ''' </summary>
    Private mDateTimeFormat As New Utility.DateTimeFormats
    Public Property DateTimeFormat As Utility.DateTimeFormats
        Get
            Return mDateTimeFormat
        End Get

        Set(value As Utility.DateTimeFormats)
            mDateTimeFormat = value
            ' Only the setter propagates the format, so UtilityOPC changes only when
            ' DateTimeFormat is assigned, not when the existing object is mutated.
            UtilityOPC.DateTimeFormat = mDateTimeFormat.DateTimeMs
        End Set
    End Property

    Public Overloads Shared Function Restore(file As String) As Settings

        Return Configurazione.UserSettingsBase.Restore(Of Settings)(file)
    End Function

    Public Overloads Shared Function Restore() As Settings
        Return Configurazione.UserSettingsBase.Restore(Of Settings)
    End Function

    ''' <summary>
    ''' If the file is missing, or restoring it throws, a fresh Settings is created for the same
    ''' path, and whatever the unreadable file held is discarded.
    ''' </summary>
    Public Shared Function RestoreOrEmpty(file As String) As Settings
        Dim result As Settings
        If System.IO.File.Exists(file) Then
            Try
                result = Configurazione.UserSettingsBase.Restore(Of Settings)(file)
            Catch ex As Exception
                result = New Settings(file)
            End Try
        Else
            result = New Settings(file)
        End If
        Return result
    End Function

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The path is passed to the base class so this instance is tied to that file.
    ''' </summary>
    Public Sub New(file As String)
        MyBase.New(file)
    End Sub

End Class
End Namespace
