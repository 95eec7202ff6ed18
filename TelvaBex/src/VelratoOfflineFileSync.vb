' Moves a device's queued entries to another machine as a single file and submits them there.
' Export reads entries from a VelratoOfflineStore and writes a header, one framed record per entry
' and a trailer, hashing the header and records as it goes. Import and ImportAsService read such a
' file in two passes. The first pass checks the framing, notes where each body lies and recomputes
' the SHA-256. The trailer is then checked with the registered device's sign key, decrypted with
' the company private key and compared with that digest. Only then does a second pass verify each
' record and submit it through VelratoOfflineSync, so a file whose digest does not match submits
' nothing.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Offline transfer over files for a device that cannot reach the
''' company network at record time.  The device QUEUES normally in
''' <see cref="VelratoOfflineStore"/> and exports a contiguous range of its
''' own sealed entries to one <b><c>.silasync</c></b> file.  When the
''' file reaches the company, the import runs in the desktop
''' (user-gated) or in the service (mailbox relay).  Every entry is
''' submitted through <see cref="VelratoOfflineSync"/>, so re-importing the
''' very same file only reports the entries as already received.
''' The file body is covered by ONE SHA-256 over header and records;
''' that digest travels in a trailer entry that is signed with the
''' device's sign key and encrypted for the company key.
''' TRUST BOUNDARY: the file content is untrusted: the parser is
''' length-bounded and the caller's file name never influences a path.
''' </summary>
Public NotInheritable Class VelratoOfflineFileSync

    Public Const Extension As String = ".silasync"
    ''' <summary>
    ''' ParseHeader reads bytes 8 and 9 as a big-endian number and refuses any value but this one.
    ''' BuildHeader writes those two bytes as 0 and 1 directly, not from this constant.
    ''' </summary>
    Public Const FormatVersion As Integer = 1
    ''' <summary><c>SILASYNC</c>(8) + version(2) + flags(1) +
    ''' reserved(1) + companyKeyId(32) + deviceKey(16) + codeLen(1) +
    ''' code(3) + firstSeq(8) + lastSeq(8) + count(4) + createdUtc(8).
    ''' Flags and reserved must be 0 for the current format.</summary>
    Public Const HeaderLength As Integer = 92
    ''' <summary>Per record: <c>[voided(1)][seq(8)][envLen(4)]</c> then
    ''' <c>envLen</c> bytes of the SAME <c>.sof</c> envelope the local
    ''' queue stores.  Only bit 0 of the flags byte (voided) may be set.</summary>
    Public Const RecordHeaderLength As Integer = 13
    ''' <summary><c>SEND</c>(4) + count(4) + trailerLen(4), followed by the
    ''' signed trailer envelope.</summary>
    Public Const TrailerHeaderLength As Integer = 12
    ''' <summary>Builder kind of the SIGNED trailer entry.</summary>
    Public Const TrailerKind As String = "desktop.filesync.trailer"
    Public Const DefaultMaxFileBytes As Long = 536870912L
    ''' <summary>
    ''' Export clamps the requested MaxEntries into 1 to this value. The import side checks against
    ''' its own options instead.
    ''' </summary>
    Public Const DefaultMaxEntries As Integer = 50000
    ''' <summary>
    ''' Export fails the whole file with entry_too_large when a single exported envelope exceeds
    ''' this many bytes (4 MiB).
    ''' </summary>
    Public Const DefaultMaxEntryBytes As Integer = 4194304
    ''' <summary>
    ''' Actor number recorded for service imports. WriteAudit compares against it to tell a mailbox
    ''' import from a user import.
    ''' </summary>
    Friend Const MailboxActorNo As Long = -2L

    ''' <summary>
    ''' Both magics are compared byte by byte on import: the eight file bytes in ParseHeader and the
    ''' four trailer bytes in ImportStream.
    ''' </summary>
    Private Shared ReadOnly FileMagic As Byte() = Encoding.ASCII.GetBytes("SILASYNC")
    Private Shared ReadOnly TrailerMagic As Byte() = Encoding.ASCII.GetBytes("SEND")
    ''' <summary>
    ''' No byte-order mark, and throwOnInvalidBytes is set. Malformed UTF-8 in a decrypted trailer
    ''' therefore throws and ends as bad_trailer, rather than being patched with replacement
    ''' characters.
    ''' </summary>
    Private Shared ReadOnly StrictUtf8 As New UTF8Encoding(False, True)

    ''' <summary>
    ''' Private constructor: every member is Shared and the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>sha256 of the company PUBLIC key text, stored in the
    ''' header so the parser tells a wrong-company file apart.</summary>
    Public Shared Function CompanyKeyId(companyPublicKey As String) As Byte()
        ' A null key hashes the same as an empty string. Export writes the 32-byte result at
        ' header offset 12, and the import compares it in fixed time with the hash of the stored
        ' public key. Any difference in the key text, whitespace included, yields wrong_company.
        Return VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(If(companyPublicKey, String.Empty)))
    End Function

    '-------------------------------------------------------------------
    '  EXPORT
    '-------------------------------------------------------------------

    ''' <summary>Exports the contiguous range of this device's sealed
    ''' entries to one file.  Filter: <paramref name="options"/>.SinceSeq
    ''' (entries from that seq on; otherwise every entry not yet done) and
    ''' MaxEntries (truncates, Truncated=True, NextSeq tells the next call).
    ''' The body is written to a .tmp sibling and then moved or replaced
    ''' onto the target name.</summary>
    Public Shared Function Export(store As VelratoOfflineStore, targetFolder As String, Optional options As VelratoOfflineFileExportOptions = Nothing) As SilaOfflineFileExportResult
        Dim result As New SilaOfflineFileExportResult
        Dim opts As VelratoOfflineFileExportOptions = (If(options, New VelratoOfflineFileExportOptions))
        ' tmp holds the temporary path until the rename succeeds. The Finally block deletes
        ' whatever file it still names, so it is reset to Nothing right after the move.
        Dim tmp As String = Nothing
        Try
            If store Is Nothing OrElse Not store.IsProvisioned Then
                result.Status = "not_provisioned"
                Return result
            End If
            If String.IsNullOrWhiteSpace(targetFolder) OrElse
               Not Directory.Exists(targetFolder) Then
                result.Status = "folder_missing"
                Return result
            End If
            Dim dev As SilaOfflineDeviceInfo = store.Device
            Dim refs As New List(Of SilaOfflineStateInfo)
            ' The requested limit is clamped to 1..DefaultMaxEntries; for example 0 becomes 1 and
            ' 100000 becomes 50000.
            Dim maxEntries As Integer = Math.Max(1, Math.Min(opts.MaxEntries, DefaultMaxEntries))
            For Each rq As SilaOfflineStateInfo In store.ListStates()
                ' With SinceSeq above 0, every state from that seq on is taken, done or not;
                ' otherwise every state not marked done is taken. The selected seqs need not be
                ' consecutive, and the import accepts gaps as long as the header range is wide
                ' enough.
                If (If(opts.SinceSeq > 0, rq.Seq >= opts.SinceSeq, rq.State <> "done")) Then
                    ' The first eligible state past the limit ends the scan. With a limit of 2 and
                    ' eligible seqs 5, 6 and 9, the file holds 5 and 6, Truncated is set, and
                    ' NextSeq is 9 for the next call's SinceSeq.
                    If refs.Count >= maxEntries Then
                        result.Truncated = True
                        result.NextSeq = rq.Seq
                        Exit For
                    End If
                    refs.Add(rq)
                End If
            Next
            If refs.Count = 0 Then
                result.Status = "empty"
                Return result
            End If
            ' First and last are taken from list positions, so they are the lowest and highest seq
            ' only when ListStates returns states in ascending seq order. The import refuses
            ' records whose seqs are not strictly increasing.
            Dim firstSeq As Long = refs(0).Seq
            Dim lastSeq As Long = refs(refs.Count - 1).Seq
            Dim createdUtc As DateTime = If(opts.Clock Is Nothing,
                                            DateTime.UtcNow, opts.Clock.Invoke())
            ' For device code 07 and seqs 5 to 9 the name is VelratoOffline-07-5-9.silasync.
            ' Exporting the same range again targets the same name and replaces the earlier file.
            Dim finalPath As String = Path.Combine(targetFolder,
                                                   "VelratoOffline-" & dev.DeviceCode &
                                                   "-" & firstSeq.ToString(CultureInfo.InvariantCulture) &
                                                   "-" & lastSeq.ToString(CultureInfo.InvariantCulture) & Extension)
            ' Eight random hex characters keep concurrent exports of the same range from colliding
            ' on the temporary name.
            tmp = finalPath & "." & Guid.NewGuid().ToString("N").Substring(0, 8) & ".tmp"

            ' Guid.Parse throws on a malformed device key, and that ends in the general handler as
            ' status failed.
            Dim header As Byte() = BuildHeader(CompanyKeyId(dev.CompanyPublicKey),
                                               Guid.Parse(dev.DeviceKey), dev.DeviceCode,
                                               firstSeq, lastSeq, refs.Count,
                                               createdUtc)
            Dim written As Long = 0
            Using sha As SHA256 = SHA256.Create()
                ' CreateNew refuses an existing temporary file. WriteThrough, together with
                ' Flush(True) below, pushes the bytes to disk before the rename makes the file
                ' visible under its final name.
                Using fs As New FileStream(tmp, FileMode.CreateNew, FileAccess.Write,
                                           FileShare.Read, 65536, FileOptions.WriteThrough)
                    FaultPoint(opts, "export.begin")
                    ' Only header and record bytes go through WriteHashed. The trailer frame
                    ' written later lies outside the digest it carries, and the importer hashes
                    ' the same span.
                    WriteHashed(fs, sha, header, header.Length)
                    written += header.Length
                    For Each rq As SilaOfflineStateInfo In refs
                        Dim stored As SilaOfflineStoredEntry = store.ReadEntry(rq.Seq)
                        If stored Is Nothing Then Throw New InvalidDataException("entry_unreadable")
                        ' Each record wraps one entry in the same envelope format the store
                        ' exports, so the importer can open it with
                        ' VelratoOfflineStore.ReadEnvelope.
                        Dim sof As Byte() = store.Export(New SilaOfflineEntry() {stored.Entry})
                        If sof.Length > DefaultMaxEntryBytes Then Throw New InvalidDataException("entry_too_large")
                        Dim rh As Byte() = New Byte(RecordHeaderLength - 1) {}
                        ' Record header: byte 0 is 1 for a voided entry, bytes 1-8 hold the seq
                        ' big-endian and bytes 9-12 the envelope length. For seq 5 and a 300-byte
                        ' envelope that is 00, then 00 00 00 00 00 00 00 05, then 00 00 01 2C.
                        rh(0) = CByte(If(stored.State.Voided, 1, 0))
                        Buffer.BlockCopy(VelratoOfflineCrypto.UInt64BE(CULng(stored.Entry.Seq)), 0, rh, 1, 8)
                        Buffer.BlockCopy(VelratoOfflineCrypto.UInt32BE(CUInt(sof.Length)), 0, rh, 9, 4)
                        WriteHashed(fs, sha, rh, rh.Length)
                        WriteHashed(fs, sha, sof, sof.Length)
                        written += rh.Length + sof.Length
                        FaultPoint(opts, "export.record")
                    Next
                    ' Finalizing with an empty block closes the running hash over everything
                    ' passed to TransformBlock; sha.Hash is only available after this call.
                    sha.TransformFinalBlock(New Byte() {}, 0, 0)
                    Dim digestHex As String = VelratoOfflineCrypto.ToHex(sha.Hash)
                    '  The trailer carries the digest of header + records and
                    '  is sealed like any other entry of this device.
                    Dim trailerSof As Byte() = store.Export(New SilaOfflineEntry() {
                        BuildTrailerEntry(dev.DeviceCode, refs.Count, firstSeq, lastSeq, digestHex, createdUtc)})
                    Dim th As Byte() = New Byte(TrailerHeaderLength - 1) {}
                    Buffer.BlockCopy(TrailerMagic, 0, th, 0, 4)
                    ' The trailer frame repeats the record count, and the importer must find it
                    ' equal to the header count before it reads the trailer envelope.
                    Buffer.BlockCopy(VelratoOfflineCrypto.UInt32BE(CUInt(refs.Count)), 0, th, 4, 4)
                    Buffer.BlockCopy(VelratoOfflineCrypto.UInt32BE(CUInt(trailerSof.Length)), 0, th, 8, 4)
                    fs.Write(th, 0, th.Length)
                    fs.Write(trailerSof, 0, trailerSof.Length)
                    written += th.Length + trailerSof.Length
                    FaultPoint(opts, "export.beforeflush")
                    fs.Flush(True)
                End Using
            End Using
            FaultPoint(opts, "export.beforerename")
            ' File.Replace needs an existing target and File.Move fails on one, so the branch
            ' picks the call that fits. Passing Nothing keeps no backup copy.
            If File.Exists(finalPath) Then
                File.Replace(tmp, finalPath, Nothing)
            Else
                File.Move(tmp, finalPath)
            End If
            ' Clearing tmp here stops the Finally block from deleting a file that has already been
            ' renamed.
            tmp = Nothing
            result.FilePath = finalPath
            result.Count = refs.Count
            result.FirstSeq = firstSeq
            result.LastSeq = lastSeq
            result.Bytes = written
        Catch ioEx As Exception When TypeOf ioEx Is IOException OrElse
                                       TypeOf ioEx Is UnauthorizedAccessException
            result.Status = "io_error"
            result.Message = ioEx.GetType().Name
            result.FilePath = String.Empty
        Catch ex As Exception
            result.Status = "failed"
            result.Message = ex.GetType().Name &
                             If(TypeOf ex Is InvalidDataException, ":" & ex.Message, String.Empty)
            result.FilePath = String.Empty
        Finally
            ' Cleanup errors are swallowed so they cannot replace the status already set.
            If tmp IsNot Nothing Then
                Try
                    File.Delete(tmp)
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                End Try
            End If
        End Try
        Return result
    End Function

    ''' <summary>Test hook: fault injection in the export body (name =
    ''' "export.begin"/"export.record"/"export.beforeflush"/"export.beforerename").</summary>
    Private Shared Sub FaultPoint(opts As VelratoOfflineFileExportOptions, name As String)
        ' Does nothing unless a test supplies Fault. An exception thrown from the hook goes
        ' through the same handlers as a real failure, and the temporary file is deleted.
        If opts.Fault IsNot Nothing Then opts.Fault.Invoke(name)
    End Sub

    ''' <summary>
    ''' Keeps the file bytes and the digest in step: each block written is fed to the hash in the
    ''' same order. The output buffer is Nothing because only the digest is needed.
    ''' </summary>
    Private Shared Sub WriteHashed(fs As Stream, sha As SHA256, data As Byte(), count As Integer)
        fs.Write(data, 0, count)
        sha.TransformBlock(data, 0, count, Nothing, 0)
    End Sub

    ''' <summary>
    ''' Works from the 32-digit N text of the Guid, so the 16 bytes follow the printed digit order,
    ''' not the mixed byte order of Guid.ToByteArray. ParseHeader reverses this by hex-encoding the
    ''' bytes and parsing them with format N.
    ''' </summary>
    Private Shared Function GuidRawBytes(value As Guid) As Byte()
        Dim raw As Byte() = Nothing
        If Not VelratoOfflineCrypto.TryFromHex(value.ToString("N"), 16, raw) Then
            Throw New InvalidDataException("guid")
        End If
        Return raw
    End Function

    ''' <summary>
    ''' Offsets: 0 magic, 8-9 version, 10 flags, 11 reserved, 12-43 company key id, 44-59 device
    ''' key, 60 code length, 61-63 code, 64-71 first seq, 72-79 last seq, 80-83 count, 84-91
    ''' creation seconds. All numbers are big-endian.
    ''' </summary>
    Private Shared Function BuildHeader(companyKeyId As Byte(), deviceKey As Guid, deviceCode As String,
                                        firstSeq As Long, lastSeq As Long, count As Integer,
                                        createdUtc As DateTime) As Byte()
        Dim h As Byte() = New Byte(HeaderLength - 1) {}
        Buffer.BlockCopy(FileMagic, 0, h, 0, 8)
        ' Bytes 8 and 9 form version 1. Bytes 10 and 11 stay zero from the new array, as
        ' ParseHeader requires.
        h(8) = 0
        h(9) = 1
        ' TrailerHeaderLength is 12, which equals the header offset of the company key id.
        Buffer.BlockCopy(companyKeyId, 0, h, TrailerHeaderLength, 32)
        Buffer.BlockCopy(GuidRawBytes(deviceKey), 0, h, 44, 16)
        ' Each code character is stored as one byte, and unused code bytes stay zero. Code 07
        ' gives length 2, then bytes 48, 55, 0: the zero padding ParseHeader demands.
        h(60) = CByte(deviceCode.Length)
        Dim seconds As Long
        For i As Integer = 0 To deviceCode.Length - 1
            h(61 + i) = CByte(AscW(deviceCode(i)))
        Next
        Buffer.BlockCopy(VelratoOfflineCrypto.UInt64BE(CULng(firstSeq)), 0, h, 64, 8)
        Buffer.BlockCopy(VelratoOfflineCrypto.UInt64BE(CULng(lastSeq)), 0, h, 72, 8)
        Buffer.BlockCopy(VelratoOfflineCrypto.UInt32BE(CUInt(count)), 0, h, 80, 4)
        ' Whole seconds since the Unix epoch. A time before 1970 is written as 0.
        seconds = CLng((createdUtc.ToUniversalTime() - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
        Buffer.BlockCopy(VelratoOfflineCrypto.UInt64BE(CULng(Math.Max(0L, seconds))), 0, h, 84, 8)
        Return h
    End Function

    Private Shared Function BuildTrailerEntry(deviceCode As String, count As Integer, first As Long, last As Long,
                                              digestHex As String, createdUtc As DateTime) As SilaOfflineEntry
        ' The trailer is built as an ordinary entry so store.Export can wrap it like any record.
        ' Seq and Ref come from the count, not from a queue seq, the seal fields are zero and the
        ' signature is empty. On import, CheckTrailer reads only its kind, device and payload.
        Dim facts As New JObject()
        facts("count") = New JValue(CLng(count))
        facts("first") = New JValue(first)
        facts("last") = New JValue(last)
        facts("sha256") = New JValue(digestHex)
        facts("v") = New JValue(1L)
        ' Canonical JSON of count, first, last, sha256 and v. CheckTrailer parses it back and
        ' compares each fact with the header and the recomputed digest.
        Dim payload As String = VelratoOfflineCanonicalJson.Write(facts)
        Dim captured As DateTime = SilaOfflineSeal.TruncateToSecond(createdUtc)
        Dim entry As New SilaOfflineEntry() With {
            .Version = 1, .Seq = count,
            .Ref = count.ToString(CultureInfo.InvariantCulture) & "-" & deviceCode,
            .Device = deviceCode, .Kind = TrailerKind}
        entry.RequestId = Guid.Empty.ToString("D")
        entry.UserNo = 0
        entry.BranchId = 0
        entry.CapturedUtc = captured
        ' LocalDate is taken from the truncated UTC time, not from local time.
        entry.LocalDate = captured.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        entry.Payload = payload
        entry.PayloadHash = VelratoOfflineCanonicalJson.PayloadHashSql(payload)
        entry.PrevSeal = SilaOfflineSeal.ZeroSeal
        entry.Seal = SilaOfflineSeal.ZeroSeal
        entry.Signature = String.Empty
        entry.App = "filesync"
        Return entry
    End Function

    '-------------------------------------------------------------------
    '  IMPORT
    '-------------------------------------------------------------------

    Private Shared Function Refuse(result As SilaOfflineFileImportResult, code As String) As SilaOfflineFileImportResult
        ' Returns the same result object so callers can refuse in a single Return statement.
        ' Fields set earlier, such as FileName or DeviceCode, are kept.
        result.Status = "refused"
        result.Code = code
        Return result
    End Function

    ''' <summary>Imports a <c>.silasync</c> file on behalf of a desktop
    ''' user who may manage the sync center.</summary>
    Public Shared Function Import(connectionString As String, filePath As String,
                                  actorUserNo As Long,
                                  Optional options As SilaOfflineFileImportOptions = Nothing) As SilaOfflineFileImportResult
        ' Passes options through unchanged. ImportCore substitutes defaults for Nothing, so a
        ' desktop import with no options keeps the default ProcessAfter.
        Return ImportCore(connectionString, filePath, actorUserNo, options, False)
    End Function

    ''' <summary>Service import (mailbox relay): no user in the service,
    ''' the import runs as the mailbox actor.</summary>
    Friend Shared Function ImportAsService(connectionString As String, filePath As String,
                                           Optional options As SilaOfflineFileImportOptions = Nothing) As SilaOfflineFileImportResult
        ' Only when no options are given does the service import default to ProcessAfter False;
        ' explicit options are used as they are.
        Dim opts As SilaOfflineFileImportOptions = If(options, New SilaOfflineFileImportOptions() With {.ProcessAfter = False})
        Return ImportCore(connectionString, filePath, MailboxActorNo, opts, True)
    End Function

    Private Shared Function ImportCore(connectionString As String, filePath As String,
                                       actorUserNo As Long,
                                       options As SilaOfflineFileImportOptions,
                                       asService As Boolean) As SilaOfflineFileImportResult
        Dim result As New SilaOfflineFileImportResult
        Dim opts As SilaOfflineFileImportOptions = (If(options, New SilaOfflineFileImportOptions))
        Try
            ' FileName is set first so even the earliest refusal reports which file was rejected.
            result.FileName = SafeFileName(filePath)
            ' The user gate runs only for desktop imports: the actor must be known and allowed to
            ' manage the sync center. Service imports skip both checks.
            If Not asService Then
                If Not SilaOfflineActor.IsKnownActor(actorUserNo) Then
                    Return Refuse(result, "not_allowed")
                End If
                Dim gate As New SilaWebSyncCenterService(connectionString, actorUserNo)
                If Not gate.CanManage() Then Return Refuse(result, "not_allowed")
            End If
            If String.IsNullOrWhiteSpace(filePath) OrElse Not File.Exists(filePath) Then
                Return Refuse(result, "file_missing")
            End If
            Dim size As Long = New FileInfo(filePath).Length
            ' Math.Max turns a zero or negative limit into 1 byte, which refuses any real file.
            ' The smallest file that passes the next check is 104 bytes: header plus trailer
            ' frame.
            If size > Math.Max(1L, opts.MaxFileBytes) Then Return Refuse(result, "file_too_large")
            If size < (HeaderLength + TrailerHeaderLength) Then
                Return Refuse(result, "file_truncated")
            End If
            ' Opened read-only with FileShare.Read, so while it is held other openers can only
            ' read. Using disposes the stream even though ImportStream's result is returned from
            ' inside.
            Using fs As FileStream = New FileStream(filePath, FileMode.Open, FileAccess.Read,
                                                    FileShare.Read, 65536, FileOptions.SequentialScan)
                Return ImportStream(connectionString, fs, size, actorUserNo, opts, result)
            End Using
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            result.Status = "refused"
            result.Code = "file_unreadable"
            Return result
        Catch ex As OperationCanceledException
            '  Entries already submitted stay; a later import reports them
            '  as already received.
            result.Status = If((result.Accepted + result.AlreadyReceived + result.Failed) > 0, "stopped", "refused")
            result.Code = "cancelled"
            Return result
        Catch ex As SqlException
            result.Status = If((result.Accepted + result.AlreadyReceived + result.Failed) > 0, "stopped", "refused")
            result.Code = "transport"
            Return result
        Catch ex As Exception
            result.Status = If((result.Accepted + result.AlreadyReceived + result.Failed) > 0, "stopped", "refused")
            result.Code = "import_failed"
            Return result
        End Try
    End Function

    '  Caller supplied names may not influence any path: only the bare
    '  file name, cut to 120 characters, goes into result and audit.
    Private Shared Function SafeFileName(filePath As String) As String
        Try
            ' Path.GetFileName may reject the path text with an ArgumentException. The name is
            ' then reported as empty instead of failing the import.
            Dim nm As String = Path.GetFileName(If(filePath, String.Empty))
            If nm.Length > 120 Then nm = nm.Substring(0, 120)
            Return nm
        Catch ex As ArgumentException
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Stream.Read may return fewer bytes than asked, so the loop continues until count bytes are
    ''' in buffer. A read of 0 means end of file and yields False, with buffer partly filled.
    ''' </summary>
    Private Shared Function ReadExact(s As Stream, buffer As Byte(), count As Integer) As Boolean
        Dim already As Integer = 0
        While already < count
            Dim n As Integer = s.Read(buffer, already, count - already)
            If n <= 0 Then Return False
            already += n
        End While
        Return True
    End Function

    ''' <summary>
    ''' Big-endian 8-byte read. Values with the top bit set do not fit a Long and come back as -1,
    ''' so the callers' checks (seq below 1, time below 0) reject them. Bytes 00..00 05 read as 5.
    ''' </summary>
    Private Shared Function ReadU64(data As Byte(), offset As Integer) As Long
        Dim v As ULong = 0UL
        For k As Integer = 0 To 7
            v = (v << 8) Or data(offset + k)
        Next
        Return If(v > Long.MaxValue, -1L, CLng(v))
    End Function

    ''' <summary>
    ''' Formats a registered device number as header code text: 7 gives 07, 42 gives 42 and 123
    ''' gives 123. ParseHeader admits only two or three digits, so a number above 999 can never
    ''' match.
    ''' </summary>
    Private Shared Function CodeText(code As Integer) As String
        Return If(code >= 100, code.ToString(CultureInfo.InvariantCulture), code.ToString("00", CultureInfo.InvariantCulture))
    End Function

    Private Shared Function ParseHeader(h As Byte(), opts As SilaOfflineFileImportOptions, ByRef parsed As FileHeader) As String
        ' Returns an empty string on success and a refusal code otherwise, and parsed is set only
        ' on success. Fields are checked roughly in byte order, so the first broken field decides
        ' the code.
        parsed = Nothing
        For i As Integer = 0 To 7
            If h(i) <> FileMagic(i) Then Return "bad_magic"
        Next
        Dim version As Integer = (CInt(h(8)) << 8) Or h(9)
        If version <> FormatVersion Then Return "bad_version"
        If h(10) <> 0 OrElse h(11) <> 0 Then Return "bad_header"  '  flags/reserved must be 0
        ' Code length must be 2 or 3, to fit the three-byte field.
        Dim codeLen As Integer = h(60)
        If codeLen < 2 OrElse codeLen > 3 Then Return "bad_header"
        '  The padded code field must be bounded: codeLen digits + zero padding.
        Dim codeSb As New StringBuilder
        For i As Integer = 0 To 2
            Dim c As Byte = h(61 + i)
            If i < codeLen Then
                If c < 48US OrElse c > 57US Then Return "bad_header"
                codeSb.Append(ChrW(c))
            ElseIf c <> 0 Then
                Return "bad_header"
            End If
        Next
        Dim code As String = codeSb.ToString()
        If Not SilaOfflineSeal.IsValidDeviceCode(code) Then Return "bad_header"
        ' The count is an unsigned 32-bit value held in a Long, so it compares against the limits
        ' without overflow before the CInt below.
        Dim count As Long = VelratoOfflineCrypto.ReadUInt32BE(h, 80)
        ' A count above the option's limit (at least 1) is refused before any record is read; a
        ' count of 0 is bad_header.
        If count > Math.Max(1, opts.MaxEntries) Then Return "too_many_entries"
        If count < 1 Then Return "bad_header"
        Dim firstSeq As Long = ReadU64(h, 64)
        Dim lastSeq As Long = ReadU64(h, 72)
        ' Gaps are allowed, but the count must fit the range. First 5 and last 9 admit up to 5
        ' entries, so count 3 passes and count 6 is bad_header. lastSeq is also capped at
        ' Integer.MaxValue.
        If firstSeq < 1 OrElse lastSeq < firstSeq OrElse lastSeq > Integer.MaxValue OrElse
           (lastSeq - firstSeq + 1) < count Then
            Return "bad_header"
        End If
        ' Only the sign of the creation time is checked; its value is not used.
        If ReadU64(h, 84) < 0 Then Return "bad_header"
        Dim keyId As Byte() = New Byte(31) {}
        Buffer.BlockCopy(h, TrailerHeaderLength, keyId, 0, 32)
        Dim keyBytes As Byte() = New Byte(15) {}
        Buffer.BlockCopy(h, 44, keyBytes, 0, 16)
        Dim key As Guid
        ' Undoes GuidRawBytes: the hex text of the 16 bytes, parsed with format N, gives back the
        ' same Guid.
        If Not Guid.TryParseExact(VelratoOfflineCrypto.ToHex(keyBytes), "N", key) Then Return "bad_header"
        parsed = New FileHeader With {
            .CompanyKeyId = keyId, .DeviceKey = key, .DeviceCode = code,
            .FirstSeq = firstSeq, .LastSeq = lastSeq, .Count = CInt(count)}
        Return String.Empty
    End Function

    '  Shape of a SOF envelope: [SOF][schema 1][envLen u32][env][sigLen u16][sig].
    Private Shared Function TryUnpackSof(bytes As Byte(), ByRef envelope As Byte(),
                                         ByRef signature As Byte()) As Boolean
        ' Bytes 0-2 are the magic, byte 3 is schema 1 and bytes 4-7 the envelope length. The
        ' envelope starts at 8, followed by a two-byte signature length and the signature, which
        ' must end exactly at the array end. A 100-byte envelope and a 64-byte signature give
        ' sigOff 108 and a required length of 174.
        envelope = Nothing
        signature = Nothing
        If bytes Is Nothing OrElse bytes.Length < 11 OrElse
           bytes(0) <> &H53US OrElse bytes(1) <> &H4FUS OrElse
           bytes(2) <> &H46US OrElse bytes(3) <> 1 Then
            Return False
        End If
        Dim envLen As Long = VelratoOfflineCrypto.ReadUInt32BE(bytes, 4)
        ' envLen is a Long, so the sum cannot overflow before the length check, and 2 bytes must
        ' remain for the signature length.
        If envLen <= 0 OrElse (8 + envLen + 2) > bytes.Length Then Return False
        Dim sigOff As Integer = CInt(8 + envLen)
        Dim sigLen As Integer = (CInt(bytes(sigOff)) << 8) Or bytes(sigOff + 1)
        If sigLen <= 0 OrElse (sigOff + 2 + sigLen) <> bytes.Length Then Return False
        envelope = New Byte(CInt(envLen) - 1) {}
        Buffer.BlockCopy(bytes, 8, envelope, 0, CInt(envLen))
        signature = New Byte(sigLen - 1) {}
        Buffer.BlockCopy(bytes, sigOff + 2, signature, 0, sigLen)
        Return True
    End Function

    Private Shared Function ImportStream(connectionString As String, fs As FileStream,
                                         size As Long, actor As Long,
                                         opts As SilaOfflineFileImportOptions,
                                         result As SilaOfflineFileImportResult) As SilaOfflineFileImportResult
        ' Only the header is read before the first decision. Every refusal up to the device lookup
        ' comes from the file alone and touches no database.
        Dim headerBytes As Byte() = New Byte(HeaderLength - 1) {}
        If Not ReadExact(fs, headerBytes, HeaderLength) Then Return Refuse(result, "file_truncated")
        Dim hdr As FileHeader = Nothing
        Dim headerCode As String = ParseHeader(headerBytes, opts, hdr)
        If headerCode <> String.Empty Then Return Refuse(result, headerCode)
        result.DeviceCode = hdr.DeviceCode
        result.EntryCount = hdr.Count
        ' Records keep only seq, flag, position and length, so memory does not grow with entry
        ' size. Bodies are read again in the second pass.
        Dim records As New List(Of RecordRef)(hdr.Count)
        Dim trailerSof As Byte() = Nothing
        Dim digest As Byte() = Nothing

        '  First pass: framing of every record, hashing header + records.
        Using sha As SHA256 = SHA256.Create()
            sha.TransformBlock(headerBytes, 0, headerBytes.Length, Nothing, 0)
            Dim rh As Byte() = New Byte(RecordHeaderLength - 1) {}
            ' Bodies are hashed in 64 KiB chunks and not kept.
            Dim chunk As Byte() = New Byte(65535) {}
            Dim previousSeq As Long = 0
            For i As Integer = 0 To hdr.Count - 1
                opts.Token.ThrowIfCancellationRequested()
                ' Each declared length is checked against the bytes left in the file before
                ' reading. A frame claiming more than remains is refused as truncated rather than
                ' read past the end.
                If (size - fs.Position) < RecordHeaderLength Then Return Refuse(result, "file_truncated")
                If Not ReadExact(fs, rh, RecordHeaderLength) Then Return Refuse(result, "file_truncated")
                ' Only bit 0 (voided) may be set in the flag byte.
                If (rh(0) And &HFE) <> 0 Then Return Refuse(result, "bad_framing")
                Dim seq As Long = ReadU64(rh, 1)
                Dim envLen As Long = VelratoOfflineCrypto.ReadUInt32BE(rh, 9)
                ' Seqs must rise strictly and stay inside the header range, and the first and last
                ' records must equal FirstSeq and LastSeq. With header 5..9 and count 3, records
                ' 5, 7, 9 pass, while 5, 5, 9 or 5, 7, 8 are bad_framing.
                If seq <= previousSeq OrElse seq < hdr.FirstSeq OrElse seq > hdr.LastSeq Then
                    Return Refuse(result, "bad_framing")
                End If
                If i = 0 AndAlso seq <> hdr.FirstSeq Then Return Refuse(result, "bad_framing")
                If i = hdr.Count - 1 AndAlso seq <> hdr.LastSeq Then Return Refuse(result, "bad_framing")
                If envLen < 1 Then Return Refuse(result, "bad_framing")
                ' The limit here comes from the import options, not from DefaultMaxEntryBytes.
                If envLen > opts.MaxEntryBytes Then Return Refuse(result, "entry_too_large")
                If (size - fs.Position) < envLen Then Return Refuse(result, "file_truncated")
                ' Header and records are hashed in file order, the same span Export fed to its
                ' hash, so an unchanged file reproduces the trailer's digest.
                sha.TransformBlock(rh, 0, RecordHeaderLength, Nothing, 0)
                records.Add(New RecordRef With {
                    .Voided = (rh(0) And 1) <> 0, .Seq = seq,
                    .Length = CInt(envLen), .BodyOffset = fs.Position})
                Dim remaining As Integer = CInt(envLen)
                While remaining > 0
                    Dim n As Integer = Math.Min(remaining, chunk.Length)
                    If Not ReadExact(fs, chunk, n) Then Return Refuse(result, "file_truncated")
                    sha.TransformBlock(chunk, 0, n, Nothing, 0)
                    remaining -= n
                End While
                previousSeq = seq
            Next
            sha.TransformFinalBlock(New Byte() {}, 0, 0)
            digest = sha.Hash
        End Using

        '  Trailer: magic, entry count, length; nothing may follow it.
        If (size - fs.Position) < TrailerHeaderLength Then Return Refuse(result, "file_truncated")
        Dim th As Byte() = New Byte(TrailerHeaderLength - 1) {}
        If Not ReadExact(fs, th, TrailerHeaderLength) Then Return Refuse(result, "file_truncated")
        For i As Integer = 0 To 3
            If th(i) <> TrailerMagic(i) Then Return Refuse(result, "bad_trailer")
        Next
        ' The count in the trailer frame must equal the header count before the trailer envelope
        ' is read.
        If VelratoOfflineCrypto.ReadUInt32BE(th, 4) <> CUInt(hdr.Count) Then Return Refuse(result, "bad_trailer")
        Dim trLen As Long = VelratoOfflineCrypto.ReadUInt32BE(th, 8)
        If trLen < 1 OrElse trLen > opts.MaxEntryBytes Then Return Refuse(result, "bad_trailer")
        Dim rest As Long = size - fs.Position
        If rest < trLen Then Return Refuse(result, "file_truncated")
        ' Any byte after the trailer envelope refuses the file, so the framing accounts for every
        ' byte in it.
        If rest > trLen Then Return Refuse(result, "trailing_bytes")
        trailerSof = New Byte(CInt(trLen) - 1) {}
        If Not ReadExact(fs, trailerSof, CInt(trLen)) Then Return Refuse(result, "file_truncated")

        Using conn As New SqlConnection(connectionString)
            conn.Open()
            ' Database checks start only after the whole file has been framed and hashed. Refusals
            ' up to the device lookup are plain; from the code comparison on, RefuseAudited writes
            ' an audit row.
            If Not SilaWebRepository.Ready(conn, Nothing) Then
                Return Refuse(result, "not_ready")
            End If
            If Not SilaWebRequests.DesktopSwitchOn(conn, Nothing) Then
                Return Refuse(result, "disabled")
            End If
            '  The file binds every entry to the registered desktop device
            '  and its sign key.
            Dim signKey As String = Nothing
            Dim deviceNo As Integer = 0
            ' The device row must exist, be of kind desktop, not be released and carry a sign key.
            ' Each of these failures reports device_unknown without saying which one.
            Using cmd As New SqlCommand("SELECT DeviceCode,ISNULL(Kind,''),ISNULL(Released,0),ISNULL(SignKey,N'') FROM sila_web.PosDevice WHERE DeviceKey=@k", conn)
                cmd.Parameters.Add("@k", SqlDbType.UniqueIdentifier).Value = hdr.DeviceKey
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    If Not rd.Read() Then Return Refuse(result, "device_unknown")
                    If Convert.ToString(rd.GetValue(1), CultureInfo.InvariantCulture) <> "desktop" OrElse
                       Convert.ToInt32(rd.GetValue(2), CultureInfo.InvariantCulture) <> 0 Then
                        Return Refuse(result, "device_unknown")
                    End If
                    signKey = Convert.ToString(rd.GetValue(3), CultureInfo.InvariantCulture)
                    deviceNo = Convert.ToInt32(rd.GetValue(0), CultureInfo.InvariantCulture)
                End Using
            End Using
            If String.IsNullOrEmpty(signKey) Then Return Refuse(result, "device_unknown")
            ' The registered number, formatted by CodeText, must equal the header code: number 7
            ' matches code 07 but not 007.
            If CodeText(deviceNo) <> hdr.DeviceCode Then
                Return RefuseAudited(conn, actor, result, hdr, "device_mismatch")
            End If
            Dim envelope As Byte() = Nothing
            Dim signature As Byte() = Nothing
            ' The trailer signature is checked with the device's sign key before the company key
            ' pair is read.
            If Not TryUnpackSof(trailerSof, envelope, signature) Then
                Return RefuseAudited(conn, actor, result, hdr, "bad_trailer")
            End If
            If Not VelratoOfflineCrypto.Verify(envelope, signature, signKey) Then
                Return RefuseAudited(conn, actor, result, hdr, "bad_signature")
            End If
            Dim companyPublic As String = Nothing
            Dim companyPrivate As String = Nothing
            ' The company key pair comes from the row with Id 1. Without that row nothing can be
            ' decrypted, and the file is refused as company_key_missing.
            Using cmd As New SqlCommand("SELECT PublicKey,PrivateKey FROM sila_web.DesktopOfflineKey WHERE Id=1", conn)
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    If Not rd.Read() Then Return RefuseAudited(conn, actor, result, hdr, "company_key_missing")
                    companyPublic = Convert.ToString(rd.GetValue(0), CultureInfo.InvariantCulture)
                    companyPrivate = Convert.ToString(rd.GetValue(1), CultureInfo.InvariantCulture)
                End Using
            End Using
            Try
                ' The header's key id must match the hash of the stored public key. A file made
                ' for another company is refused here, and a trailer that fails to decrypt gets
                ' the same code.
                If Not VelratoOfflineCrypto.FixedTimeEquals(CompanyKeyId(companyPublic), hdr.CompanyKeyId) Then
                    Return RefuseAudited(conn, actor, result, hdr, "wrong_company")
                End If
                Dim plain As Byte() = Nothing
                If Not VelratoOfflineCrypto.TryDecryptWith(companyPrivate, envelope, plain) Then
                    Return RefuseAudited(conn, actor, result, hdr, "wrong_company")
                End If
                ' Any disagreement between the trailer facts and the recomputed digest ends the
                ' import before a single record is submitted.
                Dim trailerCode As String = CheckTrailer(plain, hdr, digest)
                If trailerCode <> String.Empty Then Return RefuseAudited(conn, actor, result, hdr, trailerCode)

                '  Second pass: verify and submit every record in sequence.
                Dim deviceKey As Guid = hdr.DeviceKey
                Dim stopCode As String = Nothing
                For i As Integer = 0 To records.Count - 1
                    opts.Token.ThrowIfCancellationRequested()
                    Dim rec As RecordRef = records(i)
                    Dim entryResult As New SilaOfflineFileEntryResult With {.Seq = rec.Seq}
                    ' Seeks back to the body position noted in the first pass.
                    fs.Position = rec.BodyOffset
                    Dim body As Byte() = New Byte(rec.Length - 1) {}
                    If Not ReadExact(fs, body, rec.Length) Then
                        entryResult.Code = "file_unreadable"
                        result.Entries.Add(entryResult)
                        result.Failed += 1
                        ' A read failure counts the current record as failed and the rest as
                        ' skipped. With 10 records and a failure at index 3, Failed grows by 1 and
                        ' Skipped becomes 6.
                        result.Skipped = records.Count - i - 1
                        stopCode = "file_unreadable"
                        Exit For
                    End If
                    Dim entry As SilaOfflineEntry = Nothing
                    ' Verification failures are per entry: the record is counted as failed and the
                    ' loop moves on to the next one.
                    entryResult.Code = VerifyRecord(body, companyPrivate, signKey, hdr, rec, entry)
                    If entryResult.Code <> String.Empty Then
                        If entry IsNot Nothing Then
                            entryResult.RequestId = entry.RequestId
                            entryResult.Kind = entry.Kind
                        End If
                        result.Entries.Add(entryResult)
                        result.Failed += 1
                    Else
                        entryResult.RequestId = entry.RequestId
                        entryResult.Kind = entry.Kind
                        Try
                            ' A return of already_received marks an entry the server had before;
                            ' any other return value counts as accepted.
                            If VelratoOfflineSync.Submit(conn, deviceKey, entry, rec.Voided, False) = "already_received" Then
                                entryResult.Status = "already_received"
                                result.AlreadyReceived += 1
                            Else
                                entryResult.Status = "accepted"
                                result.Accepted += 1
                            End If
                            result.Entries.Add(entryResult)
                        Catch sqlEx As SqlException
                            ' These four error numbers fail only the current entry, with a code
                            ' from SafeCode. 51700 and 51701 stop the loop as disabled or
                            ' device_unknown, and any other number stops it as transport.
                            Select Case sqlEx.Number
                                Case 51410, 51411, 51705, 51706
                                    entryResult.Code = VelratoOfflineSync.SafeCode(sqlEx.Message)
                                    result.Entries.Add(entryResult)
                                    result.Failed += 1
                                Case 51700, 51701
                                    stopCode = If(sqlEx.Number = 51700, "disabled", "device_unknown")
                                Case Else
                                    stopCode = "transport"
                            End Select
                        Catch ex As InvalidOperationException
                            stopCode = "transport"
                        End Try
                        If stopCode IsNot Nothing Then
                            ' On a stop the current entry is not added to Entries and is counted
                            ' among the skipped. With 10 records and a stop at index 3, Skipped is
                            ' 7.
                            result.Skipped = records.Count - i
                            Exit For
                        End If
                    End If
                Next
                ' Stopped outranks partial, which outranks ok.
                If stopCode IsNot Nothing Then
                    result.Status = "stopped"
                    result.Code = stopCode
                ElseIf result.Failed > 0 Then
                    result.Status = "partial"
                    result.Code = "entries_failed"
                Else
                    result.Status = "ok"
                End If
            Finally
                ' The local reference to the private key is dropped whether the loop finishes or a
                ' refusal returns from inside the Try.
                companyPrivate = Nothing
            End Try
            ' An ok, partial or stopped import writes one audit row. An exception thrown out of
            ' this method writes none.
            WriteAudit(conn, actor, result, hdr, "desktop.file.import")
            ' Processing runs only when at least one entry is now on the server, accepted or
            ' already received.
            If opts.ProcessAfter AndAlso (result.Accepted + result.AlreadyReceived) > 0 Then
                ProcessAfterImport(connectionString, result, hdr.DeviceCode, opts.Token)
            End If
            Return result
        End Using
    End Function

    ''' <summary>Checks the decrypted trailer envelope: exactly one entry
    ''' of <see cref="TrailerKind"/> from the header's device, whose
    ''' payload (schema v1) repeats count/first/last of the header and
    ''' carries the SHA-256 of header + records.</summary>
    Private Shared Function CheckTrailer(plain As Byte(),
                                         hdr As FileHeader, digest As Byte()) As String
        ' A structural problem returns bad_trailer. A trailer that parses but disagrees with the
        ' header or the digest returns file_altered. Invalid UTF-8, malformed JSON or a missing or
        ' mistyped field throws and is caught as bad_trailer.
        Try
            Dim env As JObject
            Using reader As JsonTextReader = New JsonTextReader(New IO.StringReader(StrictUtf8.GetString(plain)))
                ' Dates stay as strings, and nesting deeper than 8 levels throws.
                reader.DateParseHandling = DateParseHandling.None
                reader.MaxDepth = 8
                env = JObject.Load(reader)
                ' Any token after the object means extra content, and the trailer is refused.
                If reader.Read() Then Return "bad_trailer"
            End Using
            ' The decrypted envelope must have v 1, the header's device code and exactly one
            ' entry.
            Dim entries As JArray = TryCast(env("entries"), JArray)
            If entries Is Nothing OrElse entries.Count <> 1 OrElse
               env.Value(Of Long)("v") <> 1 OrElse
               env.Value(Of String)("device") <> hdr.DeviceCode Then
                Return "bad_trailer"
            End If
            Dim trailer As JObject = TryCast(entries(0), JObject)
            If trailer Is Nothing OrElse
               trailer.Value(Of String)("kind") <> TrailerKind OrElse
               trailer.Value(Of String)("device") <> hdr.DeviceCode Then
                Return "bad_trailer"
            End If
            Dim sealFacts As JObject
            ' The payload string is parsed with the same limits and must also hold a single
            ' object.
            Using reader As JsonTextReader = New JsonTextReader(New IO.StringReader(trailer.Value(Of String)("payload")))
                reader.DateParseHandling = DateParseHandling.None
                reader.MaxDepth = 8
                sealFacts = JObject.Load(reader)
                If reader.Read() Then Return "bad_trailer"
            End Using
            If sealFacts.Value(Of Long)("v") <> 1 Then Return "bad_trailer"
            Dim expected As Byte() = Nothing
            If Not VelratoOfflineCrypto.TryFromHex(sealFacts.Value(Of String)("sha256"), 32, expected) Then Return "bad_trailer"
            ' Count, first and last must repeat the header exactly. The digest comparison below is
            ' fixed-time.
            If sealFacts.Value(Of Long)("count") <> hdr.Count OrElse
               sealFacts.Value(Of Long)("first") <> hdr.FirstSeq OrElse
               sealFacts.Value(Of Long)("last") <> hdr.LastSeq Then
                Return "file_altered"
            End If
            If Not VelratoOfflineCrypto.FixedTimeEquals(expected, digest) Then Return "file_altered"
            Return String.Empty
        Catch ex As Exception
            Return "bad_trailer"
        End Try
    End Function

    ''' <summary>Opens one record envelope with the company key and the
    ''' device's sign key; it must hold exactly one entry of the header's
    ''' device with the record's seq.</summary>
    Private Shared Function VerifyRecord(envelopeBytes As Byte(), companyPrivate As String, signKey As String,
                                         hdr As FileHeader, rec As RecordRef,
                                         ByRef entry As SilaOfflineEntry) As String
        ' ReadEnvelope decrypts with the company key and checks the device signature, and its
        ' status is mapped to per-entry codes. Any status not listed is reported as entry_seal.
        ' entry is assigned only when every check passes.
        entry = Nothing
        Dim opened As SilaOfflineEnvelopeResult = VelratoOfflineStore.ReadEnvelope(envelopeBytes, companyPrivate, signKey)
        Select Case opened.Status
            Case VelratoOfflineEnvelopeStatus.Ok
                If opened.Entries.Count <> 1 Then Return "entry_format"
                Dim candidate As SilaOfflineEntry = opened.Entries(0)
                If candidate.Device <> hdr.DeviceCode Then Return "entry_device_mismatch"
                If candidate.Seq <> rec.Seq Then Return "entry_seq_mismatch"
                entry = candidate
                Return String.Empty
            Case VelratoOfflineEnvelopeStatus.BadFormat
                Return "entry_format"
            Case VelratoOfflineEnvelopeStatus.BadSignature
                Return "entry_signature"
            Case VelratoOfflineEnvelopeStatus.BadEnvelope
                Return "entry_decrypt"
            Case Else
                Return "entry_seal"
        End Select
    End Function

    '-------------------------------------------------------------------
    '  Audit + Post-Import
    '-------------------------------------------------------------------

    Private Shared Function RefuseAudited(c As SqlConnection, actor As Long, result As SilaOfflineFileImportResult,
                                          hdr As FileHeader, code As String) As SilaOfflineFileImportResult
        ' Used once the device row is known, so every refusal from there on leaves an audit row
        ' with the header's device and range.
        Refuse(result, code)
        WriteAudit(c, actor, result, hdr, "desktop.file.refused")
        Return result
    End Function

    Private Shared Sub WriteAudit(c As SqlConnection, actor As Long, result As SilaOfflineFileImportResult,
                                  hdr As FileHeader, action As String)
        ' Detail JSON is inserted only when the Audit table has a Detail column; otherwise only
        ' actor, action and device code are written. A SqlException is swallowed, so a failed
        ' audit never changes the import result.
        Try
            Dim detail As New JObject()
            ' by is mailbox for service imports and file for user imports.
            detail("by") = New JValue(If(actor = MailboxActorNo, "mailbox", "file"))
            detail("device") = New JValue(hdr.DeviceCode)
            detail("file") = New JValue(result.FileName)
            detail("entries") = New JValue(CLng(result.EntryCount))
            detail("accepted") = New JValue(CLng(result.Accepted))
            detail("already_received") = New JValue(CLng(result.AlreadyReceived))
            detail("failed") = New JValue(CLng(result.Failed))
            detail("first") = New JValue(hdr.FirstSeq)
            detail("last") = New JValue(hdr.LastSeq)
            detail("status") = New JValue(result.Status)
            detail("code") = New JValue(result.Code)
            Using cmd As New SqlCommand("IF COL_LENGTH(N'sila_web.Audit',N'Detail') IS NULL INSERT sila_web.Audit(Actor,Action,EntityID) VALUES(@u,@a,@e) ELSE EXEC sys.sp_executesql N'INSERT sila_web.Audit(Actor,Action,EntityID,Detail) VALUES(@u,@a,@e,@d)',N'@u bigint,@a nvarchar(60),@e nvarchar(100),@d nvarchar(max)',@u=@u,@a=@a,@e=@e,@d=@d", c)
                cmd.Parameters.Add("@u", SqlDbType.BigInt).Value = actor
                cmd.Parameters.Add("@a", SqlDbType.NVarChar, 60).Value = action
                cmd.Parameters.Add("@e", SqlDbType.NVarChar, 100).Value = hdr.DeviceCode
                cmd.Parameters.Add("@d", SqlDbType.NVarChar, -1).Value = detail.ToString(Formatting.None)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As SqlException
        End Try
    End Sub

    ''' <summary>Processes the received entries right away unless called
    ''' on the UI thread.</summary>
    Private Shared Sub ProcessAfterImport(connectionString As String, result As SilaOfflineFileImportResult,
                                          deviceCode As String, token As CancellationToken)
        ' On a Windows Forms UI thread processing is skipped and reported as skipped_ui_thread;
        ' elsewhere it runs synchronously. SQL failures and cancellation are recorded in
        ' ProcessStatus, and other exceptions propagate to ImportCore.
        If TypeOf SynchronizationContext.Current Is WindowsFormsSynchronizationContext Then
            result.ProcessStatus = "skipped_ui_thread"
            Return
        End If
        Try
            Dim outcome As VelratoOfflineProcessResult = VelratoOfflineSync.ProcessDeviceIfNoWorker(connectionString, deviceCode, token)
            result.ProcessStatus = outcome.Status
            result.Processed = outcome.Processed
        Catch ex As SqlException
            result.ProcessStatus = "failed"
        Catch ex As OperationCanceledException
            result.ProcessStatus = "cancelled"
        End Try
    End Sub

    ''' <summary>
    ''' Values taken from ParseHeader, against which the trailer facts, record seqs and the device
    ''' row are compared.
    ''' </summary>
    Private NotInheritable Class FileHeader
        Public CompanyKeyId As Byte()
        Public DeviceKey As Guid
        Public DeviceCode As String
        Public FirstSeq As Long
        Public LastSeq As Long
        Public Count As Integer
    End Class

    ''' <summary>
    ''' Location of a record body found in the first pass. The second pass seeks to BodyOffset and
    ''' reads Length bytes.
    ''' </summary>
    Private Structure RecordRef
        Public Voided As Boolean
        Public Seq As Long
        Public Length As Integer
        Public BodyOffset As Long
    End Structure
End Class
