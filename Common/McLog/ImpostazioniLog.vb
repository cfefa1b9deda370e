Imports System.Runtime.Serialization

Namespace McLog

    ''' <summary>
    ''' Settings of a <see cref="Log"/>. Stored with XmlSerializer inside the programs' settings files
    ''' and passed with WCF (DataContract) between the service and its client.
    ''' A DataContract read runs no initialiser, so every default is also applied in the getters.
    ''' </summary>
    <DataContract>
    Public Class ImpostazioniLog

        Private mOrdineLVInvertito As Boolean
        Private mDimensioneMassimaFile As Integer = 1024
        Private mTipiEsclusi As List(Of TipoLog)
        Private mNascondiInFinestra As Boolean
        Private mSysLogAbilitato As Boolean
        Private mSysLogServer As String
        Private mSysLogPorta As Integer
        Private mRigheMassime As Integer

        ''' <summary>
        ''' The newest entry is shown first in the log control.
        ''' </summary>
        <DataMember>
        Public Property OrdineLVInvertito As Boolean
            Get
                Return mOrdineLVInvertito
            End Get
            Set(value As Boolean)
                mOrdineLVInvertito = value
            End Set
        End Property

        ''' <summary>
        ''' Largest size of the log file in KB; when a write finds it larger, the file is renamed to
        ''' .old and a new one begins. 0 = no limit.
        ''' </summary>
        <DataMember>
        Public Property DimensioneMassimaFile As Integer
            Get
                Return mDimensioneMassimaFile
            End Get
            Set(value As Integer)
                mDimensioneMassimaFile = Math.Max(0, value)
            End Set
        End Property

        ''' <summary>
        ''' Kinds of entry that are not logged (message filter).
        ''' </summary>
        <DataMember>
        Public Property TipiEsclusi As List(Of TipoLog)
            Get
                If mTipiEsclusi Is Nothing Then mTipiEsclusi = New List(Of TipoLog)
                Return mTipiEsclusi
            End Get
            Set(value As List(Of TipoLog))
                mTipiEsclusi = value
            End Set
        End Property

        ''' <summary>
        ''' Entries go to the file only, not to the log window.
        ''' </summary>
        <DataMember>
        Public Property NascondiInFinestra As Boolean
            Get
                Return mNascondiInFinestra
            End Get
            Set(value As Boolean)
                mNascondiInFinestra = value
            End Set
        End Property

        ''' <summary>
        ''' Each entry is also sent to a syslog server (UDP, RFC 3164).
        ''' </summary>
        <DataMember>
        Public Property SysLogAbilitato As Boolean
            Get
                Return mSysLogAbilitato
            End Get
            Set(value As Boolean)
                mSysLogAbilitato = value
            End Set
        End Property

        <DataMember>
        Public Property SysLogServer As String
            Get
                If String.IsNullOrWhiteSpace(mSysLogServer) Then Return "localhost"
                Return mSysLogServer
            End Get
            Set(value As String)
                mSysLogServer = value
            End Set
        End Property

        <DataMember>
        Public Property SysLogPorta As Integer
            Get
                If mSysLogPorta <= 0 Then Return 514
                Return mSysLogPorta
            End Get
            Set(value As Integer)
                mSysLogPorta = value
            End Set
        End Property

        ''' <summary>
        ''' Most lines the log control keeps; the oldest go first.
        ''' </summary>
        <DataMember>
        Public Property RigheMassime As Integer
            Get
                If mRigheMassime <= 0 Then Return 1000
                Return mRigheMassime
            End Get
            Set(value As Integer)
                mRigheMassime = value
            End Set
        End Property

        ''' <summary>
        ''' True when entries of this kind are logged.
        ''' </summary>
        Public Function IsAbilitato(tipo As TipoLog) As Boolean
            Return Not TipiEsclusi.Contains(tipo)
        End Function

    End Class

End Namespace
