' Serves the agent's local HTTP endpoints that build JSON replies, report status, pair the device
' with a site and print PDFs. Every error reply goes through Failure, which pairs a code with a
' fixed message, so handlers only raise AgentFailure with a status and code. Origins are compared
' only after NormalizeOrigin, which is what HandlePair relies on to tie the browser, the claimed
' site and the API base together. Pairing and printing share the job history, the in-progress set,
' the queue and the snapshot, and all of these are read and changed only inside SyncLock _gate.
' Printing marks a job in progress before any slow work and records it as printed only after the
' printer call succeeds, so a failed job can be retried.
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial NotInheritable Class SilaCashierAgentHost
    ''' <summary>
    ''' Cap on the summed decoded PDF bytes of one batch: 12582912 = 12 × 1024 × 1024, so 12 MiB.
    ''' </summary>
    ''' <summary>
    ''' A batch with more items than this is refused with 413 before any item is decoded.
    ''' </summary>
    Private Const MaxBatchItems As Integer = 20

    ''' <summary>
    ''' Parses request text into one JToken. Date-looking strings stay plain strings and non-integer
    ''' numbers become Decimal rather than Double, so timestamps and amounts pass through unchanged.
    ''' Malformed JSON throws from ReadFrom.
    ''' </summary>
    Friend Shared Function ParseToken(text As String) As JToken
        Using reader As New JsonTextReader(New StringReader(text))
            reader.DateParseHandling = DateParseHandling.None
            reader.FloatParseHandling = FloatParseHandling.Decimal
            Return JToken.ReadFrom(reader)
        End Using
    End Function

    ''' <summary>
    ''' Serializes the body with no indentation into an AgentResponse carrying the given HTTP
    ''' status.
    ''' </summary>
    Private Shared Function Json(status As Integer, body As JObject) As AgentResponse
        Return New AgentResponse With {.Status = status, .Body = body.ToString(Formatting.None)}
    End Function

    ''' <summary>
    ''' Builds the standard error body {code, message}. The message comes from FailureMessage, so
    ''' callers only pass a code.
    ''' </summary>
    Private Shared Function Failure(status As Integer, code As String) As AgentResponse
        Return Json(status, New JObject From {
            {"code", code},
            {"message", FailureMessage(code)}
        })
    End Function

    ''' <summary>
    ''' Gives each known failure code its user-facing message. Any other code, including one added
    ''' later, falls to the generic Case Else message instead of failing.
    ''' </summary>
    Private Shared Function FailureMessage(code As String) As String
        Select Case code
            Case "AGENT_ORIGIN" : Return "هذا الموقع غير مقترن بمساعد الكاشير على هذا الجهاز."
            Case "AGENT_KEY" : Return "مفتاح مساعد الكاشير غير صحيح؛ أعد الاقتران من «إعدادات الطباعة»."
            Case "AGENT_NOT_PAIRED" : Return "مساعد الكاشير غير مقترن بعد؛ أكمل الاقتران من «إعدادات الطباعة»."
            Case "AGENT_TOO_LARGE" : Return "حجم الطلب أكبر من المسموح."
            Case "AGENT_BAD_JSON" : Return "صيغة الطلب غير صحيحة."
            Case "AGENT_NOT_FOUND" : Return "المسار غير معروف لدى مساعد الكاشير."
            Case "AGENT_METHOD" : Return "طريقة الطلب غير مدعومة."
            Case "AGENT_PAIR_CODE" : Return "رمز الاقتران غير صحيح أو انتهت صلاحيته؛ اطلب رمزًا جديدًا."
            Case "AGENT_SERVER" : Return "تعذر الوصول إلى خادم سيلا ويب من هذا الجهاز."
            Case "AGENT_PRINTER" : Return "الطابعة غير موجودة على هذا الجهاز."
            Case "AGENT_PRINT_FAILED" : Return "تعذرت الطباعة على هذه الطابعة."
            Case "AGENT_PDF_URL" : Return "رابط ملف الطباعة غير مسموح."
            Case "AGENT_DRAWER_FAILED" : Return "تعذر فتح درج النقود."
            Case "AGENT_SNAPSHOT_MISSING" : Return "لا توجد بعد بيانات الطباعة دون اتصال على هذا الجهاز."
            Case "AGENT_BOOK_MISSING" : Return "دفتر المستند غير موجود في بيانات الطباعة دون اتصال."
            Case "AGENT_INVALID" : Return "بيانات الطلب ناقصة أو غير صحيحة."
            Case Else : Return "تعذر تنفيذ الطلب."
        End Select
    End Function

    Friend Shared Function NormalizeOrigin(text As String) As String
        Dim parsed As Uri = Nothing
        If String.IsNullOrWhiteSpace(text) OrElse Not Uri.TryCreate(text.Trim(), UriKind.Absolute, parsed) Then Return String.Empty
        If parsed.Scheme <> Uri.UriSchemeHttp AndAlso parsed.Scheme <> Uri.UriSchemeHttps Then Return String.Empty
        If parsed.UserInfo.Length > 0 Then Return String.Empty
        Return parsed.GetLeftPart(UriPartial.Authority).ToLowerInvariant()
    End Function

    Private Shared Function IsWebOrigin(text As String) As Boolean
        If NormalizeOrigin(text).Length = 0 Then Return False
        Dim parsed As Uri = Nothing
        If Not Uri.TryCreate(text.Trim(), UriKind.Absolute, parsed) Then Return False
        Return parsed.AbsolutePath = "/" AndAlso parsed.Query.Length = 0
    End Function

    ''' <summary>
    ''' Both sides are normalized before comparing. An unusable left side gives False even if the
    ''' right side is also unusable, so two invalid origins never match.
    ''' </summary>
    Friend Shared Function SameOrigin(a As String, b As String) As Boolean
        Dim left As String = NormalizeOrigin(a)
        Return left.Length > 0 AndAlso String.Equals(left, NormalizeOrigin(b), StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Builds the status reply from CurrentStatus, the installed printers and the default printer.
    ''' Absent values are sent as JSON null rather than as empty strings.
    ''' </summary>
    Private Shared Function StatusJson() As JObject
        Dim status As AgentStatus = CurrentStatus()
        Dim printers As New JArray()
        For Each name In InstalledPrinterNames()
            printers.Add(name)
        Next
        Dim defaultPrinter As String = DefaultPrinterName()
        ' lastSyncUtc uses the round-trip "o" format in invariant culture, or null when no sync
        ' has been recorded.
        Dim queue As New JObject From {
            {"pending", status.Pending},
            {"sent", status.Sent},
            {"waiting", status.Waiting},
            {"failed", status.Failed},
            {"lastSyncUtc", If(status.LastSyncUtc.HasValue, CType(status.LastSyncUtc.Value.ToString("o", CultureInfo.InvariantCulture), JToken), JValue.CreateNull())}
        }
        ' Origin and deviceCode are sent only while paired, and kitchenStation is True only when
        ' paired. An empty PortState is reported as "ok".
        Return New JObject From {
            {"agent", "sila-cashier"},
            {"version", AgentVersion()},
            {"paired", status.Paired},
            {"browserInvoiceDeliveryOwner", True},
            {"origin", If(status.Paired, CType(status.Origin, JToken), JValue.CreateNull())},
            {"deviceCode", If(status.Paired, CType(status.DeviceCode, JToken), JValue.CreateNull())},
            {"printers", printers},
            {"defaultPrinter", If(defaultPrinter.Length > 0, CType(defaultPrinter, JToken), JValue.CreateNull())},
            {"queue", queue},
            {"snapshot", If(status.HasSnapshot, CType(status.SnapshotVersion, JToken), JValue.CreateNull())},
            {"port", If(status.PortState.Length = 0, "ok", status.PortState)},
            {"kitchenStation", status.Paired AndAlso status.KitchenStation}
        }
    End Function

    ''' <summary>
    ''' Reads the file version of the running executable. Any exception yields an empty string
    ''' instead of breaking the status reply.
    ''' </summary>
    Friend Shared Function AgentVersion() As String
        Try
            Return Convert.ToString(FileVersionInfo.GetVersionInfo(Application.ExecutablePath).FileVersion, CultureInfo.InvariantCulture)
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' A spooler exception is swallowed, and the names gathered before it (possibly none) are
    ''' returned.
    ''' </summary>
    Friend Shared Function InstalledPrinterNames() As List(Of String)
        Dim names As New List(Of String)
        Try
            For Each name As String In PrinterSettings.InstalledPrinters
                names.Add(name)
            Next
        Catch
        End Try
        Return names
    End Function

    ''' <summary>
    ''' A new PrinterSettings targets the system default printer. Its name is returned only when
    ''' IsDefaultPrinter confirms it; otherwise, or on error, the result is empty.
    ''' </summary>
    Friend Shared Function DefaultPrinterName() As String
        Try
            Dim settings As New PrinterSettings()
            If settings.IsDefaultPrinter Then Return settings.PrinterName
        Catch
        End Try
        Return String.Empty
    End Function

    Private Shared Function HandlePair(body As JObject, headerOrigin As String) As AgentResponse
        Dim candidateOrigin As String = NormalizeOrigin(TextOf(body("origin")))
        ' The claimed origin must be a bare web origin, not a page URL.
        If Not IsWebOrigin(TextOf(body("origin"))) Then Throw New AgentFailure(400, "AGENT_INVALID")
        ' When the request carried an Origin header, it must match the claimed origin. An empty
        ' header skips this check.
        If headerOrigin.Length > 0 AndAlso Not SameOrigin(headerOrigin, candidateOrigin) Then Throw New AgentFailure(403, "AGENT_ORIGIN")
        Dim code As String = TextOf(body("code")).Trim()
        ' The code must be exactly six ASCII digits after trimming.
        If Not Regex.IsMatch(code, "^[0-9]{6}$") Then Throw New AgentFailure(400, "AGENT_PAIR_CODE")
        Dim deviceKey As Guid
        If Not Guid.TryParse(TextOf(body("deviceKey")), deviceKey) Then Throw New AgentFailure(400, "AGENT_INVALID")
        Dim apiBase As String = TextOf(body("apiBase")).Trim().TrimEnd("/"c)
        Dim apiUri As Uri = Nothing
        ' The API base may have a path, but it must sit on the claimed origin and have no query.
        If Not Uri.TryCreate(apiBase, UriKind.Absolute, apiUri) OrElse Not SameOrigin(apiUri.GetLeftPart(UriPartial.Authority), candidateOrigin) OrElse apiUri.Query.Length > 0 Then
            Throw New AgentFailure(400, "AGENT_INVALID")
        End If
        Dim result As HttpResult = PostJson(apiBase & "/pos/agent/pair/", New JObject From {
            {"device_key", deviceKey.ToString("D")},
            {"code", code}
        })
        ' Failed means no HTTP answer came back at all, reported as 502.
        If result.Failed Then
            Log("PAIR_SERVER_UNREACHABLE")
            Throw New AgentFailure(502, "AGENT_SERVER")
        End If
        ' The server answered but refused. A 5xx answer becomes 502 and anything else becomes 403.
        ' This is returned rather than thrown so the server's own code can be attached.
        If result.Status < 200 OrElse result.Status >= 300 Then
            Log("PAIR_REFUSED status=" & result.Status.ToString(CultureInfo.InvariantCulture))
            Dim outcome As New JObject From {
                {"code", "AGENT_PAIR_CODE"},
                {"message", FailureMessage("AGENT_PAIR_CODE")}
            }
            Dim refusalCode As String = ServerCode(result)
            If refusalCode.Length > 0 Then outcome("serverCode") = refusalCode
            Return Json(If(result.Status >= 500, 502, 403), outcome)
        End If
        Dim answer As JObject = If(result.Body, New JObject())
        Dim agentToken As String = TextOf(answer("agent_token")).Trim()
        Dim deviceCode As Long = LongOf(answer("device_code"))
        ' The token must be exactly 64 hex characters and the device code must be from 1 to 999.
        ' Anything else is treated as a bad server answer.
        If Not Regex.IsMatch(agentToken, "^[0-9A-Fa-f]{64}$") OrElse deviceCode < 1 OrElse deviceCode > 999 Then
            Log("PAIR_ANSWER_INVALID")
            Throw New AgentFailure(502, "AGENT_SERVER")
        End If
        ' DeviceCode has at least two digits: 7 becomes "07" and 123 stays "123". LocalKey comes
        ' fresh from RandomHex(32) on every pairing and is returned to the browser as deviceKey.
        Dim pairing As New AgentPairing() With {
            .Origin = candidateOrigin,
            .ApiBase = apiBase,
            .DeviceKey = deviceKey.ToString("D"),
            .AgentToken = agentToken,
            .DeviceCode = deviceCode.ToString("00", CultureInfo.InvariantCulture),
            .LocalKey = RandomHex(32),
            .PairedUtc = DateTime.UtcNow
        }
        SyncLock _gate
            ' Pairing to a different site wipes the queue, the snapshot (in memory and in
            ' snapshot.dat) and the printed-job history. Re-pairing the same site, or a first
            ' pairing when _lastOrigin is empty, keeps them.
            If _lastOrigin.Length > 0 AndAlso Not SameOrigin(_lastOrigin, candidateOrigin) Then
                _queue.Clear()
                SaveQueueLocked()
                _snapshotText = Nothing
                _snapshot = Nothing
                _snapshotVersion = String.Empty
                DeleteStoreFile("snapshot.dat")
                _printedJobs.Clear()
                SaveJobsLocked()
                Log("PAIR_SITE_CHANGED cleared")
            End If
            ' The pairing is saved and swapped in under the same lock that guards the wipe, so no
            ' handler sees a new origin alongside old data.
            SavePairing(pairing)
            _pairing = pairing
            _lastOrigin = candidateOrigin
        End SyncLock
        _lastStatusFileUtc = DateTime.MinValue
        Log("PAIRED device=" & pairing.DeviceCode)
        ' KickSync runs only after the lock is released.
        KickSync()
        Return Json(200, New JObject From {
            {"deviceKey", pairing.LocalKey},
            {"deviceCode", pairing.DeviceCode}
        })
    End Function

    ''' <summary>
    ''' Deduplicates by jobId: a job already printed, or one currently running, returns 200
    ''' "duplicate" without printing again.
    ''' </summary>
    Private Shared Function HandlePrint(body As JObject, pairing As AgentPairing) As AgentResponse
        Dim jobId As String = TextOf(body("jobId")).Trim()
        If jobId.Length = 0 OrElse jobId.Length > 100 Then Throw New AgentFailure(400, "AGENT_INVALID")
        SyncLock _gate
            PurgeJobsLocked()
            If _printedJobs.ContainsKey(jobId) OrElse _jobsInProgress.Contains(jobId) Then
                Return Json(200, New JObject From {{"jobId", jobId}, {"status", "duplicate"}})
            End If
            ' Adding the job to the in-progress set under the lock keeps two concurrent requests
            ' with the same jobId from both printing.
            _jobsInProgress.Add(jobId)
        End SyncLock
        Try
            Dim printer As String = ResolvePrinter(TextOf(body("printer")), False)
            ' Copies are clamped to 1..10, so 0 or a negative value becomes 1 and 25 becomes 10.
            Dim copies As Integer = CInt(Math.Max(1, Math.Min(10, LongOf(body("copies")))))
            Dim encoded As String = TextOf(body("pdfBase64"))
            Dim pdf As Byte()
            ' Inline base64 wins; pdfUrl and cookie are used only when pdfBase64 is empty.
            If encoded.Length > 0 Then
                Try
                    pdf = Convert.FromBase64String(encoded)
                Catch ex As FormatException
                    Throw New AgentFailure(400, "AGENT_INVALID")
                End Try
            Else
                pdf = FetchPdf(TextOf(body("pdfUrl")), TextOf(body("cookie")), pairing)
            End If
            ' The PDF check applies to both sources before anything reaches the printer.
            If Not LooksLikePdf(pdf) Then Throw New AgentFailure(400, "AGENT_INVALID")
            PrintPdf(pdf, printer, copies)
            SyncLock _gate
                ' The job is recorded only after PrintPdf returns. If printing throws, the job
                ' stays unrecorded and a retry prints it.
                _printedJobs(jobId) = DateTime.UtcNow
                SaveJobsLocked()
            End SyncLock
            Log("PRINTED copies=" & copies.ToString(CultureInfo.InvariantCulture))
            Dim outcome As New JObject From {{"jobId", jobId}, {"status", "printed"}}
            ' A drawer failure does not fail the job. The paper is already printed, so the reply
            ' stays 200 and just adds drawer "failed".
            If BoolOf(body("openDrawer")) Then
                Try
                    OpenDrawer(printer)
                Catch ex As Exception
                    Log("DRAWER_FAILED " & ex.GetType().Name)
                    outcome("drawer") = "failed"
                End Try
            End If
            Return Json(200, outcome)
        Finally
            ' Runs on every exit from the Try, including thrown failures, so a failed job never
            ' stays marked in progress.
            SyncLock _gate
                _jobsInProgress.Remove(jobId)
            End SyncLock
        End Try
    End Function

    ''' <summary>
    ''' Decodes and checks every item before printing anything, so one malformed item refuses the
    ''' whole batch. Items are then deduplicated one by one under keys derived from jobId.
    ''' </summary>
    Private Shared Function HandlePrintBatch(body As JObject) As AgentResponse
        Dim jobId As String = TextOf(body("jobId")).Trim()
        If jobId.Length = 0 OrElse jobId.Length > 100 Then Throw New AgentFailure(400, "AGENT_INVALID")
        Dim items As JArray = TryCast(body("items"), JArray)
        If items Is Nothing OrElse items.Count = 0 Then Throw New AgentFailure(400, "AGENT_INVALID")
        ' The item count is checked before any decoding.
        If items.Count > MaxBatchItems Then Throw New AgentFailure(413, "AGENT_TOO_LARGE")
        Dim printers As New List(Of String)
        Dim copies As New List(Of Integer)
        Dim documents As New List(Of Byte())
        Dim totalBytes As Long = 0
        For Each token As JToken In items
            Dim item As JObject = TryCast(token, JObject)
            If item Is Nothing Then Throw New AgentFailure(400, "AGENT_INVALID")
            Dim pdf As Byte()
            Try
                pdf = Convert.FromBase64String(TextOf(item("pdfBase64")))
            Catch ex As FormatException
                Throw New AgentFailure(400, "AGENT_INVALID")
            End Try
            If Not LooksLikePdf(pdf) Then Throw New AgentFailure(400, "AGENT_INVALID")
            ' The running sum is checked after each decode. The batch fails as soon as it passes
            ' MaxBodyBytes, even if earlier items were fine alone.
            totalBytes += pdf.Length
            If totalBytes > MaxBodyBytes Then Throw New AgentFailure(413, "AGENT_TOO_LARGE")
            printers.Add(TextOf(item("printer")).Trim())
            copies.Add(CInt(Math.Max(1, Math.Min(10, LongOf(item("copies"))))))
            documents.Add(pdf)
        Next
        ' Item keys take the form jobId:index. For example, jobId "A7" with three items gives
        ' "A7:0", "A7:1" and "A7:2".
        Dim itemKeys As List(Of String) = Enumerable.Range(0, documents.Count).Select(Function(index) jobId & ":" & index.ToString(CultureInfo.InvariantCulture)).ToList()
        Dim skipped As New HashSet(Of Integer)
        SyncLock _gate
            PurgeJobsLocked()
            ' The whole batch is a duplicate only if the same jobId is running or every item key
            ' is already recorded. A partly printed batch resumes and marks its printed items as
            ' skipped.
            If _jobsInProgress.Contains(jobId) OrElse itemKeys.All(Function(k) _printedJobs.ContainsKey(k)) Then
                Return Json(200, New JObject From {{"jobId", jobId}, {"status", "duplicate"}, {"results", New JArray()}})
            End If
            For index As Integer = 0 To itemKeys.Count - 1
                If _printedJobs.ContainsKey(itemKeys(index)) Then
                    skipped.Add(index)
                End If
            Next
            _jobsInProgress.Add(jobId)
        End SyncLock
        Try
            Dim results As New JArray()
            Dim printed As Integer = 0
            Dim failed As Integer = 0
            For index As Integer = 0 To documents.Count - 1
                If skipped.Contains(index) Then
                    results.Add(New JObject From {{"printer", printers(index)}, {"status", "duplicate"}, {"code", JValue.CreateNull()}})
                Else
                    Try
                        ' An empty printer name fails only this item, with AGENT_PRINTER.
                        If printers(index).Length = 0 Then Throw New AgentFailure(404, "AGENT_PRINTER")
                        PrintPdfOrSink(documents(index), ResolvePrinter(printers(index), True), copies(index))
                        SyncLock _gate
                            ' Each item is recorded as soon as it prints, so a later failure or
                            ' exception does not cause earlier items to print again on retry.
                            _printedJobs(itemKeys(index)) = DateTime.UtcNow
                            SaveJobsLocked()
                        End SyncLock
                        printed += 1
                        results.Add(New JObject From {{"printer", printers(index)}, {"status", "printed"}, {"code", JValue.CreateNull()}})
                    Catch ex As AgentFailure
                        failed += 1
                        results.Add(New JObject From {{"printer", printers(index)}, {"status", "failed"}, {"code", ex.Code}})
                    End Try
                End If
            Next
            Log("PRINT_BATCH printed=" & printed.ToString(CultureInfo.InvariantCulture) & " failed=" & failed.ToString(CultureInfo.InvariantCulture))
            ' The status is "partial" when any item failed. Skipped duplicates count as neither
            ' printed nor failed.
            Return Json(200, New JObject From {{"jobId", jobId}, {"status", If(failed = 0, "printed", "partial")}, {"results", results}})
        Finally
            SyncLock _gate
                _jobsInProgress.Remove(jobId)
            End SyncLock
        End Try
    End Function

End Class
