Imports Crypt
Imports Crypt.Util.Encrypt
Imports Xunit

Public Class CryptPridatorTests
    <Fact>
    Public Sub EcryptDecryptsTwoDigitBlocks()
        ' Known-answer vectors pin the exact output for the "D" mode, so any change to how the hex
        ' string is decoded or how the key is applied fails these tests.
        Assert.Equal("Hello, World", New CryptPridator().Ecrypt("D", "k3y", "5AC91CF13597BAB13AD028A775"))
    End Sub

    <Fact>
    Public Sub ChineseCryptDecryptsEightDigitBlocks()
        Assert.Equal("你好，世界 abc", New CryptPridator().chinese_crypt("D", "key", "2100004F54000059100000FF7500004D840000754500000072000000380000004F0000006D"))
    End Sub

    <Fact>
    Public Sub EcryptDecryptsBeyondAscii()
        ' Accented plaintext is checked with an ASCII key and with a key holding a non-ASCII
        ' character.
        Assert.Equal("Café crème", New CryptPridator().Ecrypt("D", "k3y", "3C1446D5D4C752AFAB60AE"))
        Assert.Equal("Déjà vu", New CryptPridator().Ecrypt("D", "clé", "7EA1E7BBFF4C2BC3"))
    End Sub

    <Fact>
    Public Sub ChineseCryptTakesKeyBeyondAscii()
        Assert.Equal("密碼測試", New CryptPridator().chinese_crypt("D", "clé", "1000005BD5000078DF00006EE800008A69"))
    End Sub
End Class

Public Class AsymmetricTests
    <Fact>
    Public Sub CreateSaltGivesBase64OfRandomBytes()
        Dim salt As String = New Asymmetric().CreateSalt()
        ' Only the decoded length is asserted, inclusively between 2 and 21 bytes, because the
        ' salt bytes are random and cannot be compared to a fixed value.
        Assert.InRange(Convert.FromBase64String(salt).Length, 2, 21)
    End Sub

    <Fact>
    Public Sub CreateHashAndCheckAuthentication()
        Dim a As New Asymmetric()
        ' A fixed salt makes the hash deterministic, so it can be compared to a known value, and
        ' the failing check with "Secret" shows the comparison depends on the password's case.
        Assert.Equal("53ZHnlr5u42MYtKLjde46QXx1Q9=", a.CreateHash("secret", "c2FsdA=="))
        Assert.True(a.CheckAuthentication("secret", "c2FsdA==", "53ZHnlr5u42MYtKLjde46QXx1Q9="))
        Assert.False(a.CheckAuthentication("Secret", "c2FsdA==", "53ZHnlr5u42MYtKLjde46QXx1Q9="))
    End Sub
End Class

Public Class SymmetricTests
    <Fact>
    Public Sub EcryptSymmetricFillsCipherKeyAndIV()
        Dim s As New Symmetric()
        s.EncryptSrcStr = "hello"
        Assert.True(s.EcryptSymmetric())
        Assert.NotEmpty(Convert.FromBase64String(s.EncryptedString))
        ' Key and IV are returned as Base64, so their decoded lengths, 32 and 16 bytes, are what
        ' the test checks.
        Assert.Equal(32, Convert.FromBase64String(s.SecretKey).Length)
        Assert.Equal(16, Convert.FromBase64String(s.SecretIV).Length)
    End Sub

    <Fact>
    Public Sub EcryptSymmetricThrowsOnEmptySource()
        Dim s As New Symmetric()
        s.EncryptSrcStr = ""
        ' An empty source makes EcryptSymmetric throw instead of returning False, and
        ' Assert.Throws(Of Exception) passes only if the thrown type is exactly Exception and not
        ' a subclass.
        Assert.Equal("Error,加密原始字串內容是空值！", Assert.Throws(Of Exception)(Function() s.EcryptSymmetric()).Message)
    End Sub

    <Fact>
    Public Sub DecryptSymmetricGivesBackTheText()
        Dim enc As New Symmetric()
        enc.EncryptSrcStr = "秘密 message"
        enc.EcryptSymmetric()
        Dim dec As New Symmetric()
        dec.DecryptSrcStr = enc.EncryptedString
        dec.DeSecretKey = enc.SecretKey
        dec.DeSecretIV = enc.SecretIV
        ' Mixing CJK and ASCII characters checks that text survives the round trip unchanged.
        Assert.True(dec.DecryptSymmetric())
        Assert.Equal("秘密 message", dec.DecryptedString)
    End Sub
End Class
