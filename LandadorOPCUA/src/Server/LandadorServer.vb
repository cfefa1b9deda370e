Option Explicit On
Option Strict On
Option Infer Off

Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.IdentityModel.Selectors
Imports System.IdentityModel.Tokens
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Principal
Imports System.ServiceModel.Security
Imports System.Text
Imports System.Xml

Imports Opc.Ua
Imports Opc.Ua.Server

Imports Landador.Extensions.StringExtensions
Imports Landador.Risorse
Imports Landador.Win32

Namespace Server
Public Class LandadorServer
    Inherits StandardServer

#Region "Custom Properties"
    Public ReadOnly Property Company() As String
        Get
            Return mCompany
        End Get
    End Property
    Private ReadOnly mCompany As String

    Public ReadOnly Property ApplicationName() As String
        Get
            Return mApplicationName
        End Get
    End Property
    Private ReadOnly mApplicationName As String

    Public ReadOnly Property CompanyWEB() As String
        Get
            Return mCompanyWEB
        End Get
    End Property
    Private ReadOnly mCompanyWEB As String

    Public Property DateTimeFormat() As String
        Get
            Return mDateTimeFormat
        End Get
        Set(ByVal Value As String)
            mDateTimeFormat = Value
        End Set
    End Property
    ''' <summary>
    ''' Default pattern used by SessionRow.LastContactTimeToString; a new value applies to every
    ''' later read, since SessionRow formats on each call.
    ''' </summary>
    Private mDateTimeFormat As String = "dd/MM/yyyy HH:mm:ss.fff"
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Stays Nothing until the base server calls CreateMasterNodeManager during startup.
    ''' </summary>
    Public ReadOnly Property LandadorNodeManager() As LandadorNodeManager
        Get
            Return mLandadorNodeManager
        End Get
    End Property
    Private mLandadorNodeManager As LandadorNodeManager
    ''' <summary>
    ''' Exposes the base class's ServerInternal so other code can reach the running server's
    ''' internals.
    ''' </summary>
    Public ReadOnly Property ServerInstance() As IServerInternal
        Get
            Return ServerInternal
        End Get
    End Property

    ''' <summary>
    ''' Must be assigned before clients log in or write, because ValidateRequest and VerifyPassword
    ''' read it on every such request.
    ''' </summary>
    Public Property ServerConfig() As ServerConfig
        Get
            Return mServerConfig
        End Get
        Set(ByVal value As ServerConfig)
            mServerConfig = value
        End Set
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' The separator is only stored here and handed to the node manager when
    ''' CreateMasterNodeManager runs.
    ''' </summary>
    Public Sub New(ByVal company As String, ByVal applicationName As String, ByVal companyWEB As String, Optional sep As Char = "."c)
        MyBase.New()
        mCompany = company
        mApplicationName = applicationName
        mCompanyWEB = companyWEB
        mSep = sep
    End Sub
#End Region

#Region "Protected Functions"
    ''' <summary>
    ''' Builds a master node manager with just one custom node manager and no dynamic namespace URI,
    ''' and keeps a reference so the LandadorNodeManager property can expose it.
    ''' </summary>
    Protected Overrides Function CreateMasterNodeManager(server As IServerInternal, configuration As ApplicationConfiguration) As Opc.Ua.Server.MasterNodeManager
        Dim nodeManagers As New List(Of INodeManager)
        mLandadorNodeManager = New LandadorNodeManager(server, configuration, Me, mSep)
        nodeManagers.Add(mLandadorNodeManager)
        Return New MasterNodeManager(server, configuration, Nothing, nodeManagers.ToArray)
    End Function
    ''' <summary>
    ''' ProductName is the company and application joined by a space, and ProductUri reuses that
    ''' joined name.
    ''' </summary>
    Protected Overrides Function LoadServerProperties() As ServerProperties
        Dim properties As New ServerProperties()
        'Aggiunta campi non riconosciuti da OPCConsole
        Dim pn As String = mCompany & " " & mApplicationName
        With properties
            .ManufacturerName = mCompany
            .ProductName = pn
            ' Produces "uri:" followed by the web string, a colon, and the product name after
            ' RemoveAllSpecialCharacters.
            .ProductUri = "uri:{0}:{1}".FormatWith(mCompanyWEB, pn.RemoveAllSpecialCharacters) 'modificato in v. 1.29.2018.319
            ' Version, build number and build date are read from the assembly, so they follow
            ' whatever assembly is deployed.
            .SoftwareVersion = Opc.Ua.Utils.GetAssemblySoftwareVersion()
            .BuildNumber = Opc.Ua.Utils.GetAssemblyBuildNumber()
            .BuildDate = Opc.Ua.Utils.GetAssemblyTimestamp()
        End With
        Return properties
    End Function
    ''' <summary>
    ''' Runs the base validation first, then applies extra rules to Write requests only. An
    ''' anonymous session is refused when DisableWriteWithAnonymous is set. A user-name session is
    ''' refused if its recorded User is read-only. If no User was recorded, it is refused only when
    ''' EnableAccessToAllWindowsUsers is off. Certificate sessions get no extra check here. A
    ''' refusal is logged and thrown as BadUserAccessDenied.
    ''' </summary>
    Protected Overrides Function ValidateRequest(ByVal requestHeader As RequestHeader, ByVal requestType As RequestType) As OperationContext
        Dim context As OperationContext = MyBase.ValidateRequest(requestHeader, requestType)
        If requestType = RequestType.Write Then
            Dim anonymousWritingIsDisallowed As Boolean = False
            If mServerConfig.DisableWriteWithAnonymous AndAlso context.UserIdentity.TokenType = UserTokenType.Anonymous Then
                anonymousWritingIsDisallowed = True
            End If
            ' The user-name branch replaces the flag set above; the two branches never both apply,
            ' since they test different token types.
            If context.UserIdentity.TokenType = UserTokenType.UserName Then
                SyncLock mLock
                    If mLoggedUsers.ContainsKey(context.SessionId.ToString) Then
                        anonymousWritingIsDisallowed = mLoggedUsers(context.SessionId.ToString).IsReadonly
                    Else
                        ' There is no recorded User when VerifyPassword accepted the login through
                        ' EnableAccessToAllWindowsUsers, so with that setting on such sessions may
                        ' write.
                        anonymousWritingIsDisallowed = Not mServerConfig.EnableAccessToAllWindowsUsers
                    End If
                End SyncLock
            End If
            If anonymousWritingIsDisallowed Then
                Dim myResult As New ServiceResult(StatusCodes.BadUserAccessDenied, TestiOpcUa.OPCUA_NoWriteAllowed)
                Dim ex As New ServiceResultException(myResult)
                Utility.Logger.Trace("Validate Request", ex)
                Throw ex
            End If
        End If
        Return context
    End Function
    ''' <summary>
    ''' The base startup runs first so the configuration is loaded before identity validators are
    ''' built from its token policies.
    ''' </summary>
    Protected Overrides Sub OnServerStarting(ByVal configuration As ApplicationConfiguration)
        MyBase.OnServerStarting(configuration)
        Me.createUserIdentityValidators(configuration)
    End Sub
    ''' <summary>
    ''' Session handlers are attached only after the base start, once the session manager exists.
    ''' </summary>
    Protected Overrides Sub OnServerStarted(ByVal server As IServerInternal)
        MyBase.OnServerStarted(server)
        Dim sessionManager As ISessionManager = server.SessionManager
        AddHandler sessionManager.ImpersonateUser, AddressOf Me.sessionManager_ImpersonateUser
        AddHandler sessionManager.SessionClosing, AddressOf sessionManager_Events
        AddHandler sessionManager.SessionActivated, AddressOf sessionManager_Events
        AddHandler sessionManager.SessionCreated, AddressOf sessionManager_Events
    End Sub
    ''' <summary>
    ''' Logs each created, activated and closing event under the session name. On Closing it drops
    ''' the session's recorded User, so access rights do not outlive the session.
    ''' </summary>
    Private Sub sessionManager_Events(ByVal session As Session, ByVal reason As SessionEventReason)
        Dim sr As New SessionRow(Me, session)
        Me.sessionTrace(sr.Name, reason.ToString)
        If reason = SessionEventReason.Closing Then
            SyncLock mLock
                If Me.mLoggedUsers.ContainsKey(session.Id.ToString) Then Me.mLoggedUsers.Remove(session.Id.ToString)
            End SyncLock
        End If
    End Sub
    ''' <summary>
    ''' The prefix is the localized session label, the session name and the message; args are passed
    ''' through to the logger as format arguments.
    ''' </summary>
    Private Sub sessionTrace(ByVal sessionName As String, ByVal str As String, ByVal ParamArray args() As Object)
        Utility.Logger.Trace("{0} {1}: {2}".FormatWith(TestiOpcUa.Sessione, sessionName, str), args)
    End Sub

    ''' <summary>
    ''' For each Certificate token policy, looks up a CertificateTrustList extension keyed by the
    ''' policy id in the OPC UA namespace. If one is found, the peer-trust validator is selected.
    ''' The list contents are not passed on; they only decide whether the validator is set.
    ''' </summary>
    Private Sub createUserIdentityValidators(ByVal configuration As ApplicationConfiguration)
        For index As Integer = 0 To configuration.ServerConfiguration.UserTokenPolicies.Count - 1
            Dim policy As UserTokenPolicy = configuration.ServerConfiguration.UserTokenPolicies(index)
            If policy.TokenType = UserTokenType.Certificate Then
                Dim id As New XmlQualifiedName(policy.PolicyId, Namespaces.OpcUa)
                Dim issuers As CertificateTrustList = configuration.ParseExtension(Of CertificateTrustList)(id)
                If issuers Is Nothing Then
                    Utility.Logger.Trace("Create User Identity Validators - Could not load CertificateTrustList for UserTokenPolicy {0}", policy.PolicyId)
                Else
                    mCertificateValidator = X509CertificateValidator.PeerTrust
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' User-name tokens are checked first and X509 tokens second; any other token type leaves
    ''' args.Identity unchanged. A failed check throws before args.Identity is assigned.
    ''' </summary>
    Private Sub sessionManager_ImpersonateUser(ByVal session As Session, ByVal args As ImpersonateEventArgs)
        'check for a WSS username token.
        Dim userNameToken As UserNameIdentityToken = TryCast(args.NewIdentity, UserNameIdentityToken)
        If userNameToken IsNot Nothing Then
            VerifyPassword(session, userNameToken)
            args.Identity = New UserIdentity(userNameToken)
            Utility.Logger.Trace(TestiOpcUa.UserNameAccepted, args.Identity.DisplayName)
            Return
        End If
        'check for x509 user token
        Dim x509Token As X509IdentityToken = TryCast(args.NewIdentity, X509IdentityToken)
        If x509Token IsNot Nothing Then
            VerifyCertificate(x509Token.Certificate)
            args.Identity = New UserIdentity(x509Token)
            Utility.Logger.Trace(TestiOpcUa.X509TokenAccepted, args.Identity.DisplayName)
            Return
        End If
    End Sub
    ''' <summary>
    ''' Blocks on the asynchronous certificate lookup. It throws BadConfigurationError when no
    ''' certificate is found. Otherwise it returns a resolver that knows only that one issuer
    ''' certificate, with local-id matching turned off.
    ''' </summary>
    Private Function CreateSecurityTokenResolver(ByVal issuerCertificate As CertificateIdentifier) As SecurityTokenResolver
        If issuerCertificate Is Nothing Then
            Throw New ArgumentNullException("issuerCertificate")
        End If
        Dim certificate As X509Certificate2 = issuerCertificate.Find(False, Nothing).Result
        If certificate Is Nothing Then
            Throw ServiceResultException.Create(StatusCodes.BadConfigurationError, "Could not find issuer certificate: {0}", issuerCertificate)
        End If
        Return System.IdentityModel.Selectors.SecurityTokenResolver.CreateDefaultSecurityTokenResolver(New ReadOnlyCollection(Of SecurityToken)(New List(Of SecurityToken)() From {
            New X509SecurityToken(certificate)
        }), False)
    End Function

    ''' <summary>
    ''' Tries a Windows logon first, with an empty domain. If the logon succeeds and all Windows
    ''' users are allowed, it accepts without recording a User. If the logon succeeds but not all
    ''' users are allowed, it needs a configured Windows user or group via GetWindowsUser. If the
    ''' logon fails, it falls back to an internal user, whose stored password must match exactly.
    ''' Only a matched User is recorded against the session id for ValidateRequest to use.
    ''' </summary>
    Private Sub VerifyPassword(ByVal session As Session, ByVal userNameToken As UserNameIdentityToken)
        Dim isAuthetified As Boolean = False
        'Controllo windows user
        Using usr As WindowsIdentity = Advapi32.Login(userNameToken.UserName, userNameToken.DecryptedPassword, "")
            If usr IsNot Nothing AndAlso mServerConfig.EnableAccessToAllWindowsUsers Then
                isAuthetified = True
            End If
            If Not isAuthetified Then
                Dim ConfigUser As User
                If usr IsNot Nothing Then
                    ConfigUser = mServerConfig.GetWindowsUser(userNameToken.UserName, usr)
                    isAuthetified = ConfigUser IsNot Nothing
                Else
                    'Controllo internal user
                    ConfigUser = mServerConfig.GetInternalUser(userNameToken.UserName)
                    ' A name that matches but has the wrong password, or a name with no match,
                    ' both end in the same LoginFailed error.
                    isAuthetified = ConfigUser IsNot Nothing AndAlso ConfigUser.Password = userNameToken.DecryptedPassword
                End If
                If isAuthetified Then
                    SyncLock mLock
                        ' Plain assignment rather than Add, so a session that logs in again simply
                        ' replaces its earlier entry.
                        mLoggedUsers(session.Id.ToString) = ConfigUser
                    End SyncLock
                End If
            End If
        End Using

        ' Any path that did not set the flag ends here, logging and throwing BadUserAccessDenied
        ' with the user name.
        If isAuthetified = False Then
            Dim myResult As New ServiceResult(StatusCodes.BadUserAccessDenied, TestiOpcUa.LoginFailed.FormatWith(userNameToken.UserName))
            Dim ex As New ServiceResultException(myResult)
            Utility.Logger.Trace("Verify Password", ex)
            Throw ex
        End If
    End Sub

    ''' <summary>
    ''' Any exception from the validator is wrapped as BadIdentityTokenRejected naming the
    ''' certificate subject, with the original exception kept as the inner cause.
    ''' </summary>
    Private Sub VerifyCertificate(ByVal certificate As X509Certificate2)
        Try
            mCertificateValidator.Validate(certificate)
        Catch exc As Exception
            Throw New ServiceResultException(New ServiceResult(exc,
                StatusCodes.BadIdentityTokenRejected,
                "'{0}' is not a trusted user certificate.".FormatWith(certificate.Subject)))
        End Try
    End Sub
    ''' <summary>
    ''' Decodes the bytes as UTF-8 and trims them before parsing as XML. It then reads a WS-Security
    ''' token and, if that is a Kerberos receiver token the authenticator accepts, validates it. The
    ''' token is returned as read. Any failure becomes BadIdentityTokenRejected naming the root
    ''' element.
    ''' </summary>
    Private Function ParseAndVerifyKerberosToken(ByVal tokenData As Byte()) As SecurityToken
        Dim doc As XmlDocument = New XmlDocument()
        ' With no resolver, external entities and DTDs referenced by the incoming XML are not
        ' fetched.
        doc.XmlResolver = Nothing
        Dim reader As XmlNodeReader = Nothing
        Try
            doc.InnerXml = New UTF8Encoding().GetString(tokenData).Trim()
            reader = New XmlNodeReader(doc.DocumentElement)
            Dim serializer As WSSecurityTokenSerializer = New WSSecurityTokenSerializer()
            Dim token As SecurityToken = serializer.ReadToken(reader, Nothing)
            Dim kerberosToken As KerberosReceiverSecurityToken = TryCast(token, KerberosReceiverSecurityToken)
            Dim authenticator As KerberosSecurityTokenAuthenticator = New KerberosSecurityTokenAuthenticator()
            If authenticator.CanValidateToken(kerberosToken) Then authenticator.ValidateToken(kerberosToken)
            Return token
        Catch exception As Exception
            Throw New ServiceResultException(New ServiceResult(exception,
                StatusCodes.BadIdentityTokenRejected,
                "'{0}' is not a valid Kerberos token.",
                doc.DocumentElement.LocalName))
        Finally
            ' The reader is closed on both the success and the failure path.
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Function
    ''' <summary>
    ''' Logs the user on through Windows with an empty domain and starts impersonating on the
    ''' current thread. The context is stored under the request id so OnRequestComplete can undo it
    ''' when the request finishes.
    ''' </summary>
    Private Sub logonUser(ByVal context As OperationContext, ByVal securityToken As UserNameSecurityToken)
        Dim handle As IntPtr = IntPtr.Zero
        If Advapi32.LogonUser(securityToken.UserName, String.Empty, securityToken.Password,
            LogonType.MSV1_0, LogonProvider.WinNT50, handle) = False Then
            Throw ServiceResultException.Create(StatusCodes.BadIdentityTokenRejected, "Login failed for user: {0}", securityToken.UserName)
        End If
        ' extract the Windows identity from the token.

        Dim identity As WindowsIdentity = New WindowsIdentity(handle)

        ' impersonate the logged on user.
        Dim impersonationContext As ImpersonationContext = New ImpersonationContext()
        impersonationContext.Handle = handle
        impersonationContext.Context = identity.Impersonate()
        SyncLock mLock
            ' Add throws if the same request id is already present, so each request may
            ' impersonate at most once.
            mContexts.Add(context.RequestId, impersonationContext)
        End SyncLock
    End Sub
    ''' <summary>
    ''' Removes the request's impersonation context under the lock, but reverts and disposes it
    ''' outside the lock. The base completion runs last, after the thread has returned to its own
    ''' identity.
    ''' </summary>
    Protected Overrides Sub OnRequestComplete(ByVal context As OperationContext)
        Dim impersonationContext As ImpersonationContext = Nothing
        SyncLock mLock
            If mContexts.TryGetValue(context.RequestId, impersonationContext) Then
                mContexts.Remove(context.RequestId)
            End If
        End SyncLock
        If impersonationContext IsNot Nothing Then
            impersonationContext.Context.Undo()
            impersonationContext.Dispose()
        End If
        MyBase.OnRequestComplete(context)
    End Sub

