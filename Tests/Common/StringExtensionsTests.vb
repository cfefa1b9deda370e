Imports System.Security.Cryptography
Imports Landador.Extensions

Public Class StringExtensionsTests

    <Fact>
    Public Sub TheTextExtensionsDoWhatThePartsExpect()
        ' "OPC Client-1" loses its space and hyphen to become OPCClient1, which then fills {1}.
        Assert.Equal("urn:pc:OPCClient1", "urn:{0}:{1}".FormatWith("pc", "OPC Client-1".RemoveAllSpecialCharacters()))
        Assert.True(CType(Nothing, String).IsEmptyOrWhiteSpace())
        Assert.True(" x ".IsNotEmptyOrWhiteSpace())
        ' One character off each end turns "[5]" into "5", which converts to 5.
        Assert.Equal(5, CInt("[5]".RemoveRight(1).RemoveLeft(1)))
        Assert.Equal("Int32", "Int32[]".RemoveRight(2))
        ' With the flag True, the empty piece between "||" and the one after the trailing "|" are
        ' dropped, leaving a and b.
        Assert.Equal({"a", "b"}, "a||b|".SplitEx("|", True))
    End Sub

    <Fact>
    Public Sub APasswordComesBackOnlyWithItsKey()
        Dim cifrato As String = "segreta".EncryptToString("<ENCRYPTION-KEY>")
        Assert.NotEqual("segreta", cifrato)
        ' The same key gives the original text back.
        Assert.Equal("segreta", cifrato.DecryptFromString("<ENCRYPTION-KEY>"))
        ' Nothing encrypts to String.Empty rather than throwing.
        Assert.Equal(String.Empty, CType(Nothing, String).EncryptToString("<ENCRYPTION-KEY>"))
        ' A different key raises a CryptographicException or a subclass of it.
        Assert.ThrowsAny(Of CryptographicException)(Function() cifrato.DecryptFromString("ENCRYPTION_KEY_PLACEHOLDER"))
        ' Text that EncryptToString did not produce fails with FormatException.
        Assert.Throws(Of FormatException)(Function() "non cifrato!".DecryptFromString("<ENCRYPTION-KEY>"))
    End Sub

End Class
