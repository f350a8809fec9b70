Imports Crypt
Imports Crypt.Util.Encrypt

Module Example
    Sub Main()
        Dim pridator As New CryptPridator()
        ' With mode "D" and these exact arguments, Ecrypt returns plain text; the test file
        ' expects "Hello, World" here.
        Console.WriteLine("Ecrypt:        " & pridator.Ecrypt("D", "k3y", "5AC91CF13597BAB13AD028A775"))
        Console.WriteLine("chinese_crypt: " & pridator.chinese_crypt("D", "key", "2100004F54000059100000FF7500004D840000754500000072000000380000004F0000006D"))

        Dim asym As New Asymmetric()
        ' The salt is random, so salt and hash differ on each run, and the check is expected to
        ' print True only because the same password and salt are passed back.
        Dim salt As String = asym.CreateSalt()
        Dim hash As String = asym.CreateHash("secret", salt)
        Console.WriteLine("salt:          " & salt)
        Console.WriteLine("hash:          " & hash)
        Console.WriteLine("check:         " & asym.CheckAuthentication("secret", salt, hash))

        Dim enc As New Symmetric()
        enc.EncryptSrcStr = "秘密 message"
        enc.EcryptSymmetric()
        Console.WriteLine("encrypted:     " & enc.EncryptedString)
        ' The decryptor is a separate instance, so it must be given the encryptor's generated key
        ' and IV, both Base64 strings, before DecryptSymmetric is called.
        Dim dec As New Symmetric()
        dec.DecryptSrcStr = enc.EncryptedString
        dec.DeSecretKey = enc.SecretKey
        dec.DeSecretIV = enc.SecretIV
        dec.DecryptSymmetric()
        Console.WriteLine("decrypted:     " & dec.DecryptedString)
    End Sub
End Module
