' Talks to a mailbox HTTP service in two roles: an owner, whose bearer comes from a supplied
' session-token source, and a device, which mints its own bearer by signing a server challenge
' with its private key. Every public operation hands a request-building lambda to ExchangeAsync.
' ExchangeAsync resolves the bearer, runs RawAsync under a timeout and retries once after a 401
' with a re-minted bearer. The resulting Reply is mapped by StatusOf and CodeOf onto
' VelratoMailboxResult, so failures surface as status and code strings rather than exceptions.
' Uploads hash the file, announce it, push chunks from the offset the service reports and then
' post a completion. Downloads stream into a .part file that is checked and then moved into place;
' the only mutable state is the two cached bearers.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>Client for the mailbox service. Every operation resolves into a
''' <see cref="VelratoMailboxResult"/>, so callers see one error convention, and every
''' exchange is time-bounded.</summary>
Partial Public NotInheritable Class SilaMailboxClient

    ' ----- Bounds -----
    ' Small JSON exchanges must finish quickly; chunk bodies get enough time for one
    ' 4 MiB chunk; a streamed body is bounded per read rather than on total duration.
    ' These values stay private - callers consume the outcome vocabulary, not the bounds.
    Private Const JsonTimeoutSeconds As Integer = 30
    ''' <summary>
    ''' Used for each chunk post, the answers upload and the complete calls, all of which may carry
    ''' or finalise up to a few MiB of body.
    ''' </summary>
    Private Const ChunkTimeoutSeconds As Integer = 180
    ''' <summary>
    ''' Bounds a download only until the response headers arrive, because downloads are sent as
    ''' streamed calls; the body that follows is bounded per read by IdleReadSeconds in
    ''' CopyBodyAsync.
    ''' </summary>
    Private Const HeaderTimeoutSeconds As Integer = 60
    ''' <summary>Body-read stall window for a streamed response - armed before every
    ''' single receive. Large downloads are not cut off on whole-call duration; only a
    ''' link that stops delivering bytes for this long is treated as stalled.</summary>
    Private Const IdleReadSeconds As Integer = 60
    ''' <summary>
    ''' Serves both as the fallback chunk size when the service reports none and as the upper clamp
    ''' on the push buffer in PushFileAsync.
    ''' </summary>
    Private Const DefaultChunkBytes As Integer = 4 * 1024 * 1024
    ''' <summary>
    ''' Lower clamp for the push buffer, so a tiny chunkBytes from the service cannot shrink each
    ''' chunk post below 64 KiB.
    ''' </summary>
    Private Const MinChunkBytes As Integer = 64 * 1024
    ''' <summary>Largest work file accepted for upload.</summary>
    Private Const MaxWorkBytes As Long = 512L * 1024 * 1024
    ''' <summary>
    ''' Applied on both sides: PutAnswersAsync refuses a larger blob before sending, and
    ''' GetAnswersAsync refuses a larger body after reading.
    ''' </summary>
    Private Const MaxAnswersBytes As Integer = 4 * 1024 * 1024
    ''' <summary>
    ''' Checked against the raw manifest bytes, before the Base64 encoding that enlarges them by
    ''' about a third in the JSON body.
    ''' </summary>
    Private Const MaxManifestBytes As Integer = 256 * 1024

    ' ----- Resumable-upload guards -----
    Private Const ListLimit As Integer = 100
    ' After this many consecutive non-advancing offsets the upload gives up with
    ' no_progress instead of looping.
    Private Const MaxStalls As Integer = 4

    Friend Shared HandlerFactory As Func(Of HttpMessageHandler)
    Private ReadOnly _http As HttpClient
    Private ReadOnly _mailboxId As String
    ''' <summary>
    ''' Guid.Empty for a client built by ForOwner, which makes every device-route call fail locally
    ''' with bad_device_key.
    ''' </summary>
    Private ReadOnly _deviceKey As Guid
    Private ReadOnly _devicePrivateKeyXml As String
    ''' <summary>
    ''' Nothing for a client built by ForDevice, which makes every owner-route call fail locally
    ''' with no_owner_session.
    ''' </summary>
    Private ReadOnly _ownerToken As Func(Of CancellationToken, Task(Of String))
    ''' <summary>
    ''' Serialises device bearer minting, so concurrent device calls wait for one challenge round
    ''' trip instead of each starting their own.
    ''' </summary>
    Private ReadOnly _deviceGate As SemaphoreSlim
    ''' <summary>
    ''' Cleared before each mint attempt, so a failed mint leaves no bearer behind for the next call
    ''' to serve.
    ''' </summary>
    Private _deviceToken As String
    Private _deviceUntilUtc As Date
    ''' <summary>
    ''' Last owner bearer handed out; it is served until a 401 names it as rejected, and it is
    ''' cleared when the session source yields nothing new.
    ''' </summary>
    Private _ownerCached As String

    ''' <summary>
    ''' Owner clients carry no device identity, so only the owner operations and the unauthenticated
    ''' challenge routes can succeed through them.
    ''' </summary>
    Public Shared Function ForOwner(serviceUrl As String, mailboxId As String,
                                    sessionToken As Func(Of CancellationToken, Task(Of String))) As SilaMailboxClient
        Return New SilaMailboxClient(serviceUrl, mailboxId, Guid.Empty, Nothing, sessionToken)
    End Function

    ''' <summary>
    ''' Device clients carry no session source, so calls that take the owner route resolve to an
    ''' unauthorized result without reaching the service.
    ''' </summary>
    Public Shared Function ForDevice(serviceUrl As String, mailboxId As String, deviceKey As Guid,
                                     devicePrivateKeyXml As String) As SilaMailboxClient
        Return New SilaMailboxClient(serviceUrl, mailboxId, deviceKey, devicePrivateKeyXml, Nothing)
    End Function

    ' =================================================================
    ' Owner operations
    ' =================================================================

    ''' <summary>Creates or relabels the mailbox over the owner route.</summary>
    Public Async Function EnsureMailboxAsync(label As String, token As CancellationToken) As Task(Of VelratoMailboxResult)
        ' A null label is sent as an empty string, so the body always carries the label member.
        Dim body As New JObject From {{"label", If(label, String.Empty)}}
        Using http = Await ExchangeAsync(
            Function() JsonRequest(HttpMethod.Put, MailboxRoute(String.Empty), body),
            AuthMode.Owner, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
            Return Plain(http)
        End Using
    End Function

    ''' <summary>Registers a device: its public key, branch, device code and label.
    ''' Owner route only.</summary>
    Public Async Function PutDeviceAsync(device As VelratoMailboxDevice, token As CancellationToken) As Task(Of VelratoMailboxResult)
        ' Refused locally, before any bearer is resolved or any request is sent; the device key
        ' also forms part of the route below.
        If device Is Nothing OrElse device.DeviceKey = Guid.Empty Then Return Local("refused", "bad_device")
        Dim body As New JObject From {
            {"publicKey", If(device.PublicKey, String.Empty)},
            {"branchId", device.BranchId},
            {"deviceCode", If(device.DeviceCode, String.Empty)},
            {"label", If(device.Label, String.Empty)}}
        Using http = Await ExchangeAsync(
            Function() JsonRequest(HttpMethod.Put, MailboxRoute("/devices/" & KeyText(device.DeviceKey)), body),
            AuthMode.Owner, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
            Return Plain(http)
        End Using
    End Function

    ''' <summary>Removes a device from the registry.</summary>
    Public Async Function RemoveDeviceAsync(deviceKey As Guid, token As CancellationToken) As Task(Of VelratoMailboxResult)
        Using http = Await ExchangeAsync(
            Function() New HttpRequestMessage(HttpMethod.Delete, MailboxRoute("/devices/" & KeyText(deviceKey))),
            AuthMode.Owner, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
            Return Plain(http)
        End Using
    End Function

    ''' <summary>One page of uploaded work items after the given cursor.</summary>
    Public Async Function ListWorkAsync(afterCursor As String, token As CancellationToken) As Task(Of VelratoMailboxResult(Of VelratoMailboxWorkPage))
        ' With a cursor of "abc", the route becomes v1/mailboxes/{id}/work?limit=100&after=abc;
        ' the cursor is escaped so reserved characters cannot break the query.
        Dim route As String = MailboxRoute("/work?limit=" & ListLimit.ToString(CultureInfo.InvariantCulture) &
                                           If(String.IsNullOrEmpty(afterCursor), String.Empty, "&after=" & Uri.EscapeDataString(afterCursor)))
        Using http = Await ExchangeAsync(
            Function() New HttpRequestMessage(HttpMethod.Get, route),
            AuthMode.Owner, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
            If Not http.Success Then Return Failure(Of VelratoMailboxWorkPage)(http)
            Dim page As New VelratoMailboxWorkPage()
            Dim doc As JObject = http.Json
            If doc IsNot Nothing Then
                page.Next = TextOf(doc, "next")
                Dim items As JArray = TryCast(Member(doc, "items"), JArray)
                If items IsNot Nothing Then
                    ' OfType skips array entries that are not objects instead of failing the cast.
                    For Each item As JObject In items.OfType(Of JObject)()
                        Dim entry As New VelratoMailboxWorkItem With {
                            .ItemId = GuidOf(item, "itemId"),
                            .DeviceKey = GuidOf(item, "deviceKey"),
                            .Name = TextOf(item, "name"),
                            .Size = LongOf(item, "size"),
                            .Sha256 = TextOf(item, "sha256").ToLowerInvariant(),
                            .FirstSeq = LongOf(item, "firstSeq"),
                            .LastSeq = LongOf(item, "lastSeq"),
                            .ReceivedUtc = UtcOf(item, "receivedUtc").GetValueOrDefault()}
                        ' Entries whose itemId is missing or does not parse as a Guid are dropped,
                        ' so every returned item has a usable id for AckWorkAsync and
                        ' DownloadWorkAsync.
                        If entry.ItemId <> Guid.Empty Then page.Items.Add(entry)
                    Next
                End If
            End If
            Return Success(http, page)
        End Using
    End Function

    ''' <summary>Reports the owner's verdict on a work item: imported or rejected,
    ''' with an optional code.</summary>
    Public Async Function AckWorkAsync(itemId As Guid, imported As Boolean, code As String,
                                       token As CancellationToken) As Task(Of VelratoMailboxResult)
        ' The verdict is reduced to one of two strings; a null code is sent as empty.
        Dim body As New JObject From {
            {"result", If(imported, "imported", "rejected")},
            {"code", If(code, String.Empty)}}
        Using http = Await ExchangeAsync(
            Function() JsonRequest(HttpMethod.Post, MailboxRoute("/work/" & KeyText(itemId) & "/ack"), body),
            AuthMode.Owner, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
            Return Plain(http)
        End Using
    End Function

    ''' <summary>Uploads an answers blob for a device over the owner route; the
    ''' SHA-256 of the raw bytes and the serial travel in headers.</summary>
    Public Async Function PutAnswersAsync(deviceKey As Guid, serial As Long, bytes As Byte(),
                                          token As CancellationToken) As Task(Of VelratoMailboxResult)
        Dim answersBytes As Byte() = bytes
        If answersBytes Is Nothing OrElse answersBytes.Length = 0 Then Return Local("refused", "empty_answers")
        If answersBytes.Length > MaxAnswersBytes Then Return Local("refused", "answers_too_large")
        ' Digest and serial text are computed once outside the builder, so the one retry after a
        ' 401 rebuilds the request without hashing again.
        Dim sha As String = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(answersBytes))
        Dim serialText As String = serial.ToString(CultureInfo.InvariantCulture)
        ' The builder makes a fresh ByteArrayContent each time it runs, so a retried request never
        ' reuses content that was already sent.
        Using http = Await ExchangeAsync(
            Function()
                Dim message As New HttpRequestMessage(HttpMethod.Put, MailboxRoute("/answers/" & KeyText(deviceKey)))
                message.Content = New ByteArrayContent(answersBytes)
                message.Content.Headers.ContentType = New MediaTypeHeaderValue("application/octet-stream")
                message.Headers.TryAddWithoutValidation("X-Sila-Sha256", sha)
                message.Headers.TryAddWithoutValidation("X-Sila-Answers-Serial", serialText)
                Return message
            End Function,
            AuthMode.Owner, ChunkTimeoutSeconds, False, token).ConfigureAwait(False)
            Return Plain(http)
        End Using
    End Function

    ''' <summary>Uploads a snapshot file over the owner route: announces it with its
    ''' size, SHA-256 and manifest, sends the chunks from the offset the service reports,
    ''' then completes it. <paramref name="progress"/> reports absolute bytes sent.</summary>
    Public Async Function UploadSnapshotAsync(snapshotId As Guid, filePath As String,
                                              manifest As Byte(), progress As IProgress(Of Long),
                                              token As CancellationToken) As Task(Of VelratoMailboxResult)
        Dim size As Long = 0
        ' TryFileSize also returns False for a blank path or an inaccessible file, so all of these
        ' report file_missing.
        If Not TryFileSize(filePath, size) Then Return Local("refused", "file_missing")
        If size <= 0 Then Return Local("refused", "file_empty")
        ' A null manifest is sent as empty Base64 rather than refused.
        If manifest Is Nothing Then manifest = New Byte() {}
        If manifest.Length > MaxManifestBytes Then Return Local("refused", "manifest_too_large")
        Dim sha As String
        Try
            ' The whole file is hashed before the service is contacted; read failures become
            ' file_unreadable, and cancellation becomes a transport result.
            sha = Await HashFileAsync(filePath, token).ConfigureAwait(False)
        Catch ex As IOException
            Return Local("refused", "file_unreadable")
        Catch ex As UnauthorizedAccessException
            Return Local("refused", "file_unreadable")
        Catch ex As OperationCanceledException
            Return Local("transport", "cancelled")
        End Try
        Dim createdBody As New JObject From {
            {"snapshotId", KeyText(snapshotId)},
            {"size", size},
            {"sha256", sha},
            {"manifest", Convert.ToBase64String(manifest)}}
        Dim sentOffset As Long = 0
        ' Used only if the announce reply has no JSON body. Once a body is present, a missing
        ' offset or chunkBytes reads as 0 through LongOf; PushFileAsync treats 0 as the default
        ' size and starts from byte 0.
        Dim chunkBytes As Long = DefaultChunkBytes
        Using created = Await ExchangeAsync(
            Function() JsonRequest(HttpMethod.Post, MailboxRoute("/snapshots"), createdBody),
            AuthMode.Owner, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
            If Not created.Success Then Return Plain(created)
            If created.Json IsNot Nothing Then
                sentOffset = LongOf(created.Json, "offset")
                chunkBytes = LongOf(created.Json, "chunkBytes")
            End If
        End Using
        ' Reports the resume point first, so a caller's progress starts at bytes the service
        ' already holds rather than at zero.
        If progress IsNot Nothing Then progress.Report(sentOffset)
        Dim snapshotRoute As String = "/snapshots/" & KeyText(snapshotId)
        ' Reusing snapshotRoute keeps the chunk and complete routes on the same snapshot id that
        ' was announced.
        Using uploaded = Await PushFileAsync(snapshotRoute & "/chunk",
              AuthMode.Owner, filePath, size, sentOffset, chunkBytes, progress, token).ConfigureAwait(False)
            If Not uploaded.Success Then Return Plain(uploaded)
        End Using
        ' The complete call gets the longer chunk timeout rather than the JSON one.
        Using completed = Await ExchangeAsync(
            Function() JsonRequest(HttpMethod.Post, MailboxRoute(snapshotRoute & "/complete"), New JObject()),
            AuthMode.Owner, ChunkTimeoutSeconds, False, token).ConfigureAwait(False)
            Return Plain(completed)
        End Using
    End Function

    ''' <summary>Mailbox status for the owner: usage, quota, devices and the latest
    ''' snapshot.</summary>
    Public Async Function OwnerStatusAsync(token As CancellationToken) As Task(Of VelratoMailboxResult(Of VelratoMailboxOwnerStatus))
        Using http = Await ExchangeAsync(
            Function() New HttpRequestMessage(HttpMethod.Get, MailboxRoute("/status")),
            AuthMode.Owner, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
            If Not http.Success Then Return Failure(Of VelratoMailboxOwnerStatus)(http)
            Dim status As New VelratoMailboxOwnerStatus()
            Dim doc As JObject = http.Json
            If doc IsNot Nothing Then
                ' A missing or unparseable serverUtc becomes Date's default value, while the
                ' per-device times stay nullable.
                status.ServerUtc = UtcOf(doc, "serverUtc").GetValueOrDefault()
                status.BytesUsed = LongOf(doc, "bytesUsed")
                status.QuotaBytes = LongOf(doc, "quotaBytes")
                Dim devices As JArray = TryCast(Member(doc, "devices"), JArray)
                If devices IsNot Nothing Then
                    For Each device As JObject In devices.OfType(Of JObject)()
                        status.Devices.Add(New VelratoMailboxDeviceSeen With {
                            .DeviceKey = GuidOf(device, "deviceKey"),
                            .LastSeenUtc = UtcOf(device, "lastSeenUtc"),
                            .PendingWork = CInt(LongOf(device, "pendingWork")),
                            .RefreshWantedUtc = UtcOf(device, "refreshWantedUtc")})
                    Next
                End If
                Dim snapshot As JObject = TryCast(Member(doc, "snapshot"), JObject)
                ' A snapshot member without a parseable id leaves status.Snapshot untouched, which
                ' reads as no snapshot.
                If snapshot IsNot Nothing AndAlso GuidOf(snapshot, "snapshotId") <> Guid.Empty Then
                    status.Snapshot = New VelratoMailboxSnapshotInfo With {
                        .SnapshotId = GuidOf(snapshot, "snapshotId"),
                        .CreatedUtc = UtcOf(snapshot, "createdUtc").GetValueOrDefault(),
                        .Size = LongOf(snapshot, "size"),
                        .Sha256 = TextOf(snapshot, "sha256").ToLowerInvariant()}
                End If
            End If
            Return Success(http, status)
        End Using
    End Function

    ' =================================================================
    ' Device operations
    ' =================================================================

    ''' <summary>Uploads a work file over the device route: announces it, skips the
    ''' transfer when the service already holds it, otherwise sends the chunks from the
    ''' reported offset and completes the item.</summary>
    Public Async Function UploadWorkAsync(itemId As Guid, filePath As String, firstSeq As Long, lastSeq As Long,
                                          token As CancellationToken) As Task(Of VelratoMailboxResult(Of VelratoMailboxWorkState))
        Dim size As Long = 0
        ' Local checks run in order, missing, empty, then too large, each before hashing; a 600
        ' MiB file stops at file_too_large.
        If Not TryFileSize(filePath, size) Then Return LocalOf(Of VelratoMailboxWorkState)("refused", "file_missing")
        If size <= 0 Then Return LocalOf(Of VelratoMailboxWorkState)("refused", "file_empty")
        If size > MaxWorkBytes Then Return LocalOf(Of VelratoMailboxWorkState)("refused", "file_too_large")
        Dim sha As String
        Try
            sha = Await HashFileAsync(filePath, token).ConfigureAwait(False)
        Catch ex As IOException
            Return LocalOf(Of VelratoMailboxWorkState)("refused", "file_unreadable")
        Catch ex As UnauthorizedAccessException
            Return LocalOf(Of VelratoMailboxWorkState)("refused", "file_unreadable")
        Catch ex As OperationCanceledException
            Return LocalOf(Of VelratoMailboxWorkState)("transport", "cancelled")
        End Try
        ' The service receives only the file's base name, never the local directory.
        Dim createdBody As New JObject From {
            {"itemId", KeyText(itemId)},
            {"name", Path.GetFileName(filePath)},
            {"size", size},
            {"sha256", sha},
            {"firstSeq", firstSeq},
            {"lastSeq", lastSeq}}
        Dim state As String = String.Empty
        Dim sentOffset As Long = 0
        Dim chunkBytes As Long = DefaultChunkBytes
        Using created = Await ExchangeAsync(
            Function() JsonRequest(HttpMethod.Post, MailboxRoute("/work"), createdBody),
            AuthMode.Device, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
            If Not created.Success Then Return Failure(Of VelratoMailboxWorkState)(created)
            If created.Json IsNot Nothing Then
                ' The state is lowered so the comparison below matches regardless of the service's
                ' casing.
                state = TextOf(created.Json, "state").ToLowerInvariant()
                sentOffset = LongOf(created.Json, "offset")
                chunkBytes = LongOf(created.Json, "chunkBytes")
            End If
        End Using
        ' A stored or acked item skips the transfer entirely. The result is synthesized with HTTP
        ' 200 and an offset equal to the local size, whatever status the announce call returned.
        If state = "stored" OrElse state = "acked" Then
            Return SuccessOf(Of VelratoMailboxWorkState)(200, New VelratoMailboxWorkState With {.State = state, .Offset = size})
        End If
        Dim workRoute As String = "/work/" & KeyText(itemId)
        ' No progress sink is passed for work uploads, unlike snapshots.
        Using uploaded = Await PushFileAsync(workRoute & "/chunk",
              AuthMode.Device, filePath, size, sentOffset, chunkBytes, Nothing, token).ConfigureAwait(False)
            If Not uploaded.Success Then Return Failure(Of VelratoMailboxWorkState)(uploaded)
        End Using
        Using completed = Await ExchangeAsync(
            Function() JsonRequest(HttpMethod.Post, MailboxRoute(workRoute & "/complete"), New JObject()),
            AuthMode.Device, ChunkTimeoutSeconds, False, token).ConfigureAwait(False)
            If Not completed.Success Then Return Failure(Of VelratoMailboxWorkState)(completed)
            ' Defaults to stored with the full size; a non-empty state reported by the complete
            ' call overrides it.
            Dim result As New VelratoMailboxWorkState With {.State = "stored", .Offset = size}
            If completed.Json IsNot Nothing Then
                Dim reported As String = TextOf(completed.Json, "state").ToLowerInvariant()
                If reported <> "" Then result.State = reported
                result.ReceivedUtc = UtcOf(completed.Json, "receivedUtc")
            End If
            Return Success(completed, result)
        End Using
    End Function

    ''' <summary>The service's state of one work item: stored offset and, once acked,
    ''' the owner's verdict. A missing item is the typed <c>not_found</c>.</summary>
    Public Async Function WorkStateAsync(itemId As Guid, token As CancellationToken) As Task(Of VelratoMailboxResult(Of VelratoMailboxWorkState))
        ' A 404 here maps through StatusOf to the not_found status, which is how a missing item is
        ' told apart.
        Using http = Await ExchangeAsync(
            Function() New HttpRequestMessage(HttpMethod.Get, MailboxRoute("/work/" & KeyText(itemId))),
            AuthMode.Device, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
            If Not http.Success Then Return Failure(Of VelratoMailboxWorkState)(http)
            Dim state As New VelratoMailboxWorkState()
            Dim doc As JObject = http.Json
            If doc IsNot Nothing Then
                state.State = TextOf(doc, "state").ToLowerInvariant()
                state.Offset = LongOf(doc, "offset")
                state.AckResult = TextOf(doc, "ackResult")
                state.AckCode = TextOf(doc, "ackCode")
                state.ReceivedUtc = UtcOf(doc, "receivedUtc")
            End If
            Return Success(http, state)
        End Using
    End Function

    ''' <summary>Asks the owner for a fresh snapshot.</summary>
    Public Async Function RequestRefreshAsync(token As CancellationToken) As Task(Of VelratoMailboxResult)
        Using http = Await ExchangeAsync(
            Function() New HttpRequestMessage(HttpMethod.Post, MailboxRoute("/refresh-requests")),
            AuthMode.Device, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
            Return Plain(http)
        End Using
    End Function

    ''' <summary>The owner's current answers blob newer than a serial: 200 = bytes
    ''' (serial and sha from the response headers); 304 or <c>MAILBOX_NO_ANSWERS</c>
    ''' come back as success without a value.</summary>
    Public Async Function GetAnswersAsync(afterSerial As Long, token As CancellationToken) As Task(Of VelratoMailboxResult(Of VelratoMailboxAnswers))
        Const route As String = "/answers/self"
        ' A serial of 0 or less omits the query; 7 gives /answers/self?after=7.
        Dim getRoute As String = If(afterSerial > 0,
            MailboxRoute(route) & "?after=" & afterSerial.ToString(CultureInfo.InvariantCulture),
            MailboxRoute(route))
        Using http = Await ExchangeAsync(
            Function() New HttpRequestMessage(HttpMethod.Get, getRoute),
            AuthMode.Device, IdleReadSeconds, True, token).ConfigureAwait(False)
            ' 304 means nothing newer than afterSerial, reported as ok with a null value. RawAsync
            ' keeps the streamed 304 response open without reading it.
            If http.Status = 304 Then Return SuccessOf(Of VelratoMailboxAnswers)(304, Nothing)
            ' Only this specific 404 code counts as an empty answer; any other 404 falls through
            ' to a not_found failure.
            If http.Status = 404 AndAlso String.Equals(http.Code, "MAILBOX_NO_ANSWERS", StringComparison.OrdinalIgnoreCase) Then
                Return SuccessOf(Of VelratoMailboxAnswers)(404, Nothing)
            End If
            If Not http.Success Then Return Failure(Of VelratoMailboxAnswers)(http)
            Dim bytes As Byte()
            Using body As New MemoryStream()
                Try
                    ' Some slack past the cap so an oversized body is refused as such below.
                    Await CopyBodyAsync(http.Response, body, MaxAnswersBytes + 1024, token).ConfigureAwait(False)
                    bytes = body.ToArray()
                Catch ex As Exception
                    ' Any read failure goes through Failed. An idle timeout that fires without
                    ' caller cancellation is an OperationCanceledException and becomes timeout,
                    ' while the body_too_large throw becomes network.
                    Return Failure(Of VelratoMailboxAnswers)(Failed(ex, token))
                End Try
            End Using
            ' A body between 4 MiB and 4 MiB plus 1 KiB got past CopyBodyAsync's cap and is
            ' refused here with its own code.
            If bytes.Length > MaxAnswersBytes Then Return LocalOf(Of VelratoMailboxAnswers)("refused", "answers_too_large")
            Dim serial As Long
            ' The serial header is mandatory. A missing or non-integer value refuses the blob even
            ' though its bytes arrived.
            If Not Long.TryParse(HeaderOf(http.Response, "X-Sila-Answers-Serial"),
                                 NumberStyles.Integer, CultureInfo.InvariantCulture, serial) Then
                Return LocalOf(Of VelratoMailboxAnswers)("refused", "bad_answers_header")
            End If
            ' The body is checked against the advertised digest; without the header it
            ' is taken as is.
            Dim sha As String = HeaderOf(http.Response, "X-Sila-Sha256").ToLowerInvariant()
            If sha <> "" AndAlso Not String.Equals(sha, VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(bytes)), StringComparison.Ordinal) Then
                Return LocalOf(Of VelratoMailboxAnswers)("refused", "sha_mismatch")
            End If
            ' Sha256 carries the lowered header value, which is empty when the header was absent.
            Return Success(http, New VelratoMailboxAnswers With {.Bytes = bytes, .Serial = serial, .Sha256 = sha})
        End Using
    End Function

    ''' <summary>The owner's latest committed snapshot (device route), with its
    ''' manifest; 404 = the typed <c>not_found</c> = nothing committed yet.</summary>
    Public Async Function LatestSnapshotAsync(token As CancellationToken) As Task(Of VelratoMailboxResult(Of VelratoMailboxSnapshotInfo))
        Using http = Await ExchangeAsync(
            Function() New HttpRequestMessage(HttpMethod.Get, MailboxRoute("/snapshots/latest")),
            AuthMode.Device, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
            If Not http.Success Then Return Failure(Of VelratoMailboxSnapshotInfo)(http)
            Dim doc As JObject = http.Json
            ' A success reply without a parseable snapshotId is reported as a server-side
            ' bad_reply rather than as success with an empty value.
            If doc Is Nothing OrElse GuidOf(doc, "snapshotId") = Guid.Empty Then
                Return LocalOf(Of VelratoMailboxSnapshotInfo)("server", "bad_reply")
            End If
            Dim info As New VelratoMailboxSnapshotInfo With {
                .SnapshotId = GuidOf(doc, "snapshotId"),
                .Size = LongOf(doc, "size"),
                .Sha256 = TextOf(doc, "sha256").ToLowerInvariant(),
                .CreatedUtc = UtcOf(doc, "createdUtc").GetValueOrDefault()}
            Dim manifest As String = TextOf(doc, "manifest")
            ' A manifest that fails Base64 decoding rejects the whole reply; an absent one becomes
            ' an empty array, so Manifest is never null on success.
            If manifest <> "" Then
                Try
                    info.Manifest = Convert.FromBase64String(manifest)
                Catch ex As FormatException
                    Return LocalOf(Of VelratoMailboxSnapshotInfo)("server", "bad_reply")
                End Try
            Else
                info.Manifest = New Byte() {}
            End If
            Return Success(http, info)
        End Using
    End Function

    ''' <summary>Downloads a work item's content over the owner route.</summary>
    Public Function DownloadWorkAsync(itemId As Guid, targetPath As String, expectedSha256 As String,
                                      token As CancellationToken) As Task(Of VelratoMailboxResult)
        ' The expected size of 0 turns off the size check and the whole-part shortcut in
        ' DownloadToFileAsync. The False turns off If-Range, so only the SHA-256 check guards a
        ' resumed work download.
        Return DownloadToFileAsync(MailboxRoute("/work/" & KeyText(itemId) & "/content"), targetPath,
                                   expectedSha256, 0L, False, Nothing, AuthMode.Owner, token)
    End Function

    ''' <summary>Downloads a snapshot over the device route, resuming a partial file.</summary>
    Public Function DownloadSnapshotAsync(info As VelratoMailboxSnapshotInfo, targetPath As String,
                                          progress As IProgress(Of Long), token As CancellationToken) As Task(Of VelratoMailboxResult)
        ' Returns a completed task rather than awaiting, since this method is not Async.
        If info Is Nothing OrElse info.SnapshotId = Guid.Empty Then
            Return Task.FromResult(Local("refused", "bad_snapshot"))
        End If
        ' Passing the snapshot size enables both the skip-when-complete shortcut and the final
        ' size check; True adds an If-Range tag built from the expected digest.
        Return DownloadToFileAsync(MailboxRoute("/snapshots/" & KeyText(info.SnapshotId) & "/content"), targetPath,
                                   info.Sha256, info.Size, True, progress, AuthMode.Device, token)
    End Function

    ''' <summary>Mailbox status for a device: server time, the owner's last visit and
    ''' the pending work count.</summary>
    Public Async Function DeviceStatusAsync(token As CancellationToken) As Task(Of VelratoMailboxResult(Of VelratoMailboxDeviceStatus))
        Using http = Await ExchangeAsync(
            Function() New HttpRequestMessage(HttpMethod.Get, MailboxRoute("/status")),
            AuthMode.Device, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
            If Not http.Success Then Return Failure(Of VelratoMailboxDeviceStatus)(http)
            Dim status As New VelratoMailboxDeviceStatus()
            Dim doc As JObject = http.Json
            If doc IsNot Nothing Then
                ' pendingWork is read as a long and narrowed with CInt; a missing value reads as
                ' 0.
                status.ServerUtc = UtcOf(doc, "serverUtc").GetValueOrDefault()
                status.OwnerLastSeenUtc = UtcOf(doc, "ownerLastSeenUtc")
                status.PendingWork = CInt(LongOf(doc, "pendingWork"))
            End If
            Return Success(http, status)
        End Using
    End Function

    ' =================================================================
    ' Machinery
    ' =================================================================

    Private Shared Function TryFileSize(filePath As String, ByRef size As Long) As Boolean
        ' The out value is reset first, so every False return leaves size at 0.
        size = 0
        Try
            If String.IsNullOrWhiteSpace(filePath) OrElse Not File.Exists(filePath) Then Return False
            size = New FileInfo(filePath).Length
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse
                                   TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
            Return False
        End Try
    End Function

    Private Shared Sub DeleteQuietly(filePath As String)
        Try
            ' Failures to delete are swallowed; callers use this only on cleanup paths where the
            ' next attempt or call overwrites the part file anyway.
            If File.Exists(filePath) Then File.Delete(filePath)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
        End Try
    End Sub

    Private Function MailboxRoute(suffix As String) As String
        ' Builds a relative route with the mailbox id inserted as given, e.g. suffix "/status"
        ' gives v1/mailboxes/{id}/status.
        Return "v1/mailboxes/" & _mailboxId & suffix
    End Function

    Private Shared Function KeyText(value As Guid) As String
        ' Lowercase, hyphenated 36-character form, used consistently for ids in routes and JSON
        ' bodies.
        Return value.ToString("D").ToLowerInvariant()
    End Function

    Private Shared Function JsonRequest(method As HttpMethod, route As String, body As JObject) As HttpRequestMessage
        Dim request As New HttpRequestMessage(method, route)
        ' Each call serialises the body anew into fresh content, so a builder lambda that calls
        ' this can run twice for the 401 retry.
        request.Content = New ByteArrayContent(Encoding.UTF8.GetBytes(body.ToString(Formatting.None)))
        request.Content.Headers.ContentType = New MediaTypeHeaderValue("application/json") With {.CharSet = "utf-8"}
        Return request
    End Function

    ' ----- Stream push (shared by snapshot and work uploads) -----

    ''' <summary>Sends the file from the given offset in chunks, moving on to the
    ''' offset the service reports after each chunk. A 409 that carries an offset
    ''' re-anchors the transfer; repeated non-advancing offsets end as
    ''' <c>no_progress</c>, a file that no longer holds the bytes as
    ''' <c>file_changed</c>.</summary>
    Private Async Function PushFileAsync(chunkRoute As String, auth As AuthMode, filePath As String, size As Long,
                                         startOffset As Long, chunkBytes As Long, progress As IProgress(Of Long),
                                         token As CancellationToken) As Task(Of Reply)
        ' Clamps the buffer to 64 KiB through 4 MiB: a chunkBytes of 0 gives 4 MiB, 1 MiB stays 1
        ' MiB, 16 KiB becomes 64 KiB, and 8 MiB becomes 4 MiB.
        Dim bufferSize As Integer = CInt(Math.Max(MinChunkBytes, Math.Min(If(chunkBytes <= 0, DefaultChunkBytes, chunkBytes), DefaultChunkBytes)))
        Dim buffer(bufferSize - 1) As Byte
        ' A negative start becomes 0, and a start past the end becomes size, which skips the loop
        ' and reports success.
        Dim offset As Long = Math.Max(0L, Math.Min(startOffset, size))
        Dim stalls As Integer = 0
        While offset < size
            ' Cancellation between chunks is reported as status 0, which StatusOf maps to
            ' transport.
            If token.IsCancellationRequested Then Return LocalReply(0, "cancelled")
            ' The last chunk is shorter: with a 10 MiB file, offset 8 MiB and a 4 MiB buffer,
            ' count is 2 MiB.
            Dim count As Integer = CInt(Math.Min(CLng(bufferSize), size - offset))
            Dim read As Integer
            Try
                ' The file is reopened for every chunk, so a change between chunks is caught by
                ' the length check in ReadAtAsync.
                read = Await ReadAtAsync(filePath, offset, buffer, count, token).ConfigureAwait(False)
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return LocalReply(400, "file_unreadable")
            Catch ex As OperationCanceledException
                Return LocalReply(0, "cancelled")
            End Try
            ' A short read means the file shrank or moved under the upload; the 400 status maps to
            ' refused with code file_changed.
            If read < count Then Return LocalReply(400, "file_changed")
            Dim sentAt As Long = offset
            ' The chunk's start offset travels in the query so the service can place or reject it.
            Dim route As String = MailboxRoute(chunkRoute & "?offset=" & sentAt.ToString(CultureInfo.InvariantCulture))
            Dim answer As Reply = Await ExchangeAsync(
                Function()
                    ' The builder runs inside this iteration's ExchangeAsync, before the buffer is
                    ' refilled, so a retry after a 401 sends the same bytes.
                    Dim message As New HttpRequestMessage(HttpMethod.Post, route)
                    message.Content = New ByteArrayContent(buffer, 0, count)
                    message.Content.Headers.ContentType = New MediaTypeHeaderValue("application/octet-stream")
                    Return message
                End Function,
                auth, ChunkTimeoutSeconds, False, token).ConfigureAwait(False)
            ' Three cases give a next offset. A success with an offset member uses the service's
            ' value; a success without one assumes the whole chunk landed. A 409 with an offset
            ' re-anchors, unless its code is MAILBOX_ITEM_CONFLICT.
            Dim nextOffset As Long = -1
            If answer.Success Then
                If answer.Json IsNot Nothing AndAlso Member(answer.Json, "offset") IsNot Nothing Then
                    nextOffset = LongOf(answer.Json, "offset")
                Else
                    nextOffset = sentAt + count
                End If
            ElseIf answer.Status = 409 AndAlso answer.Json IsNot Nothing AndAlso Member(answer.Json, "offset") IsNot Nothing AndAlso
                   Not String.Equals(answer.Code, "MAILBOX_ITEM_CONFLICT", StringComparison.OrdinalIgnoreCase) Then
                nextOffset = LongOf(answer.Json, "offset")
            End If
            ' With no usable offset, or one past the file size, the loop stops and returns that
            ' reply unchanged; the caller judges it by its own status and disposes it.
            If nextOffset < 0 OrElse nextOffset > size Then Return answer
            ' The reply is disposed here only when the loop continues, since a returned reply is
            ' owned by the caller.
            answer.Dispose()
            ' Any offset at or behind the chunk start, including a 409 that moves backwards,
            ' counts as a stall. With MaxStalls 4, the fifth consecutive stall returns
            ' no_progress, and any forward step resets the count.
            If nextOffset <= sentAt Then
                stalls += 1
                If stalls > MaxStalls Then Return LocalReply(502, "no_progress")
            Else
                stalls = 0
            End If
            offset = nextOffset
            ' Progress reports the absolute offset the service accepted, which can move backwards
            ' after a re-anchor.
            If progress IsNot Nothing Then progress.Report(offset)
        End While
        ' Reached once offset equals size; status 200 makes the caller treat the push as
        ' successful.
        Return LocalReply(200, String.Empty)
    End Function

    ''' <summary>Reads <paramref name="count"/> bytes at an absolute offset; 0 when the
    ''' file no longer reaches that far.</summary>
    Private Shared Async Function ReadAtAsync(filePath As String, offset As Long, buffer As Byte(), count As Integer,
                                              token As CancellationToken) As Task(Of Integer)
        ' Sharing read, write and delete lets the upload read a file that another process still
        ' has open for writing.
        Using source As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read Or FileShare.Write Or FileShare.Delete, 81920, True)
            ' A file shorter than offset plus count returns 0 without reading, which PushFileAsync
            ' reports as file_changed.
            If source.Length < offset + count Then Return 0
            source.Seek(offset, SeekOrigin.Begin)
            Dim total As Integer = 0
            While total < count
                Dim got As Integer = Await source.ReadAsync(buffer, total, count - total, token).ConfigureAwait(False)
                If got <= 0 Then Exit While
                total += got
            End While
            Return total
        End Using
    End Function

    Private Shared Async Function HashFileAsync(filePath As String, token As CancellationToken) As Task(Of String)
        ' Hashes incrementally in 80 KiB blocks, so memory use does not grow with the file size.
        Using hasher As SHA256 = SHA256.Create()
            Using source As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.Read Or FileShare.Write Or FileShare.Delete, 81920, True)
                Dim buffer(81919) As Byte
                Do
                    Dim got As Integer = Await source.ReadAsync(buffer, 0, buffer.Length, token).ConfigureAwait(False)
                    If got <= 0 Then Exit Do
                    hasher.TransformBlock(buffer, 0, got, Nothing, 0)
                Loop
                ' The empty final block completes the digest so that Hash becomes available.
                hasher.TransformFinalBlock(New Byte() {}, 0, 0)
                Return VelratoOfflineCrypto.ToHex(hasher.Hash)
            End Using
        End Using
    End Function

    ''' <summary>Downloads into <c>target.part</c>, resuming by range from the bytes
    ''' already on disk, then checks size and SHA-256 and moves the file into place.
    ''' A bad resume is restarted from zero, at most three attempts.</summary>
    Private Async Function DownloadToFileAsync(route As String, targetPath As String, expectedSha As String,
                                               expectedSize As Long, useIfRange As Boolean, progress As IProgress(Of Long),
                                               auth As AuthMode, token As CancellationToken) As Task(Of VelratoMailboxResult)
        If String.IsNullOrWhiteSpace(targetPath) Then Return Local("refused", "bad_target")
        ' All partial data lives beside the target as target.part, and the target itself is
        ' touched only by the final replace or move.
        Dim partPath As String = targetPath & ".part"
        ' The expected digest is trimmed and lowered before the ordinal comparisons below; an
        ' empty value disables every hash check, including the 416 recovery.
        Dim sha As String = If(expectedSha, String.Empty).Trim().ToLowerInvariant()
        Dim lastStatus As Integer = 0
        Try
            ' Creates the target's folder up front; a path that cannot be resolved or created is
            ' refused before any request.
            Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(targetPath))
            If Not String.IsNullOrEmpty(folder) Then Directory.CreateDirectory(folder)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse
                                   TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
            Return Local("refused", "target_unwritable")
        End Try
        Dim attempts As Integer = 0
        Dim done As Boolean = False
        Do While Not done
            attempts += 1
            Dim already As Long = 0
            Try
                ' With an expected size of 1000 bytes, a 1200-byte part file cannot be a prefix of
                ' the content, so it is deleted and the download starts from zero.
                If File.Exists(partPath) Then already = New FileInfo(partPath).Length
                If expectedSize > 0 AndAlso already > expectedSize Then
                    File.Delete(partPath)
                    already = 0
                End If
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return Local("refused", "target_unwritable")
            End Try
            Dim restart As Boolean = False
            ' A part file already at the expected size skips the request and goes straight to
            ' verification. On the first attempt lastStatus then stays 0.
            If Not (expectedSize > 0 AndAlso already = expectedSize) Then
                Using http = Await ExchangeAsync(
                    Function()
                        Dim request As New HttpRequestMessage(HttpMethod.Get, route)
                        ' A resume asks for the bytes from the part file's length onward. With 400
                        ' bytes on disk, the header is Range: bytes=400-.
                        If already > 0 Then
                            request.Headers.Range = New RangeHeaderValue(already, Nothing)
                            ' If-Range carries the expected digest as a quoted entity tag, so a
                            ' server whose content no longer matches that tag can answer 200 with
                            ' the full body instead of a range.
                            If useIfRange AndAlso sha <> "" Then
                                request.Headers.IfRange = New RangeConditionHeaderValue(New EntityTagHeaderValue("""" & sha & """"))
                            End If
                        End If
                        Return request
                    End Function,
                    auth, HeaderTimeoutSeconds, True, token).ConfigureAwait(False)
                    lastStatus = http.Status
                    ' A 416 with bytes on disk means the range start lies past the content. The
                    ' part is kept only when its hash matches the expected digest.
                    If http.Status = 416 AndAlso already > 0 Then
                        ' The range lies past the end: the part file may already be whole.
                        Dim intact As Boolean = False
                        Try
                            If sha <> "" Then
                                intact = String.Equals(Await HashFileAsync(partPath, token).ConfigureAwait(False), sha, StringComparison.Ordinal)
                            End If
                        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                            intact = False
                        Catch ex As OperationCanceledException
                            Return Local("transport", "cancelled")
                        End Try
                        If Not intact Then
                            ' On the third attempt the 416 reply itself is returned, which maps to
                            ' refused with the service's code or HTTP_416.
                            If attempts >= 3 Then Return Plain(http)
                            DeleteQuietly(partPath)
                            restart = True
                        End If
                    Else
                        ' Any status other than 200 or 206 ends the download with the reply mapped
                        ' through Plain; the part file is left on disk for a later call.
                        If http.Status <> 200 AndAlso http.Status <> 206 Then Return Plain(http)
                        Dim resumed As Boolean = http.Status = 206
                        If resumed Then
                            Dim range As ContentRangeHeaderValue = http.Response.Content.Headers.ContentRange
                            ' A 206 must start exactly at the bytes on disk. A missing or
                            ' different Content-Range start deletes the part and restarts, up to
                            ' the third attempt, which returns bad_range.
                            If range Is Nothing OrElse Not range.From.HasValue OrElse range.From.Value <> already Then
                                If attempts >= 3 Then Return Local("server", "bad_range")
                                DeleteQuietly(partPath)
                                restart = True
                            End If
                        End If
                        If Not restart Then
                            ' A 200 means the full body is coming, so the part file is recreated
                            ' from zero and progress starts at 0 rather than at the resume point.
                            Dim startAt As Long = If(resumed, already, 0L)
                            Dim copied As Long
                            Try
                                Using target As New FileStream(partPath, If(resumed, FileMode.Append, FileMode.Create), FileAccess.Write, FileShare.Read, 81920, True)
                                    ' No size cap here; OffsetProgress shifts reports by the
                                    ' resume point so the caller sees absolute file bytes.
                                    copied = Await CopyBodyAsync(http.Response, target, Long.MaxValue, token,
                                                                 If(progress Is Nothing, Nothing, New OffsetProgress(progress, startAt))).ConfigureAwait(False)
                                    Await target.FlushAsync(token).ConfigureAwait(False)
                                End Using
                            Catch ex As UnauthorizedAccessException
                                Return Local("refused", "target_unwritable")
                            Catch ex As Exception
                                Return Plain(Failed(ex, token))
                            End Try
                            ' For a 206, Content-Length is the length of the remaining range, so
                            ' it is compared with the bytes copied in this call only. A short copy
                            ' returns truncated and keeps the part file for the next resume.
                            Dim length As Long? = http.Response.Content.Headers.ContentLength
                            If length.HasValue AndAlso copied <> length.Value Then Return Local("transport", "truncated")
                        End If
                    End If
                End Using
            End If
            ' A restart loops back with the part file deleted, so the next attempt requests the
            ' full content.
            If restart Then Continue Do
            Dim written As Long = 0
            Try
                ' The length is read from disk rather than summed from copies, so the check also
                ' covers a part that was already complete before any request.
                written = New FileInfo(partPath).Length
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return Local("refused", "target_unwritable")
            End Try
            ' A size mismatch deletes the part, so the next call downloads from zero instead of
            ' resuming from bad data.
            If expectedSize > 0 AndAlso written <> expectedSize Then
                DeleteQuietly(partPath)
                Return New VelratoMailboxResult With {.Status = "refused", .Code = "size_mismatch", .HttpStatus = lastStatus}
            End If
            ' The whole part file is rehashed, including bytes from earlier resumed attempts; a
            ' mismatch deletes it.
            If sha <> "" Then
                Dim actual As String
                Try
                    actual = Await HashFileAsync(partPath, token).ConfigureAwait(False)
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                    Return Local("refused", "target_unwritable")
                Catch ex As OperationCanceledException
                    Return Local("transport", "cancelled")
                End Try
                If Not String.Equals(actual, sha, StringComparison.Ordinal) Then
                    DeleteQuietly(partPath)
                    Return New VelratoMailboxResult With {.Status = "refused", .Code = "sha_mismatch", .HttpStatus = lastStatus}
                End If
            End If
            Try
                ' An existing target is replaced in one step via File.Replace; otherwise the part
                ' is simply renamed.
                If File.Exists(targetPath) Then
                    File.Replace(partPath, targetPath, Nothing)
                Else
                    File.Move(partPath, targetPath)
                End If
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return Local("refused", "target_unwritable")
            End Try
            done = True
        Loop
        ' HttpStatus is the last status seen, or 0 when no request was needed.
        Return New VelratoMailboxResult With {.Status = "ok", .HttpStatus = lastStatus}
    End Function

    ''' <summary>Copies the response body to the destination, refusing more than
    ''' <paramref name="maxBytes"/>. Every read must deliver within
    ''' <see cref="IdleReadSeconds"/> or the response is torn down; a slow but live
    ''' transfer is never cut on total duration. <paramref name="progress"/> receives the
    ''' running count of bytes copied.</summary>
    Private Shared Async Function CopyBodyAsync(response As HttpResponseMessage, destination As Stream, maxBytes As Long,
                                                token As CancellationToken,
                                                Optional progress As IProgress(Of Long) = Nothing) As Task(Of Long)
        ' The linked source fires on caller cancellation or on the idle timer. Either way the
        ' registration below disposes the response, which unblocks a read that is stuck waiting on
        ' the network.
        Using idle As CancellationTokenSource = CancellationTokenSource.CreateLinkedTokenSource(token)
            Using registration As CancellationTokenRegistration = idle.Token.Register(Sub() response.Dispose())
                Using source As Stream = Await response.Content.ReadAsStreamAsync().ConfigureAwait(False)
                    Dim buffer(81919) As Byte
                    Dim total As Long = 0
                    Do
                        ' Re-arming before every read resets the stall window. A transfer that
                        ' keeps delivering bytes at least once a minute is never cut off, however
                        ' long it takes in total.
                        idle.CancelAfter(TimeSpan.FromSeconds(IdleReadSeconds))
                        Dim got As Integer = Await source.ReadAsync(buffer, 0, buffer.Length, idle.Token).ConfigureAwait(False)
                        If got <= 0 Then Exit Do
                        total += got
                        ' The cap is checked before writing, so no more than maxBytes ever reaches
                        ' the destination.
                        If total > maxBytes Then Throw New InvalidDataException("body_too_large")
                        Await destination.WriteAsync(buffer, 0, got, token).ConfigureAwait(False)
                        If progress IsNot Nothing Then progress.Report(total)
                    Loop
                    ' Disarms the idle timer before the registration is disposed, so a late firing
                    ' cannot tear down the response after a clean finish.
                    idle.CancelAfter(Timeout.InfiniteTimeSpan)
                    Return total
                End Using
            End Using
        End Using
    End Function

    ''' <summary>The single HTTP exchange: resolves the bearer for the route, then runs
    ''' one bounded call. Failures that never reached the service come back as a
    ''' <see cref="Reply"/> with <see cref="Reply.Status"/> = 0. A 401 earns exactly one
    ''' re-mint of the bearer and one retry.</summary>
    Private Async Function ExchangeAsync(build As Func(Of HttpRequestMessage), auth As AuthMode,
                                         timeoutSeconds As Integer, streamed As Boolean,
                                         token As CancellationToken) As Task(Of Reply)
        ' A client whose HttpClient was never created fails locally with bad_service_url, which
        ' maps to refused.
        If _http Is Nothing Then Return LocalReply(400, "bad_service_url")
        If token.IsCancellationRequested Then Return LocalReply(0, "cancelled")
        ' Nothing on the first pass; after a 401 it holds the rejected bearer. That sends the
        ' second pass to a fresh mint and also caps the retries at one.
        Dim staleToken As String = Nothing
        Do
            Dim bearer As String = Nothing
            Select Case auth
                Case AuthMode.Owner
                    Dim got As AuthResult = Await OwnerBearerAsync(staleToken, token).ConfigureAwait(False)
                    If got.Failure IsNot Nothing Then Return got.Failure
                    bearer = got.Token
                Case AuthMode.Device
                    Dim got As AuthResult = Await DeviceBearerAsync(staleToken, token).ConfigureAwait(False)
                    If got.Failure IsNot Nothing Then Return got.Failure
                    bearer = got.Token
            End Select
            Dim answer As Reply =
                Await RawAsync(build, bearer, timeoutSeconds, streamed, token).ConfigureAwait(False)
            ' Unauthenticated calls, used for the challenge routes, never retry. A second 401 is
            ' returned as is and maps to unauthorized.
            If answer.Status = CInt(HttpStatusCode.Unauthorized) AndAlso auth <> AuthMode.None AndAlso staleToken Is Nothing Then
                staleToken = bearer
                answer.Dispose()
                Continue Do
            End If
            Return answer
        Loop
    End Function

    ''' <summary>One awaited HTTP call, built fresh so a retry never resends a consumed
    ''' body and bounded by <paramref name="timeoutSeconds"/>. A streamed success (or
    ''' 304) keeps its response open for the caller to read; any other reply is read as
    ''' text and parsed.</summary>
    Private Async Function RawAsync(build As Func(Of HttpRequestMessage), bearer As String,
                                    timeoutSeconds As Integer, streamed As Boolean,
                                    token As CancellationToken) As Task(Of Reply)
        ' The Reply is created outside the Try so the catch can dispose any response it already
        ' holds.
        Dim acc As New Reply()
        Try
            Using budget As CancellationTokenSource = CancellationTokenSource.CreateLinkedTokenSource(token)
                ' The budget covers sending and, for non-streamed calls, buffering the body. For
                ' streamed calls it covers only the headers, since the body is read later outside
                ' this source.
                budget.CancelAfter(TimeSpan.FromSeconds(timeoutSeconds))
                Using request As HttpRequestMessage = build()
                    If bearer IsNot Nothing Then
                        request.Headers.Authorization = New AuthenticationHeaderValue("Bearer", bearer)
                    End If
                    Dim response As HttpResponseMessage =
                        Await _http.SendAsync(request, If(streamed, HttpCompletionOption.ResponseHeadersRead,
                                                          HttpCompletionOption.ResponseContentRead), budget.Token).ConfigureAwait(False)
                    acc.Status = CInt(response.StatusCode)
                    ' A streamed 2xx or 304 keeps the open response for the caller to read, and
                    ' disposing the Reply then closes it. A streamed error is still read as text
                    ' so its service code is available.
                    If streamed AndAlso (acc.Success OrElse acc.Status = CInt(HttpStatusCode.NotModified)) Then
                        acc.Response = response
                    Else
                        Using response
                            ' A 304 carries no body to read.
                            If acc.Status <> CInt(HttpStatusCode.NotModified) AndAlso response.Content IsNot Nothing Then
                                acc.Text = Await response.Content.ReadAsStringAsync().ConfigureAwait(False)
                            End If
                        End Using
                        ParseBody(acc)
                    End If
                End Using
            End Using
            Return acc
        Catch ex As Exception
            ' Any exception, including one thrown by the builder, becomes a status 0 reply:
            ' cancelled, timeout or network, as decided by Failed.
            acc.Dispose()
            Return Failed(ex, token)
        End Try
    End Function

    ''' <summary>The owner bearer: serve the cached token, otherwise ask the session
    ''' source for one. After a 401 the rejected token is reported and a different
    ''' token is required.</summary>
    Private Async Function OwnerBearerAsync(rejectedToken As String, token As CancellationToken) As Task(Of AuthResult)
        ' Without a session source the owner route cannot authenticate; 401 maps to unauthorized.
        If _ownerToken Is Nothing Then Return New AuthResult With {.Failure = LocalReply(401, "no_owner_session")}
        ' First pass: serve the cached bearer if there is one. After a 401, the rejected token is
        ' reported to SilaMailboxIdentity and the cache is bypassed.
        If rejectedToken Is Nothing Then
            Dim cached As String = _ownerCached
            If Not String.IsNullOrEmpty(cached) Then Return New AuthResult With {.Token = cached}
        Else
            SilaMailboxIdentity.NoteOwnerTokenRejected(rejectedToken)
        End If
        Dim minted As String = String.Empty
        Try
            ' Any exception from the session source is treated as no token, so it surfaces as
            ' no_owner_session rather than escaping.
            Dim fresh As String = Await _ownerToken.Invoke(token).ConfigureAwait(False)
            If fresh Is Nothing Then fresh = String.Empty
            minted = fresh.Trim()
        Catch ex As Exception
            minted = String.Empty
        End Try
        If token.IsCancellationRequested Then Return New AuthResult With {.Failure = LocalReply(0, "cancelled")}
        ' A source that hands back the same token that was just rejected counts as having no
        ' session; retrying with it would only earn another 401.
        If minted = "" OrElse String.Equals(minted, rejectedToken, StringComparison.Ordinal) Then
            _ownerCached = Nothing
            Return New AuthResult With {.Failure = LocalReply(401, "no_owner_session")}
        End If
        _ownerCached = minted
        Return New AuthResult With {.Token = minted}
    End Function

    ''' <summary>The device bearer: cached in memory only and re-minted before its
    ''' expiry through a signed challenge. A rejected token is never served again.</summary>
    Private Async Function DeviceBearerAsync(rejectedToken As String, token As CancellationToken) As Task(Of AuthResult)
        ' Checked before taking the gate, so owner clients never wait on it.
        If String.IsNullOrEmpty(_devicePrivateKeyXml) OrElse _deviceKey = Guid.Empty Then
            Return New AuthResult With {.Failure = LocalReply(CInt(HttpStatusCode.Unauthorized), "bad_device_key")}
        End If
        Try
            ' Cancellation while waiting for the gate returns before acquiring it, so the Finally
            ' below cannot release a slot this call never took.
            Await _deviceGate.WaitAsync(token).ConfigureAwait(False)
        Catch ex As OperationCanceledException
            Return New AuthResult With {.Failure = LocalReply(0, "cancelled")}
        End Try
        Try
            ' Serves the cached bearer unless it was the one just rejected or its local expiry has
            ' passed.
            If _deviceToken IsNot Nothing AndAlso Not String.Equals(_deviceToken, rejectedToken, StringComparison.Ordinal) AndAlso
               Date.UtcNow < _deviceUntilUtc Then
                Return New AuthResult With {.Token = _deviceToken}
            End If
            _deviceToken = Nothing
            Dim body As New JObject From {{"deviceKey", KeyText(_deviceKey)}}
            ' The challenge and session calls use AuthMode.None, so they do not re-enter
            ' DeviceBearerAsync while this call holds the non-reentrant gate.
            Using started As Reply = Await ExchangeAsync(
                Function() JsonRequest(HttpMethod.Post, MailboxRoute("/device-challenges"), body),
                AuthMode.None, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
                ' Carry copies only status and code, so the failure reply holds no response or
                ' JSON that would need disposing.
                If Not started.Success Then Return New AuthResult With {.Failure = Carry(started)}
                Dim challenge As String = If(started.Json Is Nothing, String.Empty, TextOf(started.Json, "challenge"))
                If challenge = "" Then Return New AuthResult With {.Failure = LocalReply(CInt(HttpStatusCode.BadGateway), "bad_reply")}
                Dim signature As Byte()
                Try
                    ' The signed text is four lines: a fixed prefix, the mailbox id, the lowercase
                    ' device key and the challenge, joined by line feeds. A key the signer rejects
                    ' becomes bad_device_key.
                    signature = VelratoOfflineCrypto.Sign(
                        Encoding.UTF8.GetBytes("SILA-MAILBOX-V1" & vbLf & _mailboxId & vbLf & KeyText(_deviceKey) & vbLf & challenge), _devicePrivateKeyXml)
                Catch ex As VelratoOfflineCryptoException
                    Return New AuthResult With {.Failure = LocalReply(CInt(HttpStatusCode.Unauthorized), "bad_device_key")}
                End Try
                Dim answer As New JObject From {
                    {"deviceKey", KeyText(_deviceKey)},
                    {"challenge", challenge},
                    {"signature", Convert.ToBase64String(signature)}}
                Using finished As Reply = Await ExchangeAsync(
                    Function() JsonRequest(HttpMethod.Post, MailboxRoute("/device-sessions"), answer),
                    AuthMode.None, JsonTimeoutSeconds, False, token).ConfigureAwait(False)
                    If Not finished.Success Then Return New AuthResult With {.Failure = Carry(finished)}
                    Dim issued As String = If(finished.Json Is Nothing, String.Empty, TextOf(finished.Json, "token"))
                    If issued = "" Then Return New AuthResult With {.Failure = LocalReply(CInt(HttpStatusCode.BadGateway), "bad_reply")}
                    ' Honour the server's expiresUtc less a two-minute margin when it lies more
                    ' than three minutes ahead; otherwise hold the session for 30 minutes.
                    Dim expires As Date? = If(finished.Json Is Nothing, Nothing, UtcOf(finished.Json, "expiresUtc"))
                    ' If the server's expiry is 10 minutes away, the bearer is held for 8. If it
                    ' is 2 minutes away, or absent, the bearer is held for 30 minutes from now.
                    Dim validUntil As Date = If(expires.HasValue AndAlso expires.Value > Date.UtcNow.AddMinutes(3),
                                                expires.Value.AddMinutes(-2), Date.UtcNow.AddMinutes(30))
                    _deviceToken = issued
                    _deviceUntilUtc = validUntil
                    Return New AuthResult With {.Token = issued}
                End Using
            End Using
        Finally
            ' Released on every path after a successful wait, including early returns and
            ' exceptions.
            _deviceGate.Release()
        End Try
    End Function

    Private Shared Sub ParseBody(raw As Reply)
        If String.IsNullOrWhiteSpace(raw.Text) Then Return
        Try
            ' Date strings stay plain strings, so TextOf returns the raw text and UtcOf does the
            ' parsing. A body whose top level is not an object leaves Json as Nothing.
            Using reader As New JsonTextReader(New StringReader(raw.Text)) With {.DateParseHandling = DateParseHandling.None}
                raw.Json = TryCast(JToken.Load(reader), JObject)
            End Using
        Catch ex As JsonException
            raw.Json = Nothing
        End Try
        ' Service codes are extracted only from failed replies; on success Code keeps its default
        ' or local value.
        If Not raw.Success AndAlso raw.Json IsNot Nothing Then raw.Code = ServerCode(raw.Json)
    End Sub

    ''' <summary>The service's error code, at the top level or under <c>error</c>;
    ''' empty unless it is a short token.</summary>
    Private Shared Function ServerCode(j As JObject) As String
        ' Looks for a string code at the top level first, then under an error object, e.g.
        ' {"error":{"code":"MAILBOX_QUOTA_FULL"}} yields MAILBOX_QUOTA_FULL.
        Dim node As JToken = Member(j, "code")
        If node Is Nothing OrElse node.Type <> JTokenType.String Then
            node = Member(j, "error")
            Dim nested As JObject = TryCast(node, JObject)
            If nested IsNot Nothing Then node = Member(nested, "code")
        End If
        If node Is Nothing OrElse node.Type <> JTokenType.String Then Return String.Empty
        Dim text As String = Convert.ToString(DirectCast(node, JValue).Value, CultureInfo.InvariantCulture)
        ' Codes longer than 80 characters or containing other characters, such as spaces, are
        ' discarded, so CodeOf falls back to HTTP_ plus the status.
        If text Is Nothing OrElse text.Length > 80 OrElse Not Regex.IsMatch(text, "^[A-Za-z0-9_.\-]+$") Then Return String.Empty
        Return text
    End Function

    Private Shared Function Failed(ex As Exception, token As CancellationToken) As Reply
        ' Caller cancellation is checked first, so an OperationCanceledException raised by the
        ' caller's own token reports cancelled rather than timeout.
        If token.IsCancellationRequested Then Return LocalReply(0, "cancelled")
        If TypeOf ex Is OperationCanceledException Then Return LocalReply(0, "timeout")
        Return LocalReply(0, "network")
    End Function

    Private Shared Function LocalReply(status As Integer, code As String) As Reply
        Return New Reply With {.Status = status, .Code = code}
    End Function

    ''' <summary>
    ''' Copies only the status and code, never the response or the parsed body.
    ''' </summary>
    Private Shared Function Carry(r As Reply) As Reply
        Return New Reply With {.Status = r.Status, .Code = r.Code}
    End Function

    ''' <summary>Maps a reply onto the public status vocabulary.</summary>
    Private Shared Function StatusOf(raw As Reply) As String
        ' Order matters. A 404 whose code starts with MAILBOX_QUOTA reads as capacity, not
        ' not_found, and a 304 falls through to refused. A 408 counts as transport like a local
        ' failure, and 500 or above reads as server.
        Dim status As Integer = raw.Status
        If status = 0 OrElse status = 408 Then Return "transport"
        If status >= 200 AndAlso status < 300 Then Return "ok"
        If status = 401 Then Return "unauthorized"
        If status = 507 OrElse (status >= 400 AndAlso status < 500 AndAlso
            (raw.Code.StartsWith("MAILBOX_CAPACITY", StringComparison.OrdinalIgnoreCase) OrElse
             raw.Code.StartsWith("MAILBOX_QUOTA", StringComparison.OrdinalIgnoreCase))) Then Return "capacity"
        If status = 404 Then Return "not_found"
        If status = 409 Then Return "conflict"
        If status >= 500 Then Return "server"
        Return "refused"
    End Function

    Private Shared Function Plain(raw As Reply) As VelratoMailboxResult
        ' HttpStatus keeps the raw number, 0 for local failures, alongside the mapped status and
        ' code.
        Return New VelratoMailboxResult With {.Status = StatusOf(raw), .Code = CodeOf(raw), .HttpStatus = raw.Status}
    End Function

    ''' <summary>The stable token a failure reports: the service's code if there is
    ''' one, else the HTTP status, else <c>network</c>. Empty on success.</summary>
    Private Shared Function CodeOf(raw As Reply) As String
        ' Examples: a 503 without a service code gives HTTP_503; a local timeout reply gives
        ' timeout; a status 0 reply with an empty code gives network.
        If raw.Success Then Return String.Empty
        If raw.Code <> "" Then Return raw.Code
        If raw.Status > 0 Then Return "HTTP_" & raw.Status.ToString(CultureInfo.InvariantCulture)
        Return "network"
    End Function

    ' ----- Typed-result construction -----

    Private Shared Function Local(status As String, code As String) As VelratoMailboxResult
        Return New VelratoMailboxResult With {.Status = status, .Code = code}
    End Function

    Private Shared Function LocalOf(Of T)(status As String, code As String) As VelratoMailboxResult(Of T)
        Return New VelratoMailboxResult(Of T) With {.Status = status, .Code = code}
    End Function

    Private Shared Function Failure(Of T)(raw As Reply) As VelratoMailboxResult(Of T)
        Return New VelratoMailboxResult(Of T) With {.Status = StatusOf(raw), .Code = CodeOf(raw), .HttpStatus = raw.Status}
    End Function

    Private Shared Function Success(Of T)(raw As Reply, value As T) As VelratoMailboxResult(Of T)
        Return New VelratoMailboxResult(Of T) With {.Status = "ok", .HttpStatus = raw.Status, .Value = value}
    End Function

    Private Shared Function SuccessOf(Of T)(httpStatus As Integer, value As T) As VelratoMailboxResult(Of T)
        Return New VelratoMailboxResult(Of T) With {.Status = "ok", .HttpStatus = httpStatus, .Value = value}
    End Function

    ' =================================================================
    ' JSON and header helpers
    ' =================================================================

    Private Shared Function Member(o As JObject, name As String) As JToken
        If o Is Nothing Then Return Nothing
        Dim value As JToken = Nothing
        ' Member names are matched case-insensitively, so offset and Offset are read alike.
        If o.TryGetValue(name, StringComparison.OrdinalIgnoreCase, value) Then Return value
        Return Nothing
    End Function

    Private Shared Function TextOf(o As JObject, name As String) As String
        Dim node As JToken = Member(o, name)
        ' Scalars such as numbers and booleans are turned into invariant text; null, objects and
        ' arrays read as empty.
        If node Is Nothing OrElse node.Type = JTokenType.Null OrElse node.Type = JTokenType.Object OrElse node.Type = JTokenType.Array Then
            Return String.Empty
        End If
        Return Convert.ToString(DirectCast(node, JValue).Value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function LongOf(o As JObject, name As String) As Long
        Dim value As Long
        ' The parse result is ignored: a missing, fractional or out-of-range value such as "12.5"
        ' reads as 0.
        Long.TryParse(TextOf(o, name), NumberStyles.Integer, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    Private Shared Function GuidOf(o As JObject, name As String) As Guid
        Dim value As Guid
        If Guid.TryParse(TextOf(o, name), value) Then Return value
        Return Guid.Empty
    End Function

    Private Shared Function UtcOf(o As JObject, name As String) As Date?
        Dim text As String = TextOf(o, name)
        Dim value As Date
        ' Text without an offset is taken as UTC; text with one, such as +02:00, is shifted back
        ' to UTC. The result carries UTC kind either way.
        If text <> "" AndAlso Date.TryParse(text, CultureInfo.InvariantCulture,
                                            DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, value) Then
            Return value
        End If
        Return Nothing
    End Function

    Private Shared Function HeaderOf(response As HttpResponseMessage, name As String) As String
        Dim values As IEnumerable(Of String) = Nothing
        ' Response headers are tried first and content headers second. Only the first value is
        ' used, trimmed, and an absent header reads as empty.
        If response.Headers.TryGetValues(name, values) OrElse
           (response.Content IsNot Nothing AndAlso response.Content.Headers.TryGetValues(name, values)) Then
            Return If(values.FirstOrDefault(), String.Empty).Trim()
        End If
        Return String.Empty
    End Function

    ' =================================================================
    ' Inner types
    ' =================================================================

    Private Enum AuthMode
        ''' <summary>
        ''' None is used only for the device challenge and session calls, which run without a bearer
        ''' and are never retried on 401.
        ''' </summary>
        None = 0
        Owner = 1
        Device = 2
    End Enum

    ''' <summary>Raw outcome of one HTTP exchange: the status and parsed body, or
    ''' <c>Status = 0</c> with a stable <see cref="Code"/> token (<c>network</c>,
    ''' <c>timeout</c>, <c>cancelled</c>, or a local token) for failures that never
    ''' reached the service.</summary>
    Private NotInheritable Class Reply
        Implements IDisposable
        ''' <summary>
        ''' 0 for failures that never reached the service; otherwise the HTTP status.
        ''' </summary>
        Public Status As Integer
        Public Code As String = String.Empty
        Public Text As String = String.Empty
        ''' <summary>
        ''' Set only for a streamed 2xx or 304, where the body is still unread; the Reply owns it
        ''' until disposed.
        ''' </summary>
        Public Response As HttpResponseMessage
        Public Json As JObject
        Public ReadOnly Property Success As Boolean
            Get
                Return Status >= 200 AndAlso Status < 300
            End Get
        End Property
        ''' <summary>
        ''' Clearing the field before disposing makes a second Dispose a no-op.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Dim message As HttpResponseMessage = Response
            Response = Nothing
            If message IsNot Nothing Then message.Dispose()
        End Sub
    End Class

    ''' <summary>The bearer resolution outcome: either a token or the reply that
    ''' explains why there is none.</summary>
    Private NotInheritable Class AuthResult
        Public Token As String
        Public Failure As Reply
    End Class

    ''' <summary>Shifts download progress by the bytes already on disk before a
    ''' resumed stream, so progress reports absolute bytes of the file.</summary>
    Private NotInheritable Class OffsetProgress
        Implements IProgress(Of Long)
        Private ReadOnly _target As IProgress(Of Long)
        Private ReadOnly _offset As Long
        Public Sub New(target As IProgress(Of Long), offset As Long)
            _target = target
            _offset = offset
        End Sub
        ''' <summary>
        ''' With 400 bytes already on disk, a copy report of 100 reaches the caller as 500.
        ''' </summary>
        Public Sub Report(value As Long) Implements IProgress(Of Long).Report
            _target.Report(_offset + value)
        End Sub
    End Class
End Class
