' Encrypts a plain backup file into a chunked, authenticated cipher file, decrypts and verifies
' such a file back, and seals the random 64-byte content key for each device's public key. It also
' builds, signs, reads and verifies a manifest describing a snapshot. EncryptFile and DecryptFile
' share one on-disk record layout and MAC input (AppendMacHead), so both sides must change
' together. SignManifest and ReadManifest share the framing constants and the date and GUID text
' formats, which FormatDate/FormatGuid produce and TryGetDate/TryGetGuid accept. Outputs are
' written to a ".part" file and moved into place only on success, and derived key halves are
' cleared in Finally blocks.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' تغليف لقطة الفرع: تشفير ملف النسخة الاحتياطية فطّرةً فطّرةً (AES-CBC ثم HMAC-SHA256 لكل فطّرة)،
''' وختم مفتاح المحتوى لكل جهاز، وتوقيع البيان وقراءته. نواةٌ بلا حالة، بلا Sql/UI/شبكة.
''' </summary>
Public NotInheritable Class SilaBranchSnapshotEnvelope
    ''' <summary>طول الفطّرة الواحدة من النصّ الصريح.</summary>
    Public Const ChunkSize As Integer = 1048576

    ''' <summary>
    ''' Eight magic bytes, two version bytes (00 01) and a four-byte big-endian chunk size.
    ''' ReadManifest also uses this value as the JSON offset because the manifest header has the
    ''' same 14-byte shape.
    ''' </summary>
    Private Const CipherHeaderLength As Integer = 14
    ''' <summary>
    ''' The HMAC-SHA256 tag size, also used as the size of each 32-byte half of the content key.
    ''' </summary>
    Private Const TagLength As Integer = 32
    ''' <summary>
    ''' Layout is AES key in bytes 0..31 followed by HMAC key in bytes 32..63; every public entry
    ''' point rejects any other length.
    ''' </summary>
    Private Const ContentKeyLength As Integer = 64
    ''' <summary>
    ''' Upper bound on the manifest JSON length that ReadManifest accepts.
    ''' </summary>
    Private Const MaxManifestJson As Integer = 1048576

    ''' <summary>
    ''' The manifest writer and reader use this same exact format, so a date written by FormatDate
    ''' always parses back with TryGetDate.
    ''' </summary>
    Private Const DateFormat As String = "yyyy-MM-dd'T'HH:mm:ss.fffffff'Z'"

    ''' <summary>
    ''' Written at the start of the cipher file and also fed into every chunk's MAC input.
    ''' </summary>
    Private Shared ReadOnly CipherMagic As Byte() = Encoding.ASCII.GetBytes("SILASNPC")
    Private Shared ReadOnly ManifestMagic As Byte() = Encoding.ASCII.GetBytes("SILASNAP")
    Private Shared ReadOnly ManifestEnd As Byte() = Encoding.ASCII.GetBytes("MEND")

    Private Sub New()
    End Sub

    ''' <summary>مفتاحٌ عشوائيٌّ جديدٌ للمحتوى {ContentKey}: AES(32)||HMAC(32).</summary>
    Public Shared Function NewContentKey() As Byte()
        ' Both halves come from one random draw; callers seal the result per device with WrapKey.
        Return VelratoOfflineCrypto.RandomBytes(ContentKeyLength)
    End Function

    ''' <summary>ختمُ {ContentKey} بالمفتاح العام للجهاز، بترميز Base64.</summary>
    Public Shared Function WrapKey(contentKey() As Byte, devicePublicKeyXml As String) As String
        ' Checking the length here keeps a malformed key from ever being sealed and later
        ' unwrapped as a valid 64-byte key.
        If contentKey Is Nothing OrElse contentKey.Length <> ContentKeyLength Then
            Throw New VelratoOfflineCryptoException("key")
        End If
        Return Convert.ToBase64String(VelratoOfflineCrypto.EncryptFor(devicePublicKeyXml, contentKey))
    End Function

    ''' <summary>حلُّ ختم جهازٍ → {ContentKey}، أو Nothing.</summary>
    Public Shared Function UnwrapKey(wrappedBase64 As String, devicePrivateKeyXml As String) As Byte()
        Try
            ' Every failure path, including a base64 FormatException caught below, yields Nothing
            ' rather than an exception.
            If String.IsNullOrEmpty(wrappedBase64) OrElse String.IsNullOrEmpty(devicePrivateKeyXml) Then Return Nothing
            Dim wrapped() As Byte = Convert.FromBase64String(wrappedBase64)
            Dim content() As Byte = Nothing
            If Not VelratoOfflineCrypto.TryDecryptWith(devicePrivateKeyXml, wrapped, content) Then Return Nothing
            ' A decryption that succeeds but yields the wrong length is treated as no key, and the
            ' buffer is cleared before it is dropped.
            If content Is Nothing OrElse content.Length <> ContentKeyLength Then
                If content IsNot Nothing Then Array.Clear(content, 0, content.Length)
                Return Nothing
            End If
            Return content
        Catch
            Return Nothing
        End Try
    End Function

    ' يقرَأ إلى امتلاء العدّ أو نهاية الدفق.
    Private Shared Function ReadFill(s As Stream, buffer() As Byte, count As Integer) As Integer
        Dim off As Integer = 0
        ' Stream.Read may return fewer bytes than asked, so the loop keeps reading; a short return
        ' therefore means end of stream, which callers detect by comparing against count.
        Do While off < count
            Dim r As Integer = s.Read(buffer, off, count - off)
            If r <= 0 Then Exit Do
            off += r
        Loop
        Return off
    End Function

    ''' <summary>
    ''' Swallows any error, so cleanup in Finally blocks never masks the exception or result already
    ''' in flight.
    ''' </summary>
    Private Shared Sub DeleteQuiet(path As String)
        Try
            If File.Exists(path) Then File.Delete(path)
        Catch
        End Try
    End Sub

    ' مدخلُ HMAC لكل فطّرة: CIPHER_MAGIC||i(8)||f(1)||IV ثم النصّ المشفّر (Encrypt-then-MAC).
    Private Shared Sub AppendMacHead(mac As IncrementalHash, index As ULong, flags As Byte, iv() As Byte)
        ' The chunk index and final flag are part of the tag input, so a chunk moved to another
        ' position or a final flag changed yields a different tag.
        mac.AppendData(CipherMagic, 0, CipherMagic.Length)
        Dim io() As Byte = VelratoOfflineCrypto.UInt64BE(index)
        mac.AppendData(io, 0, io.Length)
        mac.AppendData(New Byte() {flags}, 0, 1)
        mac.AppendData(iv, 0, iv.Length)
    End Sub

    ''' <summary>تشفير ملفٍّ فطّرةً فطّرةً: AES-CBC ووسم HMAC-SHA256 لكل فطّرة، مع SHA256 للنصّين؛ يُكتب إلى .part ثم يُنقل.</summary>
    Public Shared Function EncryptFile(plainPath As String, cipherPath As String, contentKey() As Byte, token As Threading.CancellationToken) As SilaBranchSnapshotFileInfo
        If String.IsNullOrEmpty(plainPath) OrElse String.IsNullOrEmpty(cipherPath) Then Throw New VelratoOfflineCryptoException("argument")
        If contentKey Is Nothing OrElse contentKey.Length <> ContentKeyLength Then Throw New VelratoOfflineCryptoException("key")

        ' The 64-byte key is split into two 32-byte halves: AES uses the first, HMAC the second.
        Dim aesKey(TagLength - 1) As Byte
        Dim macKey(TagLength - 1) As Byte
        Buffer.BlockCopy(contentKey, 0, aesKey, 0, TagLength)
        Buffer.BlockCopy(contentKey, TagLength, macKey, 0, TagLength)

        ' Output goes to a sibling ".part" file so cipherPath is replaced only after the whole
        ' file is written.
        Dim part As String = cipherPath & ".part"
        Dim moved As Boolean = False
        Dim info As New SilaBranchSnapshotFileInfo()
        Try
            Using src As New FileStream(plainPath, FileMode.Open, FileAccess.Read, FileShare.Read, 81920, FileOptions.SequentialScan),
                  dst As New FileStream(part, FileMode.Create, FileAccess.Write, FileShare.None, 81920, FileOptions.SequentialScan),
                  plainHash As IncrementalHash = IncrementalHash.CreateHash(HashAlgorithmName.SHA256),
                  cipherHash As IncrementalHash = IncrementalHash.CreateHash(HashAlgorithmName.SHA256),
                  mac As IncrementalHash = IncrementalHash.CreateHMAC(HashAlgorithmName.SHA256, macKey),
                  aesAlg As Aes = Aes.Create()
                aesAlg.Mode = CipherMode.CBC
                aesAlg.Padding = PaddingMode.PKCS7
                aesAlg.Key = aesKey

                ' الترويسة: SILASNPC||00 01||chunkSize(BE4)
                Dim ch(CipherHeaderLength - 1) As Byte
                Buffer.BlockCopy(CipherMagic, 0, ch, 0, 8)
                ch(8) = 0 : ch(9) = 1
                ' The chunk size is recorded so DecryptCore can refuse files written with any
                ' other size.
                Buffer.BlockCopy(VelratoOfflineCrypto.UInt32BE(CUInt(ChunkSize)), 0, ch, 10, 4)
                dst.Write(ch, 0, ch.Length)
                cipherHash.AppendData(ch, 0, ch.Length)
                ' cipherSize and cipherHash cover every byte written to the output, header
                ' included, so they describe the finished file exactly.
                Dim cipherSize As Long = ch.Length
                Dim plainSize As Long = 0

                ' قراءةٌ استباقيّةٌ لتعليم الفطّرة الأخيرة {f=01}.
                Dim plainBuf(ChunkSize - 1) As Byte
                Dim aheadBuf(ChunkSize - 1) As Byte
                ' One chunk of lookahead lets the loop know whether the current chunk is the last
                ' before writing its flag.
                Dim cur As Integer = ReadFill(src, plainBuf, ChunkSize)
                Dim index As ULong = 0UL
                Do
                    token.ThrowIfCancellationRequested()
                    ' A short read already means end of input, so no lookahead is done. For a 2.5
                    ' MiB file, chunks 0 and 1 are full with flag 0 and chunk 2 holds 0.5 MiB with
                    ' flag 1. An exactly 1 MiB file gives one full chunk flagged final, and an
                    ' empty file gives a single final chunk with zero plaintext bytes.
                    Dim nxt As Integer = If(cur = ChunkSize, ReadFill(src, aheadBuf, ChunkSize), 0)
                    Dim isFinal As Boolean = (nxt = 0)
                    Dim f As Byte = If(isFinal, CByte(1), CByte(0))
                    ' A fresh random IV for every chunk, because each chunk is encrypted as an
                    ' independent CBC message.
                    Dim iv() As Byte = VelratoOfflineCrypto.RandomBytes(16)
                    aesAlg.IV = iv
                    Dim body() As Byte
                    Using enc As ICryptoTransform = aesAlg.CreateEncryptor()
                        ' PKCS7 always adds padding, so a full 1048576-byte chunk becomes 1048592
                        ' bytes and an empty chunk becomes 16 bytes; DecryptCore's length checks
                        ' rely on these sizes.
                        body = enc.TransformFinalBlock(plainBuf, 0, cur)
                    End Using

                    ' وسمٌ لكلّ فطّرة يغطّي ترويستها ونصّها المشفّر.
                    AppendMacHead(mac, index, f, iv)
                    mac.AppendData(body, 0, body.Length)
                    ' GetHashAndReset lets one HMAC instance produce an independent tag for each
                    ' chunk.
                    Dim tag() As Byte = mac.GetHashAndReset()

                    Dim lenb() As Byte = VelratoOfflineCrypto.UInt32BE(CUInt(body.Length))
                    Dim fb() As Byte = {f}
                    ' Record layout is flag(1) || IV(16) || body length(4, big-endian) || body ||
                    ' tag(32), which DecryptCore reads in the same order.
                    dst.Write(fb, 0, 1) : cipherHash.AppendData(fb, 0, 1)
                    dst.Write(iv, 0, 16) : cipherHash.AppendData(iv, 0, 16)
                    dst.Write(lenb, 0, 4) : cipherHash.AppendData(lenb, 0, 4)
                    dst.Write(body, 0, body.Length) : cipherHash.AppendData(body, 0, body.Length)
                    dst.Write(tag, 0, tag.Length) : cipherHash.AppendData(tag, 0, tag.Length)
                    ' For a full chunk this adds 1 + 16 + 4 + 1048592 + 32 = 1048645 bytes.
                    cipherSize += 1 + 16 + 4 + body.Length + tag.Length

                    plainHash.AppendData(plainBuf, 0, cur)
                    plainSize += cur

                    If isFinal Then Exit Do
                    ' Swapping the buffers instead of copying makes the lookahead chunk current
                    ' without reallocating.
                    Dim swap() As Byte = plainBuf : plainBuf = aheadBuf : aheadBuf = swap
                    cur = nxt
                    index += 1UL
                Loop
                dst.Flush()
                info.PlainSize = plainSize
                info.PlainSha256 = VelratoOfflineCrypto.ToHex(plainHash.GetHashAndReset())
                info.CipherSize = cipherSize
                info.CipherSha256 = VelratoOfflineCrypto.ToHex(cipherHash.GetHashAndReset())
            End Using

            ' Checked again after the streams close, so a cancellation that arrives late still
            ' leaves any existing cipherPath untouched.
            token.ThrowIfCancellationRequested()
            ' File.Move does not overwrite, so an existing target is deleted first.
            If File.Exists(cipherPath) Then File.Delete(cipherPath)
            File.Move(part, cipherPath)
            moved = True
            Return info
        Finally
            Array.Clear(aesKey, 0, aesKey.Length)
            Array.Clear(macKey, 0, macKey.Length)
            ' On any exception or cancellation the partial output is removed; after a successful
            ' move there is nothing left to delete.
            If Not moved Then DeleteQuiet(part)
        End Try
    End Function

    ''' <summary>فكّ تشفير الملف مع التحقق من وسم كل فطّرة، ثم من SHA256 إنْ أُعطي.</summary>
    Public Shared Function DecryptFile(cipherPath As String, plainPath As String, contentKey() As Byte, expectedPlainSha256 As String, token As Threading.CancellationToken) As SilaBranchSnapshotDecryptResult
        Dim res As New SilaBranchSnapshotDecryptResult()
        ' Empty paths return the result with its default status and no file work.
        If String.IsNullOrEmpty(cipherPath) OrElse String.IsNullOrEmpty(plainPath) Then Return res
        If contentKey Is Nothing OrElse contentKey.Length <> ContentKeyLength Then
            res.Status = "wrong_key"
            Return res
        End If

        Dim aesKey(TagLength - 1) As Byte
        Dim macKey(TagLength - 1) As Byte
        Buffer.BlockCopy(contentKey, 0, aesKey, 0, TagLength)
        Buffer.BlockCopy(contentKey, TagLength, macKey, 0, TagLength)

        Dim part As String = plainPath & ".part"
        Dim moved As Boolean = False
        Try
            ' DecryptCore writes only to the ".part" file, and plainPath is replaced solely when
            ' it reports "ok".
            Dim status As String = DecryptCore(cipherPath, part, aesKey, macKey, expectedPlainSha256, token, res)
            If status = "ok" Then
                ' File.Move does not overwrite, so an existing plaintext is deleted first.
                If File.Exists(plainPath) Then File.Delete(plainPath)
                File.Move(part, plainPath)
                moved = True
            End If
            ' On any non-ok status the size and hash are blanked, so no partial figures from an
            ' aborted run are reported.
            res.Status = status
            If status <> "ok" Then
                res.PlainSize = 0 : res.PlainSha256 = String.Empty
            End If
            Return res
        Catch ex As OperationCanceledException
            ' Cancellation is the one failure surfaced as an exception; the Finally below still
            ' clears keys and removes the partial file.
            Throw
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is Security.SecurityException
            ' خطأ نظامٍ في الملفات: يُرَدّ حالةً "io" بدل الرمي.
            res.Status = "io" : res.PlainSize = 0 : res.PlainSha256 = String.Empty
            ' File-system failures become the "io" status instead of propagating.
            Return res
        Finally
            Array.Clear(aesKey, 0, aesKey.Length)
            Array.Clear(macKey, 0, macKey.Length)
            ' Covers every early return from DecryptCore, because its Using blocks close the
            ' ".part" stream before this runs.
            If Not moved Then DeleteQuiet(part)
        End Try
    End Function

    ' يُرجع الحالة نصّاً؛ لا يرمي إلا OperationCanceledException أو أخطاء الإدخال/الإخراج والأمن.
    Private Shared Function DecryptCore(cipherPath As String, part As String, aesKey() As Byte, macKey() As Byte,
                                        expectedPlainSha256 As String, token As Threading.CancellationToken,
                                        result As SilaBranchSnapshotDecryptResult) As String
        ' Statuses returned are "bad_format" for a bad header, "wrong_key" for a tag failure on
        ' the first chunk, "altered" for any other structural, tag, padding or hash failure, and
        ' "ok".
        Using cs As New FileStream(cipherPath, FileMode.Open, FileAccess.Read, FileShare.Read, 81920, FileOptions.SequentialScan)
            Dim ch(CipherHeaderLength - 1) As Byte
            ' The header must match exactly what EncryptFile writes: magic, version 00 01, and the
            ' same chunk size.
            If ReadFill(cs, ch, CipherHeaderLength) < CipherHeaderLength Then Return "bad_format"
            For i As Integer = 0 To 7
                If ch(i) <> CipherMagic(i) Then Return "bad_format"
            Next
            If ch(8) <> 0 OrElse ch(9) <> 1 Then Return "bad_format"
            If VelratoOfflineCrypto.ReadUInt32BE(ch, 10) <> ChunkSize Then Return "bad_format"

            Using dst As New FileStream(part, FileMode.Create, FileAccess.Write, FileShare.None, 81920, FileOptions.SequentialScan),
                  plainHash As IncrementalHash = IncrementalHash.CreateHash(HashAlgorithmName.SHA256),
                  mac As IncrementalHash = IncrementalHash.CreateHMAC(HashAlgorithmName.SHA256, macKey),
                  aesAlg As Aes = Aes.Create()
                aesAlg.Mode = CipherMode.CBC
                aesAlg.Padding = PaddingMode.PKCS7
                aesAlg.Key = aesKey

                ' Sized for the largest valid body, a full chunk plus one padding block.
                Dim ctBuf(ChunkSize + 15) As Byte
                Dim iv(15) As Byte
                Dim lenb(3) As Byte
                Dim tagbuf(TagLength - 1) As Byte
                Dim plainOut(ChunkSize + 15) As Byte
                Dim index As ULong = 0UL
                Dim plainSize As Long = 0

                Do
                    token.ThrowIfCancellationRequested()
                    Dim fb As Integer = cs.ReadByte()
                    ' -1 means the stream ended where a record was expected, and values above 1
                    ' are not valid flags; both count as alteration.
                    If fb < 0 OrElse fb > 1 Then Return "altered"
                    Dim f As Byte = CByte(fb)
                    Dim isFinal As Boolean = (f = 1)
                    If ReadFill(cs, iv, 16) < 16 Then Return "altered"
                    If ReadFill(cs, lenb, 4) < 4 Then Return "altered"
                    Dim clen As Long = VelratoOfflineCrypto.ReadUInt32BE(lenb, 0)
                    ' Valid bodies are whole AES blocks between 16 bytes (empty final chunk) and
                    ' 1048592 bytes (full chunk), which also keeps the CInt conversions below in
                    ' range.
                    If clen < 16 OrElse clen > ChunkSize + 16 OrElse clen Mod 16 <> 0 Then Return "altered"
                    ' Only the final chunk may be shorter, so a truncated or shrunken middle chunk
                    ' is rejected before any MAC work.
                    If Not isFinal AndAlso clen <> ChunkSize + 16 Then Return "altered"
                    If ReadFill(cs, ctBuf, CInt(clen)) < CInt(clen) Then Return "altered"
                    If ReadFill(cs, tagbuf, TagLength) < TagLength Then Return "altered"

                    AppendMacHead(mac, index, f, iv)
                    mac.AppendData(ctBuf, 0, CInt(clen))
                    ' A wrong content key fails the very first tag, so a mismatch at index 0 is
                    ' reported as "wrong_key"; a later mismatch means the key was right and the
                    ' data changed. The tag is compared in fixed time.
                    If Not VelratoOfflineCrypto.FixedTimeEquals(mac.GetHashAndReset(), tagbuf) Then
                        Return If(index = 0UL, "wrong_key", "altered")
                    End If

                    aesAlg.IV = iv
                    Dim plainLen As Integer
                    Try
                        Using dec As ICryptoTransform = aesAlg.CreateDecryptor()
                            ' Runs only after the tag matches; a padding error is still mapped to
                            ' "altered" rather than thrown.
                            Dim p() As Byte = dec.TransformFinalBlock(ctBuf, 0, CInt(clen))
                            plainLen = p.Length
                            Buffer.BlockCopy(p, 0, plainOut, 0, plainLen)
                        End Using
                    Catch ex As CryptographicException
                        Return "altered"
                    End Try
                    ' Non-final chunks must decrypt to exactly one full chunk, matching
                    ' EncryptFile's lookahead.
                    If Not isFinal AndAlso plainLen <> ChunkSize Then Return "altered"
                    ' An empty final chunk is valid only as the sole chunk of an empty file;
                    ' EncryptFile ends an exact multiple of the chunk size with a full final chunk
                    ' instead.
                    If isFinal AndAlso plainLen = 0 AndAlso index <> 0UL Then Return "altered"
                    dst.Write(plainOut, 0, plainLen)
                    plainHash.AppendData(plainOut, 0, plainLen)
                    plainSize += plainLen

                    If isFinal Then
                        ' Any byte after the final record counts as alteration, so appended data
                        ' is rejected.
                        If cs.ReadByte() <> -1 Then Return "altered"
                        Exit Do
                    End If
                    index += 1UL
                Loop
                dst.Flush()
                Dim plainHex As String = VelratoOfflineCrypto.ToHex(plainHash.GetHashAndReset())
                ' The expected hash is optional; when given, surrounding spaces and letter case
                ' are ignored.
                If Not String.IsNullOrEmpty(expectedPlainSha256) AndAlso
                   Not String.Equals(expectedPlainSha256.Trim(), plainHex, StringComparison.OrdinalIgnoreCase) Then
                    Return "altered"
                End If
                ' Size and hash are filled in only on full success.
                result.PlainSize = plainSize
                result.PlainSha256 = plainHex
            End Using
        End Using
        Return "ok"
    End Function

    ''' <summary>
    ''' Delegates to TryFromHex with TagLength (32) and keeps only the success flag; the decoded
    ''' bytes are discarded.
    ''' </summary>
    Private Shared Function IsHex64(text As String) As Boolean
        Dim d() As Byte = Nothing
        Return VelratoOfflineCrypto.TryFromHex(text, TagLength, d)
    End Function

    ''' <summary>
    ''' Shared by SignManifest before signing and ReadManifest after parsing, so both sides enforce
    ''' the same value rules.
    ''' </summary>
    Private Shared Function IsValidManifest(m As SilaBranchSnapshotManifest) As Boolean
        If m Is Nothing OrElse m.Version <> 1 Then Return False
        If Not IsHex64(m.MailboxId) OrElse Not IsHex64(m.PlainSha256) OrElse Not IsHex64(m.CipherSha256) Then Return False
        If m.ProgramVersion Is Nothing OrElse m.SqlMajor < 0 OrElse m.PlainSize < 0 OrElse m.CipherSize < 0 Then Return False
        Dim cov As New HashSet(Of Guid)()
        ' Rejects null entries, negative sequence numbers, and a device key listed twice;
        ' HashSet.Add returning False marks the duplicate.
        For Each c In m.Coverage
            If c Is Nothing OrElse Not cov.Add(c.DeviceKey) OrElse c.SettledThroughSeq < 0 Then Return False
        Next
        Dim keyDevices As New HashSet(Of Guid)()
        For Each k In m.Keys
            ' Each device may hold one wrapped key, non-empty, at most 4096 characters, and
            ' decoding as non-empty base64.
            If k Is Nothing OrElse Not keyDevices.Add(k.DeviceKey) OrElse String.IsNullOrEmpty(k.Wrapped) OrElse k.Wrapped.Length > 4096 Then Return False
            Try
                If Convert.FromBase64String(k.Wrapped).Length = 0 Then Return False
            Catch ex As FormatException
                Return False
            End Try
        Next
        Return True
    End Function

    Private Shared Function FormatDate(value As DateTime) As String
        ' Local times are converted to UTC, while UTC and unspecified values are only relabelled
        ' as UTC without shifting the clock value.
        Return (If(value.Kind = DateTimeKind.Local, value.ToUniversalTime(), DateTime.SpecifyKind(value, DateTimeKind.Utc))) _
            .ToString(DateFormat, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function FormatGuid(value As Guid) As String
        ' Always 36 lower-case characters, the same length TryGetGuid requires.
        Return value.ToString("D", CultureInfo.InvariantCulture).ToLowerInvariant()
    End Function

    ' JSON قانونيّ للبيان عبر VelratoOfflineCanonicalJson.
    Private Shared Function ManifestJson(m As SilaBranchSnapshotManifest) As String
        ' Integers are stored as Long so they serialize as JSON integer tokens, which TryGetLong
        ' requires when reading back.
        Dim o As New JObject()
        o("version") = CLng(m.Version)
        o("snapshotId") = FormatGuid(m.SnapshotId)
        o("mailboxId") = m.MailboxId
        o("createdUtc") = FormatDate(m.CreatedUtc)
        o("backupFinishedUtc") = FormatDate(m.BackupFinishedUtc)
        o("sqlMajor") = CLng(m.SqlMajor)
        o("programVersion") = m.ProgramVersion
        o("plainSize") = m.PlainSize
        o("plainSha256") = m.PlainSha256
        o("cipherSize") = m.CipherSize
        o("cipherSha256") = m.CipherSha256
        Dim cov As New JArray()
        For Each c In m.Coverage
            Dim co As New JObject()
            co("deviceKey") = FormatGuid(c.DeviceKey)
            co("settledThroughSeq") = c.SettledThroughSeq
            cov.Add(co)
        Next
        o("coverage") = cov
        Dim ks As New JArray()
        For Each k In m.Keys
            Dim ko As New JObject()
            ko("deviceKey") = FormatGuid(k.DeviceKey)
            ko("wrapped") = k.Wrapped
            ks.Add(ko)
        Next
        o("keys") = ks
        ' The signature covers these exact bytes, so any change to field names or value formatting
        ' here breaks verification of manifests signed earlier.
        Return VelratoOfflineCanonicalJson.Write(o)
    End Function

    ''' <summary>البيان الموقّع: SILASNAP||00 01||jsonlen(4)||canonJson||MEND||siglen(4)||sig.</summary>
    Public Shared Function SignManifest(manifest As SilaBranchSnapshotManifest, companyPrivateKeyXml As String) As Byte()
        ' An invalid manifest throws instead of producing signed bytes.
        If Not IsValidManifest(manifest) Then Throw New VelratoOfflineCryptoException("manifest")
        Dim jsonBytes() As Byte = Encoding.UTF8.GetBytes(ManifestJson(manifest))
        Using ms As New MemoryStream()
            ms.Write(ManifestMagic, 0, 8)
            ms.WriteByte(0) : ms.WriteByte(1)
            Dim lenb() As Byte = VelratoOfflineCrypto.UInt32BE(CUInt(jsonBytes.Length))
            ms.Write(lenb, 0, 4)
            ms.Write(jsonBytes, 0, jsonBytes.Length)
            ' The signed hash covers magic, version, length and JSON only; the MEND marker,
            ' signature length and signature follow it unsigned.
            Dim headHash() As Byte = VelratoOfflineCrypto.Sha256Bytes(ms.ToArray())
            Dim sig() As Byte = VelratoOfflineCrypto.Sign(headHash, companyPrivateKeyXml)
            ' For 300 bytes of JSON and a 256-byte signature the output is 14 + 300 + 4 + 4 + 256
            ' = 578 bytes.
            ms.Write(ManifestEnd, 0, 4)
            Dim siglen() As Byte = VelratoOfflineCrypto.UInt32BE(CUInt(sig.Length))
            ms.Write(siglen, 0, 4)
            ms.Write(sig, 0, sig.Length)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>تفكيك البيان الموقّع، والتحقق من توقيع الشركة، ثم تحليله وفحص قيمه.</summary>
    Public Shared Function ReadManifest(bytes() As Byte, companyPublicKeyXml As String) As SilaBranchSnapshotManifestRead
        Dim res As New SilaBranchSnapshotManifestRead()
        Try
            ' 22 bytes is the 14-byte header plus MEND and the signature length with no JSON or
            ' signature, so anything shorter cannot be framed.
            If bytes Is Nothing OrElse bytes.Length < 22 Then Return res
            For i As Integer = 0 To 7
                If bytes(i) <> ManifestMagic(i) Then Return res
            Next
            If bytes(8) <> 0 OrElse bytes(9) <> 1 Then Return res
            ' A bad magic or version above leaves the default status, while bad framing from here
            ' on is reported as "file_altered".
            Dim jsonlen As Long = VelratoOfflineCrypto.ReadUInt32BE(bytes, 10)
            If jsonlen <= 0 OrElse jsonlen > MaxManifestJson Then
                res.Status = "file_altered"
                Return res
            End If
            ' aend is the end of the signed head; MEND starts there and the signature length
            ' follows four bytes later.
            Dim aend As Long = CipherHeaderLength + jsonlen
            If bytes.Length < aend + 4 + 4 Then
                res.Status = "file_altered"
                Return res
            End If
            For i As Integer = 0 To 3
                If bytes(CInt(aend) + i) <> ManifestEnd(i) Then
                    res.Status = "file_altered"
                    Return res
                End If
            Next
            Dim siglen As Long = VelratoOfflineCrypto.ReadUInt32BE(bytes, CInt(aend) + 4)
            ' The length must match exactly: for jsonlen 300 and siglen 256 the array must be 14 +
            ' 300 + 8 + 256 = 578 bytes, so trailing bytes are rejected.
            If siglen <= 0 OrElse siglen > 1024 OrElse aend + 8 + siglen <> bytes.Length Then
                res.Status = "file_altered"
                Return res
            End If
            Dim head(CInt(aend) - 1) As Byte
            Buffer.BlockCopy(bytes, 0, head, 0, CInt(aend))
            Dim sig(CInt(siglen) - 1) As Byte
            Buffer.BlockCopy(bytes, CInt(aend) + 8, sig, 0, CInt(siglen))
            ' The signature is checked before the JSON is parsed, so unsigned content never
            ' reaches the parser.
            If Not VelratoOfflineCrypto.Verify(VelratoOfflineCrypto.Sha256Bytes(head), sig, companyPublicKeyXml) Then
                res.Status = "file_altered"
                Return res
            End If
            ' jsonlen مُتحقَّقٌ ضمن [1..1048576] سالفاً.
            Dim m As SilaBranchSnapshotManifest = ParseManifest(Encoding.UTF8.GetString(bytes, CipherHeaderLength, CInt(jsonlen)))
            ' A signed but unparseable or invalid manifest returns without setting Manifest.
            If m Is Nothing OrElse Not IsValidManifest(m) Then Return res
            res.Manifest = m
            res.Status = "ok"
            Return res
        Catch
            ' Any unexpected exception yields "bad_format" with no manifest.
            res.Manifest = Nothing
            res.Status = "bad_format"
            Return res
        End Try
    End Function

    ' حرّاسٌ لنوع القيمة قبل قراءتها.
    Private Shared Function GetString(o As JObject, name As String) As String
        ' Only genuine JSON strings are accepted; numbers or booleans are not converted to text.
        Dim t As JToken = o(name)
        If t Is Nothing OrElse t.Type <> JTokenType.String Then Return Nothing
        Return t.Value(Of String)()
    End Function

    Private Shared Function TryGetLong(o As JObject, name As String, ByRef value As Long) As Boolean
        Dim t As JToken = o(name)
        ' Only integer tokens pass, so 1.0 or "1" is rejected; a value beyond the Long range is
        ' caught as an OverflowException and returns False.
        If t Is Nothing OrElse t.Type <> JTokenType.Integer Then Return False
        Try
            value = t.Value(Of Long)()
            Return True
        Catch ex As OverflowException
            Return False
        End Try
    End Function

    Private Shared Function TryGetDate(o As JObject, name As String, ByRef value As DateTime) As Boolean
        Dim s As String = GetString(o, name)
        If s Is Nothing Then Return False
        ' AssumeUniversal with AdjustToUniversal makes the parsed value UTC, matching the 'Z'
        ' suffix written by FormatDate.
        Return DateTime.TryParseExact(s, DateFormat, CultureInfo.InvariantCulture,
                                      DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal,
                                      value)
    End Function

    Private Shared Function TryGetGuid(o As JObject, name As String, ByRef value As Guid) As Boolean
        Dim s As String = GetString(o, name)
        ' The length check and "D" format together accept only the hyphenated 36-character form
        ' that FormatGuid writes.
        If s Is Nothing OrElse s.Length <> 36 Then Return False
        Return Guid.TryParseExact(s, "D", value)
    End Function

    Private Shared Function ParseManifest(json As String) As SilaBranchSnapshotManifest
        Try
            Dim o As JObject
            Using jr As New JsonTextReader(New StringReader(json))
                ' Without this the reader would turn date-looking strings into date tokens, and
                ' GetString would then reject createdUtc and backupFinishedUtc.
                jr.DateParseHandling = DateParseHandling.None
                jr.MaxDepth = 16
                ' Duplicate property names raise an error, caught below, so a field cannot appear
                ' twice with different values.
                Dim token As JToken = JToken.Load(jr, New JsonLoadSettings() With {.DuplicatePropertyNameHandling = DuplicatePropertyNameHandling.Error})
                ' Any further content after the first JSON value makes the whole text invalid.
                If jr.Read() Then Return Nothing
                o = TryCast(token, JObject)
            End Using
            If o Is Nothing Then Return Nothing
            Dim m As New SilaBranchSnapshotManifest()
            Dim v As Long
            ' Only version 1 is understood; any other value or a non-integer rejects the manifest.
            If Not TryGetLong(o, "version", v) OrElse v <> 1 Then Return Nothing
            m.Version = 1
            If Not TryGetGuid(o, "snapshotId", m.SnapshotId) Then Return Nothing
            ' Missing or non-string hash, mailbox and program-version fields stay Nothing here and
            ' are rejected by IsValidManifest afterwards.
            m.MailboxId = GetString(o, "mailboxId")
            If Not TryGetDate(o, "createdUtc", m.CreatedUtc) OrElse Not TryGetDate(o, "backupFinishedUtc", m.BackupFinishedUtc) Then Return Nothing
            If Not TryGetLong(o, "sqlMajor", v) OrElse v < 0 OrElse v > Integer.MaxValue Then Return Nothing
            m.SqlMajor = CInt(v)
            m.ProgramVersion = GetString(o, "programVersion")
            ' Negative sizes pass here and are rejected by IsValidManifest.
            If Not TryGetLong(o, "plainSize", m.PlainSize) OrElse Not TryGetLong(o, "cipherSize", m.CipherSize) Then Return Nothing
            m.PlainSha256 = GetString(o, "plainSha256")
            m.CipherSha256 = GetString(o, "cipherSha256")
            Dim cov As JArray = TryCast(o("coverage"), JArray)
            Dim ks As JArray = TryCast(o("keys"), JArray)
            ' Both arrays must be present, though either may be empty; properties not read here
            ' are ignored.
            If cov Is Nothing OrElse ks Is Nothing Then Return Nothing
            For Each t In cov
                Dim co As JObject = TryCast(t, JObject)
                If co Is Nothing Then Return Nothing
                Dim c As New SilaBranchSnapshotCoverage()
                If Not TryGetGuid(co, "deviceKey", c.DeviceKey) OrElse Not TryGetLong(co, "settledThroughSeq", c.SettledThroughSeq) Then Return Nothing
                m.Coverage.Add(c)
            Next
            For Each t In ks
                Dim ko As JObject = TryCast(t, JObject)
                If ko Is Nothing Then Return Nothing
                Dim k As New SilaBranchSnapshotKey()
                If Not TryGetGuid(ko, "deviceKey", k.DeviceKey) Then Return Nothing
                k.Wrapped = GetString(ko, "wrapped")
                ' A key entry without a string wrapped value invalidates the whole manifest.
                If k.Wrapped Is Nothing Then Return Nothing
                m.Keys.Add(k)
            Next
            Return m
        Catch
            Return Nothing
        End Try
    End Function
End Class
