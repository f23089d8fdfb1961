Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts the texts of the device and workspace files with a pass phrase: AES-256 with a key
''' drawn from the pass phrase and a random salt and IV, all written as one Base64 text. The
''' plain text is taken in the ANSI code page (Encrypt, Decrypt) or as UTF-8 (EncryptUTF8,
''' DecryptUTF8).
''' </summary>
Public NotInheritable Class StringCipher

    Private Const SaltSize As Integer = 16
    Private Const Iterations As Integer = 10000

    Private Sub New()
    End Sub

    ''' <summary>plainText, in the ANSI code page, encrypted with passPhrase.</summary>
    Public Shared Function Encrypt(ByVal plainText As String, ByVal passPhrase As String) As String
        Return EncryptBytes(Encoding.Default.GetBytes(plainText), passPhrase)
    End Function

    ''' <summary>plainText, as UTF-8, encrypted with passPhrase.</summary>
    Public Shared Function EncryptUTF8(ByVal plainText As String, ByVal passPhrase As String) As String
        Return EncryptBytes(Encoding.UTF8.GetBytes(plainText), passPhrase)
    End Function

    ''' <summary>
    ''' The text Encrypt made from it with the same pass phrase. A wrong pass phrase or a damaged
    ''' text throws a CryptographicException.
    ''' </summary>
    Public Shared Function Decrypt(ByVal cipherText As String, ByVal passPhrase As String) As String
        Return Encoding.Default.GetString(DecryptBytes(cipherText, passPhrase))
    End Function

    ''' <summary>The text EncryptUTF8 made from it with the same pass phrase.</summary>
    Public Shared Function DecryptUTF8(ByVal cipherText As String, ByVal passPhrase As String) As String
        Return Encoding.UTF8.GetString(DecryptBytes(cipherText, passPhrase))
    End Function

    Private Shared Function EncryptBytes(ByVal data() As Byte, ByVal passPhrase As String) As String
        Dim salt(SaltSize - 1) As Byte
        Using random As RandomNumberGenerator = RandomNumberGenerator.Create()
            random.GetBytes(salt)
        End Using
        Using aes As Aes = CreateAes(passPhrase, salt)
            aes.GenerateIV()
            Using encryptor As ICryptoTransform = aes.CreateEncryptor()
                Dim cipher() As Byte = encryptor.TransformFinalBlock(data, 0, data.Length)
                Return Convert.ToBase64String(salt.Concat(aes.IV).Concat(cipher).ToArray())
            End Using
        End Using
    End Function

    Private Shared Function DecryptBytes(ByVal cipherText As String, ByVal passPhrase As String) As Byte()
        Dim all() As Byte = Convert.FromBase64String(cipherText)
        Dim salt() As Byte = all.Take(SaltSize).ToArray()
        Using aes As Aes = CreateAes(passPhrase, salt)
            Dim ivSize As Integer = aes.BlockSize \ 8
            aes.IV = all.Skip(SaltSize).Take(ivSize).ToArray()
            Using decryptor As ICryptoTransform = aes.CreateDecryptor()
                Return decryptor.TransformFinalBlock(all, SaltSize + ivSize, all.Length - SaltSize - ivSize)
            End Using
        End Using
    End Function

    Private Shared Function CreateAes(ByVal passPhrase As String, ByVal salt() As Byte) As Aes
        Dim aes As Aes = Aes.Create()
        Using derive As New Rfc2898DeriveBytes(passPhrase, salt, Iterations)
            aes.Key = derive.GetBytes(32)
        End Using
        Return aes
    End Function

End Class
