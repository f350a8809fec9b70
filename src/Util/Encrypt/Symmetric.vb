Imports System
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO


Namespace Util.Encrypt

''' <summary>
''' 對稱式加密
''' </summary>
Public Class Symmetric

#Region "Private Variable"
    ''' <summary>
    ''' Encrypts a UTF-8 string with a freshly generated Rijndael key in ECB mode with zero padding,
    ''' and decrypts Base64 ciphertext back to text with a caller-supplied key and IV. To encrypt,
    ''' set EncryptSrcStr, call EcryptSymmetric, then read EncryptedString, SecretKey and SecretIV,
    ''' all Base64. To decrypt, set DecryptSrcStr, DeSecretKey and DeSecretIV, call
    ''' DecryptSymmetric, then read DecryptedString. The Base64 setters convert at assignment, so
    ''' malformed Base64 throws FormatException there rather than during decryption. Results stay in
    ''' the fields until the next call overwrites them.
    ''' </summary>
    Private mEncryptSrcStr As String        '待加密原始字串
    Private mDecryptSrcStr() As Byte        '待解密原始資料
    Private mEncrypt As String              '已加密字串
    Private mDecrypt As String              '已解密字串
    Private mSecretKey As String            'Base64 編碼的 Secret Key
    Private mSecretIV As String             'Base64 編碼的 IV
    Private mDeSecretKey() As Byte          '解密用 Secret Key
    Private mDeSecretIV() As Byte           '解密用 IV
#End Region

#Region "Property"

    Public WriteOnly Property EncryptSrcStr() As String
        Set(ByVal Value As String)
            mEncryptSrcStr = Value
        End Set
    End Property

    Public WriteOnly Property DecryptSrcStr() As String
        Set(ByVal Value As String)
            mDecryptSrcStr = Convert.FromBase64String(Value)
        End Set
    End Property

    Public ReadOnly Property EncryptedString() As String
        Get
            Return mEncrypt
        End Get
    End Property

    Public ReadOnly Property DecryptedString() As String
        Get
            Return mDecrypt
        End Get
    End Property

    Public ReadOnly Property SecretKey() As String
        Get
            Return mSecretKey
        End Get
    End Property

    Public ReadOnly Property SecretIV() As String
        Get
            Return mSecretIV
        End Get
    End Property

    Public WriteOnly Property DeSecretKey() As String
        Set(ByVal Value As String)
            mDeSecretKey = Convert.FromBase64String(Value)
        End Set
    End Property

    Public WriteOnly Property DeSecretIV() As String
        Set(ByVal Value As String)
            mDeSecretIV = Convert.FromBase64String(Value)
        End Set
    End Property

#End Region


#Region "Algorithm"
    ''' <summary>
    ''' 加密字串
    ''' </summary>
    Public Function EcryptSymmetric() As Boolean

        '宣告及實體化加解密方法
        Dim MyRI As SymmetricAlgorithm = Rijndael.Create()

        '自動產生 Secret Key 及 Salt
        MyRI.GenerateKey()

        '設定加密模式、填充模式並將產生的Secret Key 及 Salt 轉為Base64 String 以便儲存
        MyRI.Mode = CipherMode.ECB
        ' With zero padding the output is rounded up to the 16-byte default block size, so a
        ' 5-byte UTF-8 input becomes 16 ciphertext bytes, which is 24 Base64 characters.
        MyRI.Padding = PaddingMode.Zeros
        mSecretKey = Convert.ToBase64String(MyRI.Key)
        mSecretIV = Convert.ToBase64String(MyRI.IV)

        '宣告及實體化加密方法，並透過Key 及 IV載入Base64 String 為 Byte
        Dim outRI As ICryptoTransform = MyRI.CreateEncryptor(Convert.FromBase64String(mSecretKey), Convert.FromBase64String(mSecretIV))

        '宣告待加密資料的 Byte Array
        Dim FromData As Byte() = New Byte() {}

        '宣告 output Stream 及 CryptoStream
        Dim outms As New MemoryStream
        Dim outcs As CryptoStream

        '實體化 CryptoStream，並透過 output Stream. CryptoStream方法開啟一資料加密輸出串流
        outcs = New CryptoStream(outms, outRI, CryptoStreamMode.Write)

        ' In Visual Basic, Nothing compares equal to String.Empty, so a source string that was
        ' never set also reaches the exception.
        If mEncryptSrcStr <> String.Empty Then

            FromData = Encoding.UTF8.GetBytes(mEncryptSrcStr)

            '將輸入資料寫入至資料加密輸出串流(更精確地說是寫入 CryptoStream cs 中的底層資料流，而該資料流已透過 outms實體化時即已指定的方式執行語法
            outcs.Write(FromData, 0, FromData.Length)

            ' FlushFinalBlock pads and encrypts the last partial block, and without it the tail of
            ' the ciphertext would never reach outms.
            outcs.FlushFinalBlock()
            outcs.Close()
            outcs = Nothing
            mEncrypt = String.Empty
            ' MemoryStream.ToArray still returns the buffered bytes after the CryptoStream has
            ' closed the underlying stream.
            mEncrypt = Convert.ToBase64String(outms.ToArray())

            If mEncrypt <> String.Empty Then
                Return True
            Else
                Return False
            End If
        Else
            Throw New Exception("Error,加密原始字串內容是空值！")
        End If
    End Function

    ''' <summary>
    ''' 解密字串
    ''' </summary>
    Public Function DecryptSymmetric() As Boolean

        '宣告及實體化 input stream 及 output stream
        Dim inms As New MemoryStream()
        Dim decs As CryptoStream

        '宣告及實體化解密方法
        Dim RDecrypt As SymmetricAlgorithm = Rijndael.Create()
        RDecrypt.Mode = CipherMode.ECB
        RDecrypt.Padding = PaddingMode.Zeros

        '載入解密KEY、IV
        RDecrypt.Key = mDeSecretKey
        ' The key must be 16, 24 or 32 bytes and the IV 16 bytes to match the default block size,
        ' otherwise these assignments throw CryptographicException.
        RDecrypt.IV = mDeSecretIV

        '宣告及實體化解密Stream
        Dim desRI As ICryptoTransform = RDecrypt.CreateDecryptor()

        '實體化 CryptoStream，並透過 output Stream. CryptoStream方法開啟一資料解密輸出串流
        decs = New CryptoStream(inms, desRI, CryptoStreamMode.Write)

        '寫入資料
        decs.Write(mDecryptSrcStr, 0, mDecryptSrcStr.Length)

        decs.FlushFinalBlock()
        decs.Close()
        decs = Nothing
        ' Trimming NUL characters undoes the zero padding: "abc" decrypts to "abc" followed by 13
        ' zero bytes, and trimming leaves "abc". A plaintext that itself ended in NUL characters
        ' loses them too.
        mDecrypt = Encoding.UTF8.GetString(inms.ToArray).TrimEnd(ChrW(0))

        ' The result is False when the decrypted text is empty after trimming, for example when
        ' every plaintext byte was zero.
        If mDecrypt <> String.Empty Then
            Return True
        Else
            Return False
        End If

    End Function
#End Region


End Class

End Namespace
