''' <summary>
''' Holds the service-level settings that are persisted through Configurazione.UserSettingsBase:
''' whether to open the service channel and start the application at service start, whether to exit
''' with no client, the service log's ImpostazioniLog, the project file and the language. Both start
''' flags default to True and ExitWithNoClient defaults to False. RestoreOrEmpty loads the settings
''' from a file, or falls back to default settings bound to that same file when the file is missing
''' or cannot be restored.
''' </summary>
Public Class ServiceSettings
  Inherits Configurazione.UserSettingsBase

#Region " Member Variables "

  Private mStartChannelOnStart As Boolean = True
  Private mStartAppOnStart As Boolean = True
  Private mSettingsServiceLog As McLog.ImpostazioniLog
  Private mProjectFile As String = String.Empty
  Private mExitWithNoClient As Boolean = False
  ''' <summary>
  ''' The default is the zero value of Languages.
  ''' </summary>
  Private mLanguage As Languages = CType(0, Languages)
#End Region

#Region " Member Properties "
  Public Property StartChannelOnStart() As Boolean
    Get
      Return mStartChannelOnStart
    End Get
    Set(ByVal value As Boolean)
      mStartChannelOnStart = value
    End Set
  End Property

  Public Property StartAppOnStart() As Boolean
    Get
      Return mStartAppOnStart
    End Get
    Set(ByVal value As Boolean)
      mStartAppOnStart = value
    End Set
  End Property

  Public Property ExitWithNoClient() As Boolean
    Get
      Return mExitWithNoClient
    End Get
    Set(ByVal value As Boolean)
      mExitWithNoClient = value
    End Set
  End Property

  Public Property SettingsServiceLog() As McLog.ImpostazioniLog
    Get
      Return mSettingsServiceLog
    End Get
    Set(ByVal value As McLog.ImpostazioniLog)
      mSettingsServiceLog = value
    End Set
  End Property

  Public Property ProjectFile() As String
    Get
      Return mProjectFile
    End Get
    Set(ByVal value As String)
      mProjectFile = value
    End Set
  End Property

  Public Property Language() As Languages
    Get
      Return mLanguage
    End Get
    Set(ByVal value As Languages)
      mLanguage = value
    End Set
  End Property

#End Region

  Public Sub New()
  End Sub

  Public Sub New(ByVal file As String)
    MyBase.New(file)
  End Sub

  ''' <summary>
  ''' Shadows hides the base Restore so that callers get a typed ServiceSettings; the parameterless
  ''' overload below does the same.
  ''' </summary>
  Public Shared Shadows Function Restore(ByVal file As String) As ServiceSettings
    Return Configurazione.UserSettingsBase.Restore(Of ServiceSettings)(file)
  End Function

  Public Shared Shadows Function Restore() As ServiceSettings
    Return Configurazione.UserSettingsBase.Restore(Of ServiceSettings)()
  End Function

  ''' <summary>
  ''' Any exception from Restore is caught, so an unreadable file also yields default settings bound
  ''' to that same path.
  ''' </summary>
  Public Shared Function RestoreOrEmpty(ByVal file As String) As ServiceSettings
    If IO.File.Exists(file) Then
      Try
        Return Restore(file) 'settings salvati su file
      Catch ex As Exception
        'settings di default
        Return New ServiceSettings(file)
      End Try
    Else
      'settings di default
      Return New ServiceSettings(file)
    End If
  End Function


End Class
