Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The ComClass attribute and the three GUID constants expose this class to COM clients, which
''' identify the class, its interface and its events interface by these values. Changing them breaks
''' existing registrations.
''' </summary>
<ComClass(CEncryption.ClassId, CEncryption.InterfaceId, CEncryption.EventsId)> _
Public Class CEncryption

    Public Const ClassId As String = "5052e6ad-8f38-42f7-b223-218986626d65"
    Public Const InterfaceId As String = "b261a5d0-81e7-4fac-b90b-5a26dd74bc4a"
    Public Const EventsId As String = "2b2171de-7946-4302-9f31-774c2acd78e0"

    ''' <summary>
    ''' This secret is shared by all four methods. It is passed to clsAESV2, and in the "64" pair it
    ''' is both the password and, as ASCII bytes, the salt for key derivation, so data decrypts only
    ''' with the same constant.
    ''' </summary>
    Private Const PASSWORD As String = "<PASSWORD>"

    ''' <summary>
    ''' COM creation needs a public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' A fresh clsAESV2 with a 128-bit key is built per call. The Finally block disposes it whether
    ''' Encrypt succeeds or throws, and the bare Throw rethrows unchanged.
    ''' </summary>
    Public Function EncryptData(ByVal data As String) As String
        Dim b_AES As clsAESV2 = Nothing
        Try
            b_AES = New clsAESV2(clsAESV2.KeySize.Bits128, PASSWORD)
            EncryptData = b_AES.Encrypt(data)
        Catch ex As Exception
            Throw
        Finally
            If b_AES IsNot Nothing Then
                b_AES.Dispose()
                b_AES = Nothing
            End If
        End Try
    End Function

    Public Function DecryptData(ByVal data As String) As String
        Dim b_AES As clsAESV2 = Nothing
        Dim value As String = ""
        Dim substr As Integer = 0
        Try
            b_AES = New clsAESV2(clsAESV2.KeySize.Bits128, PASSWORD)
            value = b_AES.Decrypt(data)
            ' Trailing null characters are cut away. For example, "abc" followed by two nulls
            ' gives InStr = 4, so Left keeps 3 characters, "abc". Without a null the untrimmed
            ' value is returned.
            substr = InStr(value.Trim, vbNullChar)
            If substr > 0 Then
                DecryptData = Left(value.Trim, substr - 1)
            Else
                DecryptData = value
            End If
        Catch ex As Exception
            Throw
        Finally
            If b_AES IsNot Nothing Then
                b_AES.Dispose()
                b_AES = Nothing
            End If
        End Try
    End Function

    Public Function EncryptData64(ByVal data As String) As String
        Dim msEncrypt As System.IO.MemoryStream = Nothing
        Dim csEncrypt As CryptoStream = Nothing
        Dim swEncrypt As System.IO.StreamWriter = Nothing
        Dim riJCrypto As RijndaelManaged = Nothing
        Dim arrEncryptedData As Byte() = Nothing

        Try
            Dim _salt As Byte()
            _salt = System.Text.Encoding.ASCII.GetBytes(PASSWORD)

            Dim derivedkey As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(PASSWORD, _salt)
            riJCrypto = New RijndaelManaged()

            ' RijndaelManaged defaults to a 256-bit key and 128-bit block, so this takes 32 bytes
            ' and then 16 bytes from the same derivation stream. DecryptData64 must read them in
            ' the same order.
            riJCrypto.Key = derivedkey.GetBytes(CInt(riJCrypto.KeySize / 8))
            riJCrypto.IV = derivedkey.GetBytes(CInt(riJCrypto.BlockSize / 8))
            Dim encryptor As ICryptoTransform = riJCrypto.CreateEncryptor(riJCrypto.Key, riJCrypto.IV)

            msEncrypt = New System.IO.MemoryStream
            csEncrypt = New CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write)
            swEncrypt = New System.IO.StreamWriter(csEncrypt)
            swEncrypt.Write(data)

            ' Closing the writer flushes its text, and the CryptoStream then writes the final
            ' padded block. ToArray still works after the MemoryStream is closed.
            swEncrypt.Close()
            csEncrypt.Close()
            msEncrypt.Close()
            riJCrypto.Clear()

            arrEncryptedData = msEncrypt.ToArray()
            ' The "<E>" marker is removed again by DecryptData64.
            Return "<E>" + Convert.ToBase64String(arrEncryptedData)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function DecryptData64(ByVal encryptedData As String) As String
        Dim msEncrypt As System.IO.MemoryStream = Nothing
        Dim csEncrypt As CryptoStream = Nothing
        Dim swEncrypt As System.IO.StreamWriter = Nothing
        Dim riJCrypto As RijndaelManaged = Nothing
        Dim arrEncryptedData As Byte() = Nothing
        Dim bytEncoded As Byte()
        Dim strDecryptedData As String
        Try
            ' Every "<E>" is removed, so unprefixed input is also accepted. Invalid Base64 makes
            ' FromBase64String throw.
            encryptedData = encryptedData.Replace("<E>", Nothing)
            bytEncoded = System.Convert.FromBase64String(encryptedData)

            Dim _salt As Byte()
            _salt = System.Text.Encoding.ASCII.GetBytes(PASSWORD)

            Dim derivedkey As Rfc2898DeriveBytes = New Rfc2898DeriveBytes(PASSWORD, _salt)
            riJCrypto = New RijndaelManaged()

            riJCrypto.Key = derivedkey.GetBytes(CInt(riJCrypto.KeySize / 8))
            riJCrypto.IV = derivedkey.GetBytes(CInt(riJCrypto.BlockSize / 8))

            Dim encryptor As ICryptoTransform = riJCrypto.CreateDecryptor(riJCrypto.Key, riJCrypto.IV)

            msEncrypt = New System.IO.MemoryStream()
            csEncrypt = New CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write)

            csEncrypt.Write(bytEncoded, 0, bytEncoded.Length)

            ' Closing flushes the final block and strips padding. A wrong key or corrupted data
            ' raises a CryptographicException here, which is rethrown.
            csEncrypt.Close()
            msEncrypt.Close()
            riJCrypto.Clear()

            arrEncryptedData = msEncrypt.ToArray()
            ' UTF-8 matches the StreamWriter's default encoding used by EncryptData64.
            strDecryptedData = System.Text.Encoding.UTF8.GetString(arrEncryptedData)
            Return strDecryptedData
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
