' Submits locally queued cashier requests to the paired web API, tracks their server-side state,
' and prints kitchen tickets that the server hands to a station device. SyncOnce and StationOnce
' each read the shared pairing, queue and snapshot under _gate, then make their HTTP calls outside
' the lock and take the lock again only to update and save state. Both go through PostJson and
' treat the same statuses alike: a transport failure, 5xx or 429 ends the pass, and 401/403 calls
' Unpair. Unpair keeps only the non-secret pairing fields and discards the cached snapshot. The
' nested classes carry status, pairing, queue, request and response data, and RawPrinter sends raw
' bytes to a Windows spooler queue.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Friend NotInheritable Class SilaCashierAgentHost

    ''' <summary>
    ''' Raw text of the cached snapshot; Unpair clears it along with the parsed snapshot and its
    ''' version.
    ''' </summary>
    Private Shared _snapshotText As String
    ''' <summary>
    ''' Set only when SyncOnce finishes both phases without returning early, so it stays unset after
    ''' a pass that stopped on an error.
    ''' </summary>
    Private Shared _lastSyncUtc As Date?

    ''' <summary>
    ''' Largest number of request ids sent in one status call; 250 tracked items give calls of 100,
    ''' 100 and 50 ids.
    ''' </summary>
    Private Const MAX_REQUEST_ITEMS As Integer = 100

    ''' <summary>
    ''' Runs two phases in order: it submits every pending item oldest first, then asks for the
    ''' current state of every sent or waiting item. Items stay in the queue between passes, and
    ''' their State string moves them between the phases.
    ''' </summary>
    Private Shared Sub SyncOnce()
        Dim pair As AgentPairing
        Dim items As List(Of QueueItem)
        SyncLock _gate
            pair = _pairing
            If pair Is Nothing Then Return
            ' Ordering by capture time, then store time, keeps submissions in the order they were
            ' taken. The list is a copy, so the network calls below run without holding _gate.
            items = _queue.Where(Function(q) q.State = "pending").OrderBy(Function(q) q.CapturedUtc).ThenBy(Function(q) q.StoredUtc).ToList()
            ' Skips the pass when there is nothing to submit and nothing to poll.
            If items.Count = 0 AndAlso Not _queue.Any(Function(q) q.State = "sent" OrElse q.State = "waiting") Then Return
        End SyncLock
        For Each item As QueueItem In items
            ' A payload that does not parse to an object is sent as an empty object, not skipped.
            Dim payload As JObject = TryCast(ParseToken(item.PayloadJson), JObject)
            Dim body As New JObject From {
                {"device_key", pair.DeviceKey},
                {"agent_token", pair.AgentToken},
                {"session_id", item.SessionId},
                {"request_id", item.RequestId},
                {"kind", item.Kind},
                {"payload", If(payload, New JObject())}
            }
            Dim result As HttpResult = PostJson(pair.ApiBase & "/pos/agent/submit/", body)
            ' Transient or throttled failures stop the whole pass and leave this item and all
            ' later ones "pending", so the next pass retries them in the same order.
            If result.Failed OrElse result.Status >= 500 OrElse result.Status = 429 Then
                Log("SYNC_STOPPED status=" & result.Status.ToString(CultureInfo.InvariantCulture))
                Return
            End If
            ' Rejected credentials unpair the device. No further items are sent because the token
            ' is no longer valid.
            If result.Status = 401 OrElse result.Status = 403 Then
                Unpair("REVOKED status=" & result.Status.ToString(CultureInfo.InvariantCulture))
                Return
            End If
            SyncLock _gate
                ' Any other non-2xx reply, such as 400 or 409, is final for the item. It becomes
                ' "failed" with the server's code, or "WEB_HTTP_409" when the body has no usable
                ' code.
                If result.Status >= 200 AndAlso result.Status < 300 Then
                    item.State = "sent"
                    item.ResultCode = String.Empty
                Else
                    item.State = "failed"
                    Dim code As String = ServerCode(result)
                    item.ResultCode = If(code.Length > 0, code, "WEB_HTTP_" & result.Status.ToString(CultureInfo.InvariantCulture))
                End If
                ' Saves after each item so a crash partway through the loop does not resend items
                ' that were already accepted.
                SaveQueueLocked()
            End SyncLock
            Log("SYNC_SENT status=" & result.Status.ToString(CultureInfo.InvariantCulture))
        Next
        Dim pending As List(Of QueueItem)
        SyncLock _gate
            ' Items without a request id cannot be matched in the status reply, so they are never
            ' polled.
            pending = _queue.Where(Function(q) (q.State = "sent" OrElse q.State = "waiting") AndAlso q.RequestId.Length > 0).ToList()
        End SyncLock
        For offset = 0 To pending.Count - 1 Step MAX_REQUEST_ITEMS
            Dim chunk = pending.Skip(offset).Take(MAX_REQUEST_ITEMS).ToList()
            Dim ids As New JArray()
            For Each item As QueueItem In chunk
                ids.Add(item.RequestId)
            Next
            Dim result As HttpResult = PostJson(pair.ApiBase & "/pos/agent/status/", New JObject From {
                {"device_key", pair.DeviceKey},
                {"agent_token", pair.AgentToken},
                {"request_ids", ids}
            })
            If result.Failed OrElse result.Status >= 500 OrElse result.Status = 429 Then
                Log("STATUS_STOPPED status=" & result.Status.ToString(CultureInfo.InvariantCulture))
                Return
            End If
            If result.Status = 401 OrElse result.Status = 403 Then
                Unpair("REVOKED status=" & result.Status.ToString(CultureInfo.InvariantCulture))
                Return
            End If
            If result.Status < 200 OrElse result.Status >= 300 OrElse result.Body Is Nothing Then
                Log("STATUS_REFUSED status=" & result.Status.ToString(CultureInfo.InvariantCulture))
                Return
            End If
            ' Each result row is matched to an item by request_id within this chunk only. Rows for
            ' unknown ids, and items the server does not mention, are left unchanged.
            Dim results As JArray = TryCast(result.Body("results"), JArray)
            If results Is Nothing Then Return
            SyncLock _gate
                For Each token As JToken In results
                    Dim row As JObject = TryCast(token, JObject)
                    If row Is Nothing Then Continue For
                    Dim requestId As String = TextOf(row("request_id")).Trim()
                    Dim item As QueueItem = chunk.FirstOrDefault(Function(q) q.RequestId = requestId)
                    If item Is Nothing Then Continue For
                    ' QueueItem is a class, so changing these items also updates the objects held
                    ' in _queue before it is saved.
                    item.State = MapServerState(TextOf(row("state")), item.State)
                    ' The error code is overwritten on every reply, so an empty error_code clears
                    ' an earlier one.
                    item.ResultCode = TextOf(row("error_code")).Trim()
                    Dim doc As String = TextOf(row("document_no")).Trim()
                    If doc.Length > 0 Then item.DocumentNo = doc
                Next
                SaveQueueLocked()
            End SyncLock
        Next
        _lastSyncUtc = Date.UtcNow
        ' Reset to Date.MinValue after a completed pass, as Unpair also does.
        _lastStatusFileUtc = Date.MinValue
    End Sub

    ''' <summary>
    ''' Polls kitchen print jobs for a device paired as a kitchen station, prints each ticket's PDF,
    ''' and acknowledges only the jobs whose tickets all printed now or on an earlier poll.
    ''' </summary>
    Private Shared Sub StationOnce()
        Dim pair As AgentPairing
        Dim aliases As JObject
        SyncLock _gate
            pair = _pairing
            If pair Is Nothing OrElse Not pair.KitchenStation Then Return
            ' Printer aliases come from the cached snapshot and may be Nothing when no snapshot is
            ' loaded.
            aliases = If(_snapshot Is Nothing, Nothing, TryCast(_snapshot("printerAliases"), JObject))
        End SyncLock
        Dim body As New JObject From {
            {"device_key", pair.DeviceKey},
            {"agent_token", pair.AgentToken}
        }
        Dim result As HttpResult = PostJson(pair.ApiBase & "/pos/agent/kitchen/poll/", body)
        If result.Failed OrElse result.Status >= 500 OrElse result.Status = 429 Then
            Log("STATION_POLL_STOPPED status=" & result.Status.ToString(CultureInfo.InvariantCulture))
            Return
        End If
        If result.Status = 401 OrElse result.Status = 403 Then
            Unpair("REVOKED status=" & result.Status.ToString(CultureInfo.InvariantCulture))
            Return
        End If
        If result.Status < 200 OrElse result.Status >= 300 OrElse result.Body Is Nothing Then
            Log("STATION_POLL_REFUSED status=" & result.Status.ToString(CultureInfo.InvariantCulture))
            Return
        End If
        Dim jobs As JArray = TryCast(result.Body("jobs"), JArray)
        If jobs Is Nothing OrElse jobs.Count = 0 Then Return
        Dim ackIds As New JArray()
        Dim printed = 0
        Dim failed = 0
        For Each token As JToken In jobs
            Dim job As JObject = TryCast(token, JObject)
            If job Is Nothing Then Continue For
            Dim jobId As String = TextOf(job("job_id")).Trim()
            Dim tickets As JArray = TryCast(job("tickets"), JArray)
            ' A job with an empty id, an id longer than 100 characters, or no ticket array is
            ' skipped and not acknowledged, so the server may offer it again.
            If jobId.Length = 0 OrElse jobId.Length > 100 OrElse tickets Is Nothing Then Continue For
            Dim ok = True
            For Each ticketToken As JToken In tickets
                Dim ticket As JObject = TryCast(ticketToken, JObject)
                If ticket Is Nothing Then Continue For
                ' Keys are built per job and ticket number, for example "station|J7|2". A job that
                ' the server sends again after a partial failure reprints only the tickets that
                ' are not yet recorded.
                Dim key As String = "station|" & jobId & "|" & TextOf(ticket("no")).Trim()
                Dim already As Boolean
                SyncLock _gate
                    already = _printedJobs.ContainsKey(key)
                End SyncLock
                ' A ticket that was already printed still counts toward acknowledging its job,
                ' because ok stays True.
                If already Then Continue For
                Try
                    Dim bytes As Byte()
                    Try
                        bytes = Convert.FromBase64String(TextOf(ticket("pdf_base64")))
                    Catch ex As FormatException
                        Throw New AgentFailure(400, "AGENT_INVALID")
                    End Try
                    ' Bad base64 and non-PDF bytes both end as AGENT_INVALID, and a missing
                    ' printer name as AGENT_PRINTER. Only AgentFailure is caught here, so any
                    ' other exception ends the whole poll.
                    If Not LooksLikePdf(bytes) Then Throw New AgentFailure(400, "AGENT_INVALID")
                    Dim printer As String = TextOf(ticket("printer")).Trim()
                    If printer.Length = 0 Then Throw New AgentFailure(404, "AGENT_PRINTER")
                    PrintPdfOrSink(bytes, ResolvePrinter(KitchenAlias(aliases, printer), True), 1)
                    SyncLock _gate
                        ' The ticket is recorded only after printing returns, so a failure before
                        ' this point leaves it eligible to print on the next poll.
                        _printedJobs(key) = Date.UtcNow
                        SaveJobsLocked()
                    End SyncLock
                    printed += 1
                Catch ex As AgentFailure
                    ok = False
                    failed += 1
                    Log("STATION_TICKET_FAILED " & ex.Code)
                End Try
            Next
            ' One failed ticket keeps the whole job out of the acknowledgement.
            If ok Then ackIds.Add(jobId)
        Next
        Log("STATION_PRINTED printed=" & printed.ToString(CultureInfo.InvariantCulture) & " failed=" & failed.ToString(CultureInfo.InvariantCulture))
        If ackIds.Count = 0 Then Return
        Dim ackRes As HttpResult = PostJson(pair.ApiBase & "/pos/agent/kitchen/ack/", New JObject From {
            {"device_key", pair.DeviceKey},
            {"agent_token", pair.AgentToken},
            {"job_ids", ackIds}
        })
        ' Only revoked credentials are acted on here. Other ack failures are just logged, and the
        ' printed-ticket keys prevent duplicates when the job comes back.
        If ackRes.Status = 401 OrElse ackRes.Status = 403 Then
            Unpair("REVOKED status=" & ackRes.Status.ToString(CultureInfo.InvariantCulture))
            Return
        End If
        Log("STATION_ACK status=" & ackRes.Status.ToString(CultureInfo.InvariantCulture) & " jobs=" & ackIds.Count.ToString(CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Maps a server state onto the local set of done, waiting, failed and sent, ignoring case and
    ''' surrounding spaces. For example "Processing" becomes "sent", and an unrecognised value such
    ''' as "queued" keeps the item's current state.
    ''' </summary>
    Private Shared Function MapServerState(serverState As String, current As String) As String
        Select Case serverState.Trim().ToLowerInvariant()
            Case "done" : Return "done"
            Case "awaiting_approval", "waiting" : Return "waiting"
            Case "failed", "cancelled" : Return "failed"
            Case "pending", "processing" : Return "sent"
            Case Else : Return current
        End Select
    End Function

    ''' <summary>
    ''' Drops the device key, agent token, local key and kitchen-station flag but keeps the origin,
    ''' API base, device code and pairing time. If that reduced record cannot be saved, the pairing
    ''' file is deleted. The snapshot is cleared in memory and on disk.
    ''' </summary>
    Private Shared Sub Unpair(reason As String)
        SyncLock _gate
            ' Returns without logging when already unpaired, so repeated 401/403 replies in one
            ' pass have no further effect.
            If _pairing Is Nothing Then Return
            _lastOrigin = _pairing.Origin
            Dim retained As New AgentPairing() With {
                .Origin = _pairing.Origin,
                .ApiBase = _pairing.ApiBase,
                .DeviceCode = _pairing.DeviceCode,
                .PairedUtc = _pairing.PairedUtc
            }
            Try
                SavePairing(retained)
            Catch
                DeleteStoreFile("pairing.dat")
            End Try
            _pairing = Nothing
            _snapshotText = Nothing
            _snapshot = Nothing
            _snapshotVersion = String.Empty
            DeleteStoreFile("snapshot.dat")
        End SyncLock
        _lastStatusFileUtc = Date.MinValue
        Log("UNPAIRED " & reason)
    End Sub

    ''' <summary>
    ''' Blocks the calling thread on the async HTTP call. Any exception sets Failed and leaves
    ''' Status at 0. A reply body that does not parse as a JSON object leaves Body as Nothing while
    ''' Status still holds the HTTP code.
    ''' </summary>
    Private Shared Function PostJson(url As String, body As JObject) As HttpResult
        Dim result As New HttpResult()
        Try
            Using content As New StringContent(body.ToString(Newtonsoft.Json.Formatting.None), Encoding.UTF8, "application/json")
                Using response As HttpResponseMessage = _http.PostAsync(url, content).GetAwaiter().GetResult()
                    result.Status = CInt(response.StatusCode)
                    Dim text As String = response.Content.ReadAsStringAsync().GetAwaiter().GetResult()
                    Try
                        result.Body = TryCast(ParseToken(text), JObject)
                    Catch
                        result.Body = Nothing
                    End Try
                End Using
            End Using
        Catch ex As Exception
            result.Failed = True
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Checks "code", then "error_code", then "error", and returns the first value of at most 80
    ''' characters made only of uppercase letters, digits and underscores. For {"error":"not
    ''' found","code":"ITEM_MISSING"} the result is ITEM_MISSING. Free-text messages are never
    ''' returned.
    ''' </summary>
    Private Shared Function ServerCode(result As HttpResult) As String
        If result Is Nothing OrElse result.Body Is Nothing Then Return String.Empty
        For Each name As String In {"code", "error_code", "error"}
            Dim value As String = TextOf(result.Body(name)).Trim()
            If value.Length > 0 AndAlso value.Length <= 80 AndAlso Regex.IsMatch(value, "^[A-Z0-9_]+$") Then Return value
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Status summary: Pending, Sent, Waiting, Done and Failed correspond to the queue's State
    ''' strings.
    ''' </summary>
    Friend NotInheritable Class AgentStatus
        Public PortState As String = ""
        Public Paired As Boolean
        Public Origin As String = ""
        Public DeviceCode As String = ""
        Public Pending As Integer
        Public Sent As Integer
        Public Waiting As Integer
        Public Done As Integer
        Public Failed As Integer
        Public LastSyncUtc As Date?
        Public SnapshotVersion As String = ""
        Public HasSnapshot As Boolean
        Public KitchenStation As Boolean
    End Class

    ''' <summary>
    ''' Both DeviceKey and AgentToken are sent on every call, and Unpair blanks them in the saved
    ''' copy.
    ''' </summary>
    Private NotInheritable Class AgentPairing
        Public Origin As String = ""
        Public ApiBase As String = ""
        Public DeviceKey As String = ""
        Public AgentToken As String = ""
        Public DeviceCode As String = ""
        Public LocalKey As String = ""
        Public PairedUtc As Date
        Public KitchenStation As Boolean
    End Class

    ''' <summary>
    ''' State moves between "pending", "sent", "waiting", "done" and "failed". RequestId links the
    ''' item to server status rows, and DocumentNo is filled in when the server reports one.
    ''' </summary>
    Friend NotInheritable Class QueueItem
        Public Ref As String = ""
        Public Device As String = ""
        Public Kind As String = ""
        Public CapturedText As String = ""
        Public CapturedUtc As Date
        Public SessionId As String = ""
        Public RequestId As String = ""
        Public PayloadJson As String = "{}"
        Public PrintJson As String = ""
        Public State As String = "pending"
        Public ResultCode As String = ""
        Public DocumentNo As String = ""
        Public StoredUtc As Date
    End Class

    ''' <summary>
    ''' Carries an HTTP-style status along with a short code. StationOnce logs only the code.
    ''' </summary>
    Private NotInheritable Class AgentFailure
        Inherits Exception
        Public ReadOnly Code As String
        Public ReadOnly Status As Integer
        Public Sub New(status As Integer, code As String)
            MyBase.New(code)
            Me.Status = status
            Me.Code = code
        End Sub
    End Class

    Private NotInheritable Class AgentRequest
        Public Method As String = ""
        Public PathText As String = ""
        Public ReadOnly Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Defaults to an empty array, not Nothing, so a request without a body has length 0.
        ''' </summary>
        Public Body As Byte() = New Byte(-1) {}
    End Class

    Private NotInheritable Class AgentResponse
        Public Status As Integer = 200
        Public Body As String = ""
        ''' <summary>
        ''' Header lookups ignore case, as in AgentRequest.
        ''' </summary>
        Public ReadOnly Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    End Class

    Private NotInheritable Class RawPrinter
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Private NotInheritable Class DocInfo
            <MarshalAs(UnmanagedType.LPWStr)> Public DocName As String
            <MarshalAs(UnmanagedType.LPWStr)> Public OutputFile As String
            <MarshalAs(UnmanagedType.LPWStr)> Public DataType As String
        End Class

        <DllImport("winspool.drv", EntryPoint:="OpenPrinterW", CharSet:=CharSet.Unicode, SetLastError:=True, ExactSpelling:=True)>
        Private Shared Function OpenPrinter(printerName As String, ByRef handle As IntPtr, defaults As IntPtr) As Boolean
        End Function

        <DllImport("winspool.drv", EntryPoint:="ClosePrinter", SetLastError:=True, ExactSpelling:=True)>
        Private Shared Function ClosePrinter(handle As IntPtr) As Boolean
        End Function

        <DllImport("winspool.drv", EntryPoint:="StartDocPrinterW", CharSet:=CharSet.Unicode, SetLastError:=True, ExactSpelling:=True)>
        Private Shared Function StartDocPrinter(handle As IntPtr, level As Integer, <[In](), MarshalAs(UnmanagedType.LPStruct)> info As DocInfo) As Integer
        End Function

        <DllImport("winspool.drv", EntryPoint:="EndDocPrinter", SetLastError:=True, ExactSpelling:=True)>
        Private Shared Function EndDocPrinter(handle As IntPtr) As Boolean
        End Function

        <DllImport("winspool.drv", EntryPoint:="StartPagePrinter", SetLastError:=True, ExactSpelling:=True)>
        Private Shared Function StartPagePrinter(handle As IntPtr) As Boolean
        End Function

        <DllImport("winspool.drv", EntryPoint:="EndPagePrinter", SetLastError:=True, ExactSpelling:=True)>
        Private Shared Function EndPagePrinter(handle As IntPtr) As Boolean
        End Function

        <DllImport("winspool.drv", EntryPoint:="WritePrinter", SetLastError:=True, ExactSpelling:=True)>
        Private Shared Function WritePrinter(handle As IntPtr, bytes As Byte(), count As Integer, ByRef written As Integer) As Boolean
        End Function

        ''' <summary>
        ''' Each spooler stage that succeeds is closed in reverse order by its own Finally, even
        ''' when a later stage throws. A write that reports fewer bytes than requested is treated as
        ''' a failure.
        ''' </summary>
        Public Shared Sub Send(printer As String, data As Byte(), documentName As String)
            Dim handle As IntPtr = IntPtr.Zero
            If Not OpenPrinter(printer, handle, IntPtr.Zero) Then Throw New Win32Exception(Marshal.GetLastWin32Error())
            Try
                ' Level 1 with the "RAW" data type passes the bytes to the printer without driver
                ' rendering.
                Dim doc As New DocInfo() With {.DocName = documentName, .OutputFile = Nothing, .DataType = "RAW"}
                If StartDocPrinter(handle, 1, doc) = 0 Then Throw New Win32Exception(Marshal.GetLastWin32Error())
                Try
                    If Not StartPagePrinter(handle) Then Throw New Win32Exception(Marshal.GetLastWin32Error())
                    Try
                        Dim written As Integer
                        If Not WritePrinter(handle, data, data.Length, written) OrElse written <> data.Length Then Throw New Win32Exception(Marshal.GetLastWin32Error())
                    Finally
                        EndPagePrinter(handle)
                    End Try
                Finally
                    EndDocPrinter(handle)
                End Try
            Finally
                ClosePrinter(handle)
            End Try
        End Sub
    End Class

    Partial Friend NotInheritable Class OfflineSlip
        ''' <summary>
        ''' An XtraReport instance held by this slip.
        ''' </summary>
        Public Report As XtraReport
    End Class

End Class
