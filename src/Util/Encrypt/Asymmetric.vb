Imports System
Imports System.Security.Cryptography
Imports System.Text
Imports System.Math


Namespace Util.Encrypt

    Public Class Asymmetric
        ''' <summary>
        ''' 產生一組 salt 值
        ''' </summary>
        ''' <returns>toString(Salt)</returns>
        Public Function CreateSalt() As String
            '宣告 salt 值
            Dim Salt() As Byte

            '宣告亂數產生器
            Dim mRandomNumberGenerator As New RNGCryptoServiceProvider

            '設定Salt 值長度
            Dim saltBitSize As Int32 = Int(20 * Rnd() + 1)

            '依設定的Salt 值長度將Salt寫入Salt的大小
            ReDim Salt(saltBitSize)
            mRandomNumberGenerator.GetBytes(Salt)
            Return Convert.ToBase64String(Salt)
        End Function

        ''' <summary>
        ''' 依傳入的密碼及salt 值產生一組 SHA1雜湊值
        ''' </summary>
        ''' <param name="pwd">未加密的密碼</param>
        ''' <param name="salt">被編碼成Base64String 的Salt值</param>
        ''' <returns>toString(hashedPwd)</returns>
        Public Function CreateHash(ByVal pwd As String, ByVal salt As String) As String

            '依傳入的密碼及salt，將密碼及salt串連在一起
            Dim iAll As String = pwd + salt

            Dim inputByte() As Byte = Encoding.UTF8.GetBytes(iAll)
            Dim hashedPwd() As Byte = (New SHA1Managed()).ComputeHash(inputByte)
            Return Convert.ToBase64String(hashedPwd)
        End Function

        ''' <summary>
        ''' 依傳入的密碼及salt 值產生一組 SHA1雜湊值，並與資料庫已加密過的密碼比對
        ''' </summary>
        ''' <param name="pwd">未加密的密碼</param>
        ''' <param name="salt">含Salt值的Base64String</param>
        ''' <param name="hashedPwd">已存入資料庫含Salt值的Base64String且已加密過的密碼</param>
        ''' <returns>Boolean</returns>
        Public Function CheckAuthentication(ByVal pwd As String, ByVal salt As String, ByVal hashedPwd As String) As Boolean

            '依傳入的密碼及salt 值產生一個含Salt值的Base64String
            Dim Target As String = CreateHash(pwd, salt)

            '比對加密過的密碼和原始密碼，若相符合才讓使用者登入，否則不予以登入
            If hashedPwd.Equals(Target) Then
                Return True
            Else
                Return False
            End If
        End Function

    End Class

End Namespace
