Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports System.Security.Principal

Imports Opc.Ua
Imports Opc.Ua.Server

Imports Landador.Risorse

Namespace Server
''' <summary>
''' A class that holds the configuraiton for the reference server.
''' </summary>
Public Class ServerConfig
#Region "Property"
#Region "Tracing Configuration"
    ''' <summary>
    ''' Defaults to the OPC UA library's Error trace mask, stored as its integer value.
    ''' </summary>
    Public Property TraceMasks() As Integer
        Get
            Return mTraceMasks
        End Get
        Set(ByVal value As Integer)
            mTraceMasks = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True.
    ''' </summary>
    Public Property DeleteTraceOnLoad() As Boolean
        Get
            Return mDeleteTraceOnLoad
        End Get
        Set(ByVal value As Boolean)
            mDeleteTraceOnLoad = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True.
    ''' </summary>
    Public Property DiagnosticsEnabled() As Boolean
        Get
            Return mDiagnosticsEnabled
        End Get
        Set(ByVal value As Boolean)
            mDiagnosticsEnabled = value
        End Set
    End Property
#End Region

#Region "Server Configuration "
    'Sessions --------------------------------------------
    Public Property MaxSessionCount() As Integer
        Get
            Return mMaxSessionCount
        End Get
        Set(ByVal value As Integer)
            mMaxSessionCount = value
        End Set
    End Property
    ''' <summary>
    ''' These limits are stored exactly as set. Nothing here checks their range, or that each
    ''' minimum stays at or below its matching maximum.
    ''' </summary>
    Public Property MinSessionTimeout() As Integer
        Get
            Return mMinSessionTimeout
        End Get
        Set(ByVal value As Integer)
            mMinSessionTimeout = value
        End Set
    End Property
    Public Property MaxSessionTimeout() As Integer
        Get
            Return mMaxSessionTimeout
        End Get
        Set(ByVal value As Integer)
            mMaxSessionTimeout = value
        End Set
    End Property
    Public Property MaxBrowseContinuationPoints() As Integer
        Get
            Return mMaxBrowseContinuationPoints
        End Get
        Set(ByVal value As Integer)
            mMaxBrowseContinuationPoints = value
        End Set
    End Property
    Public Property MaxQueryContinuationPoints() As Integer
        Get
            Return mMaxQueryContinuationPoints
        End Get
        Set(ByVal value As Integer)
            mMaxQueryContinuationPoints = value
        End Set
    End Property
    Public Property MaxHistoryContinuationPoints() As Integer
        Get
            Return mMaxHistoryContinuationPoints
        End Get
        Set(ByVal value As Integer)
            mMaxHistoryContinuationPoints = value
        End Set
    End Property
    Public Property MaxRequestAge() As Integer
        Get
            Return mMaxRequestAge
        End Get
        Set(ByVal value As Integer)
            mMaxRequestAge = value
        End Set
    End Property
    'Subscriptions ---------------------------------------------
    Public Property MinPublishingInterval() As Integer
        Get
            Return mMinPublishingInterval
        End Get
        Set(ByVal value As Integer)
            mMinPublishingInterval = value
        End Set
    End Property
    Public Property MaxPublishingInterval() As Integer
        Get
            Return mMaxPublishingInterval
        End Get
        Set(ByVal value As Integer)
            mMaxPublishingInterval = value
        End Set
    End Property
    Public Property PublishingResolution() As Integer
        Get
            Return mPublishingResolution
        End Get
        Set(ByVal value As Integer)
            mPublishingResolution = value
        End Set
    End Property
    Public Property MaxSubscriptionLifetime() As Integer
        Get
            Return mMaxSubscriptionLifetime
        End Get
        Set(ByVal value As Integer)
            mMaxSubscriptionLifetime = value
        End Set
    End Property
    Public Property MaxMessageQueueSize() As Integer
        Get
            Return mMaxMessageQueueSize
        End Get
        Set(ByVal value As Integer)
            mMaxMessageQueueSize = value
        End Set
    End Property
    Public Property MaxNotificationQueueSize() As Integer
        Get
            Return mMaxNotificationQueueSize
        End Get
        Set(ByVal value As Integer)
            mMaxNotificationQueueSize = value
        End Set
    End Property
    Public Property MaxNotificationsPerPublish() As Integer
        Get
            Return mMaxNotificationsPerPublish
        End Get
        Set(ByVal value As Integer)
            mMaxNotificationsPerPublish = value
        End Set
    End Property
    'Discovery -------------------------------------------------
    Public Property MinMetadataSamplingInterval() As Integer
        Get
            Return mMinMetadataSamplingInterval
        End Get
        Set(ByVal value As Integer)
            mMinMetadataSamplingInterval = value
        End Set
    End Property
    Public Property MaxRegistrationInterval() As Integer
        Get
            Return mMaxRegistrationInterval
        End Get
        Set(ByVal value As Integer)
            mMaxRegistrationInterval = value
        End Set
    End Property
    'Diagnostics -----------------------------------------------
    Public Property MaxSubscriptionCount() As Integer
        Get
            Return mMaxSubscriptionCount
        End Get
        Set(ByVal value As Integer)
            mMaxSubscriptionCount = value
        End Set
    End Property
