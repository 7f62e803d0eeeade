Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Reversible encryption of a stored password (AES, key and IV derived from the key text), written as
''' Base64. Even a one-character password gives 24 characters, the length from which BrariTroCls
''' tries a password as encrypted.
''' </summary>
Public Class MelneNorDbCrypt
    Private Shared ReadOnly _Salt As Byte() = Encoding.UTF8.GetBytes("BrariTro.MelneNorDbCrypt")

    Public Shared Function EncryptString(ByVal strText As String, ByVal strKey As String) As String
        If String.IsNullOrEmpty(strText) Then Return String.Empty
        Using aes As Aes = CreateAes(strKey), enc As ICryptoTransform = aes.CreateEncryptor()
            Dim data As Byte() = Encoding.UTF8.GetBytes(strText)
            Return Convert.ToBase64String(enc.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    Public Shared Function DecryptString(ByVal strText As String, ByVal strKey As String) As String
        If String.IsNullOrEmpty(strText) Then Return String.Empty
        Using aes As Aes = CreateAes(strKey), dec As ICryptoTransform = aes.CreateDecryptor()
            Dim data As Byte() = Convert.FromBase64String(strText)
            Return Encoding.UTF8.GetString(dec.TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

    Private Shared Function CreateAes(ByVal strKey As String) As Aes
        Dim aes As Aes = Aes.Create()
        Using kdf As New Rfc2898DeriveBytes(If(strKey, ""), _Salt, 1000)
            aes.Key = kdf.GetBytes(32)
            aes.IV = kdf.GetBytes(16)
        End Using
        Return aes
    End Function
End Class
