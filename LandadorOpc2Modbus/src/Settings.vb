' Holds the user preferences that UserSettingsBase restores from a file: log and window settings
' for the main window and for the OPC part, recent files, start-up flags, language, top-most and
' the date-time format. RestoreOrEmpty is the lenient loader, and it returns defaults tied to the
' same path when the file is missing or cannot be read. ImpostazioniFinestra carries one window's
' geometry, its splitter position and two lists of column widths.
Imports Landador.Configurazione

Public Class Settings
    Inherits Configurazione.UserSettingsBase

    Private mAvviaRidotto As Boolean
    Private mSettingsLog As McLog.ImpostazioniLog
    Private mSettingsFinestra As ImpostazioniFinestra

    Private mSettingsLogOPC As McLog.ImpostazioniLog
    Private mSettingsFinestraOPC As OPC.ImpostazioniFinestra

    ''' <summary>
    ''' Starts as an empty list, so a fresh instance never holds Nothing here, although the setter
    ''' can still replace it with any list or with Nothing.
    ''' </summary>
    Private mFileRecenti As List(Of String) = New List(Of String)

    Private mAvviato As Boolean
    Private mCaricaUltimaConf As Boolean

    Private mLanguage As Languages = Languages.it
    Private mTopMost As Boolean = False
    Private mDateTimeFormat As New Utility.DateTimeFormats

    Public Property SettingsLog() As McLog.ImpostazioniLog
        Get
            Return mSettingsLog
        End Get
        Set(ByVal value As McLog.ImpostazioniLog)
            mSettingsLog = value
        End Set
    End Property

    Public Property SettingsFinestra() As ImpostazioniFinestra
        Get
            Return mSettingsFinestra
        End Get
        Set(ByVal value As ImpostazioniFinestra)
            mSettingsFinestra = value
        End Set
    End Property

    Public Property SettingsLogOPC() As McLog.ImpostazioniLog
        Get
            Return mSettingsLogOPC
        End Get
        Set(ByVal value As McLog.ImpostazioniLog)
            mSettingsLogOPC = value
        End Set
    End Property
    ''' <summary>
    ''' Puts this element in its own XML namespace, which keeps it apart from the
    ''' ImpostazioniFinestra declared in this file, since both have the same type name.
    ''' </summary>
    <Xml.Serialization.XmlElement(Namespace:="Landador.OPC")>
    Public Property SettingsFinestraOPC() As OPC.ImpostazioniFinestra
        Get
            Return mSettingsFinestraOPC
        End Get
        Set(ByVal value As OPC.ImpostazioniFinestra)
            mSettingsFinestraOPC = value
        End Set
    End Property

    Public Property FileRecenti() As List(Of String)
        Get
            Return mFileRecenti
        End Get
        Set(ByVal value As List(Of String))
            mFileRecenti = value
        End Set
    End Property

    Public Property Avviato() As Boolean
        Get
            Return mAvviato
        End Get
        Set(ByVal value As Boolean)
            mAvviato = value
        End Set
    End Property

    Public Property CaricaUltimaConf() As Boolean
        Get
            Return mCaricaUltimaConf
        End Get
        Set(ByVal value As Boolean)
            mCaricaUltimaConf = value
        End Set
    End Property

    Public Property AvviaRidotto() As Boolean
        Get
            Return mAvviaRidotto
        End Get
        Set(ByVal value As Boolean)
            ' Stores True only if CaricaUltimaConf is already True, so that flag must be assigned
            ' first: with CaricaUltimaConf False, setting True stores False. Clearing
            ' CaricaUltimaConf later leaves this value unchanged.
            mAvviaRidotto = value AndAlso CaricaUltimaConf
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

    Public Property TopMost() As Boolean
        Get
            Return mTopMost
        End Get
        Set(ByVal value As Boolean)
            mTopMost = value
        End Set
    End Property

    Public Property DateTimeFormat() As Utility.DateTimeFormats
        Get
            Return mDateTimeFormat
        End Get
        Set(ByVal value As Utility.DateTimeFormats)
            mDateTimeFormat = value
        End Set
    End Property

#Region "Restore"
    ''' <summary>
    ''' Shadows the base Restore, so callers on Settings get a typed Settings without naming the
    ''' generic argument.
    ''' </summary>
    Public Shared Shadows Function Restore(ByVal file As String) As Settings
        Return UserSettingsBase.Restore(Of Settings)(file)
    End Function
    Public Shared Shadows Function Restore() As Settings
        Return UserSettingsBase.Restore(Of Settings)()
    End Function

    ''' <summary>
    ''' Never throws because of a bad file: a missing file or any exception while reading gives a
    ''' new Settings with default values and the same path, so a corrupt file silently ends in
    ''' defaults.
    ''' </summary>
    Public Shared Function RestoreOrEmpty(ByVal file As String) As Settings
        If IO.File.Exists(file) Then
            Try
                Return UserSettingsBase.Restore(Of Settings)(file)
            Catch e As Exception
                Return New Settings(file)
            End Try
        Else
            Return New Settings(file)
        End If
    End Function
#End Region
#Region "New"
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal file As String)
        MyBase.New(file)
    End Sub
#End Region

End Class

Public Class ImpostazioniFinestra
    Public Left As Integer
    Public Top As Integer
    Public Width As Integer
    Public Height As Integer
    Public WindowState As System.Windows.Forms.FormWindowState
    Public PosSplitter As Integer
    ''' <summary>
    ''' These references are read-only, so each list instance is fixed for the object's life, and
    ''' callers change the widths by editing the list contents.
    ''' </summary>
    Private ReadOnly mLogColumnsWidths As New List(Of Integer)
    Private ReadOnly mVarColumnsWidths As New List(Of Integer)

    Public ReadOnly Property LogColumnsWidths() As List(Of Integer)
        Get
            Return mLogColumnsWidths
        End Get
    End Property

    Public ReadOnly Property VarColumnsWidths() As List(Of Integer)
        Get
            Return mVarColumnsWidths
        End Get
    End Property
End Class