#End Region

#Region "Dichiarations"

    ''' <summary>
    ''' Pairs an impersonation context with the logon handle it came from, so both are released
    ''' together.
    ''' </summary>
    Private Class ImpersonationContext
        Implements System.IDisposable

        Public Context As WindowsImpersonationContext
        Public Handle As IntPtr
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' The managed context is disposed only on explicit Dispose. The handle is closed on both
        ''' paths and zeroed, so a second call does not close it twice.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' dispose managed resources.
            If disposing Then
                Context.Dispose()
            End If
            ' dispose unmanaged resources.
            If Handle <> System.IntPtr.Zero Then
                Kernel32.CloseHandle(Handle)
                Handle = IntPtr.Zero
            End If
        End Sub

        ''' <summary>
        ''' The finalizer passes False so only the native handle is released.
        ''' </summary>
        Protected Overrides Sub Finalize()
            Try
                Dispose(False)
            Finally
                MyBase.Finalize()
            End Try
        End Sub

    End Class

    Private mServerConfig As ServerConfig
    ''' <summary>
    ''' Guards both mContexts and mLoggedUsers, which are touched from concurrent request and
    ''' session-event threads.
    ''' </summary>
    Private ReadOnly mLock As New Object()
    Private ReadOnly mSep As Char
    ''' <summary>
    ''' Set only by createUserIdentityValidators when a certificate trust list is found.
    ''' </summary>
    Private mCertificateValidator As X509CertificateValidator

    ''' <summary>
    ''' Keyed by request id; an entry exists only while a logonUser impersonation is active for that
    ''' request.
    ''' </summary>
    Private ReadOnly mContexts As New Dictionary(Of UInteger, ImpersonationContext)
    ''' <summary>
    ''' Keyed by session id text; written by VerifyPassword, read by ValidateRequest, and removed
    ''' when the session closes.
    ''' </summary>
    Private ReadOnly mLoggedUsers As New Dictionary(Of String, User)

#End Region
End Class
End Namespace
