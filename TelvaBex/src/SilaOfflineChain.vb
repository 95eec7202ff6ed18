' Builds, serializes, parses and verifies a hash-linked, signed log of offline entries, one entry
' per device sequence number. Build validates its inputs and hashes the payload. It then computes
' a SHA-256 seal over a fixed byte layout that includes the previous entry's seal, and signs the
' raw seal bytes with the device key. TryParse turns one JSON line back into a SilaOfflineEntry by
' checking shape and formats only. VerifyEntry recomputes the seal and checks the signature, while
' VerifyChain walks entries in order and carries each seal forward as the next expected prev_seal,
' returning the first failure or the count of clean entries.
Imports System.Globalization

''' <summary>
''' The named result of checking an entry or a run of entries. Ok is true only when every check
''' passed. A failure names the kind, the offending sequence, a short detail, and how many entries
''' verified cleanly before it.
''' </summary>
Public NotInheritable Class SilaOfflineVerifyResult
    Public Property Ok As Boolean
    Public Property Kind As SilaOfflineBreakKind
    ''' <summary>
    ''' On failure, this is the sequence where the break was found; for a gap it is the missing
    ''' number, not the one read. On success, it is the last sequence accepted.
    ''' </summary>
    Public Property Seq As Long
    Public Property Detail As String = String.Empty
    ''' <summary>
    ''' Entries that passed before this result. VerifyEntry on its own yields 1 on success and 0 on
    ''' failure.
    ''' </summary>
    Public Property Verified As Integer

    ''' <summary>
    ''' Detail is left out of the text form, so two failures of the same kind at the same sequence
    ''' print alike.
    ''' </summary>
    Public Overrides Function ToString() As String
        If Ok Then
            Return "ok verified=" & Verified
        End If
        Return Kind.ToString() & " seq=" & Seq & " verified=" & Verified
    End Function
End Class

''' <summary>
''' One chain entry over the wire. The binary fields are hex, the signature is base64, and the
''' field names are snake_case.
''' </summary>
Public NotInheritable Class SilaOfflineEntry
    ''' <summary>
    ''' Version 1 is the only version Build produces and the only one TryParse accepts.
    ''' </summary>
    Public Property Version As Integer = 1
    Public Property Seq As Long
    Public Property Ref As String = String.Empty
    Public Property Device As String = String.Empty
    Public Property Kind As String = String.Empty
    Public Property RequestId As String = String.Empty
    Public Property UserNo As Integer
    Public Property BranchId As Integer
    ''' <summary>
    ''' Build and TryParse both store this cut to the whole second with UTC kind, which is the form
    ''' FormatUtc spells without loss.
    ''' </summary>
    Public Property CapturedUtc As Date
    Public Property LocalDate As String = String.Empty
    Public Property Payload As String = String.Empty
    Public Property PayloadHash As String = String.Empty
    Public Property PrevSeal As String = String.Empty
    Public Property Seal As String = String.Empty
    Public Property Signature As String = String.Empty
    Public Property App As String = String.Empty

    ''' <summary>This entry as JSON, written by the canonical JSON writer.</summary>
    Public Function ToJson() As String
        Return VelratoOfflineCanonicalJson.Write(ToJObject())
    End Function

    ''' <summary>
    ''' Builds the sixteen-key wire object whose keys match EntryKeys, the exact set TryParse
    ''' demands. Integer fields go in as 64-bit values and the capture instant as FormatUtc text.
    ''' This mirrors what TryParse reads back: whole-number tokens and a second-exact UTC string.
    ''' </summary>
    Public Function ToJObject() As Newtonsoft.Json.Linq.JObject
        Return New Newtonsoft.Json.Linq.JObject() From {
            {"v", New Newtonsoft.Json.Linq.JValue(CLng(Version))},
            {"seq", New Newtonsoft.Json.Linq.JValue(Seq)},
            {"ref", New Newtonsoft.Json.Linq.JValue(Ref)},
            {"device", New Newtonsoft.Json.Linq.JValue(Device)},
            {"kind", New Newtonsoft.Json.Linq.JValue(Kind)},
            {"request_id", New Newtonsoft.Json.Linq.JValue(RequestId)},
            {"user_no", New Newtonsoft.Json.Linq.JValue(CLng(UserNo))},
            {"branch_id", New Newtonsoft.Json.Linq.JValue(CLng(BranchId))},
            {"captured_utc", New Newtonsoft.Json.Linq.JValue(SilaOfflineSeal.FormatUtc(CapturedUtc))},
            {"local_date", New Newtonsoft.Json.Linq.JValue(LocalDate)},
            {"payload", New Newtonsoft.Json.Linq.JValue(Payload)},
            {"payload_hash", New Newtonsoft.Json.Linq.JValue(PayloadHash)},
            {"prev_seal", New Newtonsoft.Json.Linq.JValue(PrevSeal)},
            {"seal", New Newtonsoft.Json.Linq.JValue(Seal)},
            {"signature", New Newtonsoft.Json.Linq.JValue(Signature)},
            {"app", New Newtonsoft.Json.Linq.JValue(App)}
        }
    End Function
