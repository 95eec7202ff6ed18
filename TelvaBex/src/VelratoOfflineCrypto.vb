' Supplies the offline store's primitives: random bytes, SHA-256, hex and big-endian helpers,
' DPAPI framing, RSA-2048 keys and signatures, hybrid company-key envelopes and a PBKDF2 password
' verifier. The byte helpers at the top feed the later sections: UInt32BE and ReadUInt32BE write
' and read the length fields in DPAPI frames, envelopes, key-derivation input and the serialised
' verifier. Every RSA operation obtains its key through LoadRsa, which enforces 2048 bits and
' disposes the key when loading fails. Verify, TryDecryptWith and VerifyPassword report failure as
' False. The other operations throw the crypto exception with a short code.
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

''' <summary>
'''     Cryptographic helpers of the offline store: DPAPI framing (SOP\x01
'''     user scope, SOP\x02 machine scope), SOE\x01 envelopes, SHA-256,
'''     RSA-2048 keys and PKCS#1 v1.5 + SHA-256 signatures, and the
'''     password verifier KDF.
''' </summary>
Public NotInheritable Class VelratoOfflineCrypto

    ''' <summary>Default PBKDF2 iteration count.</summary>
    Public Const DefaultIterations As Integer = 210000

    ''' <summary>Absolute iteration floor.</summary>
    Public Const MinIterations As Integer = 1000

    ''' <summary>RSA key size in bits.</summary>
    Public Const RsaKeyBits As Integer = 2048

    ''' <summary>
    '''     Fixed DPAPI entropy.
    ''' </summary>
    Private Shared ReadOnly Entropy As Byte() = Encoding.ASCII.GetBytes("VelratoTechnology.TelvaBex.OfflineStore.v1")

    ''' <summary>SOE\x01 envelope magic.</summary>
    Private Shared ReadOnly EnvelopeMagic As Byte() = {Asc("S"), Asc("O"), Asc("E"), &H1}

    ''' <summary>SOP\x01 DPAPI frame magic (user scope).</summary>
    Private Shared ReadOnly ProtectMagic As Byte() = {Asc("S"), Asc("O"), Asc("P"), &H1}

    ''' <summary>SOP\x02 DPAPI frame magic (machine scope).</summary>
    Private Shared ReadOnly ProtectMachineMagic As Byte() = {Asc("S"), Asc("O"), Asc("P"), &H2}

    Private Sub New()
    End Sub

    ' =========================================================================
    '  Random bytes, SHA-256, hex
    ' =========================================================================

    ''' <summary>Fills a buffer from the cryptographically secure PRNG.</summary>
    Public Shared Function RandomBytes(count As Integer) As Byte()
        ' A count of 0 gives an empty array; the buffer is sized first and then filled in place.
        Dim bytes(0 To count - 1) As Byte
        Using rng = RandomNumberGenerator.Create()
            rng.GetBytes(bytes)
        End Using
        Return bytes
    End Function

    ''' <summary>SHA-256 digest of the input.</summary>
    Public Shared Function Sha256Bytes(data As Byte()) As Byte()
        Using sha As SHA256 = SHA256.Create()
            Return sha.ComputeHash(data)
        End Using
    End Function

    ''' <summary>Encodes bytes as lowercase hex.</summary>
    Public Shared Function ToHex(data As Byte()) As String
        ' Capacity is preset to two chars per byte, and "x2" pads, so 0x0A becomes "0a" and 255
        ' becomes "ff".
        Dim sb As New StringBuilder(data.Length * 2)
        For Each b In data
            sb.Append(b.ToString("x2", CultureInfo.InvariantCulture))
        Next

        Return sb.ToString()
    End Function

    ''' <summary>Decodes an expected byte count of lowercase-hex digits; fails otherwise.</summary>
    Public Shared Function TryFromHex(text As String, byteCount As Integer, ByRef bytes As Byte()) As Boolean
        bytes = Nothing
        ' The length must be exactly twice byteCount. For byteCount 2, "0aff" decodes to {0x0A,
        ' 0xFF}, while "0AFF" or "0af" fails.
        If text Is Nothing OrElse text.Length <> byteCount * 2 Then
            Return False
        End If

        Dim result(0 To byteCount - 1) As Byte
        For i = 0 To byteCount - 1
            Dim hi = HexValue(text(i * 2))
            Dim lo = HexValue(text(i * 2 + 1))
            If hi < 0 OrElse lo < 0 Then
                Return False
            End If
            ' Combines the two nibbles, e.g. 'a' and 'f' give 10*16+15 = 175.
            result(i) = CByte(hi * 16 + lo)
        Next
        ' bytes stays Nothing on every failure path and is assigned only after all digits decode.
        bytes = result
        Return True
    End Function

    Private Shared Function HexValue(c As Char) As Integer
        If c >= "0"c AndAlso c <= "9"c Then Return AscW(c) - AscW("0"c)
        ' Only lowercase hex is accepted, matching what ToHex writes; any other char returns -1.
        If c >= "a"c AndAlso c <= "f"c Then Return AscW(c) - AscW("a"c) + 10
        Return -1
    End Function

    ''' <summary>Compares two digests (or equal-length byte arrays) in constant time.</summary>
    Public Shared Function FixedTimeEquals(a As Byte(), b As Byte()) As Boolean
        If a Is Nothing OrElse b Is Nothing Then
            Return False
        End If

        ' Folding the length difference into diff makes unequal lengths compare false without an
        ' early return. The loop has no branch on byte values and covers the shorter array; two
        ' empty arrays compare equal.
        Dim diff = a.Length Xor b.Length
        For i = 0 To Math.Min(a.Length, b.Length) - 1
            diff = diff Or (a(i) Xor b(i))
        Next

        Return diff = 0
    End Function

    ''' <summary>Serialises a uint32 big-endian.</summary>
    Public Shared Function UInt32BE(value As UInteger) As Byte()
        ' Most significant byte first: 258 becomes {0, 0, 1, 2}.
        Return {CByte((value >> 24) And &HFFUI),
                CByte((value >> 16) And &HFFUI),
                CByte((value >> 8) And &HFFUI),
                CByte(value And &HFFUI)}
    End Function

    ''' <summary>Serialises a uint64 big-endian.</summary>
    Public Shared Function UInt64BE(value As ULong) As Byte()
        Dim bytes(0 To 7) As Byte
        For i = 0 To 7
            ' The i-th byte from the low end goes to index 7-i, so 1 becomes seven zero bytes
            ' followed by 1.
            bytes(7 - i) = CByte((value >> (8 * i)) And &HFFUL)
        Next

        Return bytes
    End Function

    ''' <summary>Reads a uint32 big-endian.</summary>
    Public Shared Function ReadUInt32BE(data As Byte(), offset As Integer) As UInteger
        ' The caller must supply at least four bytes from offset; the result is the inverse of
        ' UInt32BE.
        Return (CUInt(data(offset)) << 24) Or
               (CUInt(data(offset + 1)) << 16) Or
               (CUInt(data(offset + 2)) << 8) Or
               CUInt(data(offset + 3))
    End Function

    ' =========================================================================
    '  DPAPI framing SOP\x01 / SOP\x02
    ' =========================================================================

    ''' <summary>
    '''     Frames DPAPI blobs as magic + uint32BE(len) + blob in the CURRENT
    '''     user scope.
    ''' </summary>
    Public Shared Function Protect(plain As Byte()) As Byte()
        ' Defaults to current-user scope, producing an SOP\x01 frame tied to the current Windows
        ' user.
        Return Protect(plain, False)
    End Function

    ''' <summary>
    '''     Frames a DPAPI blob as magic + uint32BE(len) + blob: SOP\x01 under
    '''     the current-user scope, SOP\x02 under the local-machine scope.
    ''' </summary>
    Public Shared Function Protect(plain As Byte(), machineScope As Boolean) As Byte()
        If plain Is Nothing Then
            Throw New VelratoOfflineCryptoException("argument")
        End If

        Try
            ' The fixed entropy must match at Unprotect, so DPAPI blobs made without it do not
            ' open here.
            Dim blob = ProtectedData.Protect(
                plain, Entropy,
                If(machineScope, DataProtectionScope.LocalMachine, DataProtectionScope.CurrentUser))

            ' The array holds 8 + blob length bytes: magic in 0-3, the blob length big-endian in
            ' 4-7, then the blob. A 230-byte blob yields a 238-byte frame.
            Dim framed(0 To 7 + blob.Length) As Byte
            Buffer.BlockCopy(If(machineScope, ProtectMachineMagic, ProtectMagic), 0, framed, 0, 4)
            Buffer.BlockCopy(UInt32BE(CUInt(blob.Length)), 0, framed, 4, 4)
            Buffer.BlockCopy(blob, 0, framed, 8, blob.Length)
            Return framed
        Catch ex As Exception When TypeOf ex Is CryptographicException OrElse
                                   TypeOf ex Is ArgumentException
            ' DPAPI and argument errors are reduced to the "protect" code; the inner exception is
            ' not kept.
            Throw New VelratoOfflineCryptoException("protect")
        End Try
    End Function

    ''' <summary>
    '''     Strips a SOP\x01 or SOP\x02 frame and unprotects; the frame's magic
    '''     selects the DPAPI scope.
    ''' </summary>
    Public Shared Function Unprotect(framed As Byte()) As Byte()
        ' Nine bytes is the smallest frame: the 8-byte header plus at least one blob byte.
        If framed Is Nothing OrElse framed.Length < 9 Then
            Throw New VelratoOfflineCryptoException("unprotect")
        End If

        ' Both magics share "SOP", so the first three bytes are checked against one of them and
        ' the fourth picks the scope.
        For i = 0 To 2
            If framed(i) <> ProtectMagic(i) Then
                Throw New VelratoOfflineCryptoException("unprotect")
            End If
        Next

        If framed(3) <> ProtectMagic(3) AndAlso
           framed(3) <> ProtectMachineMagic(3) Then
            Throw New VelratoOfflineCryptoException("unprotect")
        End If

        Dim machineScope = framed(3) = ProtectMachineMagic(3)
        ' Widened to Long so values above Integer.MaxValue compare instead of overflowing. The
        ' field must equal the remaining length exactly, so truncated or padded frames fail; a
        ' 108-byte frame needs 100 here.
        Dim length As Long = ReadUInt32BE(framed, 4)
        If length <> framed.Length - 8 Then
            Throw New VelratoOfflineCryptoException("unprotect")
        End If

        Dim blob(0 To CInt(length) - 1) As Byte
        Buffer.BlockCopy(framed, 8, blob, 0, CInt(length))

        Try
            ' The scope is taken from the frame itself, so callers need not know which scope
            ' Protect used.
            Return ProtectedData.Unprotect(
                blob, Entropy,
                If(machineScope, DataProtectionScope.LocalMachine, DataProtectionScope.CurrentUser))
        Catch ex As Exception When TypeOf ex Is CryptographicException OrElse
                                   TypeOf ex Is ArgumentException
            Throw New VelratoOfflineCryptoException("unprotect")
        End Try
    End Function

    ''' <summary>
    '''     True when a DPAPI frame is machine-scope (SOP\x02).
    ''' </summary>
    Public Shared Function IsMachineFrame(framed As Byte()) As Boolean
        ' Header-only test: it checks size and magic but not the length field or the blob, so True
        ' does not promise that Unprotect will succeed.
        Return framed IsNot Nothing AndAlso framed.Length >= 9 AndAlso
               framed(0) = ProtectMagic(0) AndAlso framed(1) = ProtectMagic(1) AndAlso
               framed(2) = ProtectMagic(2) AndAlso framed(3) = ProtectMachineMagic(3)
    End Function

    ''' <summary>
    '''     True when bytes are a recognized DPAPI frame (SOP\x01 or SOP\x02).
    ''' </summary>
    Public Shared Function IsFramed(bytes As Byte()) As Boolean
        ' The same header-only check as IsMachineFrame, but accepting either scope byte.
        Return bytes IsNot Nothing AndAlso bytes.Length >= 9 AndAlso
               bytes(0) = ProtectMagic(0) AndAlso bytes(1) = ProtectMagic(1) AndAlso
               bytes(2) = ProtectMagic(2) AndAlso
               (bytes(3) = ProtectMagic(3) OrElse bytes(3) = ProtectMachineMagic(3))
    End Function

    ' =========================================================================
    '  RSA-2048 keys and PKCS#1 v1.5 + SHA-256 signatures
    ' =========================================================================

    ''' <summary>
    '''     Generates an RSA-2048 keypair as XML strings.
    ''' </summary>
    Public Shared Function CreateRsaKeyPair() As VelratoOfflineKeyPair
        Try
            ' ToXmlString(False) exports only the public parameters, and True adds the private
            ' ones. The pair stores them in that order.
            Using rsa As New RSACng(RsaKeyBits)
                Return New VelratoOfflineKeyPair(rsa.ToXmlString(False), rsa.ToXmlString(True))
            End Using
        Catch ex As CryptographicException
            Throw New VelratoOfflineCryptoException("keygen")
        End Try
    End Function

    Private Shared Function LoadRsa(xml As String) As RSACng
        If String.IsNullOrEmpty(xml) Then
            Throw New VelratoOfflineCryptoException("key")
        End If

        ' Created before the Try so it can be disposed on each failure path. On success the caller
        ' owns it and disposes it through Using.
        Dim rsa As New RSACng()
        Try
            rsa.FromXmlString(xml)
            ' A key that is not exactly 2048 bits, such as a 1024- or 4096-bit key, is refused.
            ' This fixed size is what lets TryDecryptWith demand a 256-byte wrapped key.
            If rsa.KeySize <> RsaKeyBits Then
                Throw New VelratoOfflineCryptoException("key")
            End If

            Return rsa
        Catch ex As VelratoOfflineCryptoException
            rsa.Dispose()
            ' Keeps the size-check exception as thrown; parse errors from FromXmlString are turned
            ' into "key" by the handler below.
            Throw
        Catch ex As Exception
            rsa.Dispose()
            Throw New VelratoOfflineCryptoException("key")
        End Try
    End Function

    ''' <summary>RSA-2048 PKCS#1 v1.5 signature over SHA-256.</summary>
    Public Shared Function Sign(data As Byte(), privateKey As String) As Byte()
        If data Is Nothing Then
            Throw New VelratoOfflineCryptoException("argument")
        End If

        ' LoadRsa runs outside the inner Try, so a bad key surfaces as "key" while failures inside
        ' SignData become "sign".
        Using rsa = LoadRsa(privateKey)
            Try
                ' For the enforced 2048-bit key the signature is 256 bytes.
                Return rsa.SignData(data, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)
            Catch ex As CryptographicException
                Throw New VelratoOfflineCryptoException("sign")
            End Try
        End Using
    End Function

    ''' <summary>True only for a valid PKCS#1 v1.5 + SHA-256 signature.</summary>
    Public Shared Function Verify(data As Byte(), signature As Byte(), publicKey As String) As Boolean
        ' An empty signature is refused before any key is loaded.
        If data Is Nothing OrElse signature Is Nothing OrElse signature.Length = 0 Then
            Return False
        End If

        Try
            Using rsa = LoadRsa(publicKey)
                Return rsa.VerifyData(data, signature, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' =========================================================================
    '  Company-key envelopes SOE\x01
    ' =========================================================================

    ''' <summary>
    '''     Seals data to the company public key as SOE\x01: RSA-OAEP-SHA-256
    '''     wrapped aes_key||hmac_key, AES-256-CBC, then HMAC-SHA-256 over the
    '''     whole envelope.
    ''' </summary>
    Public Shared Function EncryptFor(companyPublicKey As String, plaintext As Byte()) As Byte()
        If plaintext Is Nothing Then
            Throw New VelratoOfflineCryptoException("argument")
        End If

        ' A fresh AES key, MAC key and IV on every call means sealing the same plaintext twice
        ' gives different envelopes.
        Dim aesKey = RandomBytes(32)
        Dim hmacKey = RandomBytes(32)
        Dim iv = RandomBytes(16)

        ' Both keys travel in one 64-byte RSA block, with the AES key in bytes 0-31 and the HMAC
        ' key in 32-63. OAEP-SHA-256 with a 2048-bit key fits up to 190 bytes.
        Dim keyMaterial As Byte() = New Byte(0 To 63) {}
        Try
            Buffer.BlockCopy(aesKey, 0, keyMaterial, 0, 32)
            Buffer.BlockCopy(hmacKey, 0, keyMaterial, 32, 32)

            Dim wrapped As Byte()
            Using rsa = LoadRsa(companyPublicKey)
                Try
                    ' OAEP output is as long as the modulus: 256 bytes for the enforced key size,
                    ' exactly what TryDecryptWith demands.
                    wrapped = rsa.Encrypt(keyMaterial, RSAEncryptionPadding.OaepSHA256)
                Catch ex As CryptographicException
                    Throw New VelratoOfflineCryptoException("wrap")
                End Try
            End Using

            Dim ciphertext As Byte()
            Using aesAlg = Aes.Create()
                aesAlg.Mode = CipherMode.CBC
                aesAlg.Padding = PaddingMode.PKCS7
                aesAlg.Key = aesKey
                aesAlg.IV = iv

                Using encryptor = aesAlg.CreateEncryptor()
                    ' PKCS7 always adds 1 to 16 bytes, so the ciphertext is a positive multiple of
                    ' 16: 0 bytes in gives 16, 20 gives 32 and 32 gives 48.
                    ciphertext = encryptor.TransformFinalBlock(plaintext, 0, plaintext.Length)
                End Using
            End Using

            Using ms As New MemoryStream()
                ms.Write(EnvelopeMagic, 0, 4)
                ' Layout: magic (4), wrapped length as uint16 big-endian (2), wrapped key, IV
                ' (16), ciphertext length as uint32BE (4), ciphertext, MAC (32). With 256-byte
                ' wrapping that is 314 bytes plus the ciphertext, e.g. 346 for 20 bytes of
                ' plaintext.
                ms.WriteByte(CByte((wrapped.Length >> 8) And &HFF))
                ms.WriteByte(CByte(wrapped.Length And &HFF))
                ms.Write(wrapped, 0, wrapped.Length)
                ms.Write(iv, 0, 16)

                Dim ctLen = UInt32BE(CUInt(ciphertext.Length))
                ms.Write(ctLen, 0, 4)
                ms.Write(ciphertext, 0, ciphertext.Length)

                ' ToArray snapshots everything written so far, so the MAC covers the magic,
                ' wrapped key, IV, length and ciphertext. The MAC is then appended to the same
                ' stream.
                Dim body = ms.ToArray()
                Using hmac As New HMACSHA256(hmacKey)
                    Dim mac = hmac.ComputeHash(body)
                    ms.Write(mac, 0, 32)
                End Using

                Return ms.ToArray()
            End Using
        Finally
            ' The keys are wiped whether sealing succeeds or throws. The wrapped key and
            ' ciphertext hold no raw key bytes.
            Array.Clear(aesKey, 0, aesKey.Length)
            Array.Clear(hmacKey, 0, hmacKey.Length)
            Array.Clear(keyMaterial, 0, keyMaterial.Length)
        End Try
    End Function

    ''' <summary>
    '''     Opens a SOE\x01 envelope: the plaintext is released only on
    '''     success; any failure (wrong key, length, HMAC or padding) returns
    '''     False.
    ''' </summary>
    Public Shared Function TryDecryptWith(companyPrivateKey As String, blob As Byte(), ByRef plaintext As Byte()) As Boolean
        plaintext = Nothing
        Dim keyMaterial As Byte() = Nothing

        Try
            ' 58 is the sum of the fixed fields without a wrapped key or ciphertext, a quick lower
            ' bound before the exact checks below.
            If blob Is Nothing OrElse blob.Length < 4 + 2 + 16 + 4 + 32 Then
                Return False
            End If

            For i = 0 To 3
                If blob(i) <> EnvelopeMagic(i) Then
                    Return False
                End If
            Next

            Dim wrappedLen = (CInt(blob(4)) << 8) Or CInt(blob(5))
            ' Only a 256-byte wrapped key, the OAEP output size for RSA-2048, is accepted.
            If wrappedLen <> 256 Then
                Return False
            End If

            ' The IV begins at offset 262, and at least 52 more bytes (IV, length and MAC) must
            ' follow it.
            Dim offset = 6 + wrappedLen
            If blob.Length < offset + 16 + 4 + 32 Then
                Return False
            End If

            Dim ctLen As Long = ReadUInt32BE(blob, offset + 16)
            Dim ctOffset = offset + 16 + 4
            ' The ciphertext must be a non-empty multiple of 16 and must fill the envelope exactly
            ' up to the MAC. With ctOffset 282, a 32-byte ciphertext requires a 346-byte blob.
            ' ctLen is a Long, so the sum cannot overflow.
            If ctLen <= 0 OrElse (ctLen Mod 16) <> 0 OrElse
               ctOffset + ctLen + 32 <> blob.Length Then
                Return False
            End If

            Dim wrapped(0 To wrappedLen - 1) As Byte
            Buffer.BlockCopy(blob, 6, wrapped, 0, wrappedLen)

            Using rsa = LoadRsa(companyPrivateKey)
                ' A wrong private key or an altered wrapped key throws here, and the handler below
                ' turns that into False.
                keyMaterial = rsa.Decrypt(wrapped, RSAEncryptionPadding.OaepSHA256)
            End Using

            If keyMaterial Is Nothing OrElse keyMaterial.Length <> 64 Then
                Return False
            End If

            Dim aesKey = New Byte(0 To 31) {}
            Dim hmacKey = New Byte(0 To 31) {}
            Buffer.BlockCopy(keyMaterial, 0, aesKey, 0, 32)
            Buffer.BlockCopy(keyMaterial, 32, hmacKey, 0, 32)

            ' The MAC is checked before any decryption, so an altered envelope is refused without
            ' reaching the CBC padding check.
            Dim bodyLength = blob.Length - 32
            Dim expectedMac As Byte()
            Using hmac As New HMACSHA256(hmacKey)
                expectedMac = hmac.ComputeHash(blob, 0, bodyLength)
            End Using

            Dim presentedMac = New Byte(0 To 31) {}
            Buffer.BlockCopy(blob, bodyLength, presentedMac, 0, 32)
            ' The constant-time comparison does not reveal how many leading MAC bytes matched.
            If Not FixedTimeEquals(expectedMac, presentedMac) Then
                Return False
            End If

            Dim iv(0 To 15) As Byte
            Buffer.BlockCopy(blob, offset, iv, 0, 16)

            Using aesAlg = Aes.Create()
                aesAlg.Mode = CipherMode.CBC
                aesAlg.Padding = PaddingMode.PKCS7
                aesAlg.Key = aesKey
                aesAlg.IV = iv

                Using decryptor = aesAlg.CreateDecryptor()
                    ' Decrypts the ciphertext in place from the blob; a padding failure throws
                    ' here and becomes False.
                    plaintext = decryptor.TransformFinalBlock(blob, ctOffset, CInt(ctLen))
                End Using
            End Using

            Array.Clear(aesKey, 0, 32)
            Array.Clear(hmacKey, 0, 32)
            Return True
        Catch ex As Exception
            ' Clears the ByRef result so a caller never sees partial output from a failed attempt.
            plaintext = Nothing
            Return False
        Finally
            ' Once RSA has produced keyMaterial, it is wiped on every exit.
            If keyMaterial IsNot Nothing Then
                Array.Clear(keyMaterial, 0, keyMaterial.Length)
            End If
        End Try
    End Function

    ''' <summary>
    '''     Opens a SOE\x01 envelope or throws.
    ''' </summary>
    Public Shared Function DecryptWith(companyPrivateKey As String, blob As Byte()) As Byte()
        Dim plaintext As Byte() = Nothing
        ' Every failure reason collapses into the one "envelope" code.
        If Not TryDecryptWith(companyPrivateKey, blob, plaintext) Then
            Throw New VelratoOfflineCryptoException("envelope")
        End If

        Return plaintext
    End Function

    ' =========================================================================
    '  Password verifier KDF
    ' =========================================================================

    ''' <summary>
    '''     Builds the KDF context: the UTF-8 company key, the invariant
    '''     decimal user number and the UTF-8 device key, each prefixed with
    '''     its uint32BE length.
    ''' </summary>
    Public Shared Function BuildContext(companyKey As String, userNo As Long, deviceKey As String) As Byte()
        ' Each field carries a length prefix, so ("ab", 1, "c") and ("a", 1, "bc") give different
        ' bytes, and Nothing for either key encodes like an empty string. For ("A", 7, "") the
        ' result is 14 bytes: 00000001 41, 00000001 37, 00000000.
        Using ms As New MemoryStream()
            WritePrefixed(ms, Encoding.UTF8.GetBytes(If(companyKey, String.Empty)))
            WritePrefixed(ms, Encoding.UTF8.GetBytes(userNo.ToString(CultureInfo.InvariantCulture)))
            WritePrefixed(ms, Encoding.UTF8.GetBytes(If(deviceKey, String.Empty)))
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>Appends uint32BE(len) || data.</summary>
    Friend Shared Sub WritePrefixed(ms As Stream, data As Byte())
        ' data must not be Nothing. Its length is written before the bytes, so {0xAB} becomes 00
        ' 00 00 01 AB.
        Dim prefix = UInt32BE(CUInt(data.Length))
        ms.Write(prefix, 0, 4)
        ms.Write(data, 0, data.Length)
    End Sub

    ' derived = PBKDF2-HMAC-SHA-256(password, seed = SHA-256(
    '     ascii("VELRATO-OFFLINE-VERIFIER-V1") || prefixed(salt) || prefixed(context)), iterations) 32 B
    Private Shared Function Derive(password As String, context As Byte(), salt As Byte(), iterations As Integer) As Byte()
        Dim seed As Byte()
        Using ms As New MemoryStream()
            ' Salt and context are length-prefixed after the fixed label. The 32-byte digest of
            ' the whole becomes the PBKDF2 salt, so changing either input changes the derived
            ' hash.
            Dim label = Encoding.ASCII.GetBytes("VELRATO-OFFLINE-VERIFIER-V1")
            ms.Write(label, 0, label.Length)
            WritePrefixed(ms, salt)
            WritePrefixed(ms, context)
            seed = Sha256Bytes(ms.ToArray())
        End Using

        Dim passwordBytes = Encoding.UTF8.GetBytes(password)
        Try
            ' Yields 32 bytes of PBKDF2-HMAC-SHA-256 over the UTF-8 password. The Finally wipes
            ' the password copy even if derivation throws.
            Using kdf As New Rfc2898DeriveBytes(passwordBytes, seed, iterations, HashAlgorithmName.SHA256)
                Return kdf.GetBytes(32)
            End Using
        Finally
            Array.Clear(passwordBytes, 0, passwordBytes.Length)
        End Try
    End Function

    ''' <summary>
    '''     Creates a fresh 16-byte-salt PBKDF2-HMAC-SHA-256 verifier bound to
    '''     the context.
    ''' </summary>
    Public Shared Function CreateVerifier(password As String, context As Byte(), Optional iterations As Integer = DefaultIterations) As VelratoOfflineVerifier
        ' An empty password is refused outright rather than hashed.
        If String.IsNullOrEmpty(password) OrElse context Is Nothing Then
            Throw New VelratoOfflineCryptoException("argument")
        End If

        ' Only the lower bound is checked here. TryParse also refuses counts above 100000000, so a
        ' larger count would serialise but not parse back.
        If iterations < MinIterations Then
            Throw New VelratoOfflineCryptoException("iterations")
        End If

        ' A new random salt on each call gives two verifiers for the same password and context
        ' different salts and hashes.
        Dim salt = RandomBytes(16)
        Return New VelratoOfflineVerifier() With {
            .Iterations = iterations,
            .Salt = salt,
            .Hash = Derive(password, context, salt, iterations)
        }
    End Function

    ''' <summary>
    '''     Re-derives against the persisted verifier in constant time.
    ''' </summary>
    Public Shared Function VerifyPassword(password As String, context As Byte(), verifier As VelratoOfflineVerifier) As Boolean
        If String.IsNullOrEmpty(password) OrElse context Is Nothing OrElse verifier Is Nothing Then
            Return False
        End If

        ' Shape checks run first, so malformed verifiers fail without paying for the KDF.
        If verifier.Salt Is Nothing OrElse verifier.Salt.Length <> 16 OrElse
           verifier.Hash Is Nothing OrElse verifier.Hash.Length <> 32 Then
            Return False
        End If

        If verifier.Iterations < MinIterations Then
            Return False
        End If

        ' Re-derives with the stored salt and iteration count. Any change to the password or the
        ' context produces different 32 bytes and fails the comparison.
        Dim derived = Derive(password, context, verifier.Salt, verifier.Iterations)
        Return FixedTimeEquals(derived, verifier.Hash)
    End Function

End Class
