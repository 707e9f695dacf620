Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Symmetric encryption of short texts for an INI line: AES-256 (CBC) with the key derived from the
''' passphrase and the IV from the vector, and an HMAC so that text written with another passphrase
''' or vector fails to decrypt. The whole is then protected with the data protection key of the user
''' who encrypts (DataProtectionScope.CurrentUser), so the passphrase and vector alone don't decrypt
''' it, and neither does another user. The result is Base64.
''' </summary>
Public Class SSUtilsCrypto
    Private ReadOnly m_Key() As Byte
    Private ReadOnly m_IV() As Byte

    Public Sub New(ByVal sPassphrase As String, ByVal sVector As String)
        Using sha As SHA256 = SHA256.Create()
            m_Key = sha.ComputeHash(Encoding.UTF8.GetBytes(sPassphrase))
        End Using
        Using md5 As MD5 = MD5.Create()
            m_IV = md5.ComputeHash(Encoding.UTF8.GetBytes(sVector))
        End Using
    End Sub

    Public Function Encrypt(ByVal sText As String) As String
        Dim aCipher() As Byte
        Using aes As Aes = Aes.Create(), enc = aes.CreateEncryptor(m_Key, m_IV)
            Dim aPlain = Encoding.UTF8.GetBytes(sText)
            aCipher = enc.TransformFinalBlock(aPlain, 0, aPlain.Length)
        End Using
        Return Convert.ToBase64String(ProtectedData.Protect(aCipher.Concat(Mac(aCipher)).ToArray(), m_IV, DataProtectionScope.CurrentUser))
    End Function

    ''' <summary>
    ''' Throws CryptographicException when the text was not written with this passphrase and vector,
    ''' or by another user.
    ''' </summary>
    Public Function Decrypt(ByVal sText As String) As String
        Dim aAll() As Byte
        Try
            aAll = ProtectedData.Unprotect(Convert.FromBase64String(sText), m_IV, DataProtectionScope.CurrentUser)
        Catch ex As FormatException
            Throw New CryptographicException("The text is not encrypted.", ex)
        End Try
        If aAll.Length < 32 Then Throw New CryptographicException("The text is not encrypted.")
        Dim aCipher = aAll.Take(aAll.Length - 16).ToArray()
        If Not Mac(aCipher).SequenceEqual(aAll.Skip(aCipher.Length)) Then
            Throw New CryptographicException("The text was encrypted with other keys.")
        End If
        Using aes As Aes = Aes.Create(), dec = aes.CreateDecryptor(m_Key, m_IV)
            Return Encoding.UTF8.GetString(dec.TransformFinalBlock(aCipher, 0, aCipher.Length))
        End Using
    End Function

    Private Function Mac(ByVal aCipher() As Byte) As Byte()
        Using hmac As New HMACSHA256(m_Key)
            Return hmac.ComputeHash(m_IV.Concat(aCipher).ToArray()).Take(16).ToArray()
        End Using
    End Function
End Class