End Class

''' <summary>
''' The single-entry and chain rules. Nothing here touches the payload body beyond its hash: the
''' hash of those exact bytes is one of the sealed fields, so the signature covers a hash that
''' points at the body without carrying the body inside itself. Build and verify live here together
''' so the signer builds entries by the same rules the verifier checks.
''' </summary>
Public NotInheritable Class SilaOfflineSeal

    ''' <summary>
    ''' Kind names set aside for control entries. Both pass IsValidKind, so they are built and
    ''' sealed like any other kind.
    ''' </summary>
    Public Const GapKind As String = "desktop.gap"
    Public Const VoidKind As String = "desktop.void"

    ''' <summary>The payload body ceiling, in UTF-8 bytes.</summary>
    Public Const MaxPayloadBytes As Integer = 2097152

    ''' <summary>
    ''' Second precision with a literal Z. Formatting drops fractional seconds, and parsing with
    ''' this pattern rejects text that carries fractions or an offset.
    ''' </summary>
    Private Const UtcFormat As String = "yyyy-MM-dd'T'HH:mm:ss'Z'"
    Private Const DateFormat As String = "yyyy-MM-dd"

    Public Shared ReadOnly ZeroSeal As String = New String("0"c, 64)

    Private Sub New()
    End Sub

    ''' <summary>True for the two control kinds.</summary>
    Public Shared Function IsControlKind(kind As String) As Boolean
        Return kind = GapKind OrElse kind = VoidKind
    End Function

    ''' <summary>An instant as the UTC Z spelling the chain binds into the seal.</summary>
    Public Shared Function FormatUtc(value As Date) As String
        ' A Date of Local or Unspecified kind is treated as local time and converted. The text
        ' never carries fractions of a second, so two instants within the same second spell alike.
        Return value.ToUniversalTime().ToString(UtcFormat, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The instant cut to the second, so it round trips through the second-exact wire spelling and the shared seal input without drift.</summary>
    Public Shared Function TruncateToSecond(value As Date) As Date
        Dim utc As Date = value.ToUniversalTime()
        ' Removes the ticks past the whole second. At 12:00:05.750, 7,500,000 ticks are removed,
        ' leaving 12:00:05.000 with UTC kind.
        Return New Date(utc.Ticks - (utc.Ticks Mod TimeSpan.TicksPerSecond), DateTimeKind.Utc)
    End Function

    ''' <summary>A two or three digit device code.</summary>
    Public Shared Function IsValidDeviceCode(code As String) As Boolean
        Return code IsNot Nothing AndAlso DeviceCodeRule.IsMatch(code)
    End Function
    ''' <summary>
    ''' \z anchors at the true end of the text, so "07" followed by a newline fails, which $ would
    ''' have let through.
    ''' </summary>
    Private Shared ReadOnly DeviceCodeRule As New System.Text.RegularExpressions.Regex("^[0-9]{2,3}\z", System.Text.RegularExpressions.RegexOptions.CultureInvariant)

    ''' <summary>A lower-case identifier of a letter then letters, digits, underscores, or dots, at most sixty-four characters.</summary>
    Public Shared Function IsValidKind(kind As String) As Boolean
        Return kind IsNot Nothing AndAlso KindRule.IsMatch(kind)
    End Function
    ''' <summary>
    ''' Both control kinds pass. An upper-case letter, a leading digit or a 65th character fails.
    ''' </summary>
    Private Shared ReadOnly KindRule As New System.Text.RegularExpressions.Regex("^[a-z][a-z0-9_.]{0,63}\z", System.Text.RegularExpressions.RegexOptions.CultureInvariant)

    ''' <summary>A canonical hyphenated lower-case UUID.</summary>
    Public Shared Function IsValidRequestId(requestId As String) As Boolean
        Dim guid As System.Guid
        ' Format "D" accepts either letter case, so the lower-case comparison is what rejects an
        ' upper-case spelling that would otherwise parse to the same Guid.
        Return requestId IsNot Nothing AndAlso requestId.Length = 36 AndAlso requestId = requestId.ToLowerInvariant() AndAlso System.Guid.TryParseExact(requestId, "D", guid)
    End Function

    ''' <summary>A YYYY-MM-DD calendar date that round trips.</summary>
    Public Shared Function IsValidLocalDate(text As String) As Boolean
        Dim value As Date
        ' Validated by parsing, so an impossible day such as the thirtieth of month 02 fails even
        ' though its shape fits.
        Return text IsNot Nothing AndAlso text.Length = 10 AndAlso Date.TryParseExact(text, DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, value)
    End Function

    ''' <summary>The app field: ASCII letters, digits, dots, underscores, pluses, hyphens, or spaces, at most thirty-two characters.</summary>
    Public Shared Function IsValidApp(app As String) As Boolean
        Return app IsNot Nothing AndAlso AppRule.IsMatch(app)
    End Function
    ''' <summary>
    ''' The count starts at zero, so an empty app string is valid.
    ''' </summary>
    Private Shared ReadOnly AppRule As New System.Text.RegularExpressions.Regex("^[0-9A-Za-z._+\- ]{0,32}\z", System.Text.RegularExpressions.RegexOptions.CultureInvariant)

    ''' <summary>
    ''' The seal of one entry: SHA-256 of a fixed field sequence. The previous seal and the payload
    ''' hash go in as raw 32 bytes; the capture instant as the UTC Z spelling. A malformed or missing
    ''' value raises.
    ''' </summary>
    Public Shared Function ComputeSealBytes(prevSeal As String,
                                            seq As Long,
                                            requestId As String,
                                            payloadHash As String,
                                            userNo As Integer,
                                            capturedUtc As Date,
                                            kind As String,
                                            device As String,
                                            reference As String,
                                            localDate As String,
                                            app As String,
                                            branchId As Integer) As Byte()
        Dim prevBytes As Byte() = Nothing
        Dim payloadBytes As Byte() = Nothing
        ' Both fixed-width hex inputs must pass TryFromHex for 32 bytes. Otherwise an
        ' ArgumentException is thrown, which VerifyEntryCore maps to BadSeal.
        If Not VelratoOfflineCrypto.TryFromHex(prevSeal, 32, prevBytes) OrElse
                Not VelratoOfflineCrypto.TryFromHex(payloadHash, 32, payloadBytes) Then
            Throw New ArgumentException("seal input")
        End If
        ' Rejecting a negative sequence also keeps CULng below from overflowing. Sequence 0 passes
        ' here, although Build requires at least 1.
        If seq < 0 OrElse requestId Is Nothing OrElse kind Is Nothing OrElse device Is Nothing OrElse
                reference Is Nothing OrElse localDate Is Nothing OrElse app Is Nothing Then
            Throw New ArgumentException("seal input")
        End If

        Using buffer As New System.IO.MemoryStream()
            ' The field order and each encoding below define the seal. Changing any of them
            ' changes every seal and breaks verification of chains already written.
            Dim tag As Byte() = System.Text.Encoding.ASCII.GetBytes("SILA-OFFLINE-SEAL-V2")
            buffer.Write(tag, 0, tag.Length)
            buffer.Write(prevBytes, 0, 32)
            ' The sequence goes in as 8 big-endian bytes, so seq 258 becomes 00 00 00 00 00 00 01
            ' 02.
            Dim seqBytes As Byte() = VelratoOfflineCrypto.UInt64BE(CULng(seq))
            buffer.Write(seqBytes, 0, 8)
            ' Text of varying length goes through WritePrefixed, while the fixed-width values are
            ' written raw at a known size.
            VelratoOfflineCrypto.WritePrefixed(buffer, System.Text.Encoding.UTF8.GetBytes(requestId))
            buffer.Write(payloadBytes, 0, 32)
            ' Reinterprets the Int32 bits as unsigned without overflow. GetBytes and ToUInt32 use
            ' the same machine byte order, so userNo -1 becomes FFFFFFFF and is then written as 4
            ' big-endian bytes.
            Dim userBytes As Byte() = VelratoOfflineCrypto.UInt32BE(BitConverter.ToUInt32(BitConverter.GetBytes(userNo), 0))
            buffer.Write(userBytes, 0, 4)
            ' Uses FormatUtc, so the seal binds only whole seconds. Build truncates first so that
            ' the stored CapturedUtc equals what was sealed.
            VelratoOfflineCrypto.WritePrefixed(buffer, System.Text.Encoding.ASCII.GetBytes(FormatUtc(capturedUtc)))
            VelratoOfflineCrypto.WritePrefixed(buffer, System.Text.Encoding.UTF8.GetBytes(kind))
            ' ASCII encoding turns non-ASCII characters into '?'. Build and TryParse first hold
            ' device, ref and local date to digit-and-dash rules.
            VelratoOfflineCrypto.WritePrefixed(buffer, System.Text.Encoding.ASCII.GetBytes(device))
            VelratoOfflineCrypto.WritePrefixed(buffer, System.Text.Encoding.ASCII.GetBytes(reference))
            VelratoOfflineCrypto.WritePrefixed(buffer, System.Text.Encoding.ASCII.GetBytes(localDate))
            VelratoOfflineCrypto.WritePrefixed(buffer, System.Text.Encoding.UTF8.GetBytes(app))
            ' CLng sign-extends before the same bit reinterpretation. branchId -1 becomes eight FF
            ' bytes, and 5 becomes 00 00 00 00 00 00 00 05.
            Dim branchBytes As Byte() = VelratoOfflineCrypto.UInt64BE(BitConverter.ToUInt64(BitConverter.GetBytes(CLng(branchId)), 0))
            buffer.Write(branchBytes, 0, 8)
            Return VelratoOfflineCrypto.Sha256Bytes(buffer.ToArray())
        End Using
    End Function

    ''' <summary>The seal as hex, for the wire and for the next entry's prev_seal.</summary>
    Public Shared Function ComputeSeal(prevSeal As String,
                                       seq As Long,
                                       requestId As String,
                                       payloadHash As String,
                                       userNo As Integer,
                                       capturedUtc As Date,
                                       kind As String,
                                       device As String,
                                       reference As String,
                                       localDate As String,
                                       app As String,
                                       branchId As Integer) As String
        ' The next entry's prev_seal must equal this exact text, because VerifyChain compares
        ' seals as strings.
        Return VelratoOfflineCrypto.ToHex(ComputeSealBytes(prevSeal, seq, requestId, payloadHash, userNo, capturedUtc, kind, device, reference, localDate, app, branchId))
    End Function

    ''' <summary>
    ''' Builds and signs one entry. The capture instant is truncated to the second everywhere the
    ''' entry goes. The reference is the sequence spelled in decimal, a dash, the device.
    ''' </summary>
    Public Shared Function Build(deviceCode As String,
                                 seq As Long,
                                 kind As String,
                                 requestId As String,
                                 userNo As Integer,
                                 branchId As Integer,
                                 capturedUtc As Date,
                                 localDate As String,
                                 payload As String,
                                 app As String,
                                 prevSeal As String,
                                 devicePrivateKey As String) As SilaOfflineEntry
        ' prevSeal and devicePrivateKey are not checked here. A malformed prevSeal makes
        ' ComputeSealBytes throw ArgumentException instead.
        If Not IsValidDeviceCode(deviceCode) OrElse seq < 1 OrElse Not IsValidKind(kind) OrElse
                Not IsValidRequestId(requestId) OrElse Not IsValidLocalDate(localDate) OrElse
                payload Is Nothing OrElse Not IsValidApp(app) Then
            Throw New ArgumentException("entry input")
        End If
        If System.Text.Encoding.UTF8.GetByteCount(payload) > MaxPayloadBytes Then
            Throw New ArgumentException("payload too large")
        End If

        ' Truncated once and used for both the seal and the returned entry, so re-verifying the
        ' entry recomputes an identical seal.
        Dim capturedSecond As Date = TruncateToSecond(capturedUtc)
        Dim payloadHash As String = VelratoOfflineCanonicalJson.PayloadHashSql(payload)
        ' Sequence 42 on device "07" gives "42-07". TryParse and VerifyEntryCore rebuild this text
        ' and reject any other.
        Dim reference As String = seq.ToString(CultureInfo.InvariantCulture) & "-" & deviceCode
        Dim sealBytes As Byte() = ComputeSealBytes(prevSeal, seq, requestId, payloadHash, userNo, capturedSecond, kind, deviceCode, reference, localDate, app, branchId)
        ' The signature covers the raw 32 seal bytes, not their hex text, and VerifyEntryCore
        ' checks it against the recomputed bytes.
        Dim signature As Byte() = VelratoOfflineCrypto.Sign(sealBytes, devicePrivateKey)
        Return New SilaOfflineEntry() With {
            .Version = 1,
            .Seq = seq,
            .Ref = reference,
            .Device = deviceCode,
            .Kind = kind,
            .RequestId = requestId,
            .UserNo = userNo,
            .BranchId = branchId,
            .CapturedUtc = capturedSecond,
            .LocalDate = localDate,
            .Payload = payload,
            .PayloadHash = payloadHash,
            .PrevSeal = prevSeal,
            .Seal = VelratoOfflineCrypto.ToHex(sealBytes),
            .Signature = Convert.ToBase64String(signature),
            .App = app
        }
    End Function

    ''' <summary>
    ''' The exact key set of a wire entry, in the order ToJObject writes it. TryParse demands both
    ''' the count and every name.
    ''' </summary>
    Private Shared ReadOnly EntryKeys As String() = {
        "v", "seq", "ref", "device", "kind", "request_id", "user_no", "branch_id",
        "captured_utc", "local_date", "payload", "payload_hash", "prev_seal", "seal",
        "signature", "app"}

    ''' <summary>
    ''' Reads one entry line if all sixteen keys are present with no extras, each value is the right
    ''' type, the binary fields are in hex, and each text field passes the same rule the writer is held
    ''' to. This never repairs anything.
    ''' </summary>
    Public Shared Function TryParse(text As String, ByRef entry As SilaOfflineEntry, ByRef reason As String) As Boolean
        entry = Nothing
        reason = String.Empty

        Dim linq As Newtonsoft.Json.Linq.JToken
        Try
            ' A Nothing text makes StringReader throw, and the catch turns that into "json".
            Using reader As New Newtonsoft.Json.JsonTextReader(New System.IO.StringReader(text))
                ' Keeps captured_utc a string token. With date parsing on, it would arrive as a
                ' date token and fail ReadString.
                reader.DateParseHandling = Newtonsoft.Json.DateParseHandling.None
                ' Caps nesting depth, so input nested deeper throws while loading and ends as
                ' "json".
                reader.MaxDepth = 8
                ' Duplicate keys throw here, so the last one cannot silently win; they also end as
                ' "json".
                linq = Newtonsoft.Json.Linq.JToken.Load(reader, New Newtonsoft.Json.Linq.JsonLoadSettings() With {
                    .DuplicatePropertyNameHandling = Newtonsoft.Json.Linq.DuplicatePropertyNameHandling.Error
                })
                ' Once the first value is loaded, any further token, such as a second object on
                ' the same line, is reported as "trailing".
                If reader.Read() Then
                    reason = "trailing"
                    Return False
                End If
            End Using
        Catch ex As Exception
            reason = "json"
            Return False
        End Try

        Dim o As Newtonsoft.Json.Linq.JObject = TryCast(linq, Newtonsoft.Json.Linq.JObject)
        ' With the count at sixteen and each name found below, the key set is exactly EntryKeys.
        ' An extra key fails here as "shape".
        If o Is Nothing OrElse o.Count <> EntryKeys.Length Then
            reason = "shape"
            Return False
        End If
        For Each key As String In EntryKeys
            If o(key) Is Nothing Then
                reason = "missing " & key
                Return False
            End If
        Next

        Dim kind As String = Nothing
        Dim requestId As String = Nothing
        Dim reference As String = Nothing
        Dim device As String = Nothing
        Dim capturedText As String = Nothing
        Dim localDate As String = Nothing
        Dim payload As String = Nothing
        Dim payloadHash As String = Nothing
        Dim prevSeal As String = Nothing
        Dim seal As String = Nothing
        Dim signature As String = Nothing
        Dim app As String = Nothing

        ' Read as Long so that a user or branch number outside Int32 can be reported as "range"
        ' before CInt narrows it.
        Dim version, seq, userNo, branchId As Long
        If Not ReadLong(o, "v", version) OrElse Not ReadLong(o, "seq", seq) OrElse
                Not ReadLong(o, "user_no", userNo) OrElse Not ReadLong(o, "branch_id", branchId) Then
            reason = "number"
            Return False
        End If
        If Not ReadString(o, "ref", reference) OrElse Not ReadString(o, "device", device) OrElse
                Not ReadString(o, "kind", kind) OrElse Not ReadString(o, "request_id", requestId) OrElse
                Not ReadString(o, "captured_utc", capturedText) OrElse Not ReadString(o, "local_date", localDate) OrElse
                Not ReadString(o, "payload", payload) OrElse Not ReadString(o, "payload_hash", payloadHash) OrElse
                Not ReadString(o, "prev_seal", prevSeal) OrElse Not ReadString(o, "seal", seal) OrElse
                Not ReadString(o, "signature", signature) OrElse Not ReadString(o, "app", app) Then
            reason = "text"
            Return False
        End If
        ' The Int32 bounds are checked before the CInt calls below, which would otherwise throw on
        ' overflow.
        If version <> 1 OrElse seq < 1 OrElse userNo < Integer.MinValue OrElse userNo > Integer.MaxValue OrElse
                branchId < Integer.MinValue OrElse branchId > Integer.MaxValue Then
            reason = "range"
            Return False
        End If
        ' The same ref rule VerifyEntryCore applies, enforced here at parse time.
        If Not IsValidDeviceCode(device) OrElse reference <> seq.ToString(CultureInfo.InvariantCulture) & "-" & device Then
            reason = "ref"
            Return False
        End If
        If Not IsValidKind(kind) OrElse Not IsValidRequestId(requestId) OrElse Not IsValidLocalDate(localDate) OrElse
                Not IsValidApp(app) Then
            reason = "format"
            Return False
        End If
        Dim capturedUtc As Date
        ' AssumeUniversal treats the quoted Z as UTC, and AdjustToUniversal keeps the result in
        ' UTC kind, matching what Build stores.
        If Not Date.TryParseExact(capturedText, UtcFormat, CultureInfo.InvariantCulture,
                DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, capturedUtc) Then
            reason = "format"
            Return False
        End If

        ' fixedBytes is only a scratch target. These calls check that each hex field decodes to 32
        ' bytes, and the decoded bytes are discarded.
        Dim fixedBytes As Byte() = Nothing
        If Not VelratoOfflineCrypto.TryFromHex(payloadHash, 32, fixedBytes) OrElse
                Not VelratoOfflineCrypto.TryFromHex(prevSeal, 32, fixedBytes) OrElse
                Not VelratoOfflineCrypto.TryFromHex(seal, 32, fixedBytes) Then
            reason = "hex"
            Return False
        End If
        Try
            ' The signature is only checked for shape here; matching it against a key is left to
            ' VerifyEntry.
            Dim sigBytes As Byte() = Convert.FromBase64String(signature)
            ' The round trip accepts only canonical base64: embedded whitespace, which
            ' FromBase64String skips, makes the re-encoded text differ. Empty text decodes to zero
            ' bytes and is refused.
            If sigBytes.Length = 0 OrElse Convert.ToBase64String(sigBytes) <> signature Then
                reason = "signature"
                Return False
            End If
        Catch ex As System.FormatException
            reason = "signature"
            Return False
        End Try
        If System.Text.Encoding.UTF8.GetByteCount(payload) > MaxPayloadBytes Then
            reason = "size"
            Return False
        End If

        ' The entry carries the parsed text as given, with its seal and signature unchecked until
        ' VerifyEntry runs.
        entry = New SilaOfflineEntry() With {
            .Version = 1,
            .Seq = seq,
            .Ref = reference,
            .Device = device,
            .Kind = kind,
            .RequestId = requestId,
            .UserNo = CInt(userNo),
            .BranchId = CInt(branchId),
            .CapturedUtc = capturedUtc,
            .LocalDate = localDate,
            .Payload = payload,
            .PayloadHash = payloadHash,
            .PrevSeal = prevSeal,
            .Seal = seal,
            .Signature = signature,
            .App = app
        }
        Return True
    End Function

    Private Shared Function ReadLong(o As Newtonsoft.Json.Linq.JObject, name As String, ByRef value As Long) As Boolean
        Dim t As Newtonsoft.Json.Linq.JValue = TryCast(o(name), Newtonsoft.Json.Linq.JValue)
        ' Only Integer tokens holding a Long pass. 1.0, a Float token, fails, and so does a whole
        ' number too large for Int64, which Json.NET holds as a BigInteger.
        If t Is Nothing OrElse t.Type <> Newtonsoft.Json.Linq.JTokenType.Integer OrElse Not (TypeOf t.Value Is Long) Then
            Return False
        End If
        value = CLng(t.Value)
        Return True
    End Function

    Private Shared Function ReadString(o As Newtonsoft.Json.Linq.JObject, name As String, ByRef value As String) As Boolean
        Dim t As Newtonsoft.Json.Linq.JValue = TryCast(o(name), Newtonsoft.Json.Linq.JValue)
        ' A JSON null has token type Null, not String, so it fails here instead of becoming
        ' Nothing.
        If t Is Nothing OrElse t.Type <> Newtonsoft.Json.Linq.JTokenType.String Then
            Return False
        End If
        value = CStr(t.Value)
        Return value IsNot Nothing
    End Function

    Private Shared Function Fail(kind As SilaOfflineBreakKind, seq As Long, detail As String, verified As Integer) As SilaOfflineVerifyResult
        Return New SilaOfflineVerifyResult() With {.Ok = False, .Kind = kind, .Seq = seq, .Detail = detail, .Verified = verified}
    End Function

    ''' <summary>
    ''' One entry against its own fields and the device key.
    ''' </summary>
    Public Shared Function VerifyEntry(entry As SilaOfflineEntry, devicePublicKey As String) As SilaOfflineVerifyResult
        ' The count starts at 0, so success reports Verified = 1.
        Return VerifyEntryCore(entry, devicePublicKey, 0)
    End Function

    Private Shared Function VerifyEntryCore(entry As SilaOfflineEntry, devicePublicKey As String, verified As Integer) As SilaOfflineVerifyResult
        If entry Is Nothing Then
            ' A missing entry is reported as BadRef at sequence 0.
            Return Fail(SilaOfflineBreakKind.BadRef, 0, "no entry", verified)
        End If
        If Not IsValidDeviceCode(entry.Device) OrElse entry.Ref <> entry.Seq.ToString(CultureInfo.InvariantCulture) & "-" & entry.Device Then
            Return Fail(SilaOfflineBreakKind.BadRef, entry.Seq, "ref does not match seq and device", verified)
        End If
        ' The hash is compared as text, so the stored value must match PayloadHashSql's spelling
        ' exactly.
        If entry.Payload Is Nothing OrElse VelratoOfflineCanonicalJson.PayloadHashSql(entry.Payload) <> entry.PayloadHash Then
            Return Fail(SilaOfflineBreakKind.BadPayloadHash, entry.Seq, "payload hash does not match the payload", verified)
        End If

        Dim expectedBytes As Byte()
        Try
            ' Recomputed from the entry's own fields, including its own PrevSeal. Whether that
            ' prev_seal links into a chain is checked by VerifyChain.
            expectedBytes = ComputeSealBytes(entry.PrevSeal, entry.Seq, entry.RequestId, entry.PayloadHash,
                                             entry.UserNo, entry.CapturedUtc, entry.Kind, entry.Device,
                                             entry.Ref, entry.LocalDate, entry.App, entry.BranchId)
        Catch ex As ArgumentException
            ' Reached when prev_seal is not 32-byte hex, the sequence is negative, or a text field
            ' is Nothing.
            Return Fail(SilaOfflineBreakKind.BadSeal, entry.Seq, "seal fields are malformed", verified)
        End Try
        ' Compared as text, so a Seal spelled in a different letter case than ToHex produces
        ' fails.
        If VelratoOfflineCrypto.ToHex(expectedBytes) <> entry.Seal Then
            Return Fail(SilaOfflineBreakKind.BadSeal, entry.Seq, "seal does not match the entry fields", verified)
        End If

        Dim signature As Byte()
        Try
            signature = Convert.FromBase64String(entry.Signature)
        Catch ex As System.FormatException
            Return Fail(SilaOfflineBreakKind.BadSignature, entry.Seq, "signature is not base64", verified)
        End Try
        ' The signature is checked against the recomputed bytes, which at this point equal the
        ' stored seal.
        If Not VelratoOfflineCrypto.Verify(expectedBytes, signature, devicePublicKey) Then
            Return Fail(SilaOfflineBreakKind.BadSignature, entry.Seq, "signature does not match the device key", verified)
        End If

        ' A pass reports the count handed in plus one.
        Return New SilaOfflineVerifyResult() With {.Ok = True, .Kind = SilaOfflineBreakKind.None, .Seq = entry.Seq, .Verified = verified + 1}
    End Function

    ''' <summary>
    ''' Ordered entries from the starting sequence and seal: each sequence once and in order, each
    ''' prev_seal the seal before it, each entry verified, and capture times never going backwards.
    ''' </summary>
    Public Shared Function VerifyChain(entries As IEnumerable(Of SilaOfflineEntry),
                                       startingSeal As String,
                                       startingSeq As Long,
                                       devicePublicKey As String) As SilaOfflineVerifyResult
        ' The first entry must carry startingSeq and a prev_seal equal to startingSeal. Both
        ' advance by one for each accepted entry.
        Dim expectedSeq As Long = startingSeq
        Dim expectedPrevSeal As String = startingSeal
        Dim previous As SilaOfflineEntry = Nothing
        Dim verified As Integer = 0
        If entries IsNot Nothing Then
            For Each item As SilaOfflineEntry In entries
                ' A Nothing item is reported at the sequence that was expected in its place.
                If item Is Nothing Then
                    Return Fail(SilaOfflineBreakKind.BadRef, expectedSeq, "empty slot", verified)
                End If
                ' Checked before the order tests. Sequence 5 repeated right after 5 would
                ' otherwise read as OutOfOrder, because 6 was expected.
                If previous IsNot Nothing AndAlso item.Seq = previous.Seq Then
                    Return Fail(SilaOfflineBreakKind.DuplicateSequence, item.Seq, "the same sequence appears twice", verified)
                End If
                ' With start 1 and entries 1, 2, 4, the third item fails as MissingSequence at seq
                ' 3 with Verified 2.
                If item.Seq > expectedSeq Then
                    Return Fail(SilaOfflineBreakKind.MissingSequence, expectedSeq,
                                "sequence " & expectedSeq & " is missing (found " & item.Seq & ")", verified)
                End If
                If item.Seq < expectedSeq Then
                    Return Fail(SilaOfflineBreakKind.OutOfOrder, item.Seq,
                                "sequence " & item.Seq & " found where " & expectedSeq & " was expected", verified)
                End If

                ' Runs before the link check, because its outcome decides which failure is
                ' reported.
                Dim result As SilaOfflineVerifyResult = VerifyEntryCore(item, devicePublicKey, verified)
                ' The entry may have passed, or failed only at its seal or signature. In either
                ' case, a prev_seal that differs from the expected text is reported as
                ' WrongPrevSeal instead. Ref and payload hash failures keep their own kind. The
                ' comparison is ordinary text, so letter case counts.
                If (result.Ok OrElse result.Kind = SilaOfflineBreakKind.BadSeal OrElse result.Kind = SilaOfflineBreakKind.BadSignature) AndAlso
                        item.PrevSeal <> expectedPrevSeal Then
                    Return Fail(SilaOfflineBreakKind.WrongPrevSeal, item.Seq, "prev_seal does not match the previous entry's seal", verified)
                End If
                If Not result.Ok Then
                    Return result
                End If
                ' Equal capture times are allowed; only a strictly earlier time fails.
                If previous IsNot Nothing AndAlso item.CapturedUtc < previous.CapturedUtc Then
                    Return Fail(SilaOfflineBreakKind.CaptureTimeBackwards, item.Seq,
                                "captured time is earlier than the previous entry's", verified)
                End If

                verified += 1
                ' The next entry must link to this seal exactly as stored.
                expectedPrevSeal = item.Seal
                previous = item
                expectedSeq += 1
            Next
        End If
        ' With no entries, or Nothing, the result is Ok at startingSeq - 1 with Verified 0. Start
        ' 10 with three good entries gives Seq 12 and Verified 3.
        Return New SilaOfflineVerifyResult() With {.Ok = True, .Kind = SilaOfflineBreakKind.None, .Seq = expectedSeq - 1, .Verified = verified}
    End Function
End Class
