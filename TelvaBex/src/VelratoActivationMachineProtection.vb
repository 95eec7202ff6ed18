' Wraps an activation payload so it can only be read on this machine. Protect packs the trimmed
' device fingerprint and the payload into a versioned binary record. It encrypts that record with
' DPAPI at machine scope, using entropy derived from the application code, and prepends an ASCII
' magic prefix. Unprotect reverses these steps and returns the fingerprint with the payload, so
' both calls need the same application code. IsProtectedPayload recognises an envelope by its
' prefix alone.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class VelratoActivationMachineProtection
    Private Const Magic As String = "VELRATO-DPAPI-1:"
    Private Sub New()
    End Sub

    Public Shared Function IsProtectedPayload(payload As Byte()) As Boolean
        ' Only the prefix is checked; a null or shorter array is rejected before decoding, so
        ' GetString never reads past the end.
        Return payload IsNot Nothing AndAlso payload.Length >= Magic.Length AndAlso Encoding.ASCII.GetString(payload, 0, Magic.Length) = Magic
    End Function

    Public Shared Function Protect(payload As Byte(), applicationCode As String, deviceFingerprint As String) As Byte()
        If payload Is Nothing OrElse payload.Length = 0 Then Throw New CryptographicException("Empty activation payload.")
        If String.IsNullOrWhiteSpace(deviceFingerprint) Then Throw New CryptographicException("Missing device identity.")
        Using inner As New MemoryStream()
            Using writer As New BinaryWriter(inner, Encoding.UTF8)
                ' The record is an Int32 version 1, a length-prefixed UTF-8 fingerprint, an Int32
                ' payload length and the payload bytes; fingerprint "ABC" with 100 payload bytes
                ' gives 4+1+3+4+100 = 112 bytes before encryption.
                writer.Write(1)
                writer.Write(deviceFingerprint.Trim())
                writer.Write(payload.Length)
                writer.Write(payload)
                writer.Flush()
                Dim protectedPayload As Byte() = ProtectedData.Protect(inner.ToArray(), Entropy(applicationCode), DataProtectionScope.LocalMachine)
                Dim magicBytes As Byte() = Encoding.ASCII.GetBytes(Magic)
                Dim output As Byte() = New Byte(magicBytes.Length + protectedPayload.Length - 1) {}
                Buffer.BlockCopy(magicBytes, 0, output, 0, magicBytes.Length)
                Buffer.BlockCopy(protectedPayload, 0, output, magicBytes.Length, protectedPayload.Length)
                Return output
            End Using
        End Using
    End Function

    Public Shared Function Unprotect(envelope As Byte(), applicationCode As String, ByRef deviceFingerprint As String) As Byte()
        ' Cleared first so callers see Nothing whenever this method throws.
        deviceFingerprint = Nothing
        If Not IsProtectedPayload(envelope) Then Throw New CryptographicException("Unknown protected envelope.")
        Try
            Dim protectedPayload As Byte() = New Byte(envelope.Length - Magic.Length - 1) {}
            Buffer.BlockCopy(envelope, Magic.Length, protectedPayload, 0, protectedPayload.Length)
            Dim inner As Byte() = ProtectedData.Unprotect(protectedPayload, Entropy(applicationCode), DataProtectionScope.LocalMachine)
            Using innerStream As New MemoryStream(inner)
                Using reader As New BinaryReader(innerStream, Encoding.UTF8)
                    If reader.ReadInt32() <> 1 Then Throw New CryptographicException("Unknown envelope version.")
                    Dim savedDeviceFingerprint As String = reader.ReadString()
                    Dim payloadLength As Integer = reader.ReadInt32()
                    ' The stored length must equal exactly the bytes left, so truncated or padded
                    ' records are rejected.
                    If String.IsNullOrWhiteSpace(savedDeviceFingerprint) OrElse payloadLength <= 0 OrElse payloadLength <> innerStream.Length - innerStream.Position Then
                        Throw New CryptographicException("Invalid protected activation envelope.")
                    End If
                    Dim payload As Byte() = reader.ReadBytes(payloadLength)
                    deviceFingerprint = savedDeviceFingerprint
                    Return payload
                End Using
            End Using
        Catch ex As CryptographicException
            Throw
        Catch ex As Exception
            ' Any other failure, such as an empty ciphertext when the envelope is only the prefix
            ' or a read past the end, surfaces as CryptographicException like the checks above.
            Throw New CryptographicException("Invalid protected activation envelope.", ex)
        End Try
    End Function

    Private Shared Function Entropy(applicationCode As String) As Byte()
        ' The code is trimmed and upper-cased, so " abc" and "ABC" give the same entropy, while a
        ' different code makes Unprotect fail.
        If String.IsNullOrWhiteSpace(applicationCode) Then Throw New CryptographicException("Missing application identity.")
        Return Encoding.UTF8.GetBytes("VelratoTechnology/Activation/MachineEnvelope/v1/" & applicationCode.Trim().ToUpperInvariant())
    End Function
End Class
