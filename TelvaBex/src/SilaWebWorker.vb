' Runs a background loop that repeatedly claims a single-row database lease, processes a batch of
' web requests and print jobs, runs maintenance syncs, then sleeps until the next poll or an early
' wake. Start owns the loop task and its cancellation source under a shared lock, and Stop cancels
' it. Each pass calls Tick, whose return value is the number of seconds WaitForWake waits. Tick
' takes the lease only when it is empty or expired, renews it before each unit of work through
' Renew, and clears it in its Finally block. The shared lastTickHeldLease flag lets WaitForWake
' poll the database wake signal only on the host that held the lease in the last tick.
Imports System.Data.SqlClient
Imports System.Threading

''' <summary>Repeating in-process worker loop. A durable lease keeps multiple service/desktop hosts from running the request processor twice.</summary>
Public NotInheritable Class SilaWebWorker
    Private Shared ReadOnly gate As New Object()
    ''' <summary>
    ''' Replaced together under gate by Start. scope holds the connection string the current loop
    ''' was started with, so calling Start again on the same connection while its task is live does
    ''' nothing.
    ''' </summary>
    Private Shared cancellation As CancellationTokenSource
    Private Shared running As Task
    Private Shared scope As String = ""
    Public Shared Property LastState As String = "متوقف"
    Public Const BatchSize As Integer = 20
    Public Const FastCyclesAfterCashier As Integer = 3
    ''' <summary>
    ''' Countdown set to FastCyclesAfterCashier when a cashier-kind request is handled. While it is
    ''' above zero, each Tick returns 1 second instead of the poll interval, using up one count per
    ''' cycle.
    ''' </summary>
    Private Shared fastCyclesLeft As Integer
    ''' <summary>
    ''' Manual-reset, so a Wake() that arrives while Tick runs stays set and ends the next wait at
    ''' once. WaitForWake resets it after consuming it.
    ''' </summary>
    Private Shared ReadOnly wakeEvent As New ManualResetEventSlim(False)
    Public Const WakeStepMilliseconds As Double = 500.0
    Private Shared lastTickHeldLease As Boolean
    ''' <summary>
    ''' -1 means not yet known, 0 means the WakeRequestedUtc column is absent, 1 means it is
    ''' present. WakeRequested fills it lazily, and each Tick heartbeat overwrites it.
    ''' </summary>
    Private Shared wakeColumnReady As Integer = -1
    ''' <summary>
    ''' Without an Origin column it deletes up to 500 sessions that expired more than 30 days ago.
    ''' With the column, desktop-origin sessions are kept while a desktop request on them is not
    ''' done or cancelled. That branch runs through sp_executesql so the batch still compiles when
    ''' Origin is missing.
    ''' </summary>
    Private Const SessionPurgeSql As String = "IF COL_LENGTH(N'sila_web.Session',N'Origin') IS NULL DELETE TOP(500) FROM sila_web.Session WHERE ExpiresUtc<DATEADD(day,-30,SYSUTCDATETIME()) ELSE EXEC sys.sp_executesql N'DELETE TOP(500) s FROM sila_web.Session s WHERE s.ExpiresUtc<DATEADD(day,-30,SYSUTCDATETIME()) AND (ISNULL(s.Origin,'''')<>''desktop'' OR NOT EXISTS(SELECT 1 FROM sila_web.Request r WHERE r.Origin=''desktop'' AND r.SessionID=s.SessionID AND r.State NOT IN(''done'',''cancelled'')));';"
    Public Const ServiceLinePrefix As String = "سيلا ويب: "

    Private Sub New()
    End Sub

    ''' <summary>
    ''' If the service is unavailable, any loop is stopped. Otherwise a loop on a different
    ''' connection is cancelled and a new long-running task is started. The old task is not awaited;
    ''' it ends at its next cancellation check.
    ''' </summary>
    Public Shared Sub Start(connection As String)
        SyncLock gate
            If Not SilaWebAvailability.IsAvailable Then
                [Stop]()
                Exit Sub
            End If
            If scope = connection AndAlso running IsNot Nothing AndAlso Not running.IsCompleted Then Exit Sub
            If cancellation IsNot Nothing Then cancellation.Cancel()
            scope = connection
            LastState = "بدء خدمة سيلا ويب"
            cancellation = New CancellationTokenSource()
            Dim token As CancellationToken = cancellation.Token
            running = System.Threading.Tasks.Task.Factory.StartNew(Sub()
                ' Each pass runs Tick and then waits. A failed Tick records only the exception
                ' type name in LastState and waits the default 15 seconds. Cancellation from
                ' either step ends the loop.
                While Not token.IsCancellationRequested AndAlso SilaWebAvailability.IsAvailable
                    Dim waitSeconds As Integer = 15
                    Try
                        waitSeconds = Tick(connection, token)
                    Catch canceled As OperationCanceledException
                        Exit While
                    Catch ex As Exception
                        LastState = "تعذر إكمال دورة سيلا ويب: " & ex.GetType().Name
                    End Try
                    Try
                        WaitForWake(connection, waitSeconds, token)
                    Catch canceled As OperationCanceledException
                        Exit While
                    End Try
                End While
            End Sub, token, System.Threading.Tasks.TaskCreationOptions.LongRunning, System.Threading.Tasks.TaskScheduler.Default)
        End SyncLock
    End Sub

    ''' <summary>Request an immediate worker tick for a new web request or approaching deadline.</summary>
    Public Shared Sub Wake()
        wakeEvent.Set()
    End Sub

    ''' <summary>Wait for the next scheduled tick, waking early on a Wake() call or, while holding the lease, on a desktop wake signal.</summary>
    Private Shared Sub WaitForWake(connection As String, waitSeconds As Integer, token As CancellationToken)
        ' Math.Max keeps the wait at least one second even if Tick returns 0 or less. The loop
        ' then re-checks in slices of at most WakeStepMilliseconds, so a 15-second wait is up to
        ' 30 half-second slices.
        Dim deadline As DateTime = DateTime.UtcNow.AddSeconds(Math.Max(1, waitSeconds))
        While DateTime.UtcNow < deadline
            ' Only the service/process currently holding the lease should wake
            ' immediately on the desktop signal. Passive worker machines must
            ' honor their WorkerPollSeconds instead of peeking every half second.
            If lastTickHeldLease AndAlso WakeRequested(connection) Then Exit While
            Dim waitMs As Integer = CInt(Math.Min(WakeStepMilliseconds, Math.Max(0, (deadline - DateTime.UtcNow).TotalMilliseconds)))
            If waitMs <= 0 Then Exit While
            ' Wait returns True only when Wake() set the event. It throws
            ' OperationCanceledException if the token is cancelled during the wait, which ends the
            ' worker loop.
            If wakeEvent.Wait(waitMs, token) Then
                wakeEvent.Reset()
                Exit While
            End If
            token.ThrowIfCancellationRequested()
        End While
    End Sub

    Private Shared Function WakeRequested(connection As String) As Boolean
        Try
            Using sql As New SqlConnection(connection)
                sql.Open()
                ' COL_LENGTH returns NULL for a missing column. That result is cached as 0, so
                ' later calls skip the wake query.
                If wakeColumnReady < 0 Then wakeColumnReady = If(IsDBNull(VelratoStoreRepository.Scalar(sql, Nothing, "SELECT COL_LENGTH(N'sila_web.Settings',N'WakeRequestedUtc')")), 0, 1)
                If wakeColumnReady = 0 Then Return False
                ' Literal EXEC keeps the wake check compatible with older
                ' databases without statically binding this session on the
                ' optional wake column before the migration has been accepted.
                Dim requested = VelratoStoreRepository.Scalar(sql, Nothing, "EXEC sys.sp_executesql N'SELECT CASE WHEN WakeRequestedUtc IS NULL THEN 0 ELSE 1 END FROM sila_web.Settings WHERE Id=1'")
                ' A missing settings row yields Nothing and counts as no wake request.
                Return requested IsNot Nothing AndAlso Not IsDBNull(requested) AndAlso Convert.ToInt32(requested) = 1
            End Using
        Catch sqlError As SqlException
            Return False
        Catch invalidOperation As InvalidOperationException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clearing scope makes the next Start with any connection create a new loop. The running task
    ''' is only signalled, not waited for.
    ''' </summary>
    Public Shared Sub [Stop]()
        SyncLock gate
            scope = ""
            If cancellation IsNot Nothing Then cancellation.Cancel()
            LastState = "متوقف"
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns the seconds until the next tick. It returns 15 when the service is unavailable, not
    ''' ready or disabled, and the clamped poll interval when another host holds the lease. It
    ''' returns 1 for a fast follow-up, and otherwise the poll interval. A fresh owner token per
    ''' call ties the lease to this tick only.
    ''' </summary>
    Public Shared Function Tick(connection As String, token As CancellationToken) As Integer
        If Not SilaWebAvailability.IsAvailable Then
            [Stop]()
            Return 15
        End If
        Dim ownerToken As Guid = Guid.NewGuid()
        lastTickHeldLease = False
        Using sql As New SqlConnection(connection)
            sql.Open()
            If Not SilaWebRepository.Ready(sql, Nothing) Then
                LastState = "لم تتم تهيئة سيلا ويب لهذه الشركة"
                Return 15
            End If
            Dim runPending As Boolean = False
            Dim settingsTable As DataTable = SilaBackdatedCostReplay.FillWithRunProbe(sql, Nothing, "SELECT Enabled,WorkerPollSeconds FROM sila_web.Settings WHERE Id=1", runPending)
            ' RunPendingSeen is invoked from the probe result before the enabled check, so it also
            ' happens for a disabled company.
            If runPending Then SilaBackdatedCostReplay.RunPendingSeen(connection)
            ' A missing or duplicated settings row counts as disabled.
            If settingsTable.Rows.Count <> 1 OrElse CBool(settingsTable.Rows(0)("Enabled")) <> True Then
                LastState = "سيلا ويب معطل لهذه الشركة"
                Return 15
            End If
            ' Clamped to the range 1–30: a stored 0 becomes 1, and 120 becomes 30.
            Dim pollSeconds As Integer = Math.Max(1, Math.Min(30, Convert.ToInt32(settingsTable.Rows(0)("WorkerPollSeconds"))))
            ' A disabled service-web route must keep its last-good data and
            ' settings discoverable, but it should not start new phone sync.
            ' Re-read on open so admin changes take effect during the pause.
            Dim webRoute As Boolean = VelratoWebSeats.RouteAllowsWeb()
            ' The lease is taken for two minutes, and only when it is free or expired. An
            ' affected-row count other than 1 means another host holds it, so this host returns
            ' the poll interval without doing any work.
            Using cmd = VelratoStoreRepository.Cmd(sql, Nothing, "UPDATE sila_web.WorkerLease SET Token=@t,UntilUtc=DATEADD(minute,2,SYSUTCDATETIME()) WHERE Id=1 AND (UntilUtc IS NULL OR UntilUtc<SYSUTCDATETIME())", "@t", ownerToken)
                If cmd.ExecuteNonQuery() <> 1 Then
                    LastState = "يعمل عامل سيلا ويب على جهاز آخر"
                    Return pollSeconds
                End If
            End Using
            lastTickHeldLease = True
            ' The heartbeat runs only when both optional columns exist. It records the machine and
            ' host kind, clears any pending wake request, and returns 1 or 0, which refreshes
            ' wakeColumnReady.
            Using heartbeat = VelratoStoreRepository.Cmd(sql, Nothing, "IF COL_LENGTH(N'sila_web.WorkerLease',N'Machine') IS NOT NULL AND COL_LENGTH(N'sila_web.Settings',N'WakeRequestedUtc') IS NOT NULL BEGIN EXEC sys.sp_executesql N'UPDATE sila_web.WorkerLease SET Machine=@m,ProcessKind=@k,LastCycleUtc=SYSUTCDATETIME() WHERE Id=1 AND Token=@t; UPDATE sila_web.Settings SET WakeRequestedUtc=NULL,WakeRequestedBy=NULL WHERE Id=1 AND WakeRequestedUtc IS NOT NULL;',N'@m nvarchar(128),@k varchar(10),@t uniqueidentifier',@m=@m,@k=@k,@t=@t; SELECT 1; END ELSE SELECT 0;", "@m", Environment.MachineName, "@k", If(SilaHeadlessCompanyHost.IsHeadless, "service", "desktop"), "@t", ownerToken)
                wakeColumnReady = Convert.ToInt32(heartbeat.ExecuteScalar())
            End Using
            Try
                ' The route state is recorded only after the lease is held. When the route forbids
                ' web, the Finally block still releases the lease.
                VelratoWebSeats.MarkWebRoute(sql, webRoute)
                If Not webRoute Then
                    LastState = VelratoWebSeats.RouteStopMessage()
                    Return 15
                End If
                VelratoStoreRepository.Exec(sql, Nothing, "UPDATE sila_web.Settings SET LastWorkerUtc=SYSUTCDATETIME() WHERE Id=1")
                Dim handled As Integer = 0
                Dim cashierHandled As Integer = 0
                ' Handles up to BatchSize requests, with Renew before each one. Renew throws
                ' OperationCanceledException if the lease was lost or expired, the token was
                ' cancelled, or no enabled settings row remains. That ends the cycle through
                ' Finally.
                For n As Integer = 1 To BatchSize
                    Renew(sql, ownerToken, token)
                    Dim kind As String = ""
                    If Not SilaWebRequests.ProcessNext(connection, kind) Then Exit For
                    handled += 1
                    If SilaWebRequests.IsCashierKind(kind) Then cashierHandled += 1
                Next
                Dim printed As Integer = 0
                ' Print jobs are capped at three per cycle, so a full count of three signals a
                ' possible backlog.
                For n As Integer = 1 To 3
                    Renew(sql, ownerToken, token)
                    If Not SilaWebPrints.ProcessNext(connection) Then Exit For
                    printed += 1
                Next
                SilaWebPrints.SyncBranding(connection)
                Dim archivedPhotos As Integer = 0
                ' Archive, relay and speech failures of any type are only traced, so the remaining
                ' steps still run.
                Try
                    Renew(sql, ownerToken, token)
                    archivedPhotos = SilaArchivePhoneUpload.IngestPending(connection)
                Catch ex As Exception
                    Trace.WriteLine("Sila Web phone archive upload skipped: " & ex.GetType().Name)
                End Try
                Try
                    SilaWebShareRelay.Sync(connection)
                Catch ex As Exception
                    ' Relay outages must not interrupt ordinary web request
                    ' processing. Show the condition without hiding orders.
                    Trace.WriteLine("Sila Web share relay skipped: " & ex.GetType().Name)
                End Try
                Try
                    SilaWebSpeechGateway.Maintain(connection)
                Catch ex As Exception
                    ' Speech-only quota or provider failures must not block normal
                    ' web operations or account for the whole worker cycle as dead.
                    Trace.WriteLine("Sila Web speech gateway skipped: " & ex.GetType().Name)
                End Try
                ' Only SqlException is caught here. Other exceptions propagate out of Tick after
                ' Finally releases the lease.
                Try
                    SilaWebRequests.SyncApprovals(connection, False)
                Catch ex As SqlException
                    ' Approval mirroring must not block ordinary web request
                    ' processing. Retrying remains safe and is reflected on the
                    ' next cycle without hiding the current condition.
                    Trace.WriteLine("Sila Web approval sync skipped. Number=" & ex.Number.ToString())
                End Try
                ' These three syncs and the cleanup below are not wrapped in a Try, so an
                ' exception from them ends the cycle early.
                SilaWebRequests.SyncModuleLicenses(connection, False)
                SilaWebRequests.SyncUserCapabilities(connection, False)
                SilaWebRequests.SyncMessagingStatus(connection, False)
                ' Extra browser seats are inventory/status controls. A brief
                ' maintenance/failover should not stop pending web requests.
                Try
                    VelratoWebSeats.SyncIfDue(connection)
                Catch ex As SqlException
                    Trace.WriteLine("Sila Web seat sync skipped. Number=" & ex.Number.ToString())
                End Try

                ' Keep short-lived security/origin caches from growing without bound.
                VelratoStoreRepository.Exec(sql, Nothing, "DELETE TOP(500) FROM sila_web.LoginAttempt WHERE AttemptUtc<DATEADD(day,-90,SYSUTCDATETIME()); " & SessionPurgeSql & " DELETE TOP(500) FROM sila_web.Request WHERE Kind='pos.preview' AND State IN('done','failed','cancelled') AND ReceivedUtc<DATEADD(hour,-1,SYSUTCDATETIME());")
                LastState = If(handled = 0, "سيلا ويب يعمل؛ لا طلبات جديدة", "سيلا ويب يعمل؛ عولج " & handled.ToString() & " طلب")
                ' A handled cashier request forces a 1-second return and arms three further fast
                ' cycles.
                If cashierHandled > 0 Then
                    fastCyclesLeft = FastCyclesAfterCashier
                    Return 1
                End If
                ' A full batch, three prints or any archived photo suggests more work is waiting,
                ' so the next tick comes after 1 second.
                If handled = BatchSize OrElse printed = 3 OrElse archivedPhotos > 0 Then Return 1
                If fastCyclesLeft > 0 Then
                    fastCyclesLeft -= 1
                    Return 1
                End If
                Return pollSeconds
            Finally
                ' Publish the final state before releasing the lease so
                ' passive desktop views do not keep presenting stale worker
                ' state as current after this host exits.
                VelratoStoreRepository.Exec(sql, Nothing, "IF COL_LENGTH(N'sila_web.WorkerLease',N'LastState') IS NOT NULL EXEC sys.sp_executesql N'UPDATE sila_web.WorkerLease SET LastState=@s,LastCycleUtc=SYSUTCDATETIME() WHERE Id=1 AND Token=@t',N'@s nvarchar(300),@t uniqueidentifier',@s=@s,@t=@t; UPDATE sila_web.WorkerLease SET Token=NULL,UntilUtc=NULL WHERE Id=1 AND Token=@t", "@t", ownerToken, "@s", If(LastState, "").Substring(0, Math.Min(300, If(LastState, "").Length)))
            End Try
        End Using
    End Function

    ''' <summary>Two-line backward-compatible service status payload for desktop heartbeat/settings views.</summary>
    Public Shared Function ServiceStatusLines() As String
        ' Returns two CRLF-separated lines, each starting with ServiceLinePrefix so that
        ' ExtractServiceLines can find them again.
        Return "سيلا ويب: الطلبات — " & LastState & vbCrLf & "سيلا ويب: الرابط الآمن — " & SilaWebSecureLink.UpkeepState
    End Function

    ''' <summary>Extract the two sila_web status lines from the older service-workers JSON blob.</summary>
    Public Shared Function ExtractServiceLines(workersJson As String) As List(Of String)
        Dim r As New List(Of String)
        ' Null input gives an empty list. CRLF is normalised to LF before splitting, and lines
        ' with either prefix are kept, trimmed, in their original order.
        For Each line As String In (If(workersJson, "")).Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
            If line.StartsWith(ServiceLinePrefix, StringComparison.Ordinal) OrElse line.StartsWith("سيلا AI: ", StringComparison.Ordinal) Then r.Add(line.Trim())
        Next
        Return r
    End Function

    Private Shared Sub Renew(c As SqlConnection, lease As Guid, token As CancellationToken)
        SilaWebAvailability.RequireAvailable()
        token.ThrowIfCancellationRequested()
        ' Extends the lease by two minutes, but only while this token still holds an unexpired
        ' lease and an enabled settings row exists.
        Using cmd = VelratoStoreRepository.Cmd(c, Nothing, "UPDATE sila_web.WorkerLease SET UntilUtc=DATEADD(minute,2,SYSUTCDATETIME()) WHERE Id=1 AND Token=@t AND UntilUtc>SYSUTCDATETIME() AND EXISTS(SELECT 1 FROM sila_web.Settings WHERE Enabled=1)", "@t", lease)
            If cmd.ExecuteNonQuery() <> 1 Then Throw New OperationCanceledException()
        End Using
    End Sub
End Class
