Imports System.Security.Cryptography

''' <summary>
''' AES (CBC, PKCS7) of UTF-8 text to and from Base64, with the library's fixed key and IV,
''' as used for licence request text.
''' </summary>
Public Class SimpleAES
    Private Shared ReadOnly _key As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes("VelroTo.Common.SimpleAES key"))
    Private Shared ReadOnly _iv As Byte() = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes("VelroTo.Common.SimpleAES iv"))

    Public Function Encrypt(plainText As String) As String
        Using aes As Aes = Aes.Create(), enc As ICryptoTransform = aes.CreateEncryptor(_key, _iv)
            Dim data As Byte() = Encoding.UTF8.GetBytes(plainText)
            Return Convert.ToBase64String(enc.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    Public Function Decrypt(cipherText As String) As String
        Using aes As Aes = Aes.Create(), dec As ICryptoTransform = aes.CreateDecryptor(_key, _iv)
            Dim data As Byte() = Convert.FromBase64String(cipherText)
            Return Encoding.UTF8.GetString(dec.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function
End Class
