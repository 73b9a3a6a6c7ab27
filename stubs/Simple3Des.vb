' Stand-in for the outside library Encrypter, which can't be had here: Simple3Des decrypts the
' stored password with TripleDES, its key and IV taken from a SHA1 hash of the key given to New.
Imports System.Security.Cryptography

Namespace Encrypter

    Public Class Simple3Des
        Private TripleDes As New TripleDESCryptoServiceProvider

        Public Sub New(key As String)
            Dim hash As Byte() = New SHA1CryptoServiceProvider().ComputeHash(Text.Encoding.Unicode.GetBytes(key))
            ReDim Preserve hash(23)
            TripleDes.Key = hash
            ReDim Preserve hash(7)
            TripleDes.IV = hash
        End Sub

        ''' <summary>
        ''' Text that is not Base64 of TripleDES output throws.
        ''' </summary>
        Public Function DecryptData(encryptedtext As String) As String
            Dim encryptedBytes As Byte() = Convert.FromBase64String(encryptedtext)
            Dim decryptor As ICryptoTransform = TripleDes.CreateDecryptor()
            Return Text.Encoding.Unicode.GetString(decryptor.TransformFinalBlock(encryptedBytes, 0, encryptedBytes.Length))
        End Function
    End Class

End Namespace
