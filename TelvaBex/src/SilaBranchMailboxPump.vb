Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json

''' <summary>
''' The main PC's background agent of the offline mailbox. It takes the work
''' items that branch devices uploaded, imports them and acknowledges them,
''' sends each device its signed answers file, and uploads an encrypted
''' snapshot of the company database when one is due.
''' </summary>
Public NotInheritable Class SilaBranchMailboxPump

    ''' <summary>
    ''' EverySeconds is also the state lock retry count and the open-requests command timeout,
    ''' so changing the cycle changes those waits as well.
    ''' </summary>
    Private Const EverySeconds As Integer = 60
    Private Const SnapshotGapMinutes As Integer = 15
    Private Const SnapshotQuietHours As Integer = 3
    Private Const SnapshotDailyHours As Integer = 24
    Private Const PendingMaxHours As Integer = 24
    Private Const MaxWorkPages As Integer = 50
    Private Const DrainIdleMinutes As Integer = 10

    ' The pump state is kept in a small json file per company, under a file
    ' lock, so that the loop and a manual run do not overwrite each other.
    Private Shared ReadOnly StateGate As New Object()
    ' Guards the service start and stop and the cached mailbox client.
    Private Shared ReadOnly Gate As New Object()
    ''' <summary>
    ''' Both flags are 0 or 1 and change only through Interlocked. _busy keeps one pass at a
    ''' time in this process, and _snapshotBusy one background snapshot.
    ''' </summary>
    Private Shared _busy As Integer
    Private Shared _snapshotBusy As Integer

    Private Shared _cancellation As CancellationTokenSource
    Private Shared _running As Task
    Private Shared _scope As String = String.Empty

    ' Calls from the program's own loop run at most once every 60 seconds.
    Private Shared _programLastUtc As Date = Date.MinValue
    Private Shared _programBusy As Integer

    Private Shared ReadOnly BranchKnown As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Public Shared Property LastState As String = "stopped"

    ' Injection seams for the unit tests, production uses the real clock, the
    ' service address and the local owner session.
    Friend Shared TestOwnerSession As Func(Of String)
    Friend Shared TestServiceUrl As String
    Friend Shared TestClock As Func(Of Date)

    Private Sub New()
    End Sub

    Private Shared Function UtcNow() As Date
        Dim clock = TestClock
        Return If(clock IsNot Nothing, clock(), Date.UtcNow)
    End Function

    ' The pump state folder, under the shared base folder.
    Friend Shared Function HomeFolder() As String
        Dim folder = Path.Combine(VelratoBranchMachineStore.BaseFolder(), "Mailbox")
        VelratoBranchMachineStore.EnsureSharedFolder(folder)
        Return folder
    End Function

    ' A key from the server and initial catalog of the company connection, not the
    ' user, so two users on one company share one state.
    Friend Shared Function StateKey(companyConnectionString As String) As String
        Dim builder = New SqlConnectionStringBuilder(companyConnectionString)
        Dim raw = builder.DataSource.Trim().ToLowerInvariant() & "|" & builder.InitialCatalog.Trim().ToLowerInvariant()
        ' Only the server and database name go in, trimmed and lower-cased. The 16 hex
        ' characters are the first 8 bytes of the SHA-256. " SRV\SQL" and "srv\sql" share one
        ' key, and a change of login does not start a new state.
        Return VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(raw))).Substring(0, 16)
    End Function

    Private Shared Function StatePath(key As String) As String
        Return Path.Combine(HomeFolder(), key & ".json")
    End Function

    ' A lock on the file itself, FileShare.None is an exclusive lock across
    ' processes.
    Private Shared Function TryHold(path As String) As FileStream
        Try
            Return New FileStream(path, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, 16, FileOptions.None)
        Catch ex As IOException
            Return Nothing
        Catch ex As UnauthorizedAccessException
            Return Nothing
        End Try
    End Function

    ' The per company state lock, a short retry, then give up.
    Private Shared Function HoldState(key As String) As FileStream
        Dim lockPath = Path.Combine(HomeFolder(), key & ".state.lock")
        ' EverySeconds doubles as the retry count here: 60 tries 50 ms apart, about three
        ' seconds of waiting. Changing the cycle length changes this wait too.
        For attempt = 1 To EverySeconds
            Dim held = TryHold(lockPath)
            If held IsNot Nothing Then Return held
            Thread.Sleep(50)
        Next
        Return Nothing
    End Function

    Private Shared Function LoadUnlocked(key As String) As PumpState
        Try
            Dim path = StatePath(key)
            If File.Exists(path) Then
                ' A file holding the JSON literal null also yields a fresh state. Any
                ' unreadable file is traced and treated as empty, so outside drain mode the
                ' mailbox and its devices are registered again.
                Return If(JsonConvert.DeserializeObject(Of PumpState)(File.ReadAllText(path, Encoding.UTF8)), New PumpState())
            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("SILA_MAILBOX_STATE_UNREADABLE " & ex.GetType().Name)
        End Try
        Return New PumpState()
    End Function

    ' Read the state inside the company state lock, the loop and a manual run are concurrent.
    Friend Shared Function ReadState(key As String) As PumpState
        SyncLock StateGate
            ' HoldState returns Nothing when the lock is not won within its retries. Using
            ' accepts Nothing, so the read still happens, just without the file lock.
            Using HoldState(key)
                Return LoadUnlocked(key)
            End Using
        End SyncLock
    End Function

    ' Changes the state inside the company state lock, the read, change and
    ' write happen at once, so two concurrent callers cannot overwrite each
    ' other's changes. If the lock cannot be taken in time, nothing is written.
    Friend Shared Sub UpdateState(key As String, change As Action(Of PumpState))
        SyncLock StateGate
            Using held = HoldState(key)
                If held Is Nothing Then Return
                Dim state = LoadUnlocked(key)
                change(state)
                Dim path = StatePath(key)
                Dim temporaryPath = path & ".tmp"
                ' The new state goes to a .tmp file first, so a failed write leaves the
                ' previous state file as it was.
                File.WriteAllText(temporaryPath, JsonConvert.SerializeObject(state), New UTF8Encoding(False))
                If File.Exists(path) Then File.Delete(path)
                File.Move(temporaryPath, path)
            End Using
        End SyncLock
    End Sub

    ' One run without the background loop, for the tests and the manual
    ' button, the snapshot is made in the same call.
    Public Shared Function RunOnce(companyConnectionString As String, token As CancellationToken) As VelratoBranchMailboxPumpResult
        Return RunPass(companyConnectionString, token, False)
    End Function

    ' Is this database a branch copy, not the main server? The result is
    ' cached per connection string for the process run.
    Private Shared Function IsBranchCopy(companyConnectionString As String) As Boolean
        Dim known As Boolean
        SyncLock BranchKnown
            ' Only a successful read is cached. A SQL or connection error answers True for
            ' this call only, and the check runs again next pass. The cache key is the whole
            ' connection string, compared case-insensitively, so another login to the same
            ' database is cached separately.
            If BranchKnown.TryGetValue(companyConnectionString, known) Then Return known
        End SyncLock
        Try
            Using connection As New SqlConnection(companyConnectionString)
                connection.Open()
                known = VelratoBranchServerStore.TryRead(connection, Nothing) IsNot Nothing
            End Using
            SyncLock BranchKnown
                BranchKnown(companyConnectionString) = known
            End SyncLock
            Return known
        Catch ex As SqlException
            Return True
        Catch ex As InvalidOperationException
            Return True
        End Try
    End Function

    Private Shared Function RunPass(companyConnectionString As String, token As CancellationToken, snapshotInBackground As Boolean) As VelratoBranchMailboxPumpResult
        Dim result = New VelratoBranchMailboxPumpResult()
        Try
            If String.IsNullOrWhiteSpace(companyConnectionString) Then Return result
            ' Drain mode, the mailbox is switched off but still holds work, keep
            ' pumping until it is empty.
            Dim draining = False
            ' The drain decision comes before the thread and busy checks, so a company with
            ' the mailbox off and no state returns at once with Status unchanged.
            If Not SilaBranchMailboxSettings.Enabled(companyConnectionString) Then
                Dim mode = DrainMode(companyConnectionString)
                If mode = "none" Then Return result
                If mode = "idle" Then
                    result.Detail = "drain idle"
                    Return result
                End If
                draining = True
            End If
            ' The long calls must not run on the UI thread.
            If TypeOf SynchronizationContext.Current Is WindowsFormsSynchronizationContext Then
                result.Status = "failed"
                result.Detail = "ui thread"
                Return result
            End If
            ' One pass at a time in this process.
            If Interlocked.CompareExchange(_busy, 1, 0) <> 0 Then
                result.Detail = "busy"
                Return result
            End If
            Try
                ' Only the main pc pumps the mailbox.
                If Not SilaBranchOutboxHost.IsServerPc(companyConnectionString) Then
                    result.Detail = "not the main pc"
                    Return result
                End If
                ' A branch copy of the database has no mailbox to pump.
                If IsBranchCopy(companyConnectionString) Then
                    result.Detail = "branch database"
                    Return result
                End If
                Dim key = StateKey(companyConnectionString)
                ' Exclusion across processes too, through a file lock.
                Using crossLock = TryHold(Path.Combine(HomeFolder(), key & ".pump.lock"))
                    If crossLock Is Nothing Then
                        result.Detail = "busy (another process)"
                        Return result
                    End If
                    PassCore(companyConnectionString, key, token, snapshotInBackground, result, draining)
                End Using
            Finally
                ' Released in Finally so an exception inside the pass cannot lock this process
                ' out of later passes.
                Interlocked.Exchange(_busy, 0)
            End Try
        Catch ex As OperationCanceledException
            result.Status = "failed"
            result.Detail = "cancelled"
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            result.Status = "failed"
            result.Detail = ex.GetType().Name
        End Try
        ' Passes with nothing done and no failure write no trace, so an idle loop does not log
        ' every minute. Returns such as "busy" or "not the main pc" also stay silent.
        If result.Imported + result.Rejected + result.Processed + result.AnswersSent > 0 OrElse result.SnapshotMade OrElse result.Status = "failed" Then
            Trace.WriteLine("SILA_MAILBOX_PUMP status=" & result.Status & " imported=" & result.Imported.ToString(CultureInfo.InvariantCulture) & " rejected=" & result.Rejected.ToString(CultureInfo.InvariantCulture) & " processed=" & result.Processed.ToString(CultureInfo.InvariantCulture) & " answers=" & result.AnswersSent.ToString(CultureInfo.InvariantCulture) & " snapshot=" & result.SnapshotMade.ToString() & " " & result.Detail)
        End If
        Return result
    End Function

    Private Shared Function Wait(Of T)(task As Task(Of T), token As CancellationToken) As T
        Try
            Return task.GetAwaiter().GetResult()
        Catch ex As AggregateException
            ' GetResult rethrows the task's own exception, so a cancelled call already
            ' surfaces as TaskCanceledException, an OperationCanceledException. This branch
            ' only covers an AggregateException that arrives while the token is set.
            If token.IsCancellationRequested Then Throw New OperationCanceledException(token)
            Throw
        End Try
    End Function

    Private Shared Function Stops(reply As VelratoMailboxResult, result As VelratoBranchMailboxPumpResult, what As String) As Boolean
        ' True tells the caller to end the pass. Detail is overwritten with the step name,
        ' status and code. Status becomes unreachable, no_session or failed. A Nothing reply
        ' counts as success.
        If reply Is Nothing OrElse reply.IsOk Then Return False
        result.Detail = what & ": " & reply.Status & " " & reply.Code
        Select Case reply.Status
            Case "transport", "server"
                result.Status = "unreachable"
            Case "unauthorized"
                result.Status = "no_session"
            Case Else
                result.Status = "failed"
        End Select
        Return True
    End Function

    ' Does this pass need to drain? "none" means the company has no mailbox
    ' state, "idle" the last drain pass was empty less than 10 minutes ago,
    ' "due" a drain pass should run.
    Private Shared Function DrainMode(companyConnectionString As String) As String
        Try
            Dim key = StateKey(companyConnectionString)
            ' The path is built without HomeFolder, which would create the folder, so a
            ' company that never used the mailbox gets nothing created here.
            If Not File.Exists(Path.Combine(VelratoBranchMachineStore.BaseFolder(), "Mailbox", key & ".json")) Then Return "none"
            Dim state = ReadState(key)
            If String.IsNullOrEmpty(state.MailboxId) Then Return "none"
            ' Example: an empty drain pass stamped at time t makes every pass before t plus 10
            ' minutes return "idle". The next pass after that drains again.
            If state.DrainIdleUtc IsNot Nothing AndAlso (UtcNow() - state.DrainIdleUtc.Value).TotalMinutes < DrainIdleMinutes Then Return "idle"
            Return "due"
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Any failure counts as "none", so an unreadable state stops the drain rather than
            ' retrying it.
            Return "none"
        End Try
    End Function

    Private Shared Sub PassCore(cs As String, key As String, token As CancellationToken, snapshotInBackground As Boolean, result As VelratoBranchMailboxPumpResult, drain As Boolean)
        ' The companyId is a stable key of the database, the mailboxId is
        ' derived from it.
        Dim companyId As String = String.Empty, company As String = String.Empty
        If Not VelratoBranchMailboxSnapshotMaker.ReadCompanyKeys(cs, companyId, company) Then
            result.Detail = "no company key"
            Return
        End If
        Dim devices As List(Of VelratoBranchMailboxDeviceRow)
        Try
            devices = VelratoBranchMailboxSnapshotMaker.ReadDevices(cs)
        Catch ex As SqlException
            result.Status = "failed"
            result.Detail = "devices read"
            Return
        End Try
        Dim state = ReadState(key)
        ' No device now, none known before and no mailbox yet, nothing to do.
        If devices.Count = 0 AndAlso state.KnownDevices.Count = 0 AndAlso state.MailboxId = String.Empty Then
            result.Detail = "no branch device"
            Return
        End If
        ' In a drain pass only the mailbox we already have is touched.
        If drain AndAlso state.MailboxId <> SilaMailboxIdentity.MailboxIdFor(companyId) Then
            result.Detail = "drain: another mailbox"
            Return
        End If
        token.ThrowIfCancellationRequested()
        Dim url = If(TestServiceUrl, SilaMailboxIdentity.ServiceUrl())
        If String.IsNullOrWhiteSpace(url) Then
            result.Status = "no_session"
            result.Detail = "no service address"
            Return
        End If
        Dim sessionOf As Func(Of CancellationToken, Task(Of String)) =
            Function(ct) If(TestOwnerSession IsNot Nothing,
                            Task.FromResult(If(TestOwnerSession(), String.Empty)),
                            SilaMailboxIdentity.OwnerSessionAsync(ct))
        ' Without an owner session there is nothing the service would accept.
        If String.IsNullOrEmpty(Wait(sessionOf(token), token)) Then
            result.Status = "no_session"
            result.Detail = "no owner session"
            Return
        End If
        Dim mailboxId = SilaMailboxIdentity.MailboxIdFor(companyId)
        ' The client is cached per service address and mailbox.
        Dim client = ClientFor(url, mailboxId, sessionOf)
        result.Status = "ok"
        Dim database = New SqlConnectionStringBuilder(cs).InitialCatalog
        Dim hash = DevicesHashOf(devices)
        ' Register the mailbox and its devices when the mailbox or the device
        ' list changed, not in drain mode.
        If Not drain AndAlso (state.MailboxId <> mailboxId OrElse state.DevicesHash <> hash) Then
            ' When the mailbox changed, only devices registered with the new mailbox are
            ' candidates for removal. Devices known to the old mailbox are not removed from
            ' it.
            Dim knownDevices = If(state.MailboxId = mailboxId, state.KnownDevices, New List(Of String)())
            ' Any failing call returns before UpdateState, so the stored hash stays old. The
            ' whole registration, including devices already put, then runs again next pass.
            If Stops(Wait(client.EnsureMailboxAsync(database, token), token), result, "ensure") Then Return
            For Each row In devices
                token.ThrowIfCancellationRequested()
                ' A device with an empty name is labelled by its code, e.g. code 7 becomes "PC
                ' 7".
                Dim device = New VelratoMailboxDevice() With {
                        .DeviceKey = row.DeviceKey,
                        .PublicKey = row.SignKey,
                        .BranchId = row.BranchId,
                        .DeviceCode = row.DeviceCode.ToString(CultureInfo.InvariantCulture),
                        .Label = If(row.Name = String.Empty, "PC " & row.DeviceCode.ToString(CultureInfo.InvariantCulture), row.Name)}
                If Stops(Wait(client.PutDeviceAsync(device, token), token), result, "put device") Then Return
            Next
            Dim currentKeys = New HashSet(Of String)(devices.Select(Function(d) d.DeviceKey.ToString("D")), StringComparer.OrdinalIgnoreCase)
            For Each known In knownDevices
                Dim deviceId As Guid
                ' Entries that are not GUIDs are never sent for removal. They leave the list
                ' when the state is written below.
                If Not currentKeys.Contains(known) AndAlso Guid.TryParse(known, deviceId) Then
                    token.ThrowIfCancellationRequested()
                    If Stops(Wait(client.RemoveDeviceAsync(deviceId, token), token), result, "remove device") Then Return
                End If
            Next
            Dim deviceKeys = devices.Select(Function(d) d.DeviceKey.ToString("D")).ToList()
            UpdateState(key, Sub(s)
                                 ' Answer marks belong to one mailbox. A new mailbox starts
                                 ' without them, so every device gets its answers uploaded
                                 ' again.
                                 If s.MailboxId <> mailboxId Then s.Answers = New Dictionary(Of String, AnswerMark)()
                                 s.MailboxId = mailboxId
                                 s.DevicesHash = hash
                                 s.KnownDevices = deviceKeys
                                 ' FirstPassUtc is set only once. Until a snapshot has been
                                 ' uploaded, it is the start point of the 24 hour rule in
                                 ' SnapshotDue.
                                 If Not s.FirstPassUtc.HasValue Then s.FirstPassUtc = UtcNow()
                             End Sub)
            ' Re-read so the steps below see what was written, or the old state if the lock
            ' timed out and nothing was written.
            state = ReadState(key)
        End If

        If Not TakeWork(cs, client, token, result) Then Return
        ' The requests that just landed are processed now, not next cycle.
        If result.Imported > 0 OrElse drain Then
            token.ThrowIfCancellationRequested()
            Dim processed = SilaBranchInboxHost.PumpOnce(cs)
            result.Processed = processed.Processed
        End If

        Dim settledNow = New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
        If Not SendAnswers(cs, key, devices, client, token, result, settledNow) Then Return
        If drain Then
            ' A drain pass makes no snapshot, an empty pass starts the idle
            ' clock, an active pass clears it.
            UpdateState(key, Sub(s) s.DrainIdleUtc = If(result.Imported + result.Rejected + result.Processed + result.AnswersSent = 0, CType(UtcNow(), Date?), CType(Nothing, Date?)))
            Return
        End If
        Dim wanted = ReadWanted(cs, key, devices, client, token)
        ' The service loop and TickFromProgram take the background path. RunOnce makes the
        ' snapshot in this call and reports SnapshotMade.
        If snapshotInBackground Then
            StartBackgroundSnapshot(cs, key, client, settledNow, wanted)
        Else
            SnapshotPhase(cs, key, client, settledNow, wanted, token, result)
        End If
    End Sub

    Private Shared Function ClientFor(url As String, mailboxId As String, sessionOf As Func(Of CancellationToken, Task(Of String))) As SilaMailboxClient
        SyncLock Gate
            ' One client is shared by all passes in the process. A different service address
            ' or mailbox replaces it.
            Dim identity = url & "|" & mailboxId
            If _client Is Nothing OrElse _clientKey <> identity Then
                _client = SilaMailboxClient.ForOwner(url, mailboxId, sessionOf)
                _clientKey = identity
            End If
            Return _client
        End SyncLock
    End Function

    Private Shared _client As SilaMailboxClient
    Private Shared _clientKey As String = String.Empty

    ' Drop the cached client, so the next cycle makes a new one.
    Friend Shared Sub ForgetClient()
        SyncLock Gate
            _client = Nothing
            _clientKey = String.Empty
        End SyncLock
    End Sub

    Private Shared Function DevicesHashOf(devices As List(Of VelratoBranchMailboxDeviceRow)) As String
        ' Sorted by key with an ordinal compare, so the hash does not depend on the order the
        ' rows arrive in. A change of code, branch, name or signing key changes the hash and
        ' triggers registration.
        Dim ordered = devices.OrderBy(Function(d) d.DeviceKey.ToString("D"), StringComparer.Ordinal).
            Select(Function(d) d.DeviceKey.ToString("D") & "|" & d.DeviceCode.ToString(CultureInfo.InvariantCulture) & "|" & d.BranchId.ToString(CultureInfo.InvariantCulture) & "|" & d.Name & "|" & d.SignKey).ToList()
        Return VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(String.Join(vbLf, ordered))))
    End Function

    ' Work items from the devices, each file is downloaded, imported and then
    ' acknowledged. True means the caller can proceed, False means the pass is over.
    Private Shared Function TakeWork(cs As String, client As SilaMailboxClient, token As CancellationToken, result As VelratoBranchMailboxPumpResult) As Boolean
        Dim folder = Path.Combine(HomeFolder(), "work")
        Directory.CreateDirectory(folder)
        SweepOld(folder)
        Dim cursor = String.Empty
        ' At most 50 pages are taken per pass, and anything left over is listed again next
        ' pass. An empty page or an empty cursor ends the listing.
        For page = 1 To MaxWorkPages
            token.ThrowIfCancellationRequested()
            Dim listed = Wait(client.ListWorkAsync(cursor, token), token)
            If Stops(listed, result, "list work") Then Return False
            If listed.Value Is Nothing OrElse listed.Value.Items.Count = 0 Then Return True
            For Each item In listed.Value.Items
                token.ThrowIfCancellationRequested()
                Dim workPath = Path.Combine(folder, item.ItemId.ToString("N") & ".silasync")
                Try
                    Dim download = Wait(client.DownloadWorkAsync(item.ItemId, workPath, item.Sha256, token), token)
                    If Not download.IsOk Then
                        ' The item is gone from the mailbox, skip it.
                        If download.Status = "not_found" Then Continue For
                        ' A damaged download is acknowledged as refused, so the mailbox does
                        ' not offer it again, and it counts as rejected.
                        If download.Status = "refused" AndAlso download.Code = "sha_mismatch" Then
                            If Stops(Wait(client.AckWorkAsync(item.ItemId, False, "sha_mismatch", token), token), result, "ack") Then Return False
                            result.Rejected += 1
                            Continue For
                        End If
                        ' Any other download failure ends the pass. The item is not
                        ' acknowledged and is listed again.
                        Stops(download, result, "download")
                        Return False
                    End If
                    ' The file is imported first and acknowledged after, if the
                    ' process stops in between, the item is listed again.
                    Dim imported = SilaBranchInboxHost.ImportWorkFile(cs, workPath)
                    Select Case imported.Status
                        Case "ok"
                            If Stops(Wait(client.AckWorkAsync(item.ItemId, True, If(imported.Code, String.Empty), token), token), result, "ack") Then Return False
                            result.Imported += 1
                        Case "refused"
                            If Stops(Wait(client.AckWorkAsync(item.ItemId, False, If(imported.Code, String.Empty), token), token), result, "ack") Then Return False
                            result.Rejected += 1
                        ' An import status other than ok or refused ends the pass without an
                        ' acknowledgement, so the item comes back next pass.
                        Case Else
                            result.Status = "failed"
                            result.Detail = "import " & imported.Status & " " & imported.Code
                            Return False
                    End Select
                Finally
                    ' Both the file and its .part sibling are removed, whatever the outcome.
                    DeleteQuiet(workPath)
                    DeleteQuiet(workPath & ".part")
                End Try
            Next
            cursor = listed.Value.Next
            If String.IsNullOrEmpty(cursor) Then Return True
        Next
        Return True
    End Function

    Private Shared Sub DeleteQuiet(path As String)
        Try
            If File.Exists(path) Then File.Delete(path)
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    ' Temp files from older runs, orphans of a crash between the download and delete.
    Private Shared Sub SweepOld(folder As String)
        Try
            For Each path In Directory.GetFiles(folder)
                ' Files whose last write is more than 24 hours old are deleted, and
                ' undeletable ones wait for the next sweep. This uses the real clock, not
                ' TestClock.
                If (Date.UtcNow - File.GetLastWriteTimeUtc(path)).TotalHours > PendingMaxHours Then DeleteQuiet(path)
            Next
        Catch ex As IOException
        Catch ex As UnauthorizedAccessException
        End Try
    End Sub

    Private Shared Function ReadFingerprints(cs As String) As Dictionary(Of String, String)
        Dim result = New Dictionary(Of String, String)(StringComparer.Ordinal)
        Using connection As New SqlConnection(cs)
            connection.Open()
            ' Count plus checksum of the request columns per device, so a
            ' deleted and a new request change the fingerprint even when the
            ' count stays the same.
            Using command As New SqlCommand("IF OBJECT_ID(N'sila_web.Request',N'U') IS NOT NULL AND COL_LENGTH(N'sila_web.Request',N'Origin') IS NOT NULL AND COL_LENGTH(N'sila_web.Request',N'OfflineDevice') IS NOT NULL AND COL_LENGTH(N'sila_web.Request',N'Seq') IS NOT NULL EXEC sys.sp_executesql N'SELECT CONVERT(varchar(3),OfflineDevice),COUNT_BIG(*),CONVERT(bigint,CHECKSUM_AGG(CHECKSUM(State,Attempts,ErrorCode,ErrorField,ResultCode,DocumentNo))) FROM sila_web.Request WHERE Origin=''desktop'' AND OfflineDevice IS NOT NULL AND Seq IS NOT NULL GROUP BY OfflineDevice'", connection)
                command.CommandTimeout = 120
                ' When the table or one of its columns is missing, the batch returns no rows
                ' and every device gets an empty fingerprint. The key is the trimmed
                ' OfflineDevice code. The value is count and checksum joined, e.g. 12 requests
                ' with checksum -39120 give "12|-39120". A NULL checksum becomes 0.
                Using reader = command.ExecuteReader()
                    Do While reader.Read()
                        If Not reader.IsDBNull(0) Then
                            result(Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture).Trim()) =
                                Convert.ToString(reader.GetValue(1), CultureInfo.InvariantCulture) & "|" &
                                If(reader.IsDBNull(2), "0", Convert.ToString(reader.GetValue(2), CultureInfo.InvariantCulture))
                        End If
                    Loop
                End Using
            End Using
        End Using
        Return result
    End Function

    ' A fingerprint of an answers file that leaves out what changes on every
    ' build: bytes 76 to 87 of the header and the body up to the trailer,
    ' which is found by searching back from the end.
    Private Shared Function PictureOf(bytes As Byte()) As String
        Dim fixedEnd = 88
        Dim trailerStart = bytes.Length
        ' The trailer is a four-byte marker followed by a big-endian length, and that length
        ' must equal the number of bytes after the length field. The search starts 40 bytes
        ' from the end, so a trailer counts only when at least 32 bytes follow its 8-byte
        ' head. Searching backwards means the match nearest the end wins. Without a match, the
        ' hashed body runs to the end of the file.
        For i = bytes.Length - 8 - 32 To fixedEnd Step -1
            If bytes(i) = &H41 AndAlso bytes(i + 1) = &H45 AndAlso bytes(i + 2) = &H4E AndAlso bytes(i + 3) = &H44 _
                AndAlso VelratoOfflineCrypto.ReadUInt32BE(bytes, i + 4) = bytes.Length - i - 8 Then
                trailerStart = i
                Exit For
            End If
        Next
        Using sha = SHA256.Create()
            ' Only two ranges are hashed: the 12 bytes from offset 76, then everything from
            ' offset 88 up to the trailer. Bytes 0 to 75 and the trailer never enter the hash.
            ' The array must hold at least 88 bytes, or TransformBlock throws. Example: a
            ' 1,000 byte file whose trailer starts at 900 hashes 12 bytes plus 812 bytes.
            sha.TransformBlock(bytes, 76, 12, Nothing, 0)
            sha.TransformFinalBlock(bytes, fixedEnd, Math.Max(0, trailerStart - fixedEnd))
            Return VelratoOfflineCrypto.ToHex(sha.Hash)
        End Using
    End Function

    ' For each device an answers file is built and sent when its requests
    ' changed, a file with the same content as the last one sent is not
    ' uploaded again.
    Private Shared Function SendAnswers(cs As String, key As String, devices As List(Of VelratoBranchMailboxDeviceRow), client As SilaMailboxClient, token As CancellationToken, result As VelratoBranchMailboxPumpResult, settledNow As Dictionary(Of String, Long)) As Boolean
        Dim state = ReadState(key)
        Dim fingerprints As Dictionary(Of String, String)
        Try
            fingerprints = ReadFingerprints(cs)
        Catch ex As SqlException
            result.Status = "failed"
            result.Detail = "fingerprints"
            Return False
        End Try
        For Each row In devices
            token.ThrowIfCancellationRequested()
            Dim deviceKey = row.DeviceKey.ToString("D")
            ' The offline device code as stored on the requests, two digits
            ' at least.
            Dim outCode = If(row.DeviceCode < 100, row.DeviceCode.ToString("00", CultureInfo.InvariantCulture), row.DeviceCode.ToString(CultureInfo.InvariantCulture))
            Dim fingerprint As String = String.Empty
            fingerprints.TryGetValue(outCode, fingerprint)
            fingerprint = If(fingerprint, String.Empty)
            Dim mark As AnswerMark = Nothing
            If Not state.Answers.TryGetValue(deviceKey, mark) Then mark = New AnswerMark()
            ' A new device has an empty mark hash, so it is always built once, even when its
            ' fingerprint is empty.
            If mark.Hash <> String.Empty AndAlso mark.Fingerprint = fingerprint Then
                ' Nothing changed for this device, the settled seq of the mark
                ' is still its current coverage.
                settledNow(deviceKey) = mark.Settled
                Continue For
            End If
            Dim built = SilaOfflineAnswersFile.Build(cs, row.DeviceKey)
            ' A failed build is noted in Detail only. Status stays ok and the other devices
            ' are still served. No mark is written, so the device is retried next pass.
            If built.Status <> "ok" OrElse built.Bytes Is Nothing Then
                result.Detail = "answers " & built.Status
                Continue For
            End If
            ' The settled seq is recorded from the build even when the upload below fails or
            ' conflicts.
            settledNow(deviceKey) = built.SettledThroughSeq
            Dim picture = PictureOf(built.Bytes)
            Dim sent As Boolean = False
            ' Same content as last sent, so there is no upload. The mark still takes the new
            ' fingerprint, so the device is not rebuilt next pass, and it keeps the old
            ' serial.
            If picture = mark.Hash Then
                sent = True
            Else
                Dim put = Wait(client.PutAnswersAsync(row.DeviceKey, built.Serial, built.Bytes, token), token)
                If put.IsOk Then
                    sent = True
                    result.AnswersSent += 1
                ElseIf put.Status = "conflict" Then
                    ' The server holds a newer serial, the next cycle catches up.
                    result.Detail = "answers stale " & put.Code
                ElseIf Stops(put, result, "put answers") Then
                    Return False
                End If
            End If
            ' A conflict leaves sent False, so no mark is written and the device is built
            ' again next pass.
            If sent Then
                Dim full = New AnswerMark() With {.Fingerprint = fingerprint, .Hash = picture,
                          .Serial = If(picture = mark.Hash, mark.Serial, built.Serial),
                          .Settled = built.SettledThroughSeq}
                ' Each mark is saved as soon as its device is done, so a later failure does
                ' not lose the marks of earlier devices.
                UpdateState(key, Sub(s) s.Answers(deviceKey) = full)
            End If
        Next
        Return True
    End Function

    ' Did the database change since sinceUtc? Read from the index usage
    ' statistics, which reset with a SQL Server restart, so a missing value
    ' counts as a change.
    Private Shared Function DataChangedSince(cs As String, sinceUtc As Date) As Boolean
        Try
            Using connection As New SqlConnection(cs)
                connection.Open()
                Using command As New SqlCommand("SELECT DATEDIFF(second,MAX(last_user_update),SYSDATETIME()) FROM sys.dm_db_index_usage_stats WHERE database_id=DB_ID()", connection)
                    command.CommandTimeout = 30
                    Dim value = command.ExecuteScalar()
                    ' No statistic for the database, take the safe side.
                    If value Is Nothing OrElse IsDBNull(value) Then Return True
                    Dim secondsSince = Convert.ToInt64(value, CultureInfo.InvariantCulture)
                    ' Both sides are elapsed seconds, so the server's local time zone does not
                    ' matter. Example: a last update 7,200 seconds ago, with sinceUtc 26 hours
                    ' (93,600 seconds) ago, gives True.
                    Return secondsSince < (UtcNow() - sinceUtc).TotalSeconds
                End Using
            End Using
        Catch ex As SqlException
            ' Any read error counts as a change, which can only make a snapshot due, never
            ' skip one.
            Return True
        Catch ex As InvalidOperationException
            Return True
        Catch ex As OverflowException
            Return True
        End Try
    End Function

    ' Devices that asked the server for a fresh snapshot, with the time of
    ' their request, so a newly set up device gets one soon.
    Private Shared Function ReadWanted(cs As String, key As String, devices As List(Of VelratoBranchMailboxDeviceRow), client As SilaMailboxClient, token As CancellationToken) As Dictionary(Of String, Date)
        Dim wanted = New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)
        Dim state = ReadState(key)
        ' A pending upload is finished first.
        If state.PendingId <> String.Empty Then Return wanted
        ' A snapshot was tried a short while ago.
        If state.LastSnapshotAttemptUtc IsNot Nothing AndAlso (UtcNow() - state.LastSnapshotAttemptUtc.Value).TotalMinutes < SnapshotGapMinutes Then Return wanted
        ' The owner status is asked only when a snapshot could follow. A failed call just
        ' means no device counts as waiting in this pass.
        Dim status = Wait(client.OwnerStatusAsync(token), token)
        If Not status.IsOk OrElse status.Value Is Nothing Then Return wanted
        For Each seen In status.Value.Devices
            ' A device with work still waiting in the mailbox is skipped until its pending
            ' count is zero.
            If seen.RefreshWantedUtc Is Nothing OrElse seen.PendingWork > 0 Then Continue For
            ' Devices the mailbox reports but the database no longer lists are ignored.
            Dim row = devices.FirstOrDefault(Function(d) d.DeviceKey = seen.DeviceKey)
            If row Is Nothing Then Continue For
            Dim deviceKey = seen.DeviceKey.ToString("D")
            ' This request was already served by an uploaded snapshot.
            Dim served As Date
            If state.WantedServed.TryGetValue(deviceKey, served) AndAlso seen.RefreshWantedUtc.Value <= served Then Continue For
            ' Requests of this device are still open, wait until they settle.
            If DeviceHasOpenRequests(cs, row.DeviceCode) Then Continue For
            wanted(deviceKey) = seen.RefreshWantedUtc.Value
        Next
        Return wanted
    End Function

    ' Does the device have requests that are not in a final state yet?
    Private Shared Function DeviceHasOpenRequests(cs As String, deviceCode As Integer) As Boolean
        ' If the table or a column is missing, the answer is 0, so the device is not busy.
        ' Only desktop requests with a seq count, and done, awaiting_approval, failed and
        ' cancelled are final.
        Const sql = "IF OBJECT_ID(N'sila_web.Request',N'U') IS NULL OR COL_LENGTH(N'sila_web.Request',N'OfflineDevice') IS NULL OR COL_LENGTH(N'sila_web.Request',N'Seq') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT COUNT_BIG(*) FROM sila_web.Request WHERE Origin=''desktop'' AND OfflineDevice=@d AND Seq IS NOT NULL AND State NOT IN (''done'',''awaiting_approval'',''failed'',''cancelled'')',N'@d varchar(3)',@d=@dev"
        Try
            Using connection As New SqlConnection(cs)
                connection.Open()
                Using command As New SqlCommand(sql, connection)
                    command.CommandTimeout = EverySeconds
                    ' The batch maps @dev to @d. The code is written with two digits at least,
                    ' as in SendAnswers.
                    command.Parameters.Add("@dev", SqlDbType.VarChar, 3).Value = If(deviceCode < 100, deviceCode.ToString("00", CultureInfo.InvariantCulture), deviceCode.ToString(CultureInfo.InvariantCulture))
                    Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture) > 0
                End Using
            End Using
        Catch ex As SqlException
            ' On a read error count the device as busy, it is asked again
            ' next time.
            Return True
        Catch ex As InvalidOperationException
            Return True
        Catch ex As InvalidCastException
            Return True
        End Try
    End Function

    ' Is a snapshot due? Not within 15 minutes of the last attempt; at once
    ' when a device asked for one; after 3 quiet hours when a device's
    ' settled seq grew; and after 24 hours when the data changed.
    Private Shared Function SnapshotDue(cs As String, state As PumpState, settledNow As Dictionary(Of String, Long), wanted As Boolean) As Boolean
        Dim now = UtcNow()
        ' Example: an attempt 10 minutes ago gives False whatever else holds. An attempt 20
        ' minutes ago with a waiting device gives True.
        If state.LastSnapshotAttemptUtc IsNot Nothing AndAlso (now - state.LastSnapshotAttemptUtc.Value).TotalMinutes < SnapshotGapMinutes Then Return False
        ' A device is waiting for a snapshot.
        If wanted Then Return True
        ' The settled rule is checked only when no attempt was made or the last one is 3 hours
        ' old or more. A device missing from SettledAtSnapshot counts from 0, so any positive
        ' settled seq makes a snapshot due.
        If state.LastSnapshotAttemptUtc Is Nothing OrElse (now - state.LastSnapshotAttemptUtc.Value).TotalHours >= SnapshotQuietHours Then
            For Each entry In settledNow
                Dim last As Long = 0
                state.SettledAtSnapshot.TryGetValue(entry.Key, last)
                If entry.Value > last Then Return True
            Next
        End If
        ' Without an uploaded snapshot, the 24 hours run from FirstPassUtc. With neither, the
        ' start is now, which never reaches 24 hours. DataChangedSince is queried only once
        ' the 24 hours have passed.
        Dim lastTouch = If(state.LastSnapshotUtc, If(state.FirstPassUtc, now))
        Return (now - lastTouch).TotalHours >= SnapshotDailyHours AndAlso DataChangedSince(cs, lastTouch)
    End Function

    ' Runs the snapshot phase on a background thread, one at a time.
    Private Shared Sub StartBackgroundSnapshot(cs As String, key As String, client As SilaMailboxClient, settledNow As Dictionary(Of String, Long), wanted As Dictionary(Of String, Date))
        Dim state = ReadState(key)
        ' A pending snapshot is always handed on, so its upload is retried. Otherwise nothing
        ' starts unless a snapshot is due, and SnapshotPhase checks again under its own lock.
        If state.PendingId = String.Empty AndAlso Not SnapshotDue(cs, state, settledNow, wanted.Count > 0) Then Return
        If Interlocked.CompareExchange(_snapshotBusy, 1, 0) <> 0 Then Return
        ' From TickFromProgram there may be no service token source, and the snapshot then
        ' runs without cancellation. While the service runs, StopService cancels the snapshot
        ' too.
        Dim token = If(_cancellation Is Nothing, CancellationToken.None, _cancellation.Token)
        ' Copies, so the background thread does not share the caller's dictionaries.
        Dim coverage = New Dictionary(Of String, Long)(settledNow, StringComparer.OrdinalIgnoreCase)
        Dim wantedCopy = New Dictionary(Of String, Date)(wanted, StringComparer.OrdinalIgnoreCase)
        Task.Run(Sub()
                     Try
                         Dim observed = New VelratoBranchMailboxPumpResult()
                         SnapshotPhase(cs, key, client, coverage, wantedCopy, token, observed)
                         If observed.SnapshotMade OrElse observed.Status = "failed" Then Trace.WriteLine("SILA_MAILBOX_SNAPSHOT status=" & observed.Status & " made=" & observed.SnapshotMade.ToString() & " " & observed.Detail)
                     Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                         Trace.WriteLine("SILA_MAILBOX_SNAPSHOT " & ex.GetType().Name)
                     Finally
                         ' Released in Finally so one failing snapshot does not block all
                         ' later ones in this process.
                         Interlocked.Exchange(_snapshotBusy, 0)
                     End Try
                 End Sub)
    End Sub

    ' Makes a snapshot, encrypts it, uploads it with its manifest and clears
    ' the pending entry. An upload that failed is retried with the same
    ' snapshot until it is older than 24 hours.
    Private Shared Sub SnapshotPhase(cs As String, key As String, client As SilaMailboxClient, settledNow As Dictionary(Of String, Long), wanted As Dictionary(Of String, Date), token As CancellationToken, result As VelratoBranchMailboxPumpResult)
        Try
            ' Another process is already working on the snapshot.
            Using snapshotLock = TryHold(Path.Combine(HomeFolder(), key & ".snapshot.lock"))
                If snapshotLock Is Nothing Then Return
                Dim state = ReadState(key)
                ' Example: a pending entry created 25 hours ago, or one whose cipher or
                ' manifest file is missing, is dropped. A new snapshot may then be built in
                ' the same call.
                If state.PendingId <> String.Empty AndAlso ((state.PendingCreatedUtc.HasValue AndAlso (UtcNow() - state.PendingCreatedUtc.Value).TotalHours >= PendingMaxHours) OrElse Not File.Exists(state.PendingCipher) OrElse Not File.Exists(state.PendingManifest)) Then
                    ' The pending snapshot is too old or its files are gone.
                    DropPending(key, state)
                    state = ReadState(key)
                End If
                If state.PendingId = String.Empty Then
                    ' Check again, another run may have uploaded one meanwhile.
                    If Not SnapshotDue(cs, state, settledNow, wanted.Count > 0) Then Return
                    Dim attemptAt = UtcNow()
                    ' The attempt is stamped before building, so a failing build is not tried
                    ' again for 15 minutes.
                    UpdateState(key, Sub(s) s.LastSnapshotAttemptUtc = attemptAt)
                    Dim snapDir = Path.Combine(HomeFolder(), "snapshot-" & key)
                    Directory.CreateDirectory(snapDir)
                    SweepOld(snapDir)
                    Dim built = VelratoBranchMailboxSnapshotMaker.Make(cs, snapDir, token)
                    If built.Status <> "ok" Then
                        result.Detail = "snapshot " & built.Status & " " & built.Detail
                        ' Only failed and no_right mark the pass failed. Other non-ok statuses
                        ' leave Status as it was.
                        If built.Status = "failed" OrElse built.Status = "no_right" Then result.Status = "failed"
                        Return
                    End If
                    Dim manifestPath = Path.Combine(snapDir, "snapshot-" & built.SnapshotId.ToString("N") & ".manifest")
                    File.WriteAllBytes(manifestPath, built.ManifestBytes)
                    ' Coverage comes from what the snapshot itself reports, not from
                    ' settledNow. settledNow only decides whether a snapshot is due.
                    Dim coverage = New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
                    For Each row In built.Coverage
                        coverage(row.DeviceKey.ToString("D")) = row.SettledThroughSeq
                    Next
                    Dim wantedCopy = New Dictionary(Of String, Date)(wanted, StringComparer.OrdinalIgnoreCase)
                    ' The pending entry is written before the upload, so an upload that fails
                    ' is retried with these same files next time. PendingCreatedUtc is the
                    ' attempt time, and it starts the 24 hour limit.
                    UpdateState(key, Sub(s)
                                         s.PendingId = built.SnapshotId.ToString("D")
                                         s.PendingCipher = built.CipherPath
                                         s.PendingManifest = manifestPath
                                         s.PendingCreatedUtc = attemptAt
                                         s.PendingCoverage = coverage
                                         s.PendingWanted = wantedCopy
                                     End Sub)
                    state = ReadState(key)
                End If
                ' Uploading the same snapshotId again is harmless on the server.
                Dim manifestBytes = File.ReadAllBytes(state.PendingManifest)
                Dim put = Wait(client.UploadSnapshotAsync(Guid.Parse(state.PendingId), state.PendingCipher, manifestBytes, Nothing, token), token)
                If Not put.IsOk Then
                    ' A failed upload keeps the pending entry and its files for the next try.
                    Stops(put, result, "snapshot upload")
                    Return
                End If
                ' Record what the uploaded snapshot covers, then clear the
                ' pending entry.
                Dim uploadedAt = UtcNow()
                Dim uploadedCoverage = state.PendingCoverage
                Dim uploadedWanted = state.PendingWanted
                UpdateState(key, Sub(s)
                                     s.LastSnapshotUtc = uploadedAt
                                     s.SettledAtSnapshot = New Dictionary(Of String, Long)(uploadedCoverage, StringComparer.OrdinalIgnoreCase)
                                     For Each stamp In uploadedWanted
                                         Dim older As Date
                                         ' For each device the later wanted stamp is kept, so
                                         ' a stamp older than one already served never moves
                                         ' it back.
                                         If Not s.WantedServed.TryGetValue(stamp.Key, older) OrElse stamp.Value > older Then s.WantedServed(stamp.Key) = stamp.Value
                                     Next
                                 End Sub)
                ' Re-read so DropPending deletes the files named in the current state.
                DropPending(key, ReadState(key))
                result.SnapshotMade = True
            End Using
        Catch ex As OperationCanceledException
            ' Cancellation ends the snapshot without marking the pass failed. A pending entry
            ' that was already written is kept.
            result.Detail = "snapshot cancelled"
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            result.Status = "failed"
            result.Detail = "snapshot " & ex.GetType().Name
        End Try
    End Sub

    ' Deletes the pending snapshot files and clears the pending entry.
    Private Shared Sub DropPending(key As String, state As PumpState)
        ' The files go first, and errors deleting them are ignored. The entry is cleared
        ' regardless.
        DeleteQuiet(state.PendingCipher)
        DeleteQuiet(state.PendingManifest)
        UpdateState(key, Sub(s)
                             s.PendingId = String.Empty
                             s.PendingCipher = String.Empty
                             s.PendingManifest = String.Empty
                             s.PendingCreatedUtc = Nothing
                             s.PendingCoverage = New Dictionary(Of String, Long)()
                             s.PendingWanted = New Dictionary(Of String, Date)()
                         End Sub)
    End Sub

    ' Start the background pump loop, one cycle every 60 seconds.
    Public Shared Sub StartService(companyConnectionString As String)
        SyncLock Gate
            If String.IsNullOrWhiteSpace(companyConnectionString) Then Return
            ' A second start for the same connection while the loop runs does nothing. Any
            ' other start cancels the old loop without waiting for it, and _busy keeps the two
            ' from running a pass at the same time.
            If _scope = companyConnectionString AndAlso _running IsNot Nothing AndAlso Not _running.IsCompleted Then Return
            If _cancellation IsNot Nothing Then _cancellation.Cancel()
            _scope = companyConnectionString
            LastState = "started"
            _cancellation = New CancellationTokenSource()
            Dim token = _cancellation.Token
            Dim connection = companyConnectionString
            ' LongRunning asks for a dedicated thread, since each cycle blocks on I/O and on
            ' the wait below.
            _running = Task.Factory.StartNew(Sub()
                                                 Do While Not token.IsCancellationRequested
                                                     Try
                                                         Tick(connection, token)
                                                     Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                                                         LastState = "cycle failed: " & ex.GetType().Name
                                                     End Try
                                                     Try
                                                         ' WaitOne returns True when the token is cancelled,
                                                         ' so a stop ends the loop at once rather than after
                                                         ' the 60 seconds.
                                                         If token.WaitHandle.WaitOne(EverySeconds * 1000) Then Exit Do
                                                     Catch ex As ObjectDisposedException
                                                         Exit Do
                                                     End Try
                                                 Loop
                                             End Sub,
                                             token, TaskCreationOptions.LongRunning, TaskScheduler.Default)
        End SyncLock
    End Sub

    Public Shared Sub StopService()
        SyncLock Gate
            _scope = String.Empty
            ' The loop is not awaited. A cycle in progress stops at its next cancellation
            ' check or runs to its end.
            If _cancellation IsNot Nothing Then _cancellation.Cancel()
            LastState = "stopped"
        End SyncLock
    End Sub

    ' One cycle of the pump for the connection of the service.
    Public Shared Function Tick(companyConnectionString As String, token As CancellationToken) As VelratoBranchMailboxPumpResult
        Try
            If String.IsNullOrWhiteSpace(companyConnectionString) Then Return Nothing
            ' A branch database or a local copy never pumps the mailbox.
            If SilaBranchMode.IsBranchDatabase OrElse VelratoConnectionSettings.LocalCopyActive Then
                LastState = "not a company database"
                Return Nothing
            End If
            If Not SilaBranchMailboxSettings.Enabled(companyConnectionString) AndAlso DrainMode(companyConnectionString) = "none" Then
                LastState = "mailbox off"
                Return Nothing
            End If
            Dim result = RunPass(companyConnectionString, token, True)
            LastState = result.Status & " imported=" & result.Imported.ToString(CultureInfo.InvariantCulture) & " answers=" & result.AnswersSent.ToString(CultureInfo.InvariantCulture)
            Return result
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            LastState = "cycle failed: " & ex.GetType().Name
            Return Nothing
        End Try
    End Function

    ' A cycle started from the program's own loop, at most once every 60
    ' seconds, on a background thread.
    Public Shared Sub TickFromProgram(companyConnectionString As String)
        Try
            If String.IsNullOrWhiteSpace(companyConnectionString) Then Return
            If SilaBranchMode.IsBranchDatabase OrElse VelratoConnectionSettings.LocalCopyActive Then Return
            ' This uses the real clock, not TestClock. The time check and the stamp are
            ' separate steps, and _programBusy keeps two passes from starting at once.
            If (Date.UtcNow - _programLastUtc).TotalSeconds < EverySeconds Then Return
            If Interlocked.CompareExchange(_programBusy, 1, 0) <> 0 Then Return
            _programLastUtc = Date.UtcNow()
            Dim connection = companyConnectionString
            Task.Run(Sub()
                         Try
                             RunPass(connection, CancellationToken.None, True)
                         Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                             Trace.WriteLine("SILA_MAILBOX_PUMP_TICK " & ex.GetType().Name)
                         Finally
                             Interlocked.Exchange(_programBusy, 0)
                         End Try
                     End Sub)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Reset here as well, in case Task.Run itself threw after the flag was taken.
            Interlocked.Exchange(_programBusy, 0)
            Trace.WriteLine("SILA_MAILBOX_PUMP_TICK " & ex.GetType().Name)
        End Try
    End Sub

    ' The pump's small persisted state: the mailbox and its devices, what was
    ' sent per device, and the snapshot progress.
    Friend NotInheritable Class PumpState
        ''' <summary>
        ''' Stored under Newtonsoft's default property names, so renaming a property loses its
        ''' stored value on the next read.
        ''' </summary>
        Public Property MailboxId As String = String.Empty
        Public Property DevicesHash As String = String.Empty
        Public Property KnownDevices As List(Of String) = New List(Of String)()
        Public Property Answers As Dictionary(Of String, AnswerMark) = New Dictionary(Of String, AnswerMark)()
        Public Property FirstPassUtc As Date?
        Public Property LastSnapshotUtc As Date?
        Public Property LastSnapshotAttemptUtc As Date?
        Public Property SettledAtSnapshot As Dictionary(Of String, Long) = New Dictionary(Of String, Long)()
        Public Property PendingId As String = String.Empty
        Public Property PendingCipher As String = String.Empty
        Public Property PendingManifest As String = String.Empty
        Public Property PendingCreatedUtc As Date?
        Public Property PendingCoverage As Dictionary(Of String, Long) = New Dictionary(Of String, Long)()
        Public Property WantedServed As Dictionary(Of String, Date) = New Dictionary(Of String, Date)()
        Public Property PendingWanted As Dictionary(Of String, Date) = New Dictionary(Of String, Date)()
        Public Property DrainIdleUtc As Date?
    End Class

    ' For each device the request fingerprint, the hash of the answers file
    ' last sent, its serial and its settled seq.
    Friend NotInheritable Class AnswerMark
        Public Property Fingerprint As String = String.Empty
        Public Property Hash As String = String.Empty
        ''' <summary>
        ''' Serial belongs to the content the device last received. Settled is the settled seq
        ''' that file covered, reused as coverage while the fingerprint stays the same.
        ''' </summary>
        Public Property Serial As Long
        Public Property Settled As Long
    End Class

End Class
