' Encrypts bytes under a password with a new random salt on each call, and decrypts by reading
' that salt back from the front of the data. Both directions build their cipher through CreateAes,
' so stored data stays readable only while its iteration count, key and IV lengths, mode and
' padding stay unchanged.
Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' AES for the stored activation data. The output is a random 16-byte salt followed by the
''' AES-256-CBC cipher text; key and IV are derived from the password and that salt.
''' </summary>
Public Class Encrypted_Decrypted
    Private Const SaltLength As Integer = 16

    Public Shared Function AES_Encrypt(bytesToBeEncrypted As Byte(), passwordBytes As Byte()) As Byte()
        Dim salt(SaltLength - 1) As Byte
        Using rng = RandomNumberGenerator.Create()
            rng.GetBytes(salt)
        End Using
        Using aes = CreateAes(passwordBytes, salt), output As New MemoryStream()
            ' Written before the CryptoStream opens, so the salt stays unencrypted ahead of the
            ' cipher text, where AES_Decrypt reads it back from.
            output.Write(salt, 0, salt.Length)
            Using crypto As New CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write)
                crypto.Write(bytesToBeEncrypted, 0, bytesToBeEncrypted.Length)
            End Using
            ' Read after the CryptoStream's Using ends, because disposing it writes the final
            ' padded block: 20 input bytes give 16 salt bytes plus 32 cipher bytes.
            Return output.ToArray()
        End Using
    End Function

    Public Shared Function AES_Decrypt(bytesToBeDecrypted As Byte(), passwordBytes As Byte()) As Byte()
        If bytesToBeDecrypted Is Nothing OrElse bytesToBeDecrypted.Length < SaltLength Then
            Throw New CryptographicException("Encrypted data is too short.")
        End If
        Dim salt = bytesToBeDecrypted.Take(SaltLength).ToArray()
        Using aes = CreateAes(passwordBytes, salt), output As New MemoryStream()
            Using crypto As New CryptoStream(output, aes.CreateDecryptor(), CryptoStreamMode.Write)
                crypto.Write(bytesToBeDecrypted, SaltLength, bytesToBeDecrypted.Length - SaltLength)
            End Using
            Return output.ToArray()
        End Using
    End Function

    Private Shared Function CreateAes(passwordBytes As Byte(), salt As Byte()) As Aes
        Dim aes = System.Security.Cryptography.Aes.Create()
        Using derive As New Rfc2898DeriveBytes(passwordBytes, salt, 10000)
            aes.Key = derive.GetBytes(32)
            aes.IV = derive.GetBytes(16)
        End Using
        aes.Mode = CipherMode.CBC
        aes.Padding = PaddingMode.PKCS7
        Return aes
    End Function
End Class
