Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Friend NotInheritable Class SilaCashierAgentHost
    ''' <summary>
    ''' Fixed loopback port. PortInUseText is the message passed to SetPortState when binding fails
    ''' because another socket already holds this port.
    ''' </summary>
    Public Const Port As Integer = 9471
    Public Const PortInUseText As String = "المنفذ 9471 مستخدم"
    ''' <summary>
    ''' Once agent.log grows past 1,048,576 bytes (1 MiB), it is rotated to agent.log.1 before the
    ''' next line is appended.
    ''' </summary>
    Private Const LogLimitBytes As Long = 1048576
    ''' <summary>
    ''' The current pairing, which Dispatch reads under _gate. Nothing means the agent is unpaired,
    ''' and then only the status and pair routes can pass.
    ''' </summary>
    Private Shared _pairing As AgentPairing
    Private Shared _listener As TcpListener
    Private Shared _serverThread As Threading.Thread
    ''' <summary>
    ''' StopServer sets this flag, and ServerLoop and WaitWhileRunning poll it, so they exit between
    ''' accepts and between sleeps.
    ''' </summary>
    Private Shared _serverStopping As Boolean

    ''' <summary>
    ''' Groups queue items by the UTC day they were captured, writing one "queue-yyyyMMdd.dat" array
    ''' per day through WriteProtected.
    ''' </summary>
    Private Shared Sub SaveQueueLocked()
        Dim byDay As New Dictionary(Of String, JArray)(StringComparer.Ordinal)
        For Each item In _queue
            Dim fileKey As String = "queue-" & item.CapturedUtc.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & ".dat"
            If Not byDay.ContainsKey(fileKey) Then byDay(fileKey) = New JArray()
            byDay(fileKey).Add(ItemToJson(item))
        Next
        For Each pair In byDay
            WriteProtected(pair.Key, pair.Value.ToString(Formatting.None))
        Next

        ' Deletes any queue file whose day no longer has items, so emptied days do not come back
        ' on reload. If _queue is empty, every queue file is removed.
        If Directory.Exists(Root) Then
            For Each file In Directory.GetFiles(Root, "queue-*.dat")
                If Not byDay.ContainsKey(Path.GetFileName(file)) Then DeleteStoreFile(Path.GetFileName(file))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Rewrites all of jobs.dat each time, mapping every _printedJobs key to its time in round-trip
    ''' "o" format.
    ''' </summary>
    Private Shared Sub SaveJobsLocked()
        Dim obj As New JObject()
        For Each pair In _printedJobs
            obj(pair.Key) = pair.Value.ToString("o", CultureInfo.InvariantCulture)
        Next
        WriteProtected("jobs.dat", obj.ToString(Formatting.None))
    End Sub

    ''' <summary>
    ''' The field names here must match ItemFromJson. capturedUtc holds the captured text as
    ''' received, not the parsed date, so it round-trips unchanged.
    ''' </summary>
    Private Shared Function ItemToJson(item As QueueItem) As JObject
        Return New JObject() From {
            {"ref", item.Ref},
            {"device", item.Device},
            {"kind", item.Kind},
            {"capturedUtc", item.CapturedText},
            {"sessionId", item.SessionId},
            {"requestId", item.RequestId},
            {"payload", item.PayloadJson},
            {"print", item.PrintJson},
            {"state", item.State},
            {"resultCode", item.ResultCode},
            {"documentNo", item.DocumentNo},
            {"storedUtc", item.StoredUtc.ToString("o", CultureInfo.InvariantCulture)}
        }
    End Function

    ''' <summary>
    ''' Missing fields become empty strings through TextOf. StoredUtc becomes Date.MinValue when the
    ''' stored text does not parse.
    ''' </summary>
    Private Shared Function ItemFromJson(j As JObject) As QueueItem
        If j Is Nothing Then Return Nothing
        Dim item As New QueueItem With {
            .Ref = TextOf(j("ref")),
            .Device = TextOf(j("device")),
            .Kind = TextOf(j("kind")),
            .CapturedText = TextOf(j("capturedUtc")),
            .SessionId = TextOf(j("sessionId")),
            .RequestId = TextOf(j("requestId")),
            .PayloadJson = TextOf(j("payload")),
            .PrintJson = TextOf(j("print")),
            .State = TextOf(j("state")),
            .ResultCode = TextOf(j("resultCode")),
            .DocumentNo = TextOf(j("documentNo")),
            .StoredUtc = DateOf(j("storedUtc"))
        }
        ' CapturedUtc is rebuilt from the text because SaveQueueLocked groups by it. Text that
        ' does not parse gives Date.MinValue, which lands in "queue-00010101.dat".
        item.CapturedUtc = ParseUtc(item.CapturedText)
        ' Entries with no ref or no state are dropped by returning Nothing.
        If item.Ref.Length = 0 OrElse item.State.Length = 0 Then Return Nothing
        Return item
    End Function

    ''' <summary>
    ''' Prefers the snapshot's own "version", cut to 64 characters. Otherwise it hashes the text
    ''' with SHA-256 and keeps the first 8 bytes, which gives 16 lowercase hex characters.
    ''' </summary>
    Private Shared Function SnapshotVersionOf(snapshot As JObject, text As String) As String
        Dim carried As String = TextOf(snapshot("version"))
        If carried.Length > 0 Then Return If(carried.Length > 64, carried.Substring(0, 64), carried)
        Using sha As SHA256 = SHA256.Create()
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(text)), 0, 8).Replace("-", String.Empty).ToLowerInvariant()
        End Using
    End Function

    ''' <summary>
    ''' Appends a line stamped with local time under _logGate. Every I/O error is swallowed, so
    ''' logging never throws back into a request or the server loop.
    ''' </summary>
    Friend Shared Sub Log(line As String)
        SyncLock _logGate
            Try
                Directory.CreateDirectory(Root)
                Dim target As String = Path.Combine(Root, "agent.log")
                Dim info As New FileInfo(target)
                ' Only one older file is kept: any existing .1 is deleted before the current log
                ' is moved. Together the two files stay near twice LogLimitBytes.
                If info.Exists AndAlso info.Length > LogLimitBytes Then
                    Dim previous As String = target & ".1"
                    If File.Exists(previous) Then File.Delete(previous)
                    File.Move(target, previous)
                End If
                File.AppendAllText(target, Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "  " & line & Environment.NewLine, Encoding.UTF8)
            Catch
            End Try
        End SyncLock
    End Sub

    Private Shared Function HasFlag(args As System.Collections.ObjectModel.ReadOnlyCollection(Of String), flag As String) As Boolean
        Return args.Any(Function(item) String.Equals(item, flag, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' Returns the trimmed token that follows the first matching flag. The loop stops one short of
    ''' the end, so {"--x","5"} gives "5" while {"--x"} gives an empty string.
    ''' </summary>
    Private Shared Function ArgumentValue(args As System.Collections.ObjectModel.ReadOnlyCollection(Of String), flag As String) As String
        For index As Integer = 0 To args.Count - 2
            If String.Equals(args(index), flag, StringComparison.OrdinalIgnoreCase) Then Return args(index + 1).Trim()
        Next
        Return String.Empty
    End Function

    ''' <summary>
    ''' Nothing, null and undefined become an empty string. Dates become UTC round-trip text and
    ''' other scalars use the invariant culture, so 1.5 reads as "1.5" on any machine. Objects and
    ''' arrays come back as compact JSON.
    ''' </summary>
    Friend Shared Function TextOf(token As JToken) As String
        If token Is Nothing OrElse token.Type = JTokenType.Null OrElse token.Type = JTokenType.Undefined Then Return String.Empty
        Dim value As JValue = TryCast(token, JValue)
        If value IsNot Nothing Then
            If value.Type = JTokenType.Date Then Return CDate(value.Value).ToUniversalTime().ToString("o", CultureInfo.InvariantCulture)
            Return Convert.ToString(value.Value, CultureInfo.InvariantCulture)
        End If
        Return token.ToString(Formatting.None)
    End Function

    ''' <summary>
    ''' Empty, non-numeric or out-of-range text all give 0. For example, "abc" and a missing field
    ''' both read as 0.
    ''' </summary>
    Friend Shared Function DecOf(token As JToken) As Decimal
        Dim text As String = TextOf(token).Trim()
        Dim number As Decimal
        If text.Length > 0 AndAlso Decimal.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number
        Return 0
    End Function

    ''' <summary>
    ''' Truncates toward zero, so 2.9 gives 2 and -2.9 gives -2. CLng throws OverflowException when
    ''' the value is outside the Long range.
    ''' </summary>
    Friend Shared Function LongOf(token As JToken) As Long
        Return CLng(Math.Truncate(DecOf(token)))
    End Function

    ''' <summary>
    ''' Accepts JSON booleans and "true"/"false" strings in any case. Anything else falls back to
    ''' DecOf, so "2" is True, while "yes" parses to 0 and is False.
    ''' </summary>
    Friend Shared Function BoolOf(token As JToken) As Boolean
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return False
        If token.Type = JTokenType.Boolean Then Return CBool(CType(token, JValue).Value)
        If token.Type = JTokenType.String Then
            Dim text As String = TextOf(token).Trim()
            If String.Equals(text, "true", StringComparison.OrdinalIgnoreCase) Then Return True
            If String.Equals(text, "false", StringComparison.OrdinalIgnoreCase) Then Return False
        End If
        Return DecOf(token) <> 0
    End Function

    Private Shared Function DateOf(token As JToken) As Date
        Return ParseUtc(TextOf(token))
    End Function

    ''' <summary>
    ''' Text with no offset is taken as UTC, and text with an offset is converted to UTC. Failure
    ''' returns Date.MinValue, which callers treat as no date.
    ''' </summary>
    Friend Shared Function ParseUtc(text As String) As Date
        Dim parsed As Date
        If Date.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, parsed) Then Return DateTime.SpecifyKind(parsed, DateTimeKind.Utc)
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' Returns twice byteCount lowercase hex characters from the cryptographic generator. For
    ''' example, 16 bytes give 32 characters.
    ''' </summary>
    Private Shared Function RandomHex(byteCount As Integer) As String
        Dim bytes(byteCount - 1) As Byte
        Using random As RandomNumberGenerator = RandomNumberGenerator.Create()
            random.GetBytes(bytes)
        End Using
        Return BitConverter.ToString(bytes).Replace("-", String.Empty).ToLowerInvariant()
    End Function

    ''' <summary>
    ''' Accumulates every byte difference instead of returning at the first mismatch, so the loop
    ''' time depends on length, not on where the strings differ. A length difference alone makes
    ''' diff nonzero, and Nothing on either side gives False.
    ''' </summary>
    Private Shared Function FixedTimeEquals(a As String, b As String) As Boolean
        If a Is Nothing OrElse b Is Nothing Then Return False
        Dim left() As Byte = Encoding.UTF8.GetBytes(a)
        Dim right() As Byte = Encoding.UTF8.GetBytes(b)
        Dim diff As Integer = left.Length Xor right.Length
        For index As Integer = 0 To Math.Min(left.Length, right.Length) - 1
            diff = diff Or (left(index) Xor right(index))
        Next
        Return diff = 0
    End Function

    ''' <summary>
    ''' Runs on a background thread so it does not keep the process alive on exit.
    ''' </summary>
    Private Shared Sub StartServer()
        _serverStopping = False
        _serverThread = New Threading.Thread(AddressOf ServerLoop) With {.IsBackground = True, .Name = "SilaCashierAgentHttp"}
        _serverThread.Start()
    End Sub

    ''' <summary>
    ''' The flag is set first, and then stopping the listener makes the blocked AcceptTcpClient
    ''' throw. ServerLoop's general Catch then sees the flag and leaves.
    ''' </summary>
    Private Shared Sub StopServer()
        _serverStopping = True
        Try
            If _listener IsNot Nothing Then _listener.Stop()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The outer loop binds again after failures. It waits up to 60 s when the port is in use and 5
    ''' s after other errors, and StopServer cuts either wait short.
    ''' </summary>
    Private Shared Sub ServerLoop()
        While Not _serverStopping
            Dim listener As TcpListener = Nothing
            Try
                listener = New TcpListener(IPAddress.Loopback, Port)
                ' Exclusive use stops another socket from sharing this address and port while the
                ' agent holds it.
                listener.ExclusiveAddressUse = True
                listener.Start(32)
                _listener = listener
                ' An empty state clears any port-in-use message left from an earlier attempt.
                SetPortState(String.Empty)
                Log("LISTEN 127.0.0.1:" & Port.ToString(CultureInfo.InvariantCulture))
                While Not _serverStopping
                    Dim client As TcpClient = listener.AcceptTcpClient()
                    ' A zero-timeout Wait takes a connection slot or fails at once, so clients
                    ' beyond the limit are closed rather than queued. HandleClient releases each
                    ' slot taken here exactly once.
                    If Not _connections.Wait(0) Then
                        client.Close()
                        Continue While
                    End If
                    Threading.ThreadPool.QueueUserWorkItem(AddressOf HandleClient, client)
                End While
            Catch socketFailure As SocketException When Not _serverStopping AndAlso socketFailure.SocketErrorCode = SocketError.AddressAlreadyInUse
                SetPortState(PortInUseText)
                Log("PORT_IN_USE")
                SafeStop(listener)
                WaitWhileRunning(TimeSpan.FromSeconds(60))
            Catch ex As Exception
                SafeStop(listener)
                If _serverStopping Then Exit While
                Log("LISTEN_FAILED " & ex.GetType().Name)
                WaitWhileRunning(TimeSpan.FromSeconds(5))
            End Try
        End While
    End Sub

    Private Shared Sub SafeStop(listener As TcpListener)
        Try
            If listener IsNot Nothing Then listener.Stop()
        Catch
        End Try
    End Sub

    Private Shared Sub WaitWhileRunning(span As TimeSpan)
        Dim ending As Date = Date.UtcNow + span
        While Not _serverStopping AndAlso Date.UtcNow < ending
            Threading.Thread.Sleep(500)
        End While
    End Sub

    ''' <summary>
    ''' Handles one request per connection. The 15-second timeouts limit how long a slow peer can
    ''' hold a slot. When ReadRequest returns Nothing, a rejection is written if there is one;
    ''' otherwise the socket just closes.
    ''' </summary>
    Private Shared Sub HandleClient(state As Object)
        Dim client As TcpClient = CType(state, TcpClient)
        Try
            Using client
                client.ReceiveTimeout = 15000
                client.SendTimeout = 15000
                Dim stream As NetworkStream = client.GetStream()

                Dim rejection As AgentResponse = Nothing
                Dim request As AgentRequest = ReadRequest(stream, rejection)
                If request Is Nothing Then
                    If rejection IsNot Nothing Then WriteResponse(stream, rejection)
                    Return
                End If

                WriteResponse(stream, Dispatch(request))
            End Using
        Catch ex As Exception
            Log("REQUEST_FAILED " & ex.GetType().Name)
        Finally
            ' Released in Finally so the slot comes back even when reading or writing throws.
            _connections.Release()
        End Try
    End Sub

    ''' <summary>
    ''' Reads until the blank line that ends the headers, then reads exactly Content-Length body
    ''' bytes. Returning Nothing with no rejection means the peer closed early.
    ''' </summary>
    Private Shared Function ReadRequest(stream As NetworkStream, ByRef rejection As AgentResponse) As AgentRequest
        Dim buffer(8191) As Byte
        Dim accumulated As New MemoryStream()
        Dim headerEnd As Integer = -1
        Do While headerEnd < 0
            Dim read As Integer = stream.Read(buffer, 0, buffer.Length)
            If read <= 0 Then Return Nothing
            accumulated.Write(buffer, 0, read)
            ' GetBuffer avoids a copy, but its array can be longer than the data, so the search is
            ' limited to accumulated.Length. The search restarts from the beginning after every
            ' read.
            headerEnd = IndexOfHeaderEnd(accumulated.GetBuffer(), CInt(accumulated.Length))
            ' The 32,768-byte limit is checked only while no terminator has been found yet.
            If headerEnd < 0 AndAlso accumulated.Length > 32768 Then
                rejection = Failure(431, "AGENT_INVALID")
                Return Nothing
            End If
        Loop

        Dim head() As Byte = accumulated.ToArray()
        ' The header block is split into CRLF lines. For example, the request line "POST
        ' /v1/print?x=1 HTTP/1.1" yields Method POST and the path "/v1/print".
        Dim parts() As String = Latin1.GetString(head, 0, headerEnd).Split(New String() {vbCrLf}, StringSplitOptions.None)
        Dim first() As String = parts(0).Split(" "c)
        If first.Length < 2 Then
            rejection = Failure(400, "AGENT_INVALID")
            Return Nothing
        End If

        Dim request As New AgentRequest With {.Method = first(0).Trim().ToUpperInvariant()}
        Dim path As String = first(1).Trim()
        Dim query As Integer = path.IndexOf("?"c)
        If query >= 0 Then path = path.Substring(0, query)
        request.PathText = path

        For index As Integer = 1 To parts.Length - 1
            Dim colon As Integer = parts(index).IndexOf(":"c)
            ' Lines with no colon, or with a colon first, are ignored. A repeated header keeps its
            ' last value.
            If colon > 0 Then request.Headers(parts(index).Substring(0, colon).Trim()) = parts(index).Substring(colon + 1).Trim()
        Next

        ' Any Transfer-Encoding is refused with 411, so a body can only be framed by
        ' Content-Length.
        If request.Headers.ContainsKey("Transfer-Encoding") Then
            rejection = Failure(411, "AGENT_INVALID")
            Return Nothing
        End If

        Dim declared As Long = 0
        Dim lengthText As String = Nothing
        If request.Headers.TryGetValue("Content-Length", lengthText) Then
            ' NumberStyles.None accepts digits only, so "+5", "-1" and "5.0" all get 400. A
            ' missing header leaves the length at 0.
            If Not Long.TryParse(lengthText, NumberStyles.None, CultureInfo.InvariantCulture, declared) OrElse declared < 0 Then
                rejection = Failure(400, "AGENT_INVALID")
                Return Nothing
            End If
        End If

        If declared > MaxBodyBytes Then
            rejection = Failure(413, "AGENT_TOO_LARGE")
            Return Nothing
        End If

        Dim body(CInt(declared) - 1) As Byte
        ' The 4 skips the CRLFCRLF. Bytes already read past the headers are used first. For
        ' example, headerEnd 100 with a 150-byte head and declared 80 copies 46 bytes and reads
        ' the other 34 from the stream.
        Dim bodyStart As Integer = headerEnd + 4
        ' Taking the minimum also drops any bytes received beyond the declared length.
        Dim copied As Integer = CInt(Math.Min(CLng(head.Length - bodyStart), declared))
        If copied > 0 Then Array.Copy(head, bodyStart, body, 0, copied)
        Dim filled As Integer = copied
        Do While filled < declared
            Dim read As Integer = stream.Read(body, filled, CInt(declared) - filled)
            ' A peer that closes in mid-body gets no response. HandleClient simply closes the
            ' connection.
            If read <= 0 Then Return Nothing
            filled += read
        Loop
        request.Body = body
        Return request
    End Function

    ''' <summary>
    ''' Returns the index of the first CR in the first CRLFCRLF, or -1 if there is none.
    ''' </summary>
    Private Shared Function IndexOfHeaderEnd(bytes() As Byte, count As Integer) As Integer
        For index As Integer = 0 To count - 4
            If bytes(index) = 13 AndAlso bytes(index + 1) = 10 AndAlso bytes(index + 2) = 13 AndAlso bytes(index + 3) = 10 Then Return index
        Next
        Return -1
    End Function

    ''' <summary>
    ''' The head is encoded as Latin-1 and the body as UTF-8, so Content-Length counts UTF-8 bytes,
    ''' not characters. A 204 carries no body and no Content-Type. Every response closes the
    ''' connection.
    ''' </summary>
    Private Shared Sub WriteResponse(stream As NetworkStream, response As AgentResponse)
        Dim body() As Byte = If(response.Status = 204, New Byte() {}, Encoding.UTF8.GetBytes(response.Body))
        Dim head As New StringBuilder()
        head.Append("HTTP/1.1 ").Append(response.Status.ToString(CultureInfo.InvariantCulture)).Append(" ").Append(ReasonPhrase(response.Status)).Append(vbCrLf)
        If response.Status <> 204 Then head.Append("Content-Type: application/json; charset=utf-8").Append(vbCrLf)
        head.Append("Content-Length: ").Append(body.Length.ToString(CultureInfo.InvariantCulture)).Append(vbCrLf)
        head.Append("Connection: close").Append(vbCrLf)
        head.Append("Cache-Control: no-store").Append(vbCrLf)
        head.Append("X-Content-Type-Options: nosniff").Append(vbCrLf)
        For Each pair In response.Headers
            head.Append(pair.Key).Append(": ").Append(pair.Value).Append(vbCrLf)
        Next
        head.Append(vbCrLf)
        Dim headBytes As Byte() = Latin1.GetBytes(head.ToString())
        stream.Write(headBytes, 0, headBytes.Length)
        If body.Length > 0 Then stream.Write(body, 0, body.Length)
        stream.Flush()
    End Sub

    ''' <summary>
    ''' Codes not listed here, such as the 500 from Dispatch, get the phrase "Error"; the numeric
    ''' status is still sent.
    ''' </summary>
    Private Shared Function ReasonPhrase(status As Integer) As String
        Select Case status
            Case 200 : Return "OK"
            Case 204 : Return "No Content"
            Case 400 : Return "Bad Request"
            Case 401 : Return "Unauthorized"
            Case 403 : Return "Forbidden"
            Case 404 : Return "Not Found"
            Case 405 : Return "Method Not Allowed"
            Case 411 : Return "Length Required"
            Case 413 : Return "Payload Too Large"
            Case 431 : Return "Request Header Fields Too Large"
            Case 502 : Return "Bad Gateway"
            Case Else : Return "Error"
        End Select
    End Function

    ''' <summary>
    ''' Checks happen in this order: origin gate, preflight, key, then route. A preflight therefore
    ''' gets its answer without a key, but only from an origin the gate allowed.
    ''' </summary>
    Private Shared Function Dispatch(request As AgentRequest) As AgentResponse
        Dim origin As String = HeaderValue(request, "Origin")
        Dim route As String = request.PathText.TrimEnd("/"c).ToLowerInvariant()

        Dim pairing As AgentPairing
        SyncLock _gate
            ' Takes a copy under _gate so that a pairing change during the request does not alter
            ' this request's checks.
            pairing = _pairing
        End SyncLock

        Dim authFree As Boolean = route = "/v1/status" OrElse route = "/v1/pair"
        Dim allowed As Boolean
        ' When paired, only the paired origin passes, plus requests with no Origin to the status
        ' route. When unpaired, only status and pair pass, either with no Origin or from an origin
        ' that IsWebOrigin accepts.
        If pairing IsNot Nothing Then
            allowed = SameOrigin(origin, pairing.Origin) OrElse (origin.Length = 0 AndAlso route = "/v1/status")
        Else
            allowed = authFree AndAlso (origin.Length = 0 OrElse IsWebOrigin(origin))
        End If
        ' The 403 code tells the client which case applies: no pairing yet, or an origin that does
        ' not match.
        If Not allowed Then Return Failure(403, If(pairing Is Nothing, "AGENT_NOT_PAIRED", "AGENT_ORIGIN"))

        If request.Method = "OPTIONS" Then
            Dim preflight As New AgentResponse With {.Status = 204}
            preflight.Headers("Access-Control-Allow-Methods") = "GET, POST, OPTIONS"
            preflight.Headers("Access-Control-Allow-Headers") = "Content-Type, X-Sila-Agent-Key"
            preflight.Headers("Access-Control-Allow-Private-Network") = "true"
            preflight.Headers("Access-Control-Max-Age") = "600"
            AddCors(preflight, origin)
            Return preflight
        End If

        Dim result As AgentResponse
        Try
            ' pairing cannot be Nothing here, because unpaired requests to other routes were
            ' already turned away with 403. A missing key header is compared as an empty string.
            If Not authFree AndAlso Not FixedTimeEquals(HeaderValue(request, "X-Sila-Agent-Key"), pairing.LocalKey) Then
                Throw New AgentFailure(401, "AGENT_KEY")
            End If
            result = RouteRequest(request, route, origin, pairing)
        Catch agentError As AgentFailure
            result = Failure(agentError.Status, agentError.Code)
        Catch ex As Exception
            Log("HANDLER_FAILED " & route & " " & ex.GetType().Name)
            result = Failure(500, "AGENT_FAILED")
        End Try
        ' CORS headers are added to error responses too, so a browser page can read the failure
        ' code.
        AddCors(result, origin)
        Return result
    End Function

    ''' <summary>
    ''' The route has already been lower-cased with the trailing slash removed, so "/V1/Status/"
    ''' matches. The queue route lists on GET and stores on POST; any other method gets 405.
    ''' </summary>
    Private Shared Function RouteRequest(request As AgentRequest, route As String, origin As String, pairing As AgentPairing) As AgentResponse
        Select Case route
            Case "/v1/status"
                RequireMethod(request, "GET")
                Return Json(200, StatusJson())
            Case "/v1/pair"
                RequireMethod(request, "POST")
                Return HandlePair(ParseBody(request), origin)
            Case "/v1/print"
                RequireMethod(request, "POST")
                Return HandlePrint(ParseBody(request), pairing)
            Case "/v1/print-batch"
                RequireMethod(request, "POST")
                Return HandlePrintBatch(ParseBody(request))
            Case "/v1/drawer"
                RequireMethod(request, "POST")
                Return HandleDrawer(ParseBody(request))
            Case "/v1/queue"
                If request.Method = "GET" Then Return HandleQueueList()
                RequireMethod(request, "POST")
                Return HandleQueueStore(ParseBody(request), pairing)
            Case "/v1/queue/ack"
                RequireMethod(request, "POST")
                Return HandleQueueAck(ParseBody(request))
            Case "/v1/snapshot"
                RequireMethod(request, "POST")
                Return HandleSnapshot(ParseBody(request))
            Case "/v1/station"
                RequireMethod(request, "POST")
                Return HandleStation(ParseBody(request))
            Case Else
                Throw New AgentFailure(404, "AGENT_NOT_FOUND")
        End Select
    End Function

    Private Shared Sub RequireMethod(request As AgentRequest, method As String)
        If request.Method <> method Then Throw New AgentFailure(405, "AGENT_METHOD")
    End Sub

    Private Shared Function HeaderValue(request As AgentRequest, name As String) As String
        Dim value As String = Nothing
        If request.Headers.TryGetValue(name, value) Then Return value.Trim()
        Return String.Empty
    End Function

    ''' <summary>
    ''' Echoes the exact request origin only when one was sent. "Vary: Origin" keeps caches from
    ''' reusing one origin's response for another.
    ''' </summary>
    Private Shared Sub AddCors(response As AgentResponse, origin As String)
        If origin.Length = 0 Then Return
        response.Headers("Access-Control-Allow-Origin") = origin
        response.Headers("Vary") = "Origin"
    End Sub

    ''' <summary>
    ''' An empty body, invalid JSON, or JSON that is not an object (an array or a scalar) all give
    ''' 400 AGENT_BAD_JSON. Invalid UTF-8 is replaced during decoding rather than rejected.
    ''' </summary>
    Private Shared Function ParseBody(request As AgentRequest) As JObject
        If request.Body.Length = 0 Then Throw New AgentFailure(400, "AGENT_BAD_JSON")
        Dim body As JObject
        Try
            body = TryCast(ParseToken(Encoding.UTF8.GetString(request.Body)), JObject)
        Catch ex As JsonException
            body = Nothing
        End Try
        If body Is Nothing Then Throw New AgentFailure(400, "AGENT_BAD_JSON")
        Return body
    End Function

End Class
