' Handles the agent's print and offline-queue requests. It fetches a PDF from the paired origin,
' opens the cash drawer, stores, lists and acknowledges queued offline sales, stores the snapshot,
' switches the kitchen station, and resolves printer names. Queue, snapshot and pairing state are
' changed only inside SyncLock _gate. Print and drawer output is serialised on _printGate, and
' each print job runs on a separate thread. HandleQueueStore keeps a strict order: items are
' validated, stored and saved under _gate first, and printing happens only after the lock is
' released. After changing the queue or station, the handlers reset _lastStatusFileUtc and may
' call KickSync.
Imports System.Globalization
Imports System.IO
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Newtonsoft.Json.Linq

Partial Friend NotInheritable Class SilaCashierAgentHost

    ' ── Print / operations --------------------------------------

    Private Shared Sub PurgeJobsLocked()
        ' Collects the keys whose timestamp is more than 24 hours before now into a list before
        ' removing them, so the collection is not changed while it is being enumerated.
        Dim expired As List(Of String) = _printedJobs.Where(Function(p) p.Value < DateTime.UtcNow.AddHours(-24)).Select(Function(p) p.Key).ToList()
        For Each key As String In expired
            _printedJobs.Remove(key)
        Next
    End Sub

    Private Shared Function LooksLikePdf(bytes As Byte()) As Boolean
        ' Needs more than four bytes and a fixed four-byte signature at the start. Nothing, or a
        ' buffer of exactly four bytes, returns False.
        Return bytes IsNot Nothing AndAlso bytes.Length > 4 AndAlso bytes(0) = 37 AndAlso bytes(1) = 80 AndAlso bytes(2) = 68 AndAlso bytes(3) = 70
    End Function

    ''' <summary>
    ''' Downloads a document, forwarding the caller's cookie, and returns its bytes capped at
    ''' MaxBodyBytes. Every failure comes out as an AgentFailure with a status and a code.
    ''' </summary>
    Private Shared Function FetchPdf(url As String, cookie As String, pairing As AgentPairing) As Byte()
        Dim target As Uri = Nothing
        ' The URL must be absolute, and its scheme, host and port must match the pairing origin as
        ' judged by SameOrigin. Anything else fails with 400 before any request is made.
        If Not Uri.TryCreate(url.Trim(), UriKind.Absolute, target) OrElse Not SameOrigin(target.GetLeftPart(UriPartial.Authority), pairing.Origin) Then
            Throw New AgentFailure(400, "AGENT_PDF_URL")
        End If
        ' The cookie is added with TryAddWithoutValidation, so a CR or LF could split it into
        ' extra header lines. Such values are refused here.
        If cookie.IndexOf(ControlChars.Cr) >= 0 OrElse cookie.IndexOf(ControlChars.Lf) >= 0 Then
            Throw New AgentFailure(400, "AGENT_INVALID")
        End If
        Try
            Using request As New HttpRequestMessage(HttpMethod.Get, target)
                If cookie.Length > 0 Then
                    request.Headers.TryAddWithoutValidation("Cookie", cookie)
                End If
                ' ResponseHeadersRead returns as soon as the headers arrive, so the declared
                ' length can be checked before the body is read. The call blocks the current
                ' thread through GetResult.
                Using response As HttpResponseMessage = _http.SendAsync(request, HttpCompletionOption.ResponseHeadersRead).GetAwaiter().GetResult()
                    If Not response.IsSuccessStatusCode Then
                        Log("PDF_FETCH_REFUSED status=" & CInt(response.StatusCode).ToString(CultureInfo.InvariantCulture))
                        Throw New AgentFailure(502, "AGENT_SERVER")
                    End If
                    ' A declared length above the cap fails early with 413. When no length is
                    ' declared, the counted read loop below enforces the cap.
                    If response.Content.Headers.ContentLength.HasValue Then
                        If response.Content.Headers.ContentLength.Value > MaxBodyBytes Then
                            Throw New AgentFailure(413, "AGENT_TOO_LARGE")
                        End If
                    End If
                    Using source As Stream = response.Content.ReadAsStreamAsync().GetAwaiter().GetResult()
                        Using buffer As New MemoryStream()
                            ' The total is checked after each 81920-byte chunk is written. The
                            ' buffer can therefore exceed MaxBodyBytes by up to one chunk before
                            ' 413 is thrown.
                            Dim chunk(81919) As Byte
                            Do
                                Dim read As Integer = source.Read(chunk, 0, chunk.Length)
                                If read <= 0 Then
                                    Exit Do
                                End If
                                buffer.Write(chunk, 0, read)
                                If buffer.Length > MaxBodyBytes Then
                                    Throw New AgentFailure(413, "AGENT_TOO_LARGE")
                                End If
                            Loop
                            Return buffer.ToArray()
                        End Using
                    End Using
                End Using
            End Using
        Catch ex As AgentFailure
            ' Agent failures raised above are rethrown unchanged so their 400 or 413 codes
            ' survive. Network errors, timeouts and other exceptions become 502, and only the
            ' exception type name is logged.
            Throw
        Catch ex As Exception
            Log("PDF_FETCH_FAILED " & ex.GetType().Name)
            Throw New AgentFailure(502, "AGENT_SERVER")
        End Try
    End Function

    Private Shared Function HandleDrawer(body As JObject) As AgentResponse
        ' allowFileSink is True here, so in test mode a FILE: target is accepted as the drawer
        ' printer.
        Dim printer As String = ResolvePrinter(TextOf(body("printer")), True)
        Try
            OpenDrawer(printer)
        Catch ex As AgentFailure
            ' An AgentFailure from OpenDrawer, such as a 400 for a sink path outside Root, passes
            ' through. Any other exception becomes 500 AGENT_DRAWER_FAILED.
            Throw
        Catch ex As Exception
            Log("DRAWER_FAILED " & ex.GetType().Name)
            Throw New AgentFailure(500, "AGENT_DRAWER_FAILED")
        End Try
        Log("DRAWER_OPENED")
        Return Json(200, New JObject From {{"status", "opened"}})
    End Function

    Private Shared Function HandleQueueStore(body As JObject, pairing As AgentPairing) As AgentResponse
        Dim items As JArray = TryCast(body("items"), JArray)
        If items Is Nothing Then
            Throw New AgentFailure(400, "AGENT_INVALID")
        End If
        ' A batch is refused as a whole above 500 items. Problems inside a single item only reject
        ' that item.
        If items.Count > 500 Then
            Throw New AgentFailure(413, "AGENT_TOO_LARGE")
        End If
        Dim stored As Integer = 0
        Dim rejected As New JArray()
        Dim toPrint As New List(Of Tuple(Of QueueItem, JObject))()
        Dim printed As JArray
        SyncLock _gate
            For Each token As JToken In items
                Dim entry As JObject = TryCast(token, JObject)
                ' An invalid item is added to the rejected list and the loop continues. When the
                ' token is not an object at all, its ref is reported as an empty string.
                Dim item As QueueItem = ValidateQueueItem(entry, pairing)
                If item Is Nothing Then
                    rejected.Add(New JObject From {{"ref", If(entry Is Nothing, String.Empty, TextOf(entry("ref")))}, {"code", "AGENT_INVALID"}})
                Else
                    Dim owner As JToken = entry("deliveryOwner")
                    If owner IsNot Nothing Then
                        ' A deliveryOwner, when present, must be the exact string "browser" and
                        ' the kind must be sale.invoice or sale.return. AndAlso binds tighter than
                        ' OrElse, so the kind test reads as "neither invoice nor return". An
                        ' accepted owner stores the item as print_only instead of pending.
                        If owner.Type <> JTokenType.String OrElse Not String.Equals(CStr(owner), "browser", StringComparison.Ordinal) OrElse item.Kind <> "sale.invoice" AndAlso item.Kind <> "sale.return" Then
                            rejected.Add(New JObject From {{"ref", item.Ref}, {"code", "AGENT_INVALID"}})
                            Continue For
                        End If
                        item.State = "print_only"
                    End If
                    ' A ref already in the queue is skipped silently. It is not counted as stored,
                    ' not listed as rejected, and not printed again, so resubmitting the same
                    ' batch adds nothing.
                    If Not _queue.Any(Function(q) String.Equals(q.Ref, item.Ref, StringComparison.Ordinal)) Then
                        _queue.Add(item)
                        stored += 1
                        Dim printSpec As JObject = TryCast(entry("print"), JObject)
                        If printSpec IsNot Nothing Then
                            toPrint.Add(Tuple.Create(item, printSpec))
                        End If
                    End If
                End If
            Next
            ' The queue is saved once per batch, and only if something was added.
            If stored > 0 Then
                SaveQueueLocked()
            End If
        End SyncLock
        Log("QUEUE_STORED n=" & stored.ToString(CultureInfo.InvariantCulture) & " rejected=" & rejected.Count.ToString(CultureInfo.InvariantCulture))
        printed = New JArray()
        ' Printing runs after _gate is released, so slow print jobs do not block queue listing,
        ' acknowledgement or snapshot updates.
        For Each pending As Tuple(Of QueueItem, JObject) In toPrint
            Dim kitchen As New JObject()
            Dim code As String = PrintOfflineItem(pending.Item1, pending.Item2, kitchen)
            ' An empty code from PrintOfflineItem means success and gives status printed with a
            ' null code. Any other code gives status failed with that code. Kitchen results are
            ' attached only when some were filled in.
            Dim result As New JObject From {{"ref", pending.Item1.Ref}, {"status", If(code.Length = 0, "printed", "failed")}, {"code", If(code.Length = 0, JValue.CreateNull(), CType(code, JToken))}}
            If kitchen.Count > 0 Then
                result("kitchen") = kitchen
            End If
            printed.Add(result)
        Next
        _lastStatusFileUtc = DateTime.MinValue
        KickSync()
        Return Json(200, New JObject From {{"stored", stored}, {"rejected", rejected}, {"printed", printed}})
    End Function

    ''' <summary>
    ''' Returns Nothing instead of throwing on any invalid field, so the caller can reject items one
    ''' by one.
    ''' </summary>
    Private Shared Function ValidateQueueItem(j As JObject, pairing As AgentPairing) As QueueItem
        If j Is Nothing Then
            Return Nothing
        End If
        Dim refText As String = TextOf(j("ref")).Trim()
        Dim device As String = TextOf(j("device")).Trim()
        Dim kind As String = TextOf(j("kind")).Trim()
        ' The ref must end with "-" plus the device code. For example, ref 1234-07 with device 07
        ' passes. The same ref with device 007 fails the EndsWith test, and ref 1234-7 fails
        ' because the suffix needs two or three digits.
        If Not Regex.IsMatch(refText, "^[0-9]{1,9}-[0-9]{2,3}$") OrElse Not Regex.IsMatch(device, "^[0-9]{2,3}$") OrElse Not refText.EndsWith("-" & device, StringComparison.Ordinal) Then
            Return Nothing
        End If
        ' Only items from this agent's own paired device, and only kinds listed in OfflineKinds,
        ' are accepted.
        If device <> pairing.DeviceCode OrElse Not OfflineKinds.Contains(kind) Then
            Return Nothing
        End If
        Dim capturedText As String = TextOf(j("capturedUtc")).Trim()
        Dim captured As DateTime = ParseUtc(capturedText)
        ' A DateTime.MinValue result from ParseUtc is treated as an unparseable timestamp. The
        ' original text is still kept in CapturedText and echoed by the queue list.
        If captured = DateTime.MinValue Then
            Return Nothing
        End If
        Dim sessionId As Guid
        Dim requestId As Guid
        ' Both ids are stored in "D" form, so any accepted GUID layout is saved the same way.
        If Not Guid.TryParse(TextOf(j("sessionId")), sessionId) OrElse Not Guid.TryParse(TextOf(j("requestId")), requestId) Then
            Return Nothing
        End If
        Dim payload As JObject = TryCast(j("payload"), JObject)
        If payload Is Nothing Then
            Return Nothing
        End If
        Dim offline As JObject = TryCast(payload("offline"), JObject)
        ' The payload must carry an offline object with a non-blank ref.
        If offline Is Nothing OrElse TextOf(offline("ref")).Trim().Length = 0 Then
            Return Nothing
        End If
        Dim payloadJson As String = payload.ToString(Newtonsoft.Json.Formatting.None)
        ' The 2097152-byte limit applies to the UTF-8 size of the compact JSON, not to its
        ' character count.
        If Encoding.UTF8.GetByteCount(payloadJson) > 2097152 Then
            Return Nothing
        End If
        Dim printSpec As JObject = TryCast(j("print"), JObject)
        Return New QueueItem With {
            .Ref = refText,
            .Device = device,
            .Kind = kind,
            .CapturedText = capturedText,
            .CapturedUtc = captured,
            .SessionId = sessionId.ToString("D"),
            .RequestId = requestId.ToString("D"),
            .PayloadJson = payloadJson,
            .PrintJson = If(printSpec Is Nothing, String.Empty, printSpec.ToString(Newtonsoft.Json.Formatting.None)),
            .State = "pending",
            .StoredUtc = DateTime.UtcNow}
    End Function

    Private Shared Function HandleQueueList() As AgentResponse
        Dim items As New JArray()
        SyncLock _gate
            ' The list is ordered by capture time, and items captured at the same moment are
            ' ordered by when they were stored.
            For Each q As QueueItem In _queue.OrderBy(Function(x) x.CapturedUtc).ThenBy(Function(x) x.StoredUtc)
                ' Empty requestId, resultCode and documentNo values are reported as JSON null
                ' rather than as empty strings.
                items.Add(New JObject From {
                    {"ref", q.Ref},
                    {"device", q.Device},
                    {"kind", q.Kind},
                    {"capturedUtc", q.CapturedText},
                    {"state", q.State},
                    {"requestId", If(q.RequestId.Length = 0, JValue.CreateNull(), CType(q.RequestId, JToken))},
                    {"resultCode", If(q.ResultCode.Length = 0, JValue.CreateNull(), CType(q.ResultCode, JToken))},
                    {"documentNo", If(q.DocumentNo.Length = 0, JValue.CreateNull(), CType(q.DocumentNo, JToken))}})
            Next
        End SyncLock
        Return Json(200, New JObject From {{"items", items}})
    End Function

    Private Shared Function HandleQueueAck(body As JObject) As AgentResponse
        Dim refs As JArray = TryCast(body("refs"), JArray)
        If refs Is Nothing Then
            Throw New AgentFailure(400, "AGENT_INVALID")
        End If
        ' Refs are trimmed and compared ordinally. Duplicates collapse into one, and refs not in
        ' the queue are ignored. A matching item is removed whatever its state.
        Dim acknowledged As New HashSet(Of String)(refs.Select(Function(t) TextOf(t).Trim()), StringComparer.Ordinal)
        Dim removed As Integer
        SyncLock _gate
            removed = _queue.RemoveAll(Function(q) acknowledged.Contains(q.Ref))
            If removed > 0 Then
                SaveQueueLocked()
            End If
        End SyncLock
        Log("QUEUE_ACK n=" & removed.ToString(CultureInfo.InvariantCulture))
        _lastStatusFileUtc = DateTime.MinValue
        Return Json(200, New JObject From {{"removed", removed}})
    End Function

    Private Shared Function HandleSnapshot(body As JObject) As AgentResponse
        Dim text As String = body.ToString(Newtonsoft.Json.Formatting.None)
        Dim version As String = SnapshotVersionOf(body, text)
        SyncLock _gate
            ' The file is written before the in-memory fields change. If WriteProtected throws,
            ' the previous snapshot, text and version stay in effect.
            WriteProtected("snapshot.dat", text)
            _snapshotText = text
            _snapshot = body
            _snapshotVersion = version
        End SyncLock
        ' text.Length counts the characters of the compact JSON, not encoded bytes.
        Log("SNAPSHOT_STORED bytes=" & text.Length.ToString(CultureInfo.InvariantCulture))
        Return Json(200, New JObject From {{"stored", True}, {"version", version}})
    End Function

    Private Shared Function HandleStation(body As JObject) As AgentResponse
        Dim flag As JToken = body("on")
        ' on must be a real JSON boolean. A string "true" or the number 1 is rejected with 400.
        If flag Is Nothing OrElse flag.Type <> JTokenType.Boolean Then
            Throw New AgentFailure(400, "AGENT_INVALID")
        End If
        Dim isOn As Boolean = BoolOf(flag)
        SyncLock _gate
            ' The pairing is checked and saved inside the same lock, so it cannot be cleared
            ' between the check and SavePairing.
            If _pairing Is Nothing Then
                Throw New AgentFailure(403, "AGENT_NOT_PAIRED")
            End If
            _pairing.KitchenStation = isOn
            SavePairing(_pairing)
        End SyncLock
        _lastStatusFileUtc = DateTime.MinValue
        Log("STATION " & If(isOn, "ON", "OFF"))
        ' KickSync is triggered only when the station is switched on.
        If isOn Then
            KickSync()
        End If
        Return Json(200, New JObject From {{"kitchenStation", isOn}})
    End Function

    Friend Shared Function ResolvePrinter(requested As String, allowFileSink As Boolean) As String
        Dim wanted As String = If(requested, String.Empty).Trim()
        ' A blank or missing name falls back to the default printer. When there is no default, the
        ' request fails with 404.
        If wanted.Length = 0 Then
            Dim fallback As String = DefaultPrinterName()
            If fallback.Length = 0 Then
                Throw New AgentFailure(404, "AGENT_PRINTER")
            End If
            Return fallback
        ElseIf _testMode AndAlso allowFileSink AndAlso wanted.StartsWith("FILE:", StringComparison.OrdinalIgnoreCase) Then
            Return wanted
        Else
            ' The match ignores case and returns the installed printer's own spelling. For
            ' example, "front desk" becomes "Front Desk" if that printer is installed.
            Dim match As String = InstalledPrinterNames().FirstOrDefault(Function(n) String.Equals(n, wanted, StringComparison.OrdinalIgnoreCase))
            If match Is Nothing Then
                Throw New AgentFailure(404, "AGENT_PRINTER")
            End If
            Return match
        End If
    End Function

    ' The print job that outlived its caller's wait, until it is seen to have ended.
    Private Shared _stalledPrint As Thread

    ''' <summary>
    ''' _printGate serialises all print work. Each job runs on its own STA thread, and the
    ''' caller waits at most 120 seconds. A job still running then is kept as the stalled job,
    ''' and the next job waits for it (again at most 120 seconds) instead of printing alongside.
    ''' </summary>
    Friend Shared Sub OnPrintThread(work As Action)
        SyncLock _printGate
            ' When the stalled job is still running after another 120 seconds, this job fails
            ' without starting. _stalledPrint stays set, so the next call waits on it again.
            If _stalledPrint IsNot Nothing AndAlso Not _stalledPrint.Join(TimeSpan.FromSeconds(120)) Then
                Log("PRINT_TIMEOUT")
                Throw New AgentFailure(500, "AGENT_PRINT_FAILED")
            End If
            _stalledPrint = Nothing
            Dim failure As Exception = Nothing
            ' failure is written on the worker thread and read only after Join has returned True,
            ' so it is never read while the job is still running.
            Dim worker As New Thread(New ThreadStart(Sub()
                                                         Try
                                                             work()
                                                         Catch ex As Exception
                                                             failure = ex
                                                         End Try
                                                     End Sub)) With {.IsBackground = True}
            worker.SetApartmentState(ApartmentState.STA)
            worker.Start()
            ' A worker that times out is not stopped. It keeps running in the background and
            ' becomes the stalled job that later calls wait for.
            If Not worker.Join(TimeSpan.FromSeconds(120)) Then
                Log("PRINT_TIMEOUT")
                _stalledPrint = worker
                Throw New AgentFailure(500, "AGENT_PRINT_FAILED")
            End If
            If failure IsNot Nothing Then
                Dim agentError As AgentFailure = TryCast(failure, AgentFailure)
                If agentError IsNot Nothing Then
                    ' The worker's AgentFailure is rebuilt with the same status and code, so the
                    ' caller sees its specific error. Any other exception collapses to 500, and
                    ' only its type name is logged.
                    Throw New AgentFailure(agentError.Status, agentError.Code)
                End If
                Log("PRINT_FAILED " & failure.GetType().Name)
                Throw New AgentFailure(500, "AGENT_PRINT_FAILED")
            End If
        End SyncLock
    End Sub

    Private Shared Sub PrintPdfOrSink(pdf As Byte(), printer As String, copies As Integer)
        If _testMode AndAlso printer.StartsWith("FILE:", StringComparison.OrdinalIgnoreCase) Then
            SyncLock _printGate
                ' Substring(5) drops the FILE: prefix. The resolved full path must begin with
                ' Root, so a relative path such as FILE:..\out.pdf that resolves above Root fails
                ' with 400.
                Dim sinkPath As String = Path.GetFullPath(printer.Substring(5))
                If Not sinkPath.StartsWith(Root, StringComparison.OrdinalIgnoreCase) Then
                    Throw New AgentFailure(400, "AGENT_PRINTER")
                End If
                File.WriteAllBytes(sinkPath, pdf)
            End SyncLock
        Else
            PrintPdf(pdf, printer, copies)
        End If
    End Sub

    Friend Shared Sub OpenDrawer(printer As String)
        SyncLock _printGate
            ' In test mode the drawer bytes are written to the sink file, under the same Root
            ' rule, instead of being sent to a printer. Holding _printGate keeps the drawer output
            ' from interleaving with a print job.
            If _testMode AndAlso printer.StartsWith("FILE:", StringComparison.OrdinalIgnoreCase) Then
                Dim sinkPath As String = Path.GetFullPath(printer.Substring(5))
                If Not sinkPath.StartsWith(Root, StringComparison.OrdinalIgnoreCase) Then
                    Throw New AgentFailure(400, "AGENT_PRINTER")
                End If
                File.WriteAllBytes(sinkPath, DrawerPulse)
                Return
            End If
            RawPrinter.Send(printer, DrawerPulse, "Velrato cash drawer")
        End SyncLock
    End Sub

    Private Shared Function PrintOfflineItem(item As QueueItem, spec As JObject, Optional kitchen As JObject = Nothing) As String
        ' The receipt is printed when "receipt" is missing, null or true. The returned code
        ' belongs to the receipt only and is empty when the receipt succeeded or was skipped.
        Dim code As String = If(spec("receipt") Is Nothing OrElse spec("receipt").Type = JTokenType.Null OrElse BoolOf(spec("receipt")), PrintOfflineReceipt(item, spec), String.Empty)
        Dim kitchenResult As JObject
        ' Kitchen printing needs "kitchen" to be true and a caller-supplied object. Its results
        ' are copied key by key into that object rather than returned.
        If BoolOf(spec("kitchen")) AndAlso kitchen IsNot Nothing Then
            kitchenResult = PrintOfflineKitchen(item)
            For Each entry As KeyValuePair(Of String, JToken) In kitchenResult
                kitchen(entry.Key) = entry.Value
            Next
        End If
        Return code
    End Function

End Class
