Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports Opc.Ua

Namespace Configuration
''' <summary>
''' The application instance certificate of an OPC UA application: a self-signed certificate kept
''' as a .pfx (with its private key, no password) and a .der in the directory store that
''' configuration.SecurityConfiguration.ApplicationCertificate names (StorePath, SubjectName).
''' The tasks returned are already complete.
''' </summary>
Public NotInheritable Class ApplicationInstance

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True when the store holds a valid certificate with its private key and a key of at least
    ''' minimumKeySize bits (0: any); otherwise a new one is created for lifeTimeInMonths.
    ''' </summary>
    Public Shared Function CheckApplicationInstanceCertificate(ByVal configuration As ApplicationConfiguration, ByVal silent As Boolean, ByVal minimumKeySize As UShort, ByVal lifeTimeInMonths As UShort) As Task(Of Boolean)
        Try
            Dim id As CertificateIdentifier = configuration?.SecurityConfiguration?.ApplicationCertificate
            If id Is Nothing Then Return Task.FromResult(False)
            Dim cert As X509Certificate2 = id.Find(True).Result
            If cert IsNot Nothing AndAlso cert.NotAfter > DateTime.Now AndAlso cert.PublicKey.Key.KeySize >= minimumKeySize Then
                Return Task.FromResult(True)
            End If
            Dim keySize As UShort = Math.Max(minimumKeySize, CertificateFactory.DefaultKeySize)
            If cert IsNot Nothing Then DeleteApplicationInstanceCertificate(configuration)
            createCertificate(configuration, keySize, lifeTimeInMonths)
            Return Task.FromResult(id.Find(True).Result IsNot Nothing)
        Catch ex As Exception
            Return Task.FromException(Of Boolean)(ex)
        End Try
    End Function

    ''' <summary>
    ''' Removes the certificate files of the application from its store.
    ''' </summary>
    Public Shared Function DeleteApplicationInstanceCertificate(ByVal configuration As ApplicationConfiguration) As Task
        Try
            Dim id As CertificateIdentifier = configuration?.SecurityConfiguration?.ApplicationCertificate
            If id Is Nothing Then Return Task.CompletedTask
            Dim cert As X509Certificate2 = id.Find(False).Result
            If cert IsNot Nothing Then
                Dim dir As String = storeDirectory(id)
                If Directory.Exists(dir) Then
                    For Each f As String In Directory.GetFiles(dir, "*.*", SearchOption.AllDirectories)
                        Try
                            If New X509Certificate2(f, String.Empty).Thumbprint = cert.Thumbprint Then File.Delete(f)
                        Catch ex As CryptographicException
                            ' not a certificate file.
                        End Try
                    Next
                End If
            End If
            id.Certificate = Nothing
            id.Thumbprint = Nothing
            Return Task.CompletedTask
        Catch ex As Exception
            Return Task.FromException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Creates a self-signed certificate for the application (RSA keySize bits, SHA-256, valid for
    ''' lifeTimeInMonths from today) and puts it in the store.
    ''' </summary>
    Public Shared Function CreateApplicationInstanceCertificate(ByVal configuration As ApplicationConfiguration, ByVal keySize As UShort, ByVal lifeTimeInMonths As UShort) As Task
        Try
            createCertificate(configuration, keySize, lifeTimeInMonths)
            Return Task.CompletedTask
        Catch ex As Exception
            Return Task.FromException(ex)
        End Try
    End Function

    Private Shared Sub createCertificate(ByVal configuration As ApplicationConfiguration, ByVal keySize As UShort, ByVal lifeTimeInMonths As UShort)
        Dim id As CertificateIdentifier = configuration.SecurityConfiguration.ApplicationCertificate
        Dim subject As String = id.SubjectName
        If String.IsNullOrEmpty(subject) Then subject = "CN=" & configuration.ApplicationName
        If Not subject.Contains("=") Then subject = "CN=" & subject
        Using rsa As New RSACryptoServiceProvider(If(keySize = 0, CInt(CertificateFactory.DefaultKeySize), CInt(keySize)))
            Dim request As New CertificateRequest(New X500DistinguishedName(subject), rsa, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)
            request.CertificateExtensions.Add(New X509BasicConstraintsExtension(False, False, 0, True))
            request.CertificateExtensions.Add(New X509KeyUsageExtension(X509KeyUsageFlags.DigitalSignature Or X509KeyUsageFlags.NonRepudiation Or
                X509KeyUsageFlags.KeyEncipherment Or X509KeyUsageFlags.DataEncipherment Or X509KeyUsageFlags.KeyCertSign, True))
            request.CertificateExtensions.Add(New X509EnhancedKeyUsageExtension(New OidCollection From {New Oid("1.3.6.1.5.5.7.3.1"), New Oid("1.3.6.1.5.5.7.3.2")}, True))
            If Not String.IsNullOrEmpty(configuration.ApplicationUri) Then
                Dim san As New SubjectAlternativeNameBuilder()
                san.AddUri(New Uri(configuration.ApplicationUri))
                san.AddDnsName(Global.Opc.Ua.Utils.GetHostName())
                request.CertificateExtensions.Add(san.Build())
            End If
            Dim notBefore As DateTimeOffset = DateTimeOffset.UtcNow.AddDays(-1)
            Dim months As Integer = If(lifeTimeInMonths = 0, CInt(CertificateFactory.DefaultLifeTime), CInt(lifeTimeInMonths))
            Using cert As X509Certificate2 = request.CreateSelfSigned(notBefore, notBefore.AddMonths(months))
                Dim dir As String = storeDirectory(id)
                Dim name As String = cert.GetNameInfo(X509NameType.SimpleName, False) & " [" & cert.Thumbprint & "]"
                Directory.CreateDirectory(Path.Combine(dir, "certs"))
                Directory.CreateDirectory(Path.Combine(dir, "private"))
                File.WriteAllBytes(Path.Combine(dir, "certs", name & ".der"), cert.Export(X509ContentType.Cert))
                File.WriteAllBytes(Path.Combine(dir, "private", name & ".pfx"), cert.Export(X509ContentType.Pfx, String.Empty))
                id.SubjectName = subject
                id.Thumbprint = cert.Thumbprint
                id.Certificate = Nothing
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' StorePath with %CommonApplicationData% style folders and environment variables expanded.
    ''' </summary>
    Private Shared Function storeDirectory(ByVal id As CertificateIdentifier) As String
        Dim p As String = If(id.StorePath, String.Empty)
        For Each f As Environment.SpecialFolder In {Environment.SpecialFolder.CommonApplicationData, Environment.SpecialFolder.LocalApplicationData, Environment.SpecialFolder.ApplicationData}
            p = p.Replace("%" & f.ToString() & "%", Environment.GetFolderPath(f))
        Next
        Return Environment.ExpandEnvironmentVariables(p).Replace("\"c, Path.DirectorySeparatorChar)
    End Function

End Class
End Namespace