#End Region

#Region "Server Endpoints"
    ''' <summary>
    ''' Defaults to 30000. UShort limits every port to 0–65535.
    ''' </summary>
    Public Property HttpsPort() As UShort
        Get
            Return mHttpsPort
        End Get
        Set(ByVal value As UShort)
            mHttpsPort = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 30001, one above the HTTPS default, so both endpoints can run at once.
    ''' </summary>
    Public Property TcpPort() As UShort
        Get
            Return mTcpPort
        End Get
        Set(ByVal value As UShort)
            mTcpPort = value
        End Set
    End Property
    Public Property HttpsEnable() As Boolean
        Get
            Return mHttpsEnable
        End Get
        Set(ByVal value As Boolean)
            mHttpsEnable = value
        End Set
    End Property
    ''' <summary>
    ''' Backing field; defaults to True.
    ''' </summary>
    Private mHttpsEnable As Boolean = True
    ''' <summary>
    ''' The getter reports TCP as enabled whenever HTTPS is disabled, so at least one endpoint stays
    ''' on. For example, HttpsEnable False with a stored False returns True, while HttpsEnable True
    ''' with a stored False returns False.
    ''' </summary>
    Public Property TcpEnable() As Boolean
        Get
            If mHttpsEnable Then Return mTcpEnable
            Return True
        End Get
        Set(ByVal value As Boolean)
            mTcpEnable = value
        End Set
    End Property
    Private mTcpEnable As Boolean = True
#End Region

