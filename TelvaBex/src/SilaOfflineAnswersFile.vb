Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>The offline answers file: the company's answers to the <c>sila_web.Request</c> rows of
''' ONE device, gzip-compressed and signed with the company key. It also carries a <b>settle
''' convoy</b> (<c>settled</c> + <c>held[]</c>) that tells every lane which request sequences the
''' answers made final, so no lane re-applies an already-applied final answer across an app
''' restart.</summary>
Public NotInheritable Class SilaOfflineAnswersFile

  ' ---------- on-wire layout (big-endian integers) -------------------------------------------
  ' Offset Size Field
  ' 0      8    magic "SILAANSW"
  ' 8      2    formatVersion = 1
  ' 10     2    flags = 0 (reserved)
  ' 12     32   companyKeyId : VelratoOfflineFileSync.CompanyKeyId of the company public key =
  '             store.Device.CompanyPublicKey
  ' 44     16   localDeviceKey (raw 16-byte Guid == store.Device.DeviceKey, case-insensitive
  '             Guid comparison)
  ' 60     8    serial : issuing serial, MUST be > the last serial APPLIED
  ' 68     8    issuedUtc : unix seconds
  ' 76     8    settled : the settle convoy - every one of this device's requests with a Seq <=
  '             settled is FINAL -> every lane's high-water may advance to settled once the file
  '             is applied
  ' 84     4    answerCount : the number of answer entries - must equal the entry count in the
  '             decoded body
  ' 88     ..   gzip(UTF-8 JSON) body
  '             { "answers": [ one entry per Request of this device in the compose set, oldest
  '                 Seq first ], "held": [ [first,last] ranges of this device's Request
  '                 sequences ] }
  '             each entry: { "requestId": canonical lowercase dashed Guid string,
  '                          "seq": integer, "state": the state the company holds,
  '                          "resultCode": string|null, "errorCode": string|null,
  '                          "errorField": string|null, "documentNo": string|null,
  '                          "resultJson": string|null (the answer payload, up to 2000
  '                              characters - populated only for 'awaiting_approval' and
  '                              'failed'; else null),
  '                          "attempts": int }
  ' 88+bodyLen   4  "AEND"
  ' 92+bodyLen   4  signature length (big-endian)
  ' 96+bodyLen   .. signature by the company key over the SHA-256 of bytes [0..88+bodyLen-1] -
  '                 EVERY header field and the raw gzip body; the signature runs to the end of
  '                 the file, so a file cut anywhere parses as nothing.

  ''' <summary>Wire format version - anything else is rejected.</summary>
  Public Const FormatVersion As Integer = 1
  ''' <summary>Header length: the answers file is a bare raw header (no plaintext length line of
  ''' its own).</summary>
  Public Const HeaderLength As Integer = 88
  ''' <summary>Days of post-final answers the compose keeps - a final Request older than this is
  ''' left out of the answers, which keeps the compose bounded on a terminal that has not synced
  ''' for a long time.</summary>
  Public Const RecentDays As Integer = 45
  ''' <summary>Server soft cap on the finished file. When it is exceeded the compose first drops
  ''' the answer payloads, then keeps only the newest finals, halving their number each pass;
  ''' pending rows are never dropped. When even that does not fit, no file is produced.</summary>
  Public Const SoftMaxBytes As Integer = 3670016
  ''' <summary>The client's fixed decompressed-body budget for answers files - a larger body is
  ''' treated as unreadable.</summary>
  Private Const MaxBodyBytes As Integer = 64 * 1024 * 1024
  ''' <summary>Bound on one entry's <c>resultJson</c> in characters; a longer payload is not
  ''' selected.</summary>
  Private Const MaxJsonCharsPerAnswer As Integer = 2000
  ''' <summary>The state file's name inside the application store. Persisted: the applied
  ''' <c>serial</c>, the settle convoy <c>settled</c> and the <c>held</c> ranges - after an app
  ''' restart nothing may be re-applied either.</summary>
  Public Const StateFileName As String = "login/mailbox-answers.vrf"

  ''' <summary>One decoded entry - exactly the wire fields, nothing derived or spared.</summary>
  Private NotInheritable Class AnswerRow
    ''' <summary>
    ''' ReadSettled fills only Seq and State, and Settle reads nothing else.
    ''' </summary>
    Public RequestId As Guid
    Public Seq As Long
    Public State As String = ""
    Public ErrorCode As String
    Public ErrorField As String
    Public ResultCode As String
    Public DocumentNo As String
    Public ResultJson As String
    Public Attempts As Integer
    Public Recent As Boolean
  End Class

  Private Shared ReadOnly FileMagic As Byte() = Encoding.ASCII.GetBytes("SILAANSW")
  Private Shared ReadOnly TrailerMagic As Byte() = Encoding.ASCII.GetBytes("AEND")
  Private Shared ReadOnly StrictUtf8 As New UTF8Encoding(False, True)

  ''' <summary>
  ''' Only shared members are used, so no instance is ever created.
  ''' </summary>
  Private Sub New()
  End Sub

  '------------------------------------------------------------------------------------------------
  ' Server side - compose. <see cref="Build"/> reads only the company connection; no exception
  ' escapes it.
  '------------------------------------------------------------------------------------------------

  Private Shared ReadOnly SerialGate As New Object
  Private Shared _lastTicks As Long

  ''' <summary>A strictly increasing integer from the UTC clock - the issuing serial of a file.
  ''' Strictly increasing within ONE process (the gate serializes the ticket).</summary>
  Private Shared Function NextSerial() As Long
    SyncLock SerialGate
      Dim now As Long = DateTime.UtcNow.Ticks
      ' Strictly increasing even when the clock stalls or steps back, because a tie or a lower
      ' reading takes the last value plus one tick. This holds within one process only.
      If now <= _lastTicks Then now = _lastTicks + 1
      _lastTicks = now
      Return now
    End SyncLock
  End Function

  ''' <summary>Builds a deviceKey's sealed answers file from the company DB: returns "ok" + the
  ''' sealed file in Bytes, the issuing serial in Serial and the company-settled convoy high-water
  ''' in SettledThroughSeq, or a non-"ok" STATUS (never an exception escapes) - "not_ready", when
  ''' the database/keypair are not present (Build only answers, it never self-heals it);
  ''' "device_unknown", when the deviceKey is not a desktop device of this company.</summary>
  Public Shared Function Build(companyConnectionString As String,
                               deviceKey As Guid) As SilaOfflineAnswersBuild
    Dim result As New SilaOfflineAnswersBuild
    Dim rows As New List(Of AnswerRow)
    Dim companyPublic As String = Nothing
    Dim companyPrivate As String = Nothing
    Try
      Using conn As New SqlClient.SqlConnection(companyConnectionString)
        conn.Open()
        If Not SilaWebRepository.Ready(conn, Nothing) Then
          result.Status = "not_ready"
          Return result
        End If
        ' the company key pair - the public key identifies the company, the private key signs.
        Using cmd As New SqlClient.SqlCommand(
          "SELECT PublicKey,PrivateKey FROM sila_web.DesktopOfflineKey WHERE Id=1", conn)
          Using reader = cmd.ExecuteReader()
            ' A missing key row or a NULL key means there is nothing to sign with, so no file is
            ' produced.
            If Not reader.Read() OrElse reader.IsDBNull(0) OrElse reader.IsDBNull(1) Then
              result.Status = "not_ready"
              Return result
            End If
            companyPublic = Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture)
            companyPrivate = Convert.ToString(reader.GetValue(1), CultureInfo.InvariantCulture)
          End Using
        End Using
        ' the device's code - the terminal's origin filter value
        Dim devicenum As Integer = 0
        Using cmd As New SqlClient.SqlCommand(
          "SELECT DeviceCode FROM sila_web.PosDevice WHERE DeviceKey=@k AND Kind='desktop' AND ISNULL(Released,0)=0", conn)
          cmd.Parameters.Add("@k", SqlDbType.UniqueIdentifier).Value = deviceKey
          Dim code = cmd.ExecuteScalar()
          If code Is Nothing OrElse IsDBNull(code) Then
            result.Status = "device_unknown"
            Return result
          End If
          devicenum = Convert.ToInt32(code, CultureInfo.InvariantCulture)
        End Using
        ' Example: code 7 is sent as "07" and 123 as "123". The value must match OfflineDevice
        ' exactly, and the parameter holds 3 characters.
        Dim deviceCode As String =
          If(devicenum < 100, devicenum.ToString("00", CultureInfo.InvariantCulture),
             devicenum.ToString(CultureInfo.InvariantCulture))
        ' EVERY request of this device with a seq. A final (done/awaiting_approval/failed/
        ' cancelled) row older than RecentDays days is out of compose scope (Recent=0).
        ' The answer payload is selected as ResultJson ONLY for 'awaiting_approval'/'failed'
        ' (SQL CASE) and only when it fits MaxJsonCharsPerAnswer characters (DATALENGTH counts
        ' bytes, two per character).
        Using cmd As New SqlClient.SqlCommand(
          "SELECT r.RequestID,r.Seq,r.State,r.ErrorCode,r.ErrorField,r.ResultCode,r.DocumentNo,r.Attempts," &
          "CASE WHEN r.State IN ('done','awaiting_approval','failed','cancelled') AND " &
          "r.ReceivedUtc<DATEADD(day,-" & RecentDays.ToString(CultureInfo.InvariantCulture) &
          ",SYSUTCDATETIME()) THEN 0 ELSE 1 END," &
          "CASE WHEN r.State IN ('awaiting_approval','failed') AND DATALENGTH(r.ResultJson)<=" &
          (MaxJsonCharsPerAnswer * 2).ToString(CultureInfo.InvariantCulture) & " THEN r.ResultJson END " &
          "FROM sila_web.Request r WHERE r.Origin='desktop' AND r.OfflineDevice=@dev AND r.Seq IS NOT NULL", conn)
          ' the query spans all lanes of the device and the table grows over years - a
          ' deliberately loose ceiling, so a heavy database does not abort the file at the
          ' command timeout.
          cmd.CommandTimeout = 120
          cmd.Parameters.Add("@dev", SqlDbType.VarChar, 3).Value = deviceCode
          Using reader = cmd.ExecuteReader()
            While reader.Read()
              rows.Add(New AnswerRow With {
                .RequestId = reader.GetGuid(0),
                .Seq = Convert.ToInt64(reader.GetValue(1), CultureInfo.InvariantCulture),
                .State = Convert.ToString(reader.GetValue(2), CultureInfo.InvariantCulture),
                .ErrorCode = ColText(reader, 3),
                .ErrorField = ColText(reader, 4),
                .ResultCode = ColText(reader, 5),
                .DocumentNo = ColText(reader, 6),
                .Attempts = Convert.ToInt32(reader.GetValue(7), CultureInfo.InvariantCulture),
                .Recent = Convert.ToInt32(reader.GetValue(8), CultureInfo.InvariantCulture) = 1,
                .ResultJson = ColText(reader, 9)})
            End While
          End Using
        End Using
      End Using
    Catch ex As Exception When TypeOf ex Is SqlClient.SqlException OrElse
                               TypeOf ex Is InvalidOperationException
      ' connection/status probe - no such DB or not a sila_web DB -> no file, as a readiness state.
      result.Status = "not_ready"
      Return result
    End Try
    ' the compose - outside the SQL catch.
    Try
      Dim held As New List(Of Long())
      ' The convoy and held ranges are computed once over all rows, including those outside the
      ' window. Shrinking the answers in later passes therefore never changes settled or held.
      Dim settled As Long = Settle(rows, held)
      Dim serial As Long = NextSerial()
      ' the soft-cap self-regulation: start with all answerable rows and their payloads; if the
      ' file is too large, drop the payloads first, then keep fewer finals (newest first) ->
      ' every pass re-composed.
      Dim count As Integer = 0
      Dim bytes As Byte() = Nothing
      Dim heldFinals As Boolean = True
      Dim finalLimit As Integer = Integer.MaxValue
      ' Pass 0 sends everything. Pass 1 drops the payloads. Passes 2 to 24 halve the kept finals,
      ' so there are at most 23 halvings before giving up.
      For pass As Integer = 0 To 24
        bytes = Compose(rows, heldFinals, finalLimit, held, deviceKey,
                        companyPublic, companyPrivate, serial, settled, count)
        ' SoftMaxBytes is 3,670,016 bytes, which is 3.5 MiB.
        If bytes.Length <= SoftMaxBytes Then Exit For
        ' The flag is passed to Compose as includeJson, so clearing it removes the resultJson
        ' payloads and changes nothing else.
        If heldFinals Then
          heldFinals = False
        Else
          ' every FURTHER pass halves the kept finals; on exhaustion no file is produced.
          Dim removed As Integer = 0
          For Each row As AnswerRow In rows
            If row.Recent AndAlso IsFinal(row.State) Then removed += 1
          Next
          ' Example: 1,000 recent finals that are still too large give 500 kept on this pass, then
          ' 250, 125 and so on down to 0, after which only pending rows are sent. Finals older
          ' than the window are not counted because Compose drops them anyway.
          finalLimit = Math.Min(finalLimit, removed) \ 2
        End If
        ' Cleared so that when the last pass still does not fit, the loop ends with Nothing and
        ' the check below reports no file instead of an oversized one.
        bytes = Nothing
      Next
      If bytes Is Nothing OrElse bytes.Length > SoftMaxBytes Then
        ' even the reduced file does not fit the soft cap: produce nothing.
        result.Status = "not_ready"
        Return result
      End If
      result.Bytes = bytes
      result.Serial = serial
      result.SettledThroughSeq = settled
      result.Count = count
    Catch ex As Exception When TypeOf ex Is VelratoOfflineCryptoException OrElse
                               TypeOf ex Is InvalidDataException OrElse
                               TypeOf ex Is IOException
      ' a key/gzip/size problem: no file this round.
      result.Status = "not_ready"
      result.Bytes = Nothing
    End Try
    Return result
  End Function

  ''' <summary>The company-settled convoy. Per seq whether all its rows are final. Returns the
  ''' highest seq of the contiguous final prefix and fills HELD with the ranges of contiguous
  ''' seqs.</summary>
  Private Shared Function Settle(rows As List(Of AnswerRow),
                                 held As List(Of Long())) As Long
    Dim byseq As New SortedDictionary(Of Long, Boolean)
    For Each row As AnswerRow In rows
      Dim allfinal As Boolean = True
      ' Several rows can share a seq. TryGetValue loads the flag stored so far, and the seq stays
      ' final only if every one of its rows is final.
      If byseq.TryGetValue(row.Seq, allfinal) Then
        byseq(row.Seq) = allfinal AndAlso IsFinal(row.State)
      Else
        byseq(row.Seq) = IsFinal(row.State)
      End If
    Next
    Dim settled As Long = 0
    Dim gapped As Boolean = False
    Dim prev As Long = 0
    Dim first As Boolean = True
    ' Example: seqs 1, 2, 3 final, 4 pending, 5 final and 7 final give settled = 3 and held =
    ' [1,5],[7,7]. The run starts at the lowest seq present, not at 1. With no rows the result is
    ' settled = 0 and held is empty.
    For Each kv As KeyValuePair(Of Long, Boolean) In byseq
      ' Held merges consecutive seqs whatever their state, so it records which sequences exist,
      ' not which are final.
      If held.Count > 0 AndAlso kv.Key = held(held.Count - 1)(1) + 1 Then
        held(held.Count - 1)(1) = kv.Key
      Else
        held.Add(New Long() {kv.Key, kv.Key})
      End If
      If Not gapped Then
        If Not first AndAlso kv.Key <> prev + 1 Then
          gapped = True ' a gap in the seqs: nothing above is final.
        ElseIf Not kv.Value Then
          gapped = True
        Else
          settled = kv.Key
        End If
      End If
      prev = kv.Key
      first = False
    Next
    Return settled
  End Function

  ''' <summary>Reads only the company-settled convoy high-water of a deviceKey from the company DB:
  ''' returns "ok" with the high-water in settled, or "not_ready"/"device_unknown" as
  ''' <see cref="Build"/> does.</summary>
  Friend Shared Function ReadSettled(companyConnectionString As String,
                                     deviceKey As Guid,
                                     ByRef settled As Long) As String
    ' Reset first so that every non-"ok" return leaves settled at 0.
    settled = 0
    Dim rows As New List(Of AnswerRow)
    Try
      Using conn As New SqlClient.SqlConnection(companyConnectionString)
        conn.Open()
        If Not SilaWebRepository.Ready(conn, Nothing) Then
          Return "not_ready"
        End If
        Dim devicenum As Integer = 0
        Using cmd As New SqlClient.SqlCommand(
          "SELECT DeviceCode FROM sila_web.PosDevice WHERE DeviceKey=@k AND Kind='desktop' AND ISNULL(Released,0)=0", conn)
          cmd.Parameters.Add("@k", SqlDbType.UniqueIdentifier).Value = deviceKey
          Dim code = cmd.ExecuteScalar()
          If code Is Nothing OrElse IsDBNull(code) Then
            Return "device_unknown"
          End If
          devicenum = Convert.ToInt32(code, CultureInfo.InvariantCulture)
        End Using
        Dim deviceCode As String =
          If(devicenum < 100, devicenum.ToString("00", CultureInfo.InvariantCulture),
             devicenum.ToString(CultureInfo.InvariantCulture))
        Using cmd As New SqlClient.SqlCommand(
          "SELECT r.Seq,r.State FROM sila_web.Request r WHERE r.Origin='desktop' AND r.OfflineDevice=@dev AND r.Seq IS NOT NULL", conn)
          cmd.CommandTimeout = 120
          cmd.Parameters.Add("@dev", SqlDbType.VarChar, 3).Value = deviceCode
          Using reader = cmd.ExecuteReader()
            While reader.Read()
              rows.Add(New AnswerRow With {
                .Seq = Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture),
                .State = Convert.ToString(reader.GetValue(1), CultureInfo.InvariantCulture)})
            End While
          End Using
        End Using
      End Using
    Catch ex As Exception When TypeOf ex Is SqlClient.SqlException OrElse
                               TypeOf ex Is InvalidOperationException
      Return "not_ready"
    End Try
    Dim held As New List(Of Long())
    ' This uses the same Settle over the same kind of rows as Build, so both report the same
    ' high-water for unchanged data.
    settled = Settle(rows, held)
    Return "ok"
  End Function

  ''' <summary>Builds and gzips the body, the COMPLETE sealed file is assembled here.</summary>
  Private Shared Function Compose(rows As List(Of AnswerRow),
                                  includeJson As Boolean,
                                  keepFinal As Integer,
                                  held As List(Of Long()),
                                  deviceKey As Guid,
                                  companyPublic As String,
                                  companyPrivate As String,
                                  serial As Long,
                                  settled As Long,
                                  ByRef count As Integer) As Byte()
    Dim pending As New List(Of AnswerRow)
    Dim finals As New List(Of AnswerRow)
    For Each row As AnswerRow In rows
      ' Rows outside the window are left out of the answers, but they still counted toward settled
      ' and held.
      If Not row.Recent Then Continue For ' a final row older than the window - outside scope.
      If IsFinal(row.State) Then
        finals.Add(row)
      Else
        pending.Add(row)
      End If
    Next
    ' only the newest keepFinal finals are entered.
    If keepFinal < finals.Count Then
      ' Sorted newest first so that RemoveRange cuts the oldest finals. The list is sorted again
      ' below so the wire order is oldest Seq first.
      finals.Sort(Function(x, y) y.Seq.CompareTo(x.Seq))
      finals.RemoveRange(keepFinal, finals.Count - keepFinal)
    End If
    pending.AddRange(finals)
    pending.Sort(Function(x, y) x.Seq.CompareTo(y.Seq))
    count = pending.Count
    Dim bodyBytes As Byte()
    Using ms As New MemoryStream()
      Using gzip As New GZipStream(ms, CompressionLevel.Optimal, True)
        Using sw As New StreamWriter(gzip, New UTF8Encoding(False))
          Using writer As New JsonTextWriter(sw)
            writer.Formatting = Formatting.None
            writer.WriteStartObject()
            writer.WritePropertyName("answers")
            writer.WriteStartArray()
            For Each row As AnswerRow In pending
              writer.WriteStartObject()
              ' The "D" format gives the canonical lowercase dashed form that the layout requires.
              writer.WritePropertyName("requestId") : writer.WriteValue(row.RequestId.ToString("D"))
              writer.WritePropertyName("seq") : writer.WriteValue(row.Seq)
              writer.WritePropertyName("state") : writer.WriteValue(row.State)
              writer.WritePropertyName("resultCode") : writer.WriteValue(row.ResultCode)
              writer.WritePropertyName("errorCode") : writer.WriteValue(row.ErrorCode)
              writer.WritePropertyName("errorField") : writer.WriteValue(row.ErrorField)
              writer.WritePropertyName("documentNo") : writer.WriteValue(row.DocumentNo)
              ' Without payloads the property is still written, as null, so every entry has the
              ' same fields.
              writer.WritePropertyName("resultJson") : writer.WriteValue(If(includeJson, row.ResultJson, Nothing))
              writer.WritePropertyName("attempts") : writer.WriteValue(row.Attempts)
              writer.WriteEndObject()
            Next
            writer.WriteEndArray()
            writer.WritePropertyName("held")
            writer.WriteStartArray()
            For Each rng As Long() In held
              writer.WriteStartArray()
              writer.WriteValue(rng(0))
              writer.WriteValue(rng(1))
              writer.WriteEndArray()
            Next
            writer.WriteEndArray()
            writer.WriteEndObject()
          End Using
        End Using
      End Using
      ' ToArray runs only after the JSON writer, the StreamWriter and the GZipStream are closed,
      ' so the gzip footer is included. leaveOpen keeps the MemoryStream usable for this.
      bodyBytes = ms.ToArray()
    End Using
    Dim header As Byte() = New Byte(HeaderLength - 1) {}
    Buffer.BlockCopy(FileMagic, 0, header, 0, 8)
    ' The version is big-endian 16-bit, so byte 8 stays 0. The flags at 10 and 11 stay 0 from the
    ' new array.
    header(9) = FormatVersion
    Buffer.BlockCopy(VelratoOfflineFileSync.CompanyKeyId(companyPublic), 0, header, 12, 32)
    Buffer.BlockCopy(GuidRawBytes(deviceKey), 0, header, 44, 16)
    Buffer.BlockCopy(VelratoOfflineCrypto.UInt64BE(CULng(serial)), 0, header, 60, 8)
    Dim issuedUtc As Long =
      CLng((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
    ' Clamped at 0 so that a clock before 1970 cannot wrap into a huge unsigned value.
    Buffer.BlockCopy(VelratoOfflineCrypto.UInt64BE(CULng(Math.Max(0L, issuedUtc))), 0, header, 68, 8)
    Buffer.BlockCopy(VelratoOfflineCrypto.UInt64BE(CULng(settled)), 0, header, 76, 8)
    ' Count is written after the pending and finals lists are merged, so it matches the number of
    ' entries written to the body.
    Buffer.BlockCopy(VelratoOfflineCrypto.UInt32BE(CUInt(pending.Count)), 0, header, 84, 4)
    Dim signable As Byte() = New Byte(HeaderLength + bodyBytes.Length - 1) {}
    Buffer.BlockCopy(header, 0, signable, 0, HeaderLength)
    Buffer.BlockCopy(bodyBytes, 0, signable, HeaderLength, bodyBytes.Length)
    Dim signature As Byte() = VelratoOfflineCrypto.Sign(VelratoOfflineCrypto.Sha256Bytes(signable), companyPrivate)
    ' Example: a 2,000-byte body with a 256-byte signature gives 88 + 2,000 + 8 + 256 = 2,352
    ' bytes.
    Dim sealed As Byte() = New Byte(signable.Length + 8 + signature.Length - 1) {}
    Buffer.BlockCopy(signable, 0, sealed, 0, signable.Length)
    Buffer.BlockCopy(TrailerMagic, 0, sealed, signable.Length, 4)
    Buffer.BlockCopy(VelratoOfflineCrypto.UInt32BE(CUInt(signature.Length)), 0, sealed, signable.Length + 4, 4)
    Buffer.BlockCopy(signature, 0, sealed, signable.Length + 8, signature.Length)
    Return sealed
  End Function

  '------------------------------------------------------------------------------------------------
  ' Client side - verify + settle. The marking itself runs in
  ' <see cref="VelratoOfflineSync.ApplyAnswer"/>.
  '------------------------------------------------------------------------------------------------

  ''' <summary>Verifies and applies the sealed file. "ok" = verified and applied under Serial;
  ''' SettledThroughSeq and Held carry the settle convoy (the caller advances every lane's
  ''' high-water past SettledThroughSeq). "stale" = the serial is not past the last APPLIED one -
  ''' discard. "bad_format", "wrong_company", "wrong_device" and "file_altered" reject the
  ''' file.</summary>
  Public Shared Function Apply(store As VelratoOfflineStore, bytes As Byte()) As SilaOfflineAnswersApplyResult
    Dim result As New SilaOfflineAnswersApplyResult
    Try
      result.Status = "bad_format"
      ' Example: 88 header bytes, 8 trailer bytes and at least a 64-byte signature make 160 bytes,
      ' the smallest file that is read.
      If bytes Is Nothing OrElse bytes.Length < HeaderLength + 8 + 64 Then
        Return result
      End If
      For i As Integer = 0 To 7
        If bytes(i) <> FileMagic(i) Then Return result
      Next
      If ((CInt(bytes(8)) << 8) Or bytes(9)) <> FormatVersion Then Return result
      If bytes(10) <> 0 OrElse bytes(11) <> 0 Then Return result
      ' the trailer whose stated signature length reaches exactly to the end of the file.
      Dim total As Integer = bytes.Length
      Dim lineOffset As Integer = -1
      ' The trailer is searched from the end with the signature length limited to 64 through 1024
      ' bytes. Example: a 500-byte file scans offsets 428 down to 88. The first hit, which is the
      ' shortest signature, wins only if its stated length reaches exactly to the end of the file.
      For scan As Integer = total - 8 - 64 To Math.Max(HeaderLength, total - 8 - 1024) Step -1
        If bytes(scan) = TrailerMagic(0) AndAlso bytes(scan + 1) = TrailerMagic(1) AndAlso
           bytes(scan + 2) = TrailerMagic(2) AndAlso bytes(scan + 3) = TrailerMagic(3) AndAlso
           VelratoOfflineCrypto.ReadUInt32BE(bytes, scan + 4) = total - scan - 8 Then
          lineOffset = scan
          Exit For
        End If
      Next
      If lineOffset < 0 Then Return result
      ' Framing is checked before the store, so an unprovisioned store is reported only for a file
      ' that is otherwise well formed.
      If store Is Nothing OrElse Not store.IsProvisioned Then
        result.Status = "wrong_company"
        Return result
      End If
      Dim device As SilaOfflineDeviceInfo = store.Device
      Dim keyid(31) As Byte
      Buffer.BlockCopy(bytes, 12, keyid, 0, 32)
      ' Compared in fixed time, and only against the key id of the public key this device was
      ' provisioned with.
      If Not VelratoOfflineCrypto.FixedTimeEquals(VelratoOfflineFileSync.CompanyKeyId(device.CompanyPublicKey), keyid) Then
        result.Status = "wrong_company"
        Return result
      End If
      Dim deviceRaw(15) As Byte
      Buffer.BlockCopy(bytes, 44, deviceRaw, 0, 16)
      Dim deviceParsed As Guid
      ' The raw bytes are the Guid's "N" hex text in order, as written by GuidRawBytes, and not
      ' the mixed-endian layout of Guid.ToByteArray. Both sides must keep to this same conversion.
      If Not Guid.TryParseExact(VelratoOfflineCrypto.ToHex(deviceRaw), "N", deviceParsed) OrElse
         Not String.Equals(deviceParsed.ToString("D"), device.DeviceKey, StringComparison.OrdinalIgnoreCase) Then
        result.Status = "wrong_device"
        Return result
      End If
      Dim signable As Byte() = New Byte(lineOffset - 1) {}
      Buffer.BlockCopy(bytes, 0, signable, 0, lineOffset)
      Dim signature As Byte() = New Byte(total - lineOffset - 8 - 1) {}
      Buffer.BlockCopy(bytes, lineOffset + 8, signature, 0, signature.Length)
      ' The signature covers every byte before the trailer, which is the header and the gzip body.
      ' The key id and device checked above are therefore only trusted from here on.
      If Not VelratoOfflineCrypto.Verify(VelratoOfflineCrypto.Sha256Bytes(signable), signature, device.CompanyPublicKey) Then
        result.Status = "file_altered"
        Return result
      End If
      ' everything after this point is the delivery arbitration.
      Dim serial As Long = ReadSigned(bytes, 60)
      Dim settled As Long = ReadSigned(bytes, 76)
      Dim count As Long = VelratoOfflineCrypto.ReadUInt32BE(bytes, 84)
      ' ReadSigned returns -1 for values with the top bit set, so such a serial or settled value
      ' ends as bad_format.
      If serial < 1 OrElse settled < 0 Then Return result
      result.Serial = serial
      ' any serial at or below the last APPLIED one is OLD - discard (the current file carries
      ' everything).
      Dim applied As Long = ReadLastSerial(store)
      ' The stale check comes before the body is unpacked, so an old file costs no decompression.
      ' Serials come from server clock ticks, and a file is only newer if its ticks are higher.
      If serial <= applied Then
        result.Status = "stale"
        Return result
      End If
      ' lineOffset is at least HeaderLength because the scan never goes below it, so the length is
      ' never negative.
      Dim body As JObject = ParseBody(bytes, HeaderLength,
                                      lineOffset - HeaderLength)
      If body Is Nothing Then Return result
      Dim answersNode As JArray = TryCast(body("answers"), JArray)
      Dim heldNode As JArray = TryCast(body("held"), JArray)
      ' the framing must agree with the body - a count mismatch is a malformed file.
      If answersNode Is Nothing OrElse heldNode Is Nothing OrElse answersNode.Count <> count Then Return result
      Dim held As New List(Of Long())
      ' Every held range is checked before any answer is applied. One bad range rejects the whole
      ' file with no request touched.
      For Each node As JToken In heldNode
        Dim pair As JArray = TryCast(node, JArray)
        If pair Is Nothing OrElse pair.Count <> 2 OrElse
           pair(0).Type <> JTokenType.Integer OrElse
           pair(1).Type <> JTokenType.Integer Then Return result
        Dim first As Long = pair(0).ToObject(Of Long)
        Dim last As Long = pair(1).ToObject(Of Long)
        If first < 1 OrElse last < first Then Return result
        held.Add(New Long() {first, last})
      Next
      ' only deposited/waiting/failed requests take an answer - looked up by request id.
      Dim files As New Dictionary(Of Guid, SilaOfflineStateInfo)
      For Each info As SilaOfflineStateInfo In store.ListStates()
        ' Only requests still in these local states take an answer. Entries with an unknown id, or
        ' for a request in any other state, are skipped and not counted in any tally.
        If info.State = "deposited" OrElse info.State = "waiting" OrElse info.State = "failed" Then
          Dim requestKey As Guid
          ' If two local states share a RequestId, the later one in the list replaces the earlier.
          If Guid.TryParse(info.RequestId, requestKey) Then files(requestKey) = info
        End If
      Next
      Dim tally As New VelratoOfflineReadResult
      For Each node As JToken In answersNode
        Dim info As JObject = TryCast(node, JObject)
        If info Is Nothing Then Return result
        Dim requestGuid As Guid
        ' An entry whose requestId does not parse is skipped, not rejected.
        If Not Guid.TryParse(JText(info, "requestId"), requestGuid) Then Continue For
        Dim entry As SilaOfflineStateInfo = Nothing
        If Not files.TryGetValue(requestGuid, entry) Then Continue For
        Try
          VelratoOfflineSync.ApplyAnswer(store, entry, JText(info, "state"), JText(info, "resultCode"),
            JText(info, "errorCode"), VelratoOfflineSync.OfficialNumberOf(JText(info, "documentNo")), tally)
        Catch ex As ArgumentException
          ' an entry the request can no longer take counts as unchanged.
          tally.Unchanged += 1
        End Try
      Next
      result.Done = tally.Done
      result.Waiting = tally.Waiting
      result.Failed = tally.Failed
      result.Unchanged = tally.Unchanged
      ' Applied leaves out Unchanged, so it counts only the answers that moved a request to done,
      ' waiting or failed.
      result.Applied = tally.Done + tally.Waiting + tally.Failed
      result.SettledThroughSeq = settled
      result.Held.AddRange(held)
      result.Status = "ok"
      ' The state file is written last, so the serial is recorded only after every entry went
      ' through. If this write throws, the catch turns the result into bad_format and a later file
      ' with the same serial is not yet stale.
      WriteLastApplied(store, serial, settled, held)
    Catch ex As Exception When TypeOf ex Is IOException OrElse
                               TypeOf ex Is UnauthorizedAccessException OrElse
                               TypeOf ex Is InvalidDataException OrElse
                               TypeOf ex Is JsonException OrElse
                               TypeOf ex Is ArgumentException OrElse
                               TypeOf ex Is FormatException OrElse
                               TypeOf ex Is InvalidCastException
      ' malformed delivery or store failure -> an "ok" reached before the failure is withdrawn.
      If result.Status = "ok" Then result.Status = "bad_format"
    End Try
    Return result
  End Function

  ''' <summary>The settlement status as of the LAST applied file for the Login display - same empty
  ''' state as at startup: "none", when no file was ever applied/the store is not provisioned.</summary>
  Public Shared Function LastApplied(store As VelratoOfflineStore) As SilaOfflineAnswersApplyResult
    Dim result As New SilaOfflineAnswersApplyResult With {.Status = "none"}
    Try
      Dim state As JObject = ReadStateObject(store)
      If state Is Nothing Then Return result
      result.Serial = state.Value(Of Long)("serial")
      result.SettledThroughSeq = state.Value(Of Long)("settled")
      Dim heldNode As JArray = TryCast(state("held"), JArray)
      If heldNode IsNot Nothing Then
        For Each node As JToken In heldNode
          Dim pair As JArray = TryCast(node, JArray)
          If pair IsNot Nothing AndAlso pair.Count = 2 Then
            result.Held.Add(New Long() {pair(0).ToObject(Of Long), pair(1).ToObject(Of Long)})
          End If
        Next
      End If
      result.Status = "ok"
    Catch ex As Exception When TypeOf ex Is JsonException OrElse
                               TypeOf ex Is InvalidCastException OrElse
                               TypeOf ex Is FormatException OrElse
                               TypeOf ex Is ArgumentException
      ' corrupted state file -> empty state.
      result.Status = "none"
      result.Serial = 0
      result.SettledThroughSeq = 0
      result.Held.Clear()
    End Try
    Return result
  End Function

