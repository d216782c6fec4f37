Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' AES (Rijndael) encryption of strings with a key derived from a password. Encrypt returns
''' "<E>" and the cipher text in Base64; the plain text is padded with zero bytes, which
''' Decrypt hands back and the caller cuts off at the first vbNullChar.
''' </summary>
Public Class clsAESV2
    Implements IDisposable

    Public Enum KeySize
        Bits128 = 128
    End Enum

    Private _aes As RijndaelManaged

    Public Sub New(ByVal size As KeySize, ByVal password As String)
        Dim derivedKey As New Rfc2898DeriveBytes(password, Encoding.ASCII.GetBytes(password))
        _aes = New RijndaelManaged()
        _aes.KeySize = size
        _aes.Padding = PaddingMode.Zeros
        _aes.Key = derivedKey.GetBytes(size \ 8)
        _aes.IV = derivedKey.GetBytes(_aes.BlockSize \ 8)
    End Sub

    Public Function Encrypt(ByVal plainText As String) As String
        Dim data As Byte() = Encoding.UTF8.GetBytes(plainText)
        Using encryptor As ICryptoTransform = _aes.CreateEncryptor()
            Return "<E>" & Convert.ToBase64String(encryptor.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    Public Function Decrypt(ByVal cipherText As String) As String
        Dim data As Byte() = Convert.FromBase64String(cipherText.Replace("<E>", Nothing).Trim())
        Using decryptor As ICryptoTransform = _aes.CreateDecryptor()
            Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _aes.Clear()
    End Sub

End Class
