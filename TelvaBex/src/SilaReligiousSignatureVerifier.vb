' Checks that a byte payload carries a valid RSA signature from a registered key and reports every
' failure by throwing CryptographicException. Returning normally means the signature verified.
Imports System.Security.Cryptography

Public NotInheritable Class SilaReligiousSignatureVerifier
    Private Sub New()
    End Sub

    Public Shared Sub Verify(data() As Byte, signature() As Byte, keyId As String, publicKeys As IDictionary(Of String, String))
        If data Is Nothing OrElse data.Length = 0 Then
            Throw New CryptographicException("Signed data is empty.")
        End If
        If signature Is Nothing OrElse signature.Length = 0 Then
            Throw New CryptographicException("Signature is empty.")
        End If
        If String.IsNullOrWhiteSpace(keyId) Then
            Throw New CryptographicException("Signing key id is missing.")
        End If
        If publicKeys Is Nothing Then
            Throw New CryptographicException("Public key registry is missing.")
        End If

        Dim keyXml As String = Nothing
        ' Whether the key id lookup ignores case depends on the comparer of the dictionary passed
        ' in.
        If Not publicKeys.TryGetValue(keyId, keyXml) OrElse String.IsNullOrWhiteSpace(keyXml) Then
            Throw New CryptographicException("Unknown religious package signing key: " & keyId)
        End If

        Using rsa As New RSACryptoServiceProvider()
            ' Keeps the imported public key out of any persisted key container.
            rsa.PersistKeyInCsp = False
            rsa.FromXmlString(keyXml)
            ' The key size is checked before verification, so a weaker key fails even when the
            ' signature is correct.
            If rsa.KeySize < 3072 Then
                Throw New CryptographicException("Religious package key is smaller than 3072 bits.")
            End If
            If Not rsa.VerifyData(data, CryptoConfig.MapNameToOID("SHA256"), signature) Then
                Throw New CryptographicException("Religious package signature is invalid.")
            End If
        End Using
    End Sub
End Class