#Region "Authentication Settings"
    ''' <summary>
    ''' Read by the server's ValidateRequest: when True, anonymous sessions cannot write.
    ''' </summary>
    Public Property DisableWriteWithAnonymous() As Boolean
        Get
            Return mDisableWriteWithAnonymous
        End Get
        Set(ByVal value As Boolean)
            mDisableWriteWithAnonymous = value
        End Set
    End Property
    ''' <summary>
    ''' A stored False is honoured only while user-name or certificate login is enabled, so some
    ''' login method always remains. For example, stored False with both others False returns True;
    ''' stored False with UserNameEnabled True returns False.
    ''' </summary>
    Public Property AuthenticationAnonymousEnabled() As Boolean
        Get
            If Not mAuthenticationAnonymousEnabled Then Return Not mAuthenticationCertificateEnabled AndAlso Not mAuthenticationUserNameEnabled
            Return True
        End Get
        Set(ByVal value As Boolean)
            mAuthenticationAnonymousEnabled = value
        End Set
    End Property
    Public Property AuthenticationUserNameEnabled() As Boolean
        Get
            Return mAuthenticationUserNameEnabled
        End Get
        Set(ByVal value As Boolean)
            mAuthenticationUserNameEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' When True, any successful Windows logon is accepted without a configured User. User-name
    ''' sessions with no recorded User may then write.
    ''' </summary>
    Public Property EnableAccessToAllWindowsUsers() As Boolean
        Get
            Return mEnableAccessToAllWindowsUsers
        End Get
        Set(ByVal value As Boolean)
            mEnableAccessToAllWindowsUsers = value
        End Set
    End Property

    Public Property AuthenticationCertificateEnabled() As Boolean
        Get
            Return mAuthenticationCertificateEnabled
        End Get
        Set(ByVal value As Boolean)
            mAuthenticationCertificateEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' Read-only reference whose contents stay mutable; XML deserialization fills it by adding
    ''' items through the getter.
    ''' </summary>
    Public ReadOnly Property Users() As List(Of User)
        Get
            Return mUsers
        End Get
    End Property
    ''' <summary>
    ''' An exact name match on a User-type entry wins first. Otherwise each group-type entry whose
    ''' name is a role of the principal is considered. The first writable match is returned at once;
    ''' if none is writable, the first read-only match is returned; Nothing if no group matches. For
    ''' example, with a read-only group listed before a writable group and the principal in both,
    ''' the writable one is returned.
    ''' </summary>
    Public Function GetWindowsUser(ByVal username As String, ByVal windowsIdentity As WindowsIdentity) As User
        For Each usr As User In mUsers
            If usr.SidType = Landador.Security.SidType.User AndAlso usr.Name = username Then
                Return usr
            End If
        Next

        Dim principal As WindowsPrincipal = New WindowsPrincipal(windowsIdentity)
        Dim firstUser As User = Nothing
        For Each usr As User In mUsers
            If usr.SidType <> Landador.Security.SidType.User Then
                If principal.IsInRole(usr.Name) Then
                    If usr.IsReadonly Then
                        If firstUser Is Nothing Then firstUser = usr
                    Else
                        Return usr
                    End If
                End If
            End If
        Next
        Return firstUser
    End Function
    ''' <summary>
    ''' Returns the first Internal entry with this name, or Nothing. Its password is compared by the
    ''' caller.
    ''' </summary>
    Public Function GetInternalUser(ByVal username As String) As User
        For Each usr As User In mUsers
            If usr.SidType = Landador.Security.SidType.Internal AndAlso usr.Name = username Then
                Return usr
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region "Windows Security"
    ''' <summary>
    ''' These flags default to True and are stored without cross-checks.
    ''' </summary>
    Public Property SecurityModeNoneEnabled() As Boolean
        Get
            Return mSecurityModeNoneEnabled
        End Get
        Set(ByVal value As Boolean)
            mSecurityModeNoneEnabled = value
        End Set
    End Property
    Public Property SecurityModeSignEnabled() As Boolean
        Get
            Return mSecurityModeSignEnabled
        End Get
        Set(ByVal value As Boolean)
            mSecurityModeSignEnabled = value
        End Set
    End Property
    Public Property SecurityModeSignAndEncryptEnabled() As Boolean
        Get
            Return mSecurityModeSignAndEncryptEnabled
        End Get
        Set(ByVal value As Boolean)
            mSecurityModeSignAndEncryptEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True.
    ''' </summary>
    Public Property AutoAcceptUntrustedCertificates() As Boolean
        Get
            Return mAutoAcceptUntrustedCertificates
        End Get
        Set(ByVal value As Boolean)
            mAutoAcceptUntrustedCertificates = value
        End Set
    End Property
#End Region

#End Region

#Region "Contructor"
    ''' <summary>
    ''' All settings come from field initializers, so a new instance already holds the defaults.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region

#Region "Declarations"
    'Server Endpoints --------------------------------------------------------------
    Private mHttpsPort As UShort = 30000
    Private mTcpPort As UShort = 30001
    Private mDeleteTraceOnLoad As Boolean = True
    Private mDiagnosticsEnabled As Boolean = True

#Region "Server Configuration Dichiarations"
    'Sessions --------------------------------------------
    Private mMaxSessionCount As Integer = 100
    Private mMinSessionTimeout As Integer = 10000
    ''' <summary>
    ''' Session, subscription and discovery defaults are plain integers; no unit conversion happens
    ''' in this class.
    ''' </summary>
    Private mMaxSessionTimeout As Integer = 3600000
    Private mMaxBrowseContinuationPoints As Integer = 10
    Private mMaxQueryContinuationPoints As Integer = 10
    Private mMaxHistoryContinuationPoints As Integer = 100
    Private mMaxRequestAge As Integer = 600000
    'Subscriptions ---------------------------------------------
    Private mMinPublishingInterval As Integer = 100
    Private mMaxPublishingInterval As Integer = 3600000
    Private mPublishingResolution As Integer = 50
    Private mMaxSubscriptionLifetime As Integer = 3600000
    Private mMaxMessageQueueSize As Integer = 10
    Private mMaxNotificationQueueSize As Integer = 100
    Private mMaxNotificationsPerPublish As Integer = 1000
    'Discovery -------------------------------------------------
    Private mMinMetadataSamplingInterval As Integer = 1000
    Private mMaxRegistrationInterval As Integer = 30000
    'Diagnostics -----------------------------------------------
    Private mMaxSubscriptionCount As Integer = 200
#End Region

#Region "User Identity Tokens"
    ''' <summary>
    ''' Only anonymous login is enabled by default; user-name and certificate login default to
    ''' False.
    ''' </summary>
    Private mAuthenticationAnonymousEnabled As Boolean = True
    Private mAuthenticationUserNameEnabled As Boolean
    Private mAuthenticationCertificateEnabled As Boolean
#End Region

#Region "Windows Security"
    Private mDisableWriteWithAnonymous As Boolean
    ''' <summary>
    ''' Defaults to True, so any Windows account that can log on is accepted unless this is turned
    ''' off.
    ''' </summary>
    Private mEnableAccessToAllWindowsUsers As Boolean = True
    ''' <summary>
    ''' Created once and never replaced, so references taken from Users stay valid.
    ''' </summary>
    Private ReadOnly mUsers As New List(Of User)
#End Region

#Region "Security Policies"
    Private mSecurityModeNoneEnabled As Boolean = True
    Private mSecurityModeSignEnabled As Boolean = True
    Private mSecurityModeSignAndEncryptEnabled As Boolean = True
    Private mAutoAcceptUntrustedCertificates As Boolean = True
#End Region

#Region "Tracing Configuration"
    ''' <summary>
    ''' Stored as Integer so it serializes as a plain number.
    ''' </summary>
    Private mTraceMasks As Integer = CInt(Global.Opc.Ua.Utils.TraceMasks.Error)
#End Region

#End Region

End Class
End Namespace
