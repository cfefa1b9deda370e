Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Text

Namespace Extensions

    Public Module StringExtensions

        ''' <summary>
        ''' String.Format with this string as the format.
        ''' </summary>
        <Extension>
        Public Function FormatWith(format As String, ParamArray args As Object()) As String
            Return String.Format(format, args)
        End Function

        ''' <summary>
        ''' True for Nothing, empty or white space only.
        ''' </summary>
        <Extension>
        Public Function IsEmptyOrWhiteSpace(s As String) As Boolean
            Return String.IsNullOrWhiteSpace(s)
        End Function

        <Extension>
        Public Function IsNotEmptyOrWhiteSpace(s As String) As Boolean
            Return Not String.IsNullOrWhiteSpace(s)
        End Function

        ''' <summary>
        ''' Keeps only letters and digits.
        ''' </summary>
        <Extension>
        Public Function RemoveAllSpecialCharacters(s As String) As String
            If s Is Nothing Then Return String.Empty
            Dim sb As New StringBuilder(s.Length)
            For Each c As Char In s
                If Char.IsLetterOrDigit(c) Then sb.Append(c)
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' Drops the last n characters (all of them when the string is shorter).
        ''' </summary>
        <Extension>
        Public Function RemoveRight(s As String, n As Integer) As String
            If s Is Nothing Then Return String.Empty
            If n >= s.Length Then Return String.Empty
            Return s.Substring(0, s.Length - n)
        End Function

        ''' <summary>
        ''' Drops the first n characters (all of them when the string is shorter).
        ''' </summary>
        <Extension>
        Public Function RemoveLeft(s As String, n As Integer) As String
            If s Is Nothing Then Return String.Empty
            If n >= s.Length Then Return String.Empty
            Return s.Substring(n)
        End Function

        ''' <summary>
        ''' Splits at a separator of any length; removeEmpty drops the empty parts.
        ''' </summary>
        <Extension>
        Public Function SplitEx(s As String, separator As String, removeEmpty As Boolean) As String()
            If s Is Nothing Then Return New String() {}
            Return s.Split(New String() {separator}, If(removeEmpty, StringSplitOptions.RemoveEmptyEntries, StringSplitOptions.None))
        End Function

#Region "Encryption"

        ' AES-256 with a key derived from the passphrase (PBKDF2); a random IV leads the cipher text and
        ' an HMAC-SHA256 of both closes it, so another passphrase or altered text is always refused.
        ' The whole is written in Base64.
        Private ReadOnly Salt As Byte() = Encoding.UTF8.GetBytes("Landador.Extensions")
        Private Const Iterations As Integer = 1000
        Private Const MacLength As Integer = 32

        Private Function creaChiavi(passphrase As String, ByRef macKey As Byte()) As Aes
            Dim aes As Aes = Aes.Create()
            Using kdf As New Rfc2898DeriveBytes(If(passphrase, String.Empty), Salt, Iterations)
                aes.Key = kdf.GetBytes(32)
                macKey = kdf.GetBytes(32)
            End Using
            Return aes
        End Function

        ''' <summary>
        ''' Encrypts the string with the passphrase; Nothing or empty gives an empty string.
        ''' </summary>
        <Extension>
        Public Function EncryptToString(s As String, passphrase As String) As String
            If String.IsNullOrEmpty(s) Then Return String.Empty
            Dim macKey As Byte() = Nothing
            Using aes As Aes = creaChiavi(passphrase, macKey)
                aes.GenerateIV()
                Using ms As New MemoryStream()
                    ms.Write(aes.IV, 0, aes.IV.Length)
                    Using cs As New CryptoStream(ms, aes.CreateEncryptor(), CryptoStreamMode.Write)
                        Dim data As Byte() = Encoding.UTF8.GetBytes(s)
                        cs.Write(data, 0, data.Length)
                    End Using
                    Dim body As Byte() = ms.ToArray()
                    Using hmac As New HMACSHA256(macKey)
                        Return Convert.ToBase64String(body.Concat(hmac.ComputeHash(body)).ToArray())
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Decrypts a string written by EncryptToString with the same passphrase; Nothing or empty
        ''' gives an empty string. Text that is not Base64 throws FormatException; another passphrase
        ''' or text not written by EncryptToString throws CryptographicException.
        ''' </summary>
        <Extension>
        Public Function DecryptFromString(s As String, passphrase As String) As String
            If String.IsNullOrEmpty(s) Then Return String.Empty
            Dim data As Byte() = Convert.FromBase64String(s)
            Dim macKey As Byte() = Nothing
            Using aes As Aes = creaChiavi(passphrase, macKey)
                Dim ivLength As Integer = aes.BlockSize \ 8
                If data.Length <= ivLength + MacLength Then Throw New CryptographicException("The encrypted text is too short.")
                Dim bodyLength As Integer = data.Length - MacLength
                Using hmac As New HMACSHA256(macKey)
                    Dim mac As Byte() = hmac.ComputeHash(data, 0, bodyLength)
                    If Not mac.SequenceEqual(data.Skip(bodyLength)) Then Throw New CryptographicException("Wrong key or altered text.")
                End Using
                Dim iv(ivLength - 1) As Byte
                Array.Copy(data, iv, ivLength)
                aes.IV = iv
                Using decryptor = aes.CreateDecryptor(),
                      ms As New MemoryStream(data, ivLength, bodyLength - ivLength),
                      cs As New CryptoStream(ms, decryptor, CryptoStreamMode.Read),
                      reader As New StreamReader(cs, Encoding.UTF8)
                    Return reader.ReadToEnd()
                End Using
            End Using
        End Function

#End Region

    End Module

End Namespace
