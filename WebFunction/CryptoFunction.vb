Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Symmetric encryption of short texts such as query strings: AES with the key of WebCommon.xml
''' (Crypto/Key), the cipher text as Base64.
''' </summary>
Public Class CryptoFunction

    Private Shared Function CreateAes() As Aes
        Dim key As String = XmlFileFunction.WebCommonValue("Crypto", "Key", Nothing)
        ' A missing or empty Crypto/Key stops here with an exception, so no key is ever built
        ' without it.
        If String.IsNullOrEmpty(key) Then Throw New InvalidOperationException("WebCommon.xml has no Crypto/Key")
        Dim aes As Aes = Aes.Create()
        Using sha As SHA256 = SHA256.Create()
            ' SHA-256 turns the UTF-8 key text of any length into 32 bytes, which makes the AES
            ' key 256 bits.
            Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(key))
            aes.Key = hash
            ' The IV is the first 16 bytes of that same hash, so Decrypt rebuilds the identical
            ' key and IV from Crypto/Key alone.
            aes.IV = hash.Take(16).ToArray()
        End Using
        Return aes
    End Function

    Public Function Encrypt(ByVal plainText As String) As String
        Using aes As Aes = CreateAes(), encryptor As ICryptoTransform = aes.CreateEncryptor()
            Dim data As Byte() = Encoding.UTF8.GetBytes(plainText)
            ' The default CBC mode with PKCS7 padding rounds up to 16-byte blocks: 5 bytes of text
            ' give 16 cipher bytes, which are 24 Base64 characters.
            Return Convert.ToBase64String(encryptor.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    Public Function Decrypt(ByVal cipherText As String) As String
        Using aes As Aes = CreateAes(), decryptor As ICryptoTransform = aes.CreateDecryptor()
            Dim data As Byte() = Convert.FromBase64String(cipherText)
            ' Text that is not valid Base64 makes Convert.FromBase64String throw a FormatException
            ' before any decryption is tried.
            Return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function
End Class
