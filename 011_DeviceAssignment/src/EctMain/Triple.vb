Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Triple DES cipher keyed by a password, for the diagnostics export: texts come back as Base64,
''' buffers as bytes. The key is the SHA-1 of the password stretched to 24 bytes, the IV the first
''' 8 bytes of the SHA-1 of the empty string.
''' </summary>
Public Class Triple

    Private ReadOnly provider As New TripleDESCryptoServiceProvider

    Public Sub New(ByVal password As String)
        provider.Key = TruncateHash(password, provider.KeySize \ 8)
        provider.IV = TruncateHash("", provider.BlockSize \ 8)
    End Sub

    Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()
        Dim hash() As Byte = New SHA1CryptoServiceProvider().ComputeHash(Encoding.Unicode.GetBytes(key))
        ReDim Preserve hash(length - 1)
        Return hash
    End Function

    Public Function EncryptBuffer(ByVal plainBytes() As Byte) As Byte()
        Using encryptor As ICryptoTransform = provider.CreateEncryptor()
            Return encryptor.TransformFinalBlock(plainBytes, 0, plainBytes.Length)
        End Using
    End Function

    Public Function EncryptData(ByVal plainText As String) As String
        Return Convert.ToBase64String(EncryptBuffer(Encoding.Unicode.GetBytes(plainText)))
    End Function

End Class
