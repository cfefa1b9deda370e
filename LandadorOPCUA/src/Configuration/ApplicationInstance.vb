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
        Dim name() As Byte = New X500DistinguishedName(subject).RawData
        Dim notBefore As DateTime = DateTime.UtcNow.AddDays(-1)
        Dim months As Integer = If(lifeTimeInMonths = 0, CInt(CertificateFactory.DefaultLifeTime), CInt(lifeTimeInMonths))
        ' The certificate is written in DER here (X.509 v3, sha256WithRSAEncryption), since
        ' CertificateRequest is missing under Mono.
        Using rsa As New RSACryptoServiceProvider(If(keySize = 0, CInt(CertificateFactory.DefaultKeySize), CInt(keySize)))
            Dim key As RSAParameters = rsa.ExportParameters(False)
            Dim sha256Rsa() As Byte = der(&H30, CryptoConfig.EncodeOID("1.2.840.113549.1.1.11"), {5, 0})
            Dim publicKey() As Byte = der(&H30, der(&H30, CryptoConfig.EncodeOID("1.2.840.113549.1.1.1"), {5, 0}),
                                         der(&H3, {0}, der(&H30, int(key.Modulus), int(key.Exponent))))
            Dim serial(15) As Byte
            RandomNumberGenerator.Create().GetBytes(serial)
            Dim altNames As New List(Of Byte())
            If Not String.IsNullOrEmpty(configuration.ApplicationUri) Then altNames.Add(der(&H86, Text.Encoding.ASCII.GetBytes(configuration.ApplicationUri)))
            altNames.Add(der(&H82, Text.Encoding.ASCII.GetBytes(Global.Opc.Ua.Utils.GetHostName())))
            Dim extensions As New List(Of X509Extension) From {
                New X509BasicConstraintsExtension(False, False, 0, True),
                New X509KeyUsageExtension(X509KeyUsageFlags.DigitalSignature Or X509KeyUsageFlags.NonRepudiation Or
                    X509KeyUsageFlags.KeyEncipherment Or X509KeyUsageFlags.DataEncipherment Or X509KeyUsageFlags.KeyCertSign, True),
                New X509EnhancedKeyUsageExtension(New OidCollection From {New Oid("1.3.6.1.5.5.7.3.1"), New Oid("1.3.6.1.5.5.7.3.2")}, True),
                New X509Extension("2.5.29.17", der(&H30, altNames.ToArray()), False)}
            Dim tbs() As Byte = der(&H30, der(&HA0, der(&H2, {2})), int(serial), sha256Rsa, name,
                der(&H30, time(notBefore), time(notBefore.AddMonths(months))), name, publicKey,
                der(&HA3, der(&H30, extensions.Select(Function(e) der(&H30, CryptoConfig.EncodeOID(e.Oid.Value),
                    If(e.Critical, New Byte() {1, 1, &HFF}, New Byte() {}), der(&H4, e.RawData))).ToArray())))
            Dim signature() As Byte = rsa.SignData(tbs, "SHA256")
            Using cert As New X509Certificate2(der(&H30, tbs, sha256Rsa, der(&H3, {0}, signature)))
                Dim dir As String = storeDirectory(id)
                Dim fileName As String = cert.GetNameInfo(X509NameType.SimpleName, False) & " [" & cert.Thumbprint & "]"
                Directory.CreateDirectory(Path.Combine(dir, "certs"))
                Directory.CreateDirectory(Path.Combine(dir, "private"))
                File.WriteAllBytes(Path.Combine(dir, "certs", fileName & ".der"), cert.Export(X509ContentType.Cert))
                File.WriteAllBytes(Path.Combine(dir, "private", fileName & ".pfx"), pfx(cert, rsa))
                id.SubjectName = subject
                id.Thumbprint = cert.Thumbprint
                id.Certificate = Nothing
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The certificate with its private key as PKCS#12, without password.
    ''' </summary>
    Private Shared Function pfx(ByVal cert As X509Certificate2, ByVal rsa As RSA) As Byte()
        Try
            cert.PrivateKey = rsa
            Return cert.Export(X509ContentType.Pfx, String.Empty)
        Catch ex As PlatformNotSupportedException
            ' Mono can't set PrivateKey: the PKCS12 class of its Mono.Security joins them.
            Dim monoSecurity As Reflection.Assembly = Reflection.Assembly.Load("Mono.Security, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756")
            Dim pkcs12 As Object = Activator.CreateInstance(monoSecurity.GetType("Mono.Security.X509.PKCS12"))
            pkcs12.Password = String.Empty
            pkcs12.AddCertificate(Activator.CreateInstance(monoSecurity.GetType("Mono.Security.X509.X509Certificate"), cert.RawData))
            pkcs12.AddPkcs8ShroudedKeyBag(rsa)
            Return pkcs12.GetBytes()
        End Try
    End Function

    ''' <summary>
    ''' A DER element: tag, length and the parts one after the other.
    ''' </summary>
    Private Shared Function der(ByVal tag As Byte, ByVal ParamArray parts()() As Byte) As Byte()
        Dim content() As Byte = parts.SelectMany(Function(p) p).ToArray()
        Dim length As New List(Of Byte)
        Dim n As Integer = content.Length
        While n > 0
            length.Insert(0, CByte(n And &HFF))
            n >>= 8
        End While
        If content.Length >= &H80 Then length.Insert(0, CByte(&H80 Or length.Count))
        If content.Length = 0 Then length.Add(0)
        Return New Byte() {tag}.Concat(length).Concat(content).ToArray()
    End Function

    ''' <summary>
    ''' A positive DER INTEGER from big-endian bytes.
    ''' </summary>
    Private Shared Function int(ByVal value() As Byte) As Byte()
        If value(0) >= &H80 Then value = New Byte() {0}.Concat(value).ToArray()
        Return der(&H2, value)
    End Function

    Private Shared Function time(ByVal value As DateTime) As Byte()
        Return der(&H17, Text.Encoding.ASCII.GetBytes(value.ToString("yyMMddHHmmss", Globalization.CultureInfo.InvariantCulture) & "Z"))
    End Function

    ''' <summary>
    ''' The folder of the store, its special folder names expanded.
    ''' </summary>
    Private Shared Function storeDirectory(ByVal id As CertificateIdentifier) As String
        Return Global.Opc.Ua.Utils.ReplaceSpecialFolderNames(id.StorePath)
    End Function

End Class
End Namespace
