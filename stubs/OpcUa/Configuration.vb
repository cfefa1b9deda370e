' Stand-in for the OPC Foundation UA .NET stack: ApplicationConfiguration and its parts (saved to and loaded
' from an XML file), certificate identifiers and validation, Opc.Ua.Utils, and Opc.Ua.Configuration.
' Written from the callers in this repository; not the real stack.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml
Imports System.Xml.Serialization


Namespace Opc.Ua

    ''' <summary>
    ''' ApplicationConfiguration is saved and loaded with XmlSerializer here, whereas the stack
    ''' marks its configuration classes as data contracts and reads them with
    ''' DataContractSerializer, so a file written by one may not load in the other. Certificate
    ''' lookup and validation are also narrower than in the stack, as noted at their members.
    ''' </summary>
    <XmlRoot("ApplicationConfiguration", [Namespace]:=Namespaces.OpcUaConfig)>
    Public Class ApplicationConfiguration
        Public Property ApplicationName As String
        Public Property ApplicationUri As String
        Public Property ProductUri As String
        Public Property ApplicationType As ApplicationType
        Public Property SecurityConfiguration As SecurityConfiguration
        Public Property TransportQuotas As TransportQuotas
        Public Property ServerConfiguration As ServerConfiguration
        Public Property ClientConfiguration As ClientConfiguration
        Public Property TraceConfiguration As TraceConfiguration
        ''' <summary>Extra configuration sections, read back with ParseExtension.</summary>
        <XmlArray("Extensions"), XmlArrayItem("Extension")>
        Public Property Extensions As New List(Of XmlElement)
        <XmlIgnore()> Public Property CertificateValidator As New CertificateValidator()
        <XmlIgnore()> Public Property SourceFilePath As String

        Public Sub SaveToFile(filePath As String)
            Dim dir As String = Path.GetDirectoryName(Path.GetFullPath(filePath))
            If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            Using w As New StreamWriter(filePath, False, Text.Encoding.UTF8)
                Call New XmlSerializer(GetType(ApplicationConfiguration)).Serialize(w, Me)
            End Using
        End Sub

        ''' <summary>Reads the file; throws when it is missing or holds another kind of application.</summary>
        Public Shared Function Load(file As FileInfo, applicationType As ApplicationType, systemType As Type, Optional applyTraceSettings As Boolean = True) As Task(Of ApplicationConfiguration)
            Try
                If Not file.Exists Then Throw ServiceResultException.Create(StatusCodes.BadConfigurationError, "Configuration file does not exist: {0}", file.FullName)
                Dim c As ApplicationConfiguration
                Using r As New StreamReader(file.FullName)
                    c = DirectCast(New XmlSerializer(If(systemType, GetType(ApplicationConfiguration))).Deserialize(r), ApplicationConfiguration)
                End Using
                If c.ApplicationType <> applicationType AndAlso c.ApplicationType <> ApplicationType.ClientAndServer Then
                    Throw ServiceResultException.Create(StatusCodes.BadConfigurationError, "Configuration file is for a {0}, not a {1}.", c.ApplicationType, applicationType)
                End If
                c.SourceFilePath = file.FullName
                If applyTraceSettings AndAlso c.TraceConfiguration IsNot Nothing Then Utils.SetTraceOutput(c.TraceConfiguration)
                Return Task.FromResult(c)
            Catch ex As Exception
                Return Task.FromException(Of ApplicationConfiguration)(ex)
            End Try
        End Function

        ''' <summary>The extension element with that name deserialized as T, or Nothing when there is none.</summary>
        Public Function ParseExtension(Of T)(elementName As XmlQualifiedName) As T
            For Each e As XmlElement In Extensions
                If elementName Is Nothing OrElse (e.LocalName = elementName.Name AndAlso e.NamespaceURI = elementName.Namespace) Then
                    Dim root As New XmlRootAttribute(e.LocalName) With {.Namespace = e.NamespaceURI}
                    Using r As New XmlNodeReader(e)
                        Return DirectCast(New XmlSerializer(GetType(T), root).Deserialize(r), T)
                    End Using
                End If
            Next
            Return Nothing
        End Function
    End Class

    Public Class SecurityConfiguration
        Public Property ApplicationCertificate As New CertificateIdentifier()
        Public Property TrustedIssuerCertificates As New CertificateTrustList()
        Public Property TrustedPeerCertificates As New CertificateTrustList()
        Public Property RejectedCertificateStore As CertificateStoreIdentifier
        Public Property AutoAcceptUntrustedCertificates As Boolean
        Public Property RejectSHA1SignedCertificates As Boolean = True
        Public Property MinimumCertificateKeySize As UShort = 2048
        Public Property SuppressNonceValidationErrors As Boolean
    End Class

    Public Class CertificateStoreIdentifier
        Public Property StoreType As String
        Public Property StorePath As String

    End Class

    Public Class CertificateTrustList
        Inherits CertificateStoreIdentifier
        Public Property TrustedCertificates As New List(Of CertificateIdentifier)
    End Class

    Public Class CertificateIdentifier
        Public Property StoreType As String
        Public Property StorePath As String
        Public Property SubjectName As String
        Public Property Thumbprint As String
        <XmlIgnore()> Public Property Certificate As X509Certificate2

        ''' <summary>Looks in the directory store (StorePath, certs and private sub-folders) for a certificate with
        ''' this thumbprint or subject name.</summary>
        Public Function Find(needPrivateKey As Boolean, Optional applicationUri As String = Nothing) As Task(Of X509Certificate2)
            ' StoreType is ignored: StorePath is always scanned as a folder tree, and .pfx files
            ' are opened with an empty password. The stack also opens X509Store stores when
            ' StoreType names one.
            If Certificate IsNot Nothing AndAlso (Certificate.HasPrivateKey OrElse Not needPrivateKey) Then Return Task.FromResult(Certificate)
            Dim dir As String = Utils.ReplaceSpecialFolderNames(StorePath)
            If Directory.Exists(dir) Then
                For Each f In Directory.GetFiles(dir, "*.*", SearchOption.AllDirectories)
                    Dim ext As String = Path.GetExtension(f).ToLowerInvariant()
                    If ext <> ".der" AndAlso ext <> ".cer" AndAlso ext <> ".pfx" Then Continue For
                    Try
                        Dim c As New X509Certificate2(f, String.Empty, X509KeyStorageFlags.Exportable)
                        If needPrivateKey AndAlso Not c.HasPrivateKey Then Continue For
                        If (Not String.IsNullOrEmpty(Thumbprint) AndAlso String.Equals(c.Thumbprint, Thumbprint, StringComparison.OrdinalIgnoreCase)) OrElse
                           (String.IsNullOrEmpty(Thumbprint) AndAlso Not String.IsNullOrEmpty(SubjectName) AndAlso SameSubject(c.Subject, SubjectName)) Then
                            Certificate = c
                            Return Task.FromResult(c)
                        End If
                    Catch ex As Exception
                        ' not a certificate file this store can read.
                    End Try
                Next
            End If
            Return Task.FromResult(Of X509Certificate2)(Nothing)
        End Function

        Private Shared Function SameSubject(a As String, b As String) As Boolean
            Dim norm = Function(s As String) String.Join(",", s.Split(","c).Select(Function(p) p.Trim().ToUpperInvariant()).OrderBy(Function(p) p))
            Return norm(a) = norm(b) OrElse a.IndexOf(b, StringComparison.OrdinalIgnoreCase) >= 0
        End Function

        Public Overrides Function ToString() As String
            Return If(SubjectName, Thumbprint)
        End Function
    End Class

    Public NotInheritable Class CertificateFactory
        Public Const DefaultKeySize As UShort = 2048
        Public Const DefaultLifeTime As UShort = 12
    End Class

    Public Class CertificateValidationEventArgs
        Inherits EventArgs
        Friend Sub New(certificate As X509Certificate2, [error] As ServiceResult)
            Me.Certificate = certificate : Me.Error = [error]
        End Sub
        Public ReadOnly Property Certificate As X509Certificate2
        Public ReadOnly Property [Error] As ServiceResult
        Public Property Accept As Boolean
    End Class

    Public Delegate Sub CertificateValidationEventHandler(sender As CertificateValidator, e As CertificateValidationEventArgs)

    ''' <summary>Decides whether a peer certificate is trusted; untrusted ones are offered to CertificateValidation.</summary>
    Public Class CertificateValidator
        Private ReadOnly mAccepted As New HashSet(Of String)
        Public Event CertificateValidation As CertificateValidationEventHandler

        ''' <summary>Throws BadCertificateUntrusted unless the certificate was accepted before, auto-accept is on, or a
        ''' handler of CertificateValidation accepts it.</summary>
        Public Sub Validate(certificate As X509Certificate2, Optional configuration As ApplicationConfiguration = Nothing)
            If certificate Is Nothing Then Return
            SyncLock mAccepted
                If mAccepted.Contains(certificate.Thumbprint) Then Return
            End SyncLock
            ' Unlike the stack's validator, trust lists, chain, expiry, revocation and key size
            ' are never checked. A certificate passes only if it was accepted before, if
            ' auto-accept is on, or if a handler accepts it.
            Dim accept As Boolean = configuration IsNot Nothing AndAlso configuration.SecurityConfiguration IsNot Nothing AndAlso configuration.SecurityConfiguration.AutoAcceptUntrustedCertificates
            If Not accept Then
                Dim e As New CertificateValidationEventArgs(certificate, New ServiceResult(StatusCodes.BadCertificateUntrusted))
                RaiseEvent CertificateValidation(Me, e)
                accept = e.Accept
            End If
            If Not accept Then Throw New ServiceResultException(StatusCodes.BadCertificateUntrusted, "Certificate is not trusted: " & certificate.Subject)
            SyncLock mAccepted
                mAccepted.Add(certificate.Thumbprint)
            End SyncLock
        End Sub
    End Class

    Public Class TransportQuotas
        Public Property OperationTimeout As Integer = 120000
        Public Property MaxStringLength As Integer = 1048576
        Public Property MaxByteStringLength As Integer = 1048576
        Public Property MaxArrayLength As Integer = 65535
        Public Property MaxMessageSize As Integer = 4194304
        Public Property MaxBufferSize As Integer = 65535
        Public Property ChannelLifetime As Integer = 300000
        Public Property SecurityTokenLifetime As Integer = 3600000
    End Class

    Public Class ClientConfiguration
        Public Property DefaultSessionTimeout As Integer = 60000
        Public Property MinSubscriptionLifetime As Integer = 10000
        Public Property WellKnownDiscoveryUrls As New StringCollection
    End Class

    Public Class ServerConfiguration
        ''' <summary>The URLs the server answers on, e.g. "opc.tcp://localhost:4841/Server".</summary>
        Public Property BaseAddresses As New StringCollection
        Public Property SecurityPolicies As New ServerSecurityPolicyCollection
        ''' <summary>Login kinds accepted; an empty list accepts anonymous users only.</summary>
        Public Property UserTokenPolicies As New UserTokenPolicyCollection
        Public Property MaxSessionCount As Integer = 100
        Public Property MinPublishingInterval As Integer = 50
    End Class

    Public Class TraceConfiguration
        Public Property OutputFilePath As String
        Public Property DeleteOnLoad As Boolean
        Public Property TraceMasks As Integer
    End Class

    ''' <summary>Helpers of the stack. (Inside Landador.* code write Opc.Ua.Utils: a bare Utils is Landador.Utils.)</summary>
    Public NotInheritable Class Utils
        ''' <summary>A path with %CommonApplicationData% style folder names and environment variables expanded.</summary>
        Public Shared Function ReplaceSpecialFolderNames(input As String) As String
            Dim p As String = If(input, String.Empty)
            For Each f As Environment.SpecialFolder In {Environment.SpecialFolder.CommonApplicationData, Environment.SpecialFolder.LocalApplicationData, Environment.SpecialFolder.ApplicationData}
                p = p.Replace("%" & f.ToString() & "%", Environment.GetFolderPath(f))
            Next
            Return Environment.ExpandEnvironmentVariables(p).Replace("\"c, Path.DirectorySeparatorChar)
        End Function

        Public NotInheritable Class TraceMasks
            Public Const None As Integer = &H0
            Public Const [Error] As Integer = &H1
            Public Const Information As Integer = &H2
            Public Const StackTrace As Integer = &H4
            Public Const Service As Integer = &H8
            Public Const ServiceDetail As Integer = &H10
            Public Const Operation As Integer = &H20
            Public Const OperationDetail As Integer = &H40
            Public Const StartStop As Integer = &H80
            Public Const ExternalSystem As Integer = &H100
            Public Const Security As Integer = &H200
            Public Const All As Integer = &H3FF
        End Class

        ''' <summary>Default discovery URLs; {0} stands for the host name.</summary>
        Public Shared ReadOnly DiscoveryUrls As String() = {"opc.tcp://{0}:4840", "http://{0}:52601/UADiscovery", "http://{0}/UADiscovery/Default.svc"}

        Private Shared sTraceFile As String
        Private Shared sTraceMasks As Integer = TraceMasks.Error
        Private Shared ReadOnly sTraceLock As New Object()

        Public Shared Sub SetTraceOutput(configuration As TraceConfiguration)
            SyncLock sTraceLock
                sTraceMasks = configuration.TraceMasks
                sTraceFile = Nothing
                If String.IsNullOrEmpty(configuration.OutputFilePath) Then Return
                sTraceFile = Utils.ReplaceSpecialFolderNames(configuration.OutputFilePath)
                Try
                    If configuration.DeleteOnLoad AndAlso File.Exists(sTraceFile) Then File.Delete(sTraceFile)
                Catch ex As IOException
                End Try
            End SyncLock
        End Sub

        Public Shared Sub Trace(format As String, ParamArray args As Object())
            Trace(TraceMasks.Information, format, args)
        End Sub
        Public Shared Sub Trace(e As Exception, format As String, ParamArray args As Object())
            Trace(TraceMasks.Error, Utils.Format(format, args) & " " & e.Message)
        End Sub
        Public Shared Sub Trace(traceMask As Integer, format As String, ParamArray args As Object())
            Dim line As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff ", CultureInfo.InvariantCulture) & Utils.Format(format, args)
            Diagnostics.Trace.WriteLine(line)
            SyncLock sTraceLock
                If sTraceFile Is Nothing OrElse (sTraceMasks And traceMask) = 0 Then Return
                Try
                    Dim dir As String = Path.GetDirectoryName(sTraceFile)
                    If Not String.IsNullOrEmpty(dir) AndAlso Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
                    File.AppendAllText(sTraceFile, line & Environment.NewLine)
                Catch ex As Exception
                    ' tracing never fails the caller.
                End Try
            End SyncLock
        End Sub

        Public Shared Function Format(text As String, ParamArray args As Object()) As String
            If args Is Nothing OrElse args.Length = 0 Then Return text
            Return String.Format(CultureInfo.InvariantCulture, text, args)
        End Function

        ''' <summary>The URI, or Nothing when the text is not an absolute URI.</summary>
        Public Shared Function ParseUri(uri As String) As Uri
            Dim result As Uri = Nothing
            If String.IsNullOrEmpty(uri) OrElse Not Global.System.Uri.TryCreate(uri, UriKind.Absolute, result) Then Return Nothing
            Return result
        End Function

        Public Shared Function GetHostName() As String
            Return Net.Dns.GetHostName().Split("."c)(0).ToLowerInvariant()
        End Function

        ''' <summary>Name of a [DataMember] property; Nothing when the property is not a data member.</summary>
        Public Shared Function GetDataMemberName(prop As PropertyInfo) As String
            Dim a As DataMemberAttribute = prop.GetCustomAttributes(GetType(DataMemberAttribute), True).OfType(Of DataMemberAttribute)().FirstOrDefault()
            If a Is Nothing Then Return Nothing
            Return If(String.IsNullOrEmpty(a.Name), prop.Name, a.Name)
        End Function

        Public Shared Function GetAssemblySoftwareVersion() As String
            Return GetType(Utils).Assembly.GetName().Version.ToString(3)
        End Function
        Public Shared Function GetAssemblyBuildNumber() As String
            Return GetType(Utils).Assembly.GetName().Version.Revision.ToString(CultureInfo.InvariantCulture)
        End Function
        Public Shared Function GetAssemblyTimestamp() As DateTime
            Try
                Return File.GetLastWriteTimeUtc(GetType(Utils).Assembly.Location)
            Catch ex As Exception
                Return DateTime.MinValue
            End Try
        End Function

        ''' <summary>A deep copy: arrays element by element, ICloneable values through Clone; other values are
        ''' immutable and returned as they are.</summary>
        Public Shared Function Clone(value As Object) As Object
            If value Is Nothing Then Return Nothing
            Dim a As Array = TryCast(value, Array)
            If a IsNot Nothing Then
                Dim copy As Array = DirectCast(a.Clone(), Array)
                If Not a.GetType().GetElementType().IsValueType Then
                    Dim i As Integer = 0
                    For Each element As Object In a
                        copy.SetValue(Clone(element), IndexOf(copy, i))
                        i += 1
                    Next
                End If
                Return copy
            End If
            If TypeOf value Is DataValue Then
                Dim dv As DataValue = DirectCast(value, DataValue)
                Return New DataValue(New [Variant](Clone(dv.Value)), dv.StatusCode, dv.SourceTimestamp) With {.ServerTimestamp = dv.ServerTimestamp}
            End If
            If TypeOf value Is ICloneable AndAlso Not TypeOf value Is String Then Return DirectCast(value, ICloneable).Clone()
            Return value
        End Function

        ''' <summary>Value equality: arrays element by element, structures field by field.</summary>
        Public Shared Function IsEqual(a As Object, b As Object) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            If TypeOf a Is Array AndAlso TypeOf b Is Array Then
                Dim x As Array = DirectCast(a, Array), y As Array = DirectCast(b, Array)
                If x.Length <> y.Length OrElse x.Rank <> y.Rank Then Return False
                Dim ex As IEnumerator = y.GetEnumerator()
                For Each e As Object In x
                    ex.MoveNext()
                    If Not IsEqual(e, ex.Current) Then Return False
                Next
                Return True
            End If
            If TypeOf a Is ExtensionObject AndAlso TypeOf b Is ExtensionObject Then Return IsEqual(DirectCast(a, ExtensionObject).Body, DirectCast(b, ExtensionObject).Body)
            If TypeOf a Is IEncodeable AndAlso a.GetType() Is b.GetType() Then
                For Each p In a.GetType().GetProperties()
                    If p.GetIndexParameters().Length = 0 AndAlso Not IsEqual(p.GetValue(a, Nothing), p.GetValue(b, Nothing)) Then Return False
                Next
                Return True
            End If
            Return a.Equals(b)
        End Function

        Friend Shared Function ValueToString(value As Object) As String
            If value Is Nothing Then Return String.Empty
            If TypeOf value Is Byte() Then Return BitConverter.ToString(DirectCast(value, Byte())).Replace("-", "")
            If TypeOf value Is Array Then
                Return "{" & String.Join("|", DirectCast(value, Array).Cast(Of Object)().Select(Function(e) ValueToString(e))) & "}"
            End If
            Return value.ToString()
        End Function

        Friend Shared Function IndexOf(a As Array, flat As Integer) As Integer()
            Dim idx(a.Rank - 1) As Integer
            For d As Integer = a.Rank - 1 To 0 Step -1
                idx(d) = flat Mod a.GetLength(d)
                flat \= a.GetLength(d)
            Next
            Return idx
        End Function
    End Class

End Namespace

Namespace Opc.Ua.Configuration

    ''' <summary>An application with its configuration: loads it and starts a server with it.</summary>
    Public Class ApplicationInstance
        Public Sub New()
        End Sub
        Public Sub New(configuration As ApplicationConfiguration)
            ApplicationConfiguration = configuration
        End Sub

        Public Property ApplicationName As String
        Public Property ApplicationType As ApplicationType
        Public Property ApplicationConfiguration As ApplicationConfiguration
        Public Property ConfigSectionName As String

        Public Async Function LoadApplicationConfiguration(filePath As String, silent As Boolean) As Task(Of ApplicationConfiguration)
            ApplicationConfiguration = Await ApplicationConfiguration.Load(New FileInfo(filePath), ApplicationType, Nothing, True)
            Return ApplicationConfiguration
        End Function

        ''' <summary>True when the application certificate is in its store. (The stand-in cannot create one.)</summary>
        Public Async Function CheckApplicationInstanceCertificate(silent As Boolean, minimumKeySize As UShort, lifeTimeInMonths As UShort) As Task(Of Boolean)
            ' silent, minimumKeySize and lifeTimeInMonths are ignored here. The stack uses them
            ' when it has to create or replace the application certificate.
            Dim id As CertificateIdentifier = ApplicationConfiguration?.SecurityConfiguration?.ApplicationCertificate
            If id Is Nothing Then Return False
            Return (Await id.Find(True)) IsNot Nothing
        End Function

        Public Function Start(server As Global.Opc.Ua.Server.StandardServer) As Task
            server.Start(ApplicationConfiguration)
            mServer = server
            Return Task.CompletedTask
        End Function
        Public Sub [Stop]()
            mServer?.Stop()
            mServer = Nothing
        End Sub
        Private mServer As Global.Opc.Ua.Server.StandardServer
    End Class

End Namespace