#Region "shared helpers"

  ''' <summary>The final states - once final, forever final.</summary>
  Private Shared Function IsFinal(state As String) As Boolean
    Return state = "done" OrElse state = "awaiting_approval" OrElse
           state = "failed" OrElse state = "cancelled"
  End Function

  ''' <summary>
  ''' The bytes are the 32-character "N" hex text decoded in order. Apply reads them back with the
  ''' same format.
  ''' </summary>
  Private Shared Function GuidRawBytes(value As Guid) As Byte()
    Dim bytes As Byte() = Nothing
    If Not VelratoOfflineCrypto.TryFromHex(value.ToString("N"), 16, bytes) Then
      Throw New InvalidDataException("guid")
    End If
    Return bytes
  End Function

  Private Shared Function ColText(reader As SqlClient.SqlDataReader,
                                  index As Integer) As String
    If reader.IsDBNull(index) Then Return Nothing
    Return Convert.ToString(reader.GetValue(index), CultureInfo.InvariantCulture)
  End Function

  Private Shared Function ReadSigned(data As Byte(), offset As Integer) As Long
    Dim value As ULong = 0
    For i As Integer = 0 To 7
      value = (value << 8) Or data(offset + i)
    Next
    ' Values above Long.MaxValue come back as -1 so callers can reject them with a plain sign
    ' check.
    If value > CULng(Long.MaxValue) Then Return -1
    Return CLng(value)
  End Function

  Private Shared Function JText(o As JObject, name As String) As String
    Dim v As JToken = o(name)
    ' A missing or null property comes back as "", so ApplyAnswer never receives Nothing from
    ' here.
    If v Is Nothing OrElse v.Type = JTokenType.Null Then Return ""
    Return Convert.ToString(v.ToObject(Of String), CultureInfo.InvariantCulture)
  End Function

  ''' <summary>Unpacks gzip(UTF-8 JSON) bounding the size - a body over the upper limit is
  ''' discarded instead of flooding the memory.</summary>
  Private Shared Function ParseBody(bytes As Byte(),
                                    offset As Integer,
                                    length As Integer) As JObject
    Try
      Using input As New MemoryStream(bytes, offset, length, False)
        Using gzip As New GZipStream(input, CompressionMode.Decompress)
          Using output As New MemoryStream()
            Dim buffer(65535) As Byte
            Do
              Dim readCount As Integer = gzip.Read(buffer, 0, buffer.Length)
              If readCount <= 0 Then Exit Do
              output.Write(buffer, 0, readCount)
              ' Checked after every 64 KiB chunk, so a body that expands too far is dropped once
              ' it passes 64 MiB, before the JSON is built.
              If output.Length > MaxBodyBytes Then Return Nothing
            Loop
            Using reader As New JsonTextReader(
              New StringReader(StrictUtf8.GetString(output.ToArray())))
              reader.DateParseHandling = DateParseHandling.None
              ' The expected body nests only three levels: the object, then the answers or held
              ' array, then an entry or a pair.
              reader.MaxDepth = 8
              Dim parsed As JObject = JObject.Load(reader)
              ' Any token after the root object means trailing content, and the body is rejected.
              If reader.Read() Then Return Nothing
              Return parsed
            End Using
          End Using
        End Using
      End Using
    Catch ex As Exception When TypeOf ex Is InvalidDataException OrElse
                               TypeOf ex Is JsonException OrElse
                               TypeOf ex Is Text.DecoderFallbackException OrElse
                               TypeOf ex Is IOException
      Return Nothing
    End Try
  End Function

#Region "state file"

  ''' <summary>
  ''' Parse errors are not caught here. Each caller decides that a corrupt state file means the
  ''' empty state.
  ''' </summary>
  Private Shared Function ReadStateObject(store As VelratoOfflineStore) As JObject
    If store Is Nothing Then Return Nothing
    Dim bytes As Byte() = store.ReadProtected(StateFileName)
    If bytes Is Nothing Then Return Nothing
    Using reader As New JsonTextReader(New StringReader(StrictUtf8.GetString(bytes)))
      reader.DateParseHandling = DateParseHandling.None
      reader.MaxDepth = 8
      Return JObject.Load(reader)
    End Using
  End Function

  Private Shared Function ReadLastSerial(store As VelratoOfflineStore) As Long
    Try
      Dim state As JObject = ReadStateObject(store)
      If state Is Nothing Then Return 0
      Return state.Value(Of Long)("serial")
    Catch ex As Exception When TypeOf ex Is JsonException OrElse
                               TypeOf ex Is InvalidCastException OrElse
                               TypeOf ex Is FormatException OrElse
                               TypeOf ex Is Text.DecoderFallbackException
      ' corrupted state file -> consider it as if nothing has yet been applied.
      Return 0
    End Try
  End Function

  ''' <summary>The arbitration state - saved after a verified application: the serial later files
  ''' are checked against, the settle convoy and the held ranges.</summary>
  Private Shared Sub WriteLastApplied(store As VelratoOfflineStore,
                                      serial As Long,
                                      settled As Long,
                                      held As List(Of Long()))
    Dim o As New JObject
    ' The state file's own version, kept apart from the wire FormatVersion.
    o("v") = New JValue(1L)
    o("serial") = New JValue(serial)
    o("settled") = New JValue(settled)
    Dim heldNode As New JArray
    For Each rng As Long() In held
      heldNode.Add(New JArray(New Object() {New JValue(rng(0)), New JValue(rng(1))}))
    Next
    o("held") = heldNode
    o("applied_utc") = New JValue(SilaOfflineLogin.FormatUtc(DateTime.UtcNow))
    ' GetBytes writes no byte-order mark, so the strict reader above can read the file back.
    store.WriteProtected(StateFileName,
                         Encoding.UTF8.GetBytes(o.ToString(Formatting.None)))
  End Sub

#End Region

#End Region

End Class
