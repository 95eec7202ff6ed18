' Re-costs later stock movements and journals when a document is saved with an earlier date,
' without asking the user. NotifySaved either holds the note in a per-thread DeferScope list until
' the outer commit, or starts a background ScheduleIfLater. ScheduleIfLater checks the feature
' switch and whether later movements exist, then enqueues a service job or queues the document on
' a per-connection local lane that DrainLane feeds to Run. A second, coalescing path writes notes
' into sila_web.DesktopCostReplay inside the caller's transaction and arms a per-database timer.
' That timer later runs FlushRunCore over every noted document, oldest first. Each replay
' (RunOnce) runs in one serializable transaction under the posting lock and either applies the
' plan, refreshes item costs, or records a reminder.
Imports System.Data.SqlClient
Imports System.Globalization
Imports ZaldaTor.Core.Utilities.Services

''' <summary>
''' Saving a backdated stock document can change the weighted-average cost of
''' every later movement of the same items. This service re-costs the affected
''' later movements and journals in one database transaction without asking the
''' accountant. The save only records a note; the replay runs outside the user
''' transaction, through the service queue or a local per-company lane. When the
''' replay cannot be applied, a reminder is recorded for the accountant.
''' </summary>
Public NotInheritable Class SilaBackdatedCostReplay
    ''' <summary>
    ''' Tag written into TblReminder.SourceKind by both notice writers; CompleteTask and
    ''' AddCenterRows filter on it, so reminders of other kinds are never touched here.
    ''' </summary>
    Public Const ReminderKind As String = "BackdatedCostReplay"
    ''' <summary>
    ''' RunWithRetry makes at most this many attempts and repeats one only when it failed with SQL
    ''' error 1205 (deadlock victim).
    ''' </summary>
    Private Const MaxAttempts As Integer = 3

    ' Counters for the enqueue decision, the local executor and the
    ' executor's own result classification. All are additive and carry no
    ' behavior.
    Friend Shared ScheduledQueueCount As Integer
    Friend Shared ScheduledLocalCount As Integer
    Friend Shared ExecutedCount As Integer
    Friend Shared SkippedNoLaterCount As Integer
    Friend Shared AppliedCount As Integer
    Friend Shared NoticeCount As Integer
    ' Run-lane lifecycle diagnostics.
    Friend Shared RunNotedCount As Integer
    Friend Shared RunFlushCount As Integer
    Friend Shared RunExecutedCount As Integer
    Friend Shared RunSkippedCount As Integer
    Friend Shared RunQueuedCount As Integer

    ''' <summary>
    ''' RunPendingSeen ignores a pending-probe hit that arrives within 30000 ms of the last one it
    ''' accepted, so frequent probes arm at most one flush per window.
    ''' </summary>
    Friend Const RunPendingThrottleMilliseconds As Integer = 30000
    ''' <summary>
    ''' Quiet period before a flush: a flush starts once no note has arrived for this long. It also
    ''' sets the timer tick (clamped to 50..1000 ms) and the probe's idle window, which is
    ''' (5000*2)+2000 = 12000 ms at the default value.
    ''' </summary>
    Friend Shared RunQuietMilliseconds As Integer = 5000
    ''' <summary>
    ''' Upper bound measured from the first note of a run: with notes arriving steadily, RunTick
    ''' still flushes 300000 ms after FirstNoteUtc.
    ''' </summary>
    Friend Shared RunMaxMilliseconds As Integer = 300000
    ''' <summary>
    ''' When False, NoteRunWithin writes nothing and leaves the deferred list intact, so every note
    ''' reaches NotifySaved on Commit instead.
    ''' </summary>
    Friend Shared RunCoalescing As Boolean = True

    ''' <summary>
    ''' One RunState per database, keyed by RunKeyOf (server|database). Lanes and the two caches
    ''' below are keyed by the raw connection string instead.
    ''' </summary>
    Private Shared ReadOnly Runs As New System.Collections.Concurrent.ConcurrentDictionary(Of String, RunState)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Per connection string: (time checked, table exists). RunTableReady reuses a True result
    ''' indefinitely and a False result for 60 seconds, so a table created later is picked up within
    ''' a minute.
    ''' </summary>
    Private Shared ReadOnly RunTableCache As New System.Collections.Concurrent.ConcurrentDictionary(Of String, Tuple(Of DateTime, Boolean))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Records databases already armed once by LaneTouched in this process; TryAdd makes the arming
    ''' happen once per key.
    ''' </summary>
    Private Shared ReadOnly RunLaneTouched As New System.Collections.Concurrent.ConcurrentDictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Per connection string: (time read, switch value). SwitchedOn reuses either value for 60
    ''' seconds; ResetSwitchCache empties it.
    ''' </summary>
    Private Shared ReadOnly SwitchCache As New System.Collections.Concurrent.ConcurrentDictionary(Of String, Tuple(Of DateTime, Boolean))(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Debounce state for one database. Armed means a timer-driven flush is still due. Flushing
    ''' counts flushes in progress and is changed with Interlocked. FlushGate keeps FlushRunCore to
    ''' one caller at a time, and the remaining fields are read and written under SyncLock on the
    ''' instance.
    ''' </summary>
    Private NotInheritable Class RunState
        Public ReadOnly FlushGate As New Object()
        Public Armed As Boolean
        Public FirstNoteUtc As DateTime
        Public LastNoteUtc As DateTime
        ''' <summary>
        ''' One-shot timer created lazily by ArmRun or RunPendingSeen and re-aimed with Change; it
        ''' always calls RunTick for this state.
        ''' </summary>
        Public Timer As System.Threading.Timer
        Public Flushing As Integer
        ''' <summary>
        ''' Time of the last probe hit that RunPendingSeen accepted; drives the 30000 ms throttle.
        ''' </summary>
        Public LastPendingUtc As DateTime
    End Class

    ' One local replay queue per company connection.
    Private Shared ReadOnly Lanes As New System.Collections.Concurrent.ConcurrentDictionary(Of String, CompanyLane)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Every member is Shared; the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Local replay queue for one connection string. Queue holds {invoice, sheet, userID}, and
    ''' QueuedKeys holds "sheet:invoice" for the entries still waiting, so a document is queued
    ''' once. Busy is True while a DrainLane task owns the lane. All three are used under SyncLock
    ''' on the lane.
    ''' </summary>
    Private NotInheritable Class CompanyLane
        Public ReadOnly Queue As New Queue(Of Long())
        Public ReadOnly QueuedKeys As New HashSet(Of String)(StringComparer.Ordinal)
        Public Busy As Boolean
    End Class

    ''' <summary>
    ''' Notes a successful save. Inside a deferral scope the note waits for the
    ''' outer commit; otherwise the later-movement check and the scheduling run
    ''' on a background task.
    ''' </summary>
    Public Shared Sub NotifySaved(ByVal connectionString As String,
                                  ByVal invoice As Long,
                                  ByVal sheet As Long,
                                  ByVal userID As Long)
        ' Invalid input is dropped silently; Run applies the same checks but returns a result
        ' instead.
        If String.IsNullOrWhiteSpace(connectionString) OrElse invoice <= 0 OrElse sheet <= 0 Then Exit Sub
        ' _deferred is ThreadStatic, so only a DeferScope opened on this same thread captures the
        ' note; saves on other threads run immediately.
        Dim deferred = _deferred
        If deferred IsNot Nothing Then
            ' Commit replays this tuple through NotifySaved after clearing _deferred, so on that
            ' second pass it takes the background branch below.
            deferred.Add(Tuple.Create(connectionString, invoice, sheet, userID))
            Exit Sub
        End If
        ' Incremented before Task.Run so WaitForLocalIdle sees the work before the task starts.
        ' The Finally decrements it even when ScheduleIfLater throws, keeping the counter from
        ' sticking above zero.
        Threading.Interlocked.Increment(_pendingSchedules)
        System.Threading.Tasks.Task.Run(Sub()
                                            Try
                                                ScheduleIfLater(connectionString, invoice, sheet, userID)
                                            Finally
                                                Threading.Interlocked.Decrement(_pendingSchedules)
                                            End Try
                                        End Sub)
    End Sub

    ''' <summary>
    ''' Nothing outside a scope. Each thread gets its own list, set by the owning DeferScope and
    ''' cleared by its Commit or Dispose.
    ''' </summary>
    <ThreadStatic>
    Private Shared _deferred As List(Of Tuple(Of String, Long, Long, Long))
    ''' <summary>
    ''' Process-wide count of NotifySaved background tasks not yet finished, across all connections;
    ''' read by WaitForLocalIdle.
    ''' </summary>
    Private Shared _pendingSchedules As Integer

    ''' <summary>
    ''' Batch imports call the normal save services for many documents in one
    ''' outer transaction. Their notifications wait until the outer owner
    ''' commits, then run detached.
    ''' </summary>
    Public Shared Function DeferUntilCommit() As DeferScope
        Return New DeferScope()
    End Function

    ''' <summary>
    ''' Per-thread deferral of save notes. The first scope opened on a thread creates the list and
    ''' becomes its owner. Scopes opened while a list already exists are non-owners, and their
    ''' NoteRun, Commit and Dispose do nothing, so only the outermost scope decides. Expected order:
    ''' open, optionally NoteRun inside the outer transaction, Commit after the outer transaction
    ''' commits, then Dispose.
    ''' </summary>
    Public NotInheritable Class DeferScope
        Implements IDisposable

        Private ReadOnly _owner As Boolean
        Private _committed As Boolean
        ''' <summary>
        ''' Number of rows NoteRun wrote into the coalescing table; Commit arms a flush only when it
        ''' is above zero.
        ''' </summary>
        Private _runNoted As Integer
        ''' <summary>
        ''' Connection string of the latest NoteRun call; Commit arms the flush for this database
        ''' only.
        ''' </summary>
        Private _runConnection As String

        Friend Sub New()
            If _deferred Is Nothing Then
                _deferred = New List(Of Tuple(Of String, Long, Long, Long))()
                _owner = True
            End If
        End Sub

        ''' <summary>
        ''' Runs inside the caller's still-open transaction, so the coalescing rows commit or roll
        ''' back with the saved documents. Rows handled here are removed from the list, so Commit
        ''' does not also schedule them through NotifySaved.
        ''' </summary>
        Public Sub NoteRun(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal connectionString As String)
            If Not _owner OrElse _committed OrElse _deferred Is Nothing OrElse _deferred.Count = 0 Then Exit Sub
            _runConnection = connectionString
            _runNoted += NoteRunWithin(con, tx, connectionString, _deferred)
        End Sub

        ''' <summary>
        ''' Call after the outer transaction has committed. Notes still in the list then run
        ''' detached, and rows noted earlier are flushed by the armed timer.
        ''' </summary>
        Public Sub Commit()
            If Not _owner OrElse _committed Then Exit Sub
            _committed = True
            Dim rows = _deferred
            ' Cleared before the loop so each NotifySaved call below sees no deferral and starts
            ' its background task rather than re-adding the row to this list.
            _deferred = Nothing
            If _runNoted > 0 Then ArmRun(_runConnection)
            If rows Is Nothing Then Exit Sub
            For Each row In rows
                NotifySaved(row.Item1, row.Item2, row.Item3, row.Item4)
            Next
        End Sub

        ''' <summary>
        ''' An uncommitted owner throws the pending notes away. Rows already written by NoteRun
        ''' belong to the outer transaction and vanish only if that transaction rolls back.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If _owner AndAlso Not _committed Then _deferred = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Opens its own connection with no transaction, for the background check in ScheduleIfLater.
    ''' </summary>
    Private Shared Function HasLaterMovements(ByVal connectionString As String, ByVal invoice As Long, ByVal sheet As Long) As Boolean
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return HasLaterMovementsWithin(con, Nothing, invoice, sheet)
        End Using
    End Function

    Private Shared Function HasLaterMovementsWithin(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long) As Boolean
        ' A document with no later document in the calendar has nothing to
        ' re-cost; otherwise look for later movements of the saved document's
        ' items in other documents.
        Dim table = Query(con, tx, LaterMovementsSql, "@i", invoice, "@s", sheet)
        ' True only for exactly one row holding 1. The batch yields 0 when the document is missing
        ' or nothing qualifies, which gives False.
        Return table.Rows.Count = 1 AndAlso Convert.ToInt32(table.Rows(0)(0), CultureInfo.InvariantCulture) = 1
    End Function

    Private Const LaterMovementsSql As String =
        "DECLARE @d datetime=(SELECT TOP(1) DocumentDate FROM dbo.TblFatora " &
        "WHERE FatoraID=@i AND DocumentType=@s);" &
        "IF @d IS NULL SELECT CAST(0 AS int) AS Found " &
        "ELSE BEGIN SET @d=CONVERT(date,@d); " &
        "IF NOT EXISTS(SELECT 1 FROM dbo.TblFatora WHERE DocumentDate>@d AND ISNULL(Del,0)=0 AND ISNULL(DocumentWait,1)<>1) " &
        "SELECT CAST(0 AS int) AS Found " &
        " ELSE SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h2 " &
        "  JOIN dbo.TblFatora f2 ON f2.FatoraID=h2.FatoraID AND f2.DocumentType=h2.DocumentType " &
        "  JOIN dbo.TblSheet s2 ON s2.SheetID=f2.DocumentType " &
        "  WHERE (h2.FatoraID<>@i OR h2.DocumentType<>@s) AND f2.DocumentDate>@d AND ISNULL(f2.Del,0)=0 AND ISNULL(f2.DocumentWait,1)<>1 " &
        "  AND ISNULL(s2.StopFatoraHaraka,0)<>1 AND s2.DocumentType NOT IN(5,13,17,18) " &
        "  AND h2.ItemID IN(SELECT ItemID FROM dbo.TblFatoraHaraka WHERE FatoraID=@i AND DocumentType=@s)) " &
        "THEN 1 ELSE 0 END AS Found END"

    ''' <summary>
    ''' Checks that sila_web.DesktopCostReplay exists, using the caller's connection and
    ''' transaction; see RunTableCache for how long each answer is reused.
    ''' </summary>
    Private Shared Function RunTableReady(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal connectionString As String) As Boolean
        Dim cached As Tuple(Of DateTime, Boolean) = Nothing
        If RunTableCache.TryGetValue(connectionString, cached) AndAlso (cached.Item2 OrElse (DateTime.UtcNow - cached.Item1).TotalSeconds < 60.0) Then Return cached.Item2
        Dim ready = Convert.ToInt32(Query(con, tx,
            "SELECT CASE WHEN OBJECT_ID(N'sila_web.DesktopCostReplay',N'U') IS NULL THEN 0 ELSE 1 END AS Ready").Rows(0)(0), CultureInfo.InvariantCulture) = 1
        RunTableCache(connectionString) = Tuple.Create(DateTime.UtcNow, ready)
        Return ready
    End Function

    ''' <summary>
    ''' Moves deferred notes that have later movements into the coalescing table and returns how
    ''' many were written. Any exception is logged, and the notes not yet visited stay in the list
    ''' for Commit to hand to NotifySaved.
    ''' </summary>
    Private Shared Function NoteRunWithin(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal connectionString As String, ByVal deferred As List(Of Tuple(Of String, Long, Long, Long))) As Integer
        Dim noted As Integer
        Try
            ' Returns 0 without touching the list when coalescing is off, the switch is off, or
            ' the table is missing; every note then goes through the normal path on Commit.
            If Not RunCoalescing OrElse String.IsNullOrWhiteSpace(connectionString) OrElse Not SwitchedOn(connectionString) Then Return 0
            If Not RunTableReady(con, tx, connectionString) Then Return 0
            ' Walks backwards so RemoveAt(index) never shifts an entry that has not been visited
            ' yet.
            For index = deferred.Count - 1 To 0 Step -1
                Dim row = deferred(index)
                If HasLaterMovementsWithin(con, tx, row.Item2, row.Item3) Then
                    ' The NOT EXISTS under UPDLOCK,HOLDLOCK keeps one row per SheetID and
                    ' DocumentID even when two transactions note the same document at once. An
                    ' existing row keeps its original UserNo.
                    Execute(con, tx,
                            "INSERT sila_web.DesktopCostReplay(SheetID,DocumentID,UserNo) SELECT @s,@d,@u " &
                            "WHERE NOT EXISTS(SELECT 1 FROM sila_web.DesktopCostReplay WITH(UPDLOCK,HOLDLOCK) WHERE SheetID=@s AND DocumentID=@d)",
                            "@s", row.Item3, "@d", row.Item2, "@u", row.Item4)
                    noted += 1
                    Threading.Interlocked.Increment(RunNotedCount)
                Else
                    Threading.Interlocked.Increment(SkippedNoLaterCount)
                End If
                ' A note is removed whether it was written or skipped; a note without later
                ' movements needs no replay at all.
                deferred.RemoveAt(index)
            Next
        Catch ex As Exception
            Trace.WriteLine("BACKDATED_COST_REPLAY_RUN_NOTE_FAIL " & ex.GetType().Name)
        End Try
        Return noted
    End Function

    ''' <summary>
    ''' Arms a flush the first time a database is touched in this process, so rows left in the
    ''' coalescing table get processed; later touches do nothing.
    ''' </summary>
    Friend Shared Sub LaneTouched(ByVal connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub
        If RunLaneTouched.TryAdd(RunKeyOf(connectionString), True) Then ArmRun(connectionString)
    End Sub

    ''' <summary>
    ''' Returns a batch fragment, starting with ";", meant to be appended to another query. It
    ''' yields a row when some noted entry is older than idleMs. The probe is skipped entirely when
    ''' the table does not exist, in which case no second result set appears. idleMs is clamped to
    ''' 0..86400000 ms.
    ''' </summary>
    Friend Shared Function RunPendingProbeSql() As String
        Dim idleMs = System.Math.Max(0L, System.Math.Min(86400000L, (RunQuietMilliseconds * 2L) + 2000L))
        Return "; IF OBJECT_ID(N'sila_web.DesktopCostReplay',N'U') IS NOT NULL " &
               "EXEC sys.sp_executesql N'SELECT TOP(1) 1 AS Pending FROM sila_web.DesktopCostReplay WITH(NOLOCK) " &
                "WHERE NotedUtc<DATEADD(millisecond,-" & idleMs.ToString(CultureInfo.InvariantCulture) & ",SYSUTCDATETIME())'"
    End Function

    ''' <summary>
    ''' Runs the caller's SQL and the pending probe in one round trip. Table 0 is the caller's
    ''' result. The probe's result is read as table 1, which assumes the caller's SQL returns a
    ''' single result set.
    ''' </summary>
    Friend Shared Function FillWithRunProbe(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
                                            ByVal sql As String, ByRef pending As Boolean) As DataTable
        Dim ds As New DataSet()
        Using cmd As New SqlCommand(sql & RunPendingProbeSql(), c, tx), da As New SqlDataAdapter(cmd)
            da.Fill(ds)
        End Using
        pending = ds.Tables.Count > 1 AndAlso ds.Tables(1).Rows.Count > 0
        Return If(ds.Tables.Count > 0, ds.Tables(0), New DataTable())
    End Function

    ''' <summary>
    ''' Reacts to a probe hit by arming a flush for stale rows. It skips when a flush is already due
    ''' or running, or when the throttle window has not passed.
    ''' </summary>
    Friend Shared Sub RunPendingSeen(ByVal connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub
        Dim state = Runs.GetOrAdd(RunKeyOf(connectionString), Function(key) New RunState())
        SyncLock state
            If state.Armed OrElse Threading.Volatile.Read(state.Flushing) > 0 Then Exit Sub
            Dim nowUtc = DateTime.UtcNow
            If (nowUtc - state.LastPendingUtc).TotalMilliseconds < RunPendingThrottleMilliseconds Then Exit Sub
            state.LastPendingUtc = nowUtc
            state.Armed = True
            state.FirstNoteUtc = nowUtc
            ' Backdates LastNoteUtc by the quiet period so the first tick already counts as quiet.
            ' For example, with quiet 5000 ms, LastNoteUtc is now-5000, and the tick 50 ms later
            ' sees 5050 >= 5000 and flushes.
            state.LastNoteUtc = nowUtc.AddMilliseconds(-CDbl(RunQuietMilliseconds))
            If state.Timer Is Nothing Then state.Timer = New Threading.Timer(Sub(ignored) RunTick(connectionString, state), Nothing, Threading.Timeout.Infinite, Threading.Timeout.Infinite)
            ' Fires in 50 ms instead of the normal tick, so the stale rows are flushed almost at
            ' once.
            state.Timer.Change(50, Threading.Timeout.Infinite)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Normalizes a connection string to "SERVER|DATABASE", so strings that differ in other
    ''' keywords, case or surrounding spaces share one RunState. A string the builder cannot parse
    ''' is used unchanged as the key.
    ''' </summary>
    Private Shared Function RunKeyOf(ByVal connectionString As String) As String
        Try
            Dim b As New SqlConnectionStringBuilder(connectionString)
            Return b.DataSource.Trim().ToUpperInvariant() & "|" & b.InitialCatalog.Trim().ToUpperInvariant()
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is KeyNotFoundException
            Return connectionString
        End Try
    End Function

    ''' <summary>
    ''' Debounces flushes. Every call pushes LastNoteUtc to now and re-aims the timer, but
    ''' FirstNoteUtc is set only when the state was not already armed, so the RunMaxMilliseconds cap
    ''' counts from the first note of the run.
    ''' </summary>
    Private Shared Sub ArmRun(ByVal connectionString As String)
        If String.IsNullOrWhiteSpace(connectionString) Then Exit Sub
        Dim state = Runs.GetOrAdd(RunKeyOf(connectionString), Function(key) New RunState())
        SyncLock state
            Dim nowUtc = DateTime.UtcNow
            state.LastNoteUtc = nowUtc
            If Not state.Armed Then
                state.Armed = True
                state.FirstNoteUtc = nowUtc
            End If
            ' The timer is created once per RunState and is one-shot (period Infinite); later arms
            ' reuse it through Change.
            If state.Timer Is Nothing Then state.Timer = New Threading.Timer(Sub(ignored) RunTick(connectionString, state), Nothing, Threading.Timeout.Infinite, Threading.Timeout.Infinite)
            state.Timer.Change(RunTickMilliseconds(), Threading.Timeout.Infinite)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Tick interval clamped to 50..1000 ms: the default 5000 gives 1000, so quietness is checked
    ''' about once a second; a value of 20 gives 50.
    ''' </summary>
    Private Shared Function RunTickMilliseconds() As Integer
        Return System.Math.Max(50, System.Math.Min(1000, RunQuietMilliseconds))
    End Function

    ''' <summary>
    ''' Timer callback. The flush decision is made under the state lock, and the flush itself runs
    ''' on a pool thread outside the lock, so ArmRun is not blocked while documents are replayed.
    ''' </summary>
    Private Shared Sub RunTick(ByVal connectionString As String, ByVal state As RunState)
        Dim flush As Boolean
        SyncLock state
            If Not state.Armed Then Exit Sub
            Dim nowUtc = DateTime.UtcNow
            ' Example with quiet 5000: notes arrive at t=0 and t=3000, so the tick at t=8000 sees
            ' 5000 ms since the last note and flushes. If notes keep arriving, the second test
            ' forces a flush at t=300000.
            flush = (nowUtc - state.LastNoteUtc).TotalMilliseconds >= RunQuietMilliseconds OrElse (nowUtc - state.FirstNoteUtc).TotalMilliseconds >= RunMaxMilliseconds
            If flush Then
                state.Armed = False
                ' Flushing rises under the same lock that clears Armed, so WaitForRunIdle never
                ' sees both Armed False and Flushing 0 before this flush has finished.
                Threading.Interlocked.Increment(state.Flushing)
            Else
                ' Not quiet yet, so the one-shot timer is re-aimed for the next check.
                state.Timer.Change(RunTickMilliseconds(), Threading.Timeout.Infinite)
            End If
        End SyncLock
        ' Exceptions are only logged, and the Finally always releases the Flushing count taken
        ' above.
        If flush Then System.Threading.Tasks.Task.Run(Sub()
                                                           Try
                                                               FlushRunCore(connectionString, state)
                                                           Catch ex As Exception
                                                               Trace.WriteLine("BACKDATED_COST_REPLAY_RUN_FLUSH_FAIL " & ex.GetType().Name & ": " & ex.Message)
                                                           Finally
                                                               Threading.Interlocked.Decrement(state.Flushing)
                                                           End Try
                                                       End Sub)
    End Sub

    ''' <summary>
    ''' Flushes synchronously on the caller's thread and returns the number of noted rows processed.
    ''' Clearing Armed makes a tick that is already scheduled return without flushing; FlushGate
    ''' keeps this call from overlapping a timer flush.
    ''' </summary>
    Friend Shared Function FlushRunNow(ByVal connectionString As String) As Integer
        Dim state = Runs.GetOrAdd(RunKeyOf(connectionString), Function(key) New RunState())
        SyncLock state
            state.Armed = False
            Threading.Interlocked.Increment(state.Flushing)
        End SyncLock
        Try
            Return FlushRunCore(connectionString, state)
        Finally
            Threading.Interlocked.Decrement(state.Flushing)
        End Try
    End Function

    ''' <summary>
    ''' One row of the coalescing table. Found is False when the document no longer exists in
    ''' TblFatora, and Items holds the document's positive ItemIDs, one per item.
    ''' </summary>
    Private NotInheritable Class RunDocument
        Public Sheet As Long
        Public Invoice As Long
        Public UserNo As Long
        Public Found As Boolean
        Public ReadOnly Items As New List(Of Long)()
    End Class

    ''' <summary>
    ''' Polls every 50 ms until this database has no flush due or running, then gives the remaining
    ''' time, at least 1 ms, to WaitForLocalIdle and returns its answer. With a 10000 ms timeout and
    ''' the run idle after 3000 ms, the local wait gets about 7000 ms. With no RunState at all, it
    ''' goes straight to the local wait.
    ''' </summary>
    Friend Shared Function WaitForRunIdle(ByVal connectionString As String, ByVal timeoutMilliseconds As Integer) As Boolean
        Dim watch = Stopwatch.StartNew()
        Dim state As RunState = Nothing
        While watch.ElapsedMilliseconds < timeoutMilliseconds
            If Not Runs.TryGetValue(RunKeyOf(connectionString), state) Then Exit While
            SyncLock state
                If Not state.Armed AndAlso Threading.Volatile.Read(state.Flushing) = 0 Then Exit While
            End SyncLock
            Threading.Thread.Sleep(50)
        End While
        Return WaitForLocalIdle(connectionString, CInt(Math.Max(1L, timeoutMilliseconds - watch.ElapsedMilliseconds)))
    End Function

    ''' <summary>
    ''' Reads every noted row with its items, on its own connection and without a transaction. It
    ''' returns an empty list when the table does not exist.
    ''' </summary>
    Private Shared Function ReadRunDocuments(ByVal connectionString As String) As List(Of RunDocument)
        Dim result As New List(Of RunDocument)()
        Using con As New SqlConnection(connectionString)
            con.Open()
            If Convert.ToInt32(Query(con, Nothing,
                "SELECT CASE WHEN OBJECT_ID(N'sila_web.DesktopCostReplay',N'U') IS NULL THEN 0 ELSE 1 END AS Ready").Rows(0)(0), CultureInfo.InvariantCulture) <> 1 Then Return result
            ' Order: documents that still exist first, by date, then by first movement IDNumber,
            ' then by key; missing documents last. FlushRunCore's skip rule depends on
            ' earlier-dated documents being replayed before later ones.
            Dim raw = Query(con, Nothing,
                "SELECT r.SheetID,r.DocumentID,r.UserNo,CASE WHEN f.FatoraID IS NULL THEN 0 ELSE 1 END AS Found " &
                "FROM sila_web.DesktopCostReplay r LEFT JOIN dbo.TblFatora f ON f.FatoraID=r.DocumentID AND f.DocumentType=r.SheetID " &
                "OUTER APPLY(SELECT MIN(h.IDNumber) AS FirstMovement FROM dbo.TblFatoraHaraka h WHERE h.FatoraID=r.DocumentID AND h.DocumentType=r.SheetID) m " &
                "ORDER BY CASE WHEN f.FatoraID IS NULL THEN 1 ELSE 0 END,f.DocumentDate,m.FirstMovement,r.SheetID,r.DocumentID")
            Dim byKey As New Dictionary(Of String, RunDocument)(StringComparer.Ordinal)
            For Each row As DataRow In raw.Rows
                Dim document As New RunDocument() With {
                    .Sheet = Convert.ToInt64(row("SheetID"), CultureInfo.InvariantCulture),
                    .Invoice = Convert.ToInt64(row("DocumentID"), CultureInfo.InvariantCulture),
                    .UserNo = Convert.ToInt64(row("UserNo"), CultureInfo.InvariantCulture),
                    .Found = Convert.ToInt32(row("Found"), CultureInfo.InvariantCulture) = 1
                }
                result.Add(document)
                ' Key "sheet:invoice", the same shape ScheduleLocal uses, for matching the
                ' movement rows read next.
                byKey(document.Sheet.ToString(CultureInfo.InvariantCulture) & ":" & document.Invoice.ToString(CultureInfo.InvariantCulture)) = document
            Next
            If result.Count = 0 Then Return result
            ' Movements are read in a separate query. A row noted between the two reads has no
            ' RunDocument, so its movements fail TryGetValue and are ignored; that row itself is
            ' read by a later flush.
            Dim movements = Query(con, Nothing,
                "SELECT DISTINCT h.DocumentType,h.FatoraID,h.ItemID FROM dbo.TblFatoraHaraka h JOIN sila_web.DesktopCostReplay r " &
                "ON r.DocumentID=h.FatoraID AND r.SheetID=h.DocumentType WHERE h.ItemID>0")
            For Each row As DataRow In movements.Rows
                Dim document As RunDocument = Nothing
                If byKey.TryGetValue(Convert.ToInt64(row("DocumentType"), CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture) & ":" & Convert.ToInt64(row("FatoraID"), CultureInfo.InvariantCulture).ToString(CultureInfo.InvariantCulture), document) Then
                    document.Items.Add(Convert.ToInt64(row("ItemID"), CultureInfo.InvariantCulture))
                End If
            Next
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Deletes the noted row on its own connection, so the delete is committed at once, independent
    ''' of any replay transaction.
    ''' </summary>
    Private Shared Sub ForgetRunDocument(ByVal connectionString As String, ByVal document As RunDocument)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Execute(con, Nothing, "DELETE sila_web.DesktopCostReplay WHERE SheetID=@s AND DocumentID=@d", "@s", document.Sheet, "@d", document.Invoice)
        End Using
    End Sub

    ''' <summary>Replays the noted documents in order outside the save
    ''' transaction. A document whose items were all re-costed by an earlier
    ''' replay in the same flush only gets its item costs refreshed.</summary>
    Private Shared Function FlushRunCore(ByVal connectionString As String, ByVal state As RunState) As Integer
        Dim flushed As Integer
        ' Holds FlushGate for the whole flush, so a timer flush and FlushRunNow never replay the
        ' same database's rows at the same time.
        SyncLock state.FlushGate
            Dim documents = ReadRunDocuments(connectionString)
            If documents.Count = 0 Then Return 0
            Threading.Interlocked.Increment(RunFlushCount)
            Dim serviceOwnsRechain As Boolean
            Try
                ' Decided once per flush. If the check throws, the flush replays locally.
                serviceOwnsRechain = VelratoServiceJobClient.ShouldUseService(connectionString, "stock.cost.backdated")
            Catch
                serviceOwnsRechain = False
            End Try
            ' affectedItems collects the items of documents this flush actually re-costed.
            ' refreshCostByItem maps an item to the user whose cost mode its refresh uses, and a
            ' later document overwrites an earlier user for the same item.
            Dim affectedItems As New HashSet(Of Long)()
            Dim refreshCostByItem As New Dictionary(Of Long, Long)()
            For Each document In documents
                Try
                    If serviceOwnsRechain Then
                        ' With the service in charge, each document goes back through
                        ' ScheduleIfLater, which re-checks the switch and later movements before
                        ' enqueuing.
                        ScheduleIfLater(connectionString, document.Invoice, document.Sheet, document.UserNo)
                        Threading.Interlocked.Increment(RunQueuedCount)
                    ElseIf document.Found AndAlso document.Items.Count > 0 AndAlso
                           document.Items.All(Function(item) affectedItems.Contains(item)) Then
                        For Each item In document.Items
                            refreshCostByItem(item) = document.UserNo
                        Next
                        Threading.Interlocked.Increment(RunSkippedCount)
                    Else
                        Dim outcome = Run(connectionString, document.Invoice, document.Sheet, document.UserNo)
                        Threading.Interlocked.Increment(RunExecutedCount)
                        ' Only a real replay marks its items. A notice or any skip flag does not.
                        ' A replay that found no cost differences returns Success with no flags,
                        ' so its items count as covered too.
                        If outcome IsNot Nothing AndAlso outcome.Success AndAlso Not outcome.RecordedNotice AndAlso
                           Not outcome.SkippedNoLaterMovements AndAlso
                           Not outcome.SkippedNotStockDocument AndAlso Not outcome.SkippedDocumentMissing Then
                            For Each item In document.Items
                                affectedItems.Add(item)
                            Next
                        End If
                    End If
                Catch ex As Exception
                    Trace.WriteLine("BACKDATED_COST_REPLAY_RUN_DOCUMENT_FAIL " & ex.GetType().Name & ": " & ex.Message)
                End Try
                ' The row is deleted after each document whatever the outcome, including an
                ' exception, so a failing document is not retried by later flushes.
                ForgetRunDocument(connectionString, document)
                flushed += 1
            Next
            ' Items from skipped documents are refreshed once, after all replays, so they see the
            ' final costs.
            If refreshCostByItem.Count > 0 Then
                Try
                    RefreshRunItems(connectionString, refreshCostByItem)
                Catch ex As Exception
                    Trace.WriteLine("BACKDATED_COST_REPLAY_RUN_REFRESH_FAIL " & ex.GetType().Name & ": " & ex.Message)
                End Try
            End If
        End SyncLock
        Return flushed
    End Function

    ''' <summary>
    ''' Refreshes all items in one serializable transaction, so a single failing item rolls back
    ''' every refresh. A deadlock (1205) is retried up to three attempts; any other error, or a
    ''' third deadlock, propagates to FlushRunCore, which logs it.
    ''' </summary>
    Private Shared Sub RefreshRunItems(ByVal connectionString As String, ByVal items As Dictionary(Of Long, Long))
        For attempt = 1 To 3
            Try
                Using con As New SqlConnection(connectionString)
                    con.Open()
                    Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                        Try
                            ' Takes the same posting lock RunOnce takes, before any read.
                            SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
                            ' Read each user's cost mode once and refresh the
                            ' items in a fixed order.
                            Dim modeByCost As New Dictionary(Of Long, Boolean)()
                            For Each entry In items.OrderBy(Function(item) item.Key)
                                Dim lastPurchase As Boolean
                                ' Each distinct user's cost mode is read once per attempt and
                                ' cached in modeByCost.
                                If Not modeByCost.TryGetValue(entry.Value, lastPurchase) Then
                                    lastPurchase = ReadReplayCostModeWithin(con, tx, entry.Value)
                                    modeByCost(entry.Value) = lastPurchase
                                End If
                                Dim refresh = SilaItemCostService.RefreshItem(con, tx, entry.Key, lastPurchase)
                                If Not refresh.Success Then Throw New InvalidOperationException(refresh.ErrorMessage)
                            Next
                            tx.Commit()
                            Exit Sub
                        Catch ex As Exception
                            Try
                                tx.Rollback()
                            Catch
                            End Try
                            Throw
                        End Try
                    End Using
                End Using
            Catch ex As Exception When SqlErrorNumber(ex) = 1205 AndAlso attempt < 3
                ' Backoff of 100*attempt ms plus 0..63 ms of jitter taken from TickCount: 100..163
                ' ms after the first deadlock, 200..263 ms after the second.
                Threading.Thread.Sleep(100 * attempt + (Environment.TickCount And 63))
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Feature switch for "stock.cost.backdated", cached for 60 seconds per raw connection string.
    ''' An exception from KindEnabled propagates and nothing is cached.
    ''' </summary>
    Friend Shared Function SwitchedOn(ByVal connectionString As String) As Boolean
        Dim cached As Tuple(Of DateTime, Boolean) = Nothing
        If SwitchCache.TryGetValue(connectionString, cached) AndAlso (DateTime.UtcNow - cached.Item1).TotalSeconds < 60.0 Then Return cached.Item2
        Dim enabled = VelratoServiceJobRepository.KindEnabled(connectionString, "stock.cost.backdated")
        SwitchCache(connectionString) = Tuple.Create(DateTime.UtcNow, enabled)
        Return enabled
    End Function

    Friend Shared Sub ResetSwitchCache()
        SwitchCache.Clear()
    End Sub

#Region "collect later leaves; schedule them outside the caller transaction"

    ''' <summary>
    ''' Runs on a background task after a save. If reading the switch fails, nothing is scheduled.
    ''' If the later-movement check fails, scheduling goes ahead, and RunOnce repeats the check
    ''' inside its own transaction. It then chooses between the service queue and the local lane.
    ''' </summary>
    Private Shared Sub ScheduleIfLater(ByVal connectionString As String,
                                       ByVal invoice As Long,
                                       ByVal sheet As Long,
                                       ByVal userID As Long)
        Try
            If Not SwitchedOn(connectionString) Then Exit Sub
        Catch
            Exit Sub
        End Try
        Try
            If Not HasLaterMovements(connectionString, invoice, sheet) Then
                Threading.Interlocked.Increment(SkippedNoLaterCount)
                Exit Sub
            End If
        Catch
        End Try
        Try
            If VelratoServiceJobClient.ShouldUseService(connectionString, "stock.cost.backdated") Then
                ' The job key "doc:sheet:invoice" names the document. Only a result above zero
                ' counts as queued.
                If VelratoServiceJobRepository.Enqueue(connectionString,
                                                    "stock.cost.backdated",
                                                    "doc:" & sheet.ToString(CultureInfo.InvariantCulture) & ":" & invoice.ToString(CultureInfo.InvariantCulture),
                                                    Nothing, 2, userID, Environment.MachineName) > 0 Then
                    Threading.Interlocked.Increment(ScheduledQueueCount)
                ElseIf VelratoServiceJobRepository.IsWorkerAlive(connectionString, 180) Then
                    RecordNoticeBestEffort(connectionString, invoice, sheet, userID,
                        "تعذر إدراج مهمة إعادة تكلفة الحركات اللاحقة في طابور الخدمة. راجع خدمة سيلا ثم أعد حفظ المستند.")
                Else
                    ' With no live worker the replay still runs locally.
                    ScheduleLocal(connectionString, invoice, sheet, userID)
                End If
            Else
                ScheduleLocal(connectionString, invoice, sheet, userID)
            End If
        Catch ex As Exception
            Trace.WriteLine("BACKDATED_COST_REPLAY_SCHEDULE_FAIL " & ex.GetType().Name)
            RecordNoticeBestEffort(connectionString, invoice, sheet, userID,
                "تعذرت جدولة إعادة تكلفة الحركات اللاحقة. راجع خدمة سيلا ثم أعد حفظ المستند.")
        End Try
    End Sub

    ''' <summary>
    ''' Never throws: a failed write or an absent reminder table only produces a trace line.
    ''' </summary>
    Private Shared Sub RecordNoticeBestEffort(ByVal connectionString As String, ByVal invoice As Long,
                                              ByVal sheet As Long, ByVal userID As Long,
                                              ByVal reason As String)
        Try
            If RecordNoticeOnOwnTransaction(connectionString, invoice, sheet, userID, reason) Then
                Threading.Interlocked.Increment(NoticeCount)
            Else
                Trace.WriteLine("BACKDATED_COST_REPLAY_NOTICE_UNAVAILABLE")
            End If
        Catch ex As Exception
            Trace.WriteLine("BACKDATED_COST_REPLAY_NOTICE_FAIL " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the document to this connection's lane, dropping it when the same sheet:invoice is
    ''' still waiting. Only the call that finds the lane idle starts DrainLane, so each lane has at
    ''' most one drain task. ScheduledLocalCount is counted even for a dropped duplicate.
    ''' </summary>
    Private Shared Sub ScheduleLocal(ByVal connectionString As String,
                                     ByVal invoice As Long,
                                     ByVal sheet As Long,
                                     ByVal userID As Long)
        Dim lane = Lanes.GetOrAdd(connectionString, Function(key) New CompanyLane())
        Dim startNow As Boolean
        SyncLock lane
            Dim key = sheet.ToString(CultureInfo.InvariantCulture) & ":" & invoice.ToString(CultureInfo.InvariantCulture)
            If lane.QueuedKeys.Add(key) Then lane.Queue.Enqueue(New Long() {invoice, sheet, userID})
            startNow = Not lane.Busy
            lane.Busy = True
        End SyncLock
        Threading.Interlocked.Increment(ScheduledLocalCount)
        If startNow Then System.Threading.Tasks.Task.Run(Sub() DrainLane(connectionString, lane))
    End Sub

    ''' <summary>
    ''' Runs queued jobs one at a time in FIFO order. Busy is cleared under the same lock that sees
    ''' the empty queue, so a concurrent ScheduleLocal either lands its job before this check or
    ''' starts a new drain.
    ''' </summary>
    Private Shared Sub DrainLane(ByVal connectionString As String, ByVal lane As CompanyLane)
        Do
            Dim job As Long() = Nothing
            SyncLock lane
                If lane.Queue.Count = 0 Then
                    lane.Busy = False
                    Exit Do
                End If
                job = lane.Queue.Dequeue()
                ' The key is released on dequeue, so the same document saved again while its
                ' replay runs is queued once more and replayed after it.
                lane.QueuedKeys.Remove(job(1).ToString(CultureInfo.InvariantCulture) & ":" & job(0).ToString(CultureInfo.InvariantCulture))
            End SyncLock
            Try
                ' RunOnce already turns most errors into a result; this catch keeps the loop
                ' draining if anything escapes.
                Run(connectionString, job(0), job(1), job(2))
            Catch ex As Exception
                Trace.WriteLine("BACKDATED_COST_REPLAY_LOCAL_FAIL " & ex.GetType().Name & ": " & ex.Message)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Waits for scheduled saves to enqueue their work and for the local lane
    ''' to empty. The timeout is a guard for a stalled recalculation, not a
    ''' fixed sleep.
    ''' </summary>
    Friend Shared Function WaitForLocalIdle(ByVal connectionString As String, ByVal timeoutMilliseconds As Integer) As Boolean
        Dim watch = Stopwatch.StartNew()
        While Threading.Volatile.Read(_pendingSchedules) > 0 AndAlso watch.ElapsedMilliseconds < timeoutMilliseconds
            Threading.Thread.Sleep(20)
        End While
        Dim lane As CompanyLane = Nothing
        If Not Lanes.TryGetValue(connectionString, lane) Then Return Threading.Volatile.Read(_pendingSchedules) = 0
        While watch.ElapsedMilliseconds < timeoutMilliseconds
            SyncLock lane
                If Not lane.Busy AndAlso lane.Queue.Count = 0 Then Return True
            End SyncLock
            Threading.Thread.Sleep(50)
        End While
        SyncLock lane
            Return Not lane.Busy AndAlso lane.Queue.Count = 0
        End SyncLock
    End Function

#End Region

    ''' <summary>
    ''' Public entry for one document. Bad arguments give Success with SkippedDocumentMissing rather
    ''' than an exception, so callers treat them as nothing to do.
    ''' </summary>
    Public Shared Function Run(ByVal connectionString As String,
                               ByVal invoice As Long,
                               ByVal sheet As Long,
                               ByVal userID As Long) As VelratoBackdatedCostReplayResult
        If String.IsNullOrWhiteSpace(connectionString) OrElse invoice <= 0 OrElse sheet <= 0 Then
            Return New VelratoBackdatedCostReplayResult() With {
                .Success = True,
                .SkippedDocumentMissing = True,
                .ResultText = "بيانات مستند غير صحيحة؛ لم يُعد شيء."
            }
        End If
        Return RunWithRetry(connectionString, invoice, sheet, userID, False)
    End Function

    ''' <summary>
    ''' Same planning as Run, but the transaction is always rolled back and no reminder or counter
    ''' is written.
    ''' </summary>
    Public Shared Function Preview(ByVal connectionString As String,
                                   ByVal invoice As Long,
                                   ByVal sheet As Long,
                                   ByVal userID As Long) As VelratoBackdatedCostReplayResult
        If String.IsNullOrWhiteSpace(connectionString) OrElse invoice <= 0 OrElse sheet <= 0 Then
            Return New VelratoBackdatedCostReplayResult() With {
                .Success = True,
                .PreviewOnly = True,
                .SkippedDocumentMissing = True,
                .ResultText = "بيانات مستند غير صحيحة."
            }
        End If
        Return RunWithRetry(connectionString, invoice, sheet, userID, True)
    End Function

    ''' <summary>
    ''' Retries an attempt only when it failed with SQL error 1205 and attempts remain. Any success,
    ''' and any other failure, is returned at once.
    ''' </summary>
    Private Shared Function RunWithRetry(ByVal connectionString As String,
                                         ByVal invoice As Long,
                                         ByVal sheet As Long,
                                         ByVal userID As Long,
                                         ByVal previewOnly As Boolean) As VelratoBackdatedCostReplayResult
        For attempt = 1 To MaxAttempts
            Dim result = RunOnce(connectionString, invoice, sheet, userID, previewOnly)
            If result.Success OrElse result.SqlErrorNumber <> 1205 OrElse attempt = MaxAttempts Then Return result
            Threading.Thread.Sleep(100 * attempt + (Environment.TickCount And 63))
        Next
        Return New VelratoBackdatedCostReplayResult() With {.ResultText = "لم تكتمل إعادة التكلفة بعد المحاولات."}
    End Function

    ''' <summary>
    ''' Replays one document in a single serializable transaction. In order: posting lock, then the
    ''' document checks, then the later-movement recheck, then the cost mode and plan. The outcome
    ''' is a rollback for a skip or preview, an item-cost refresh, a committed reminder, or the
    ''' applied plan. Any exception rolls back, and a reminder may then be written on a separate
    ''' transaction.
    ''' </summary>
    Private Shared Function RunOnce(ByVal connectionString As String,
                                    ByVal invoice As Long,
                                    ByVal sheet As Long,
                                    ByVal userID As Long,
                                    Optional ByVal previewOnly As Boolean = False) As VelratoBackdatedCostReplayResult
        Dim result As New VelratoBackdatedCostReplayResult() With {.PreviewOnly = previewOnly}
        Dim noticeReason As String = Nothing
        Try
            Using SilaExecutionUserContext.BeginIsolatedScope()
                Using con As New SqlConnection(connectionString)
                    con.Open()
                    ' Runs before the transaction begins; its queries use the bare connection.
                    EnterUserContext(con, userID)
                    Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                        Try
                            ' The lock is taken before the document row is read, so the document's
                            ' state is read under the lock.
                            SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
                            Dim document = Query(con, tx,
                                "SELECT TOP(1) f.DocumentDate,ISNULL(f.DocumentWait,1) AS DocumentWait,ISNULL(f.Del,0) AS Del,s.DocumentType AS FormType " &
                                "FROM dbo.TblFatora f WITH(HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@i AND f.DocumentType=@s",
                                "@i", invoice, "@s", sheet)
                            If document.Rows.Count <> 1 Then
                                tx.Rollback()
                                result.Success = True
                                result.SkippedDocumentMissing = True
                                result.ResultText = "المستند غير موجود؛ لم يُعد شيء."
                                Return result
                            End If
                            Dim formType = CLng(document.Rows(0)("FormType"))
                            ' Type 14 is rejected explicitly in addition to the
                            ' IsStockReplayDocument list; both rejections roll back and report
                            ' success.
                            If formType = 14 OrElse Not IsStockReplayDocument(formType) Then
                                tx.Rollback()
                                result.Success = True
                                result.SkippedNotStockDocument = True
                                result.ResultText = "نوع مستند خارج نطاق إعادة التكلفة؛ لم يُعد شيء."
                                Return result
                            End If
                            ' Cut to the date, the same truncation LaterMovementsSql applies to
                            ' @d.
                            Dim documentDate = CDate(document.Rows(0)("DocumentDate")).Date
                            ' Same predicate as LaterMovementsSql, but with HOLDLOCK under
                            ' serializable isolation, so the matching later movements cannot
                            ' change until this transaction ends.
                            If Query(con, tx,
                                "SELECT TOP(1) 1 AS Found FROM dbo.TblFatoraHaraka h2 WITH(HOLDLOCK) JOIN dbo.TblFatora f2 WITH(HOLDLOCK) ON f2.FatoraID=h2.FatoraID AND f2.DocumentType=h2.DocumentType " &
                                "JOIN dbo.TblSheet s2 WITH(HOLDLOCK) ON s2.SheetID=f2.DocumentType WHERE (h2.FatoraID<>@i OR h2.DocumentType<>@s) " &
                                "AND f2.DocumentDate>@d AND ISNULL(f2.Del,0)=0 AND ISNULL(f2.DocumentWait,1)<>1 AND ISNULL(s2.StopFatoraHaraka,0)<>1 " &
                                "AND s2.DocumentType NOT IN(5,13,17,18) AND h2.ItemID IN(SELECT ItemID FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@i AND DocumentType=@s)",
                                "@i", invoice, "@s", sheet, "@d", documentDate).Rows.Count = 0 Then
                                tx.Rollback()
                                result.Success = True
                                result.SkippedNoLaterMovements = True
                                result.DocumentDate = documentDate
                                result.ResultText = "لا حركات لاحقة لنفس الأصناف؛ لم يُعد شيء."
                                If Not previewOnly Then Threading.Interlocked.Increment(SkippedNoLaterCount)
                                Return result
                            End If
                            ' Counts as current only when Del is 0 and DocumentWait is 0; a NULL
                            ' DocumentWait was read as 1, which makes the document not current.
                            Dim current = Convert.ToInt64(document.Rows(0)("Del"), CultureInfo.InvariantCulture) = 0 AndAlso
                                          Convert.ToInt64(document.Rows(0)("DocumentWait"), CultureInfo.InvariantCulture) = 0
                            ' Throws for an unknown user or missing settings; the catch below then
                            ' records a reminder carrying the exception text.
                            Dim costMode = ReadReplayCostModeWithin(con, tx, userID)
                            If Not previewOnly Then Threading.Interlocked.Increment(ExecutedCount)
                            Dim preview = SilaInventoryValuationReplayService.PreviewWithin(con, tx, invoice, sheet, current, costMode)
                            ' Total planned differences across movements, journals and
                            ' allocations; zero means every later cost is already right.
                            Dim changes = preview.Changes.Rows.Count + preview.JournalChanges.Rows.Count + preview.AllocationChanges.Rows.Count
                            If previewOnly Then
                                tx.Rollback()
                                result.Success = True
                                result.DocumentDate = documentDate
                                result.CanApply = preview.CanApply
                                result.ChangedMovements = preview.Changes.Rows.Count
                                result.UpdatedJournals = preview.Journals.Where(Function(plan) plan.Legs IsNot Nothing AndAlso plan.Legs.Rows.Count > 0).Count()
                                result.LockedLaterDocuments = preview.LockedLaterDocumentCount
                                result.KeptJournals = preview.KeptJournalDocumentCount
                                result.AffectedDocuments = preview.Changes.Rows.Cast(Of DataRow)().Select(Function(row) Convert.ToString(row("DocumentType"), CultureInfo.InvariantCulture) & ":" & Convert.ToString(row("FatoraID"), CultureInfo.InvariantCulture)).Distinct().Count()
                                ' Net change in later cost, summed over changed rows as New minus
                                ' Old: rows 100→120 and 90→80 give 20 + (-10) = +10.
                                result.CostDifference = preview.Changes.Rows.Cast(Of DataRow)().Sum(Function(row) Convert.ToDecimal(row("NewCostTotal"), CultureInfo.InvariantCulture) - Convert.ToDecimal(row("OldCostTotal"), CultureInfo.InvariantCulture))
                                result.Blockers.AddRange(preview.Blockers)
                                If preview.NeedsSourceReview Then result.Blockers.Add("بيانات مصدر المستند تحتاج مراجعة قبل إعادة التكلفة.")
                                result.ResultText = If(changes = 0, "تكلفة المبيعات اللاحقة صحيحة أصلًا؛ لا فروق.", "")
                                Return result
                            End If
                            ' With no differences, only the saved document's own item cost cards
                            ' are refreshed and committed.
                            If changes = 0 Then
                                RefreshTargetItems(con, tx, invoice, sheet, costMode)
                                tx.Commit()
                                result.Success = True
                                result.ResultText = "لا فروق تكلفة؛ حُدّثت بطاقات الأصناف."
                                Return result
                            End If
                            ' When the plan cannot be applied, nothing is revalued; only the
                            ' reminder is committed. noticeReason is set before the write, so if
                            ' the write or the commit fails, the catch writes the same reason on
                            ' its own transaction.
                            If Not preview.CanApply Then
                                noticeReason = BuildReasonText(preview)
                                RecordNoticeWithin(con, tx, invoice, sheet, userID, noticeReason)
                                tx.Commit()
                                result.Success = True
                                result.RecordedNotice = True
                                result.ResultText = "تعذرت إعادة التكلفة؛ سُجّل تنبيه للمحاسب."
                                Threading.Interlocked.Increment(NoticeCount)
                                Return result
                            End If
                            SilaInventoryValuationReplayService.ApplyPlannedValuesWithin(
                                con, tx, preview, costMode, userID, invoice, sheet, False, True)
                            ' The settlement reminder commits in the same transaction as the
                            ' revaluation it describes.
                            If preview.SettledJournalDocumentCount > 0 OrElse preview.KeptJournalDocumentCount > 0 Then
                                RecordSettlementNoticeWithin(con, tx, invoice, sheet, userID, preview.SettledJournalDocumentCount, preview.KeptJournalDocumentCount)
                            End If
                            ' Publish the backdated recalculation inside the same
                            ' transaction that settles it.
                            tx.Commit()
                            result.Success = True
                            result.ChangedMovements = preview.Changes.Rows.Count
                            result.UpdatedJournals = preview.Journals.Where(Function(plan) plan.Legs IsNot Nothing AndAlso plan.Legs.Rows.Count > 0).Count()
                            result.ResultText = "أعيدت تكلفة " & result.ChangedMovements.ToString(CultureInfo.InvariantCulture) & " حركة و" & result.UpdatedJournals.ToString(CultureInfo.InvariantCulture) & " قيد."
                            result.KeptJournals = preview.KeptJournalDocumentCount
                            If result.KeptJournals > 0 Then result.ResultText &= " بقي قيد " & result.KeptJournals.ToString(CultureInfo.InvariantCulture) & " مستند كما هو لأن طرفي التكلفة لا يظهران فيه."
                            Threading.Interlocked.Increment(AppliedCount)
                            Return result
                        Catch
                            Try
                                tx.Rollback()
                            Catch
                            End Try
                            Throw
                        End Try
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' Replaces any partly filled result with a failure carrying the SQL error number that
            ' RunWithRetry inspects.
            result = New VelratoBackdatedCostReplayResult() With {
                .SqlErrorNumber = SqlErrorNumber(ex),
                .ResultText = ex.Message,
                .PreviewOnly = previewOnly
            }
            ' Once a reason is set, the notice was being written inside the rolled-back
            ' transaction, so the catch writes it on its own transaction unless a deadlock retry
            ' follows. Previews never record notices.
            If (noticeReason Is Nothing OrElse result.SqlErrorNumber <> 1205) AndAlso Not previewOnly Then
                Try
                    If RecordNoticeOnOwnTransaction(connectionString, invoice, sheet, userID, If(noticeReason, ex.Message)) Then
                        result.RecordedNotice = True
                        Threading.Interlocked.Increment(NoticeCount)
                    End If
                Catch
                End Try
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Form types eligible for replay; any other type makes RunOnce return SkippedNotStockDocument.
    ''' </summary>
    Private Shared Function IsStockReplayDocument(ByVal formType As Long) As Boolean
        Return formType = 1 OrElse formType = 2 OrElse formType = 3 OrElse
               formType = 4 OrElse formType = 6 OrElse formType = 7 OrElse
               formType = 10 OrElse formType = 15 OrElse formType = 16 OrElse
               formType = 24
    End Function

    ''' <summary>
    ''' Sets the replaying user in the execution context. User is set to the clamped id even when
    ''' userID is 0 or less, and the method then stops. A lookup failure is swallowed, which can
    ''' leave the user set without permissions or settings. Settings fall back to the group-0 row.
    ''' </summary>
    Private Shared Sub EnterUserContext(ByVal con As SqlConnection, ByVal userID As Long)
        ' Publish the replaying user's permissions and program settings to the
        ' execution context used by ordinary cost reads.
        Dim uc = SilaExecutionUserContext.Current
        uc.User = Math.Max(0L, userID).ToString(CultureInfo.InvariantCulture)
        If userID <= 0 Then Exit Sub
        Try
            Dim security = Query(con, Nothing,
                "SELECT TOP(1) a.*,b.UserNo AS __SilaUserNo,b.GroupNo AS __SilaGroupNo " &
                "FROM dbo.TblSecurity a JOIN dbo.TblUser b ON a.GroupNo=b.GroupNo WHERE b.UserNo=@u",
                "@u", userID)
            If security.Rows.Count <> 1 Then Exit Sub
            Dim groupNo = Convert.ToInt64(security.Rows(0)("__SilaGroupNo"), CultureInfo.InvariantCulture)
            uc.UserDt = security : uc.UserDr = security.Rows(0)
            SilaLegacyPermissionProjection.Apply(uc.UserDr, userID)
            Dim setting = Query(con, Nothing,
                "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=@g ORDER BY IDNumber",
                "@g", groupNo)
            If setting.Rows.Count = 0 Then setting = Query(con, Nothing,
                "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
            If setting.Rows.Count > 0 Then uc.ProgDt = setting : uc.ProgDr = setting.Rows(0)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the applicable CostAsSarShra is non-zero; callers pass it on as
    ''' lastPurchase. It requires a transaction and throws for a negative user. User 0 reads the
    ''' group-0 settings directly. A positive user must match a security group or it throws. A group
    ''' without settings falls back to group 0, and no settings at all throws.
    ''' </summary>
    Friend Shared Function ReadReplayCostModeWithin(ByVal con As SqlConnection,
                                                    ByVal tx As SqlTransaction,
                                                    ByVal userID As Long) As Boolean
        If con Is Nothing OrElse tx Is Nothing Then Throw New InvalidOperationException(
            "تعذرت قراءة طريقة التكلفة خارج معاملة إعادة الاحتساب.")
        If userID < 0 Then Throw New UnauthorizedAccessException(
                "مستخدم إعادة احتساب التكلفة غير متاح.")
        Dim groupNo As Long
        If userID > 0 Then
            Dim userRow = Query(con, tx,
                "SELECT TOP(1) s.GroupNo FROM dbo.TblSecurity s WITH(HOLDLOCK) " &
                "JOIN dbo.TblUser u WITH(HOLDLOCK) ON u.GroupNo=s.GroupNo WHERE u.UserNo=@u",
                "@u", userID)
            If userRow.Rows.Count <> 1 OrElse userRow.Rows(0).IsNull("GroupNo") Then
                Throw New UnauthorizedAccessException("مستخدم إعادة احتساب التكلفة غير متاح.")
            End If
            groupNo = Convert.ToInt64(userRow.Rows(0)("GroupNo"), CultureInfo.InvariantCulture)
        End If
        Dim settingRows As DataTable
        settingRows = Query(con, tx,
            "SELECT TOP(1) ISNULL(CostAsSarShra,0) AS Mode FROM dbo.TblProgSetting " &
            "WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=@g ORDER BY IDNumber", "@g", groupNo)
        If settingRows.Rows.Count = 0 AndAlso groupNo <> 0 Then settingRows = Query(con, tx,
            "SELECT TOP(1) ISNULL(CostAsSarShra,0) AS Mode FROM dbo.TblProgSetting " &
            "WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
        If settingRows.Rows.Count <> 1 Then Throw New InvalidOperationException(
            "إعدادات طريقة التكلفة غير متاحة؛ راجع إعدادات مجموعة المستخدم والشركة.")
        Return Convert.ToDecimal(settingRows.Rows(0)("Mode"), CultureInfo.InvariantCulture) <> 0D
    End Function

    ''' <summary>
    ''' Refreshes each distinct positive item of the saved document; the first failure throws, and
    ''' RunOnce's catch rolls everything back.
    ''' </summary>
    Private Shared Sub RefreshTargetItems(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal lastPurchase As Boolean)
        Dim items = Query(con, tx, "SELECT DISTINCT ItemID FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@i AND DocumentType=@s AND ItemID>0", "@i", invoice, "@s", sheet)
        For Each row As DataRow In items.Rows
            Dim refresh = SilaItemCostService.RefreshItem(con, tx, CLng(row("ItemID")), lastPurchase)
            If Not refresh.Success Then Throw New InvalidOperationException(refresh.ErrorMessage)
        Next
    End Sub

    ''' <summary>
    ''' Builds at most three lines: the blockers first, then the source-review line, then a generic
    ''' line when there is nothing else. With three or more blockers, the source-review line is cut
    ''' by Take(3).
    ''' </summary>
    Private Shared Function BuildReasonText(ByVal preview As VelratoInventoryValuationPreview) As String
        Dim reasons As New List(Of String)(preview.Blockers)
        If preview.NeedsSourceReview Then reasons.Add("بيانات مصدر المستند تحتاج مراجعة قبل إعادة التكلفة.")
        If reasons.Count = 0 Then reasons.Add("تعذرت إعادة التكلفة.")
        Return String.Join(Environment.NewLine, reasons.Take(3))
    End Function

    ''' <summary>
    ''' Uses the sheet's name, or a numbered fallback when the sheet row is missing or its name is
    ''' blank, then adds the reason and a fixed remedy line.
    ''' </summary>
    Private Shared Function NoticeText(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal reason As String) As String
        Dim name = Query(con, tx, "SELECT TOP(1) ISNULL(SheetName,N'') FROM dbo.TblSheet WHERE SheetID=@s", "@s", sheet)
        Dim sheetName = If(name.Rows.Count = 1 AndAlso Convert.ToString(name.Rows(0)(0), CultureInfo.InvariantCulture).Trim() <> "", Convert.ToString(name.Rows(0)(0), CultureInfo.InvariantCulture).Trim(), "دفتر رقم " & sheet.ToString(CultureInfo.InvariantCulture))
        Return "حُفظ مستند بتاريخ سابق (دفتر " & sheetName & " رقم " & invoice.ToString(CultureInfo.InvariantCulture) & ") وتعذرت إعادة تكلفة الحركات اللاحقة له." & Environment.NewLine &
               reason & Environment.NewLine &
               "الحل: راجع القيود المقفلة والفترة المالية لهذه الحركات ثم أعد حفظ المستند."
    End Function

    ''' <summary>
    ''' Writes a reminder inside the given transaction. If TblReminder does not exist it returns
    ''' without writing, and callers cannot tell the difference. TargetUserNo is clamped to 0, while
    ''' SaveUser keeps the raw userID.
    ''' </summary>
    Private Shared Sub RecordNoticeWithin(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, ByVal userID As Long, ByVal reason As String)
        If Convert.ToInt32(Query(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblReminder',N'U') IS NULL THEN 0 ELSE 1 END AS Ready").Rows(0)(0), CultureInfo.InvariantCulture) <> 1 Then
            Return
        End If
        Execute(con, tx,
                "INSERT dbo.TblReminder(SourceKind,SourceSheetID,SourceID,TargetUserNo,EventAt,LeadMinutes,FireAt,Title,AlertText,ActionType,State,SourceStamp,SaveUser,SaveDate,SaveTime,Del) " &
                "VALUES(@kind,@sheet,@invoice,@user,GETDATE(),0,GETDATE(),@title,@text,N'None',0,N'S-C916',@actor,CONVERT(date,GETDATE()),CONVERT(time(0),GETDATE()),0)",
                "@kind", ReminderKind, "@sheet", sheet, "@invoice", invoice,
                "@user", Math.Max(0L, userID), "@title", "تكلفة حركات لاحقة تحتاج مراجعتك",
                "@text", NoticeText(con, tx, invoice, sheet, reason), "@actor", userID)
    End Sub

    ''' <summary>
    ''' A successful revaluation is applied without asking the accountant, but
    ''' later documents may receive a system settlement journal. Persist a small
    ''' reminder so the activity center shows that accounting history was
    ''' updated and why.
    ''' </summary>
    Private Shared Sub RecordSettlementNoticeWithin(ByVal con As SqlConnection,
                                                    ByVal tx As SqlTransaction,
                                                    ByVal invoice As Long,
                                                    ByVal sheet As Long,
                                                    ByVal userID As Long,
                                                    ByVal settled As Integer,
                                                    ByVal kept As Integer)
        ' Same absent-table guard as RecordNoticeWithin. The settled and kept lines are appended
        ' only for non-zero counts.
        If Convert.ToInt32(Query(con, tx,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblReminder',N'U') IS NULL THEN 0 ELSE 1 END AS Ready").Rows(0)(0),
            CultureInfo.InvariantCulture) <> 1 Then Return
        Dim name = Query(con, tx, "SELECT TOP(1) ISNULL(SheetName,N'') FROM dbo.TblSheet WHERE SheetID=@s", "@s", sheet)
        Dim sheetName = If(name.Rows.Count = 1 AndAlso Convert.ToString(name.Rows(0)(0), CultureInfo.InvariantCulture).Trim() <> "",
                           Convert.ToString(name.Rows(0)(0), CultureInfo.InvariantCulture).Trim(),
                           "دفتر رقم " & sheet.ToString(CultureInfo.InvariantCulture))
        Dim text = "حُفظ مستند بتاريخ سابق (دفتر " & sheetName & " رقم " & invoice.ToString(CultureInfo.InvariantCulture) &
                   ") وأعيدت تكلفة الحركات اللاحقة له."
        If settled > 0 Then text &= Environment.NewLine & "سُوّي آليًا قيد تكلفة " &
                                    settled.ToString(CultureInfo.InvariantCulture) & " مستند لاحق ليطابق تكلفة أصنافه."
        If kept > 0 Then text &= Environment.NewLine & "بقي قيد " &
                                 kept.ToString(CultureInfo.InvariantCulture) &
                                 " مستند كما هو لأن طرفي التكلفة لا يظهران فيه؛ حُدّثت تكلفة أصنافه فقط."
        Execute(con, tx,
                "INSERT dbo.TblReminder(SourceKind,SourceSheetID,SourceID,TargetUserNo,EventAt,LeadMinutes,FireAt,Title,AlertText,ActionType,State,SourceStamp,SaveUser,SaveDate,SaveTime,Del) " &
                "VALUES(@kind,@sheet,@invoice,@user,GETDATE(),0,GETDATE(),@title,@text,N'None',0,N'S-C1096',@actor,CONVERT(date,GETDATE()),CONVERT(time(0),GETDATE()),0)",
                "@kind", ReminderKind, "@sheet", sheet, "@invoice", invoice,
                "@user", Math.Max(0L, userID), "@title", "سُوّيت قيود تكلفة لاحقة",
                "@text", text, "@actor", userID)
    End Sub

    ''' <summary>
    ''' Uses a separate connection and transaction, so the reminder survives the rollback of a
    ''' failed replay. It returns True once the commit returns, including when the table is absent;
    ''' exceptions propagate to the caller.
    ''' </summary>
    Private Shared Function RecordNoticeOnOwnTransaction(ByVal connectionString As String,
                                                         ByVal invoice As Long,
                                                         ByVal sheet As Long,
                                                         ByVal userID As Long,
                                                         ByVal reason As String) As Boolean
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                RecordNoticeWithin(con, tx, invoice, sheet, userID, reason)
                tx.Commit()
            End Using
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Marks a reminder with State=2, but only when it belongs to the current user, is of this kind
    ''' and is not deleted; otherwise no row changes and no error is raised. A negative user number
    ''' is matched as 0.
    ''' </summary>
    Public Shared Sub CompleteTask(ByVal connectionString As String, ByVal reminderId As Long)
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Dim user = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
                Execute(con, tx,
                        "UPDATE dbo.TblReminder SET State=2 WHERE ReminderID=@id AND TargetUserNo=@user AND SourceKind=@kind AND Del=0",
                        "@id", reminderId, "@user", If(user < 0, 0L, user), "@kind", ReminderKind)
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Appends up to 100 open reminders of this kind (states 0, 1, 3) for the current user to the
    ''' alert table. A reminder is due when its SnoozeUntil, or FireAt when not snoozed, falls
    ''' before midnight ending dueLimit's day. Any error is swallowed, so rows added before it stay.
    ''' </summary>
    Friend Shared Sub AddCenterRows(ByVal alerts As DataTable, ByVal dueLimit As DateTime)
        If Not alerts.Columns.Contains("BackdatedReminderID") _
            Then alerts.Columns.Add("BackdatedReminderID", GetType(Long))
        Dim connectionString = SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
        Try
            Using con As New SqlConnection(connectionString)
                con.Open()
                Dim user = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
                If user < 0 Then Exit Sub
                Dim raw = Query(con, Nothing,
                                "SELECT TOP(100) ReminderID,Title,AlertText,EventAt,FireAt FROM dbo.TblReminder " &
                                "WHERE SourceKind=@kind AND TargetUserNo=@user AND Del=0 AND State IN(0,1,3) " &
                                "AND ISNULL(SnoozeUntil,FireAt)<DATEADD(day,1,@until) ORDER BY FireAt,ReminderID",
                                "@kind", ReminderKind, "@user", user, "@until", dueLimit.Date)
                For Each row As DataRow In raw.Rows
                    Dim alert = alerts.NewRow()
                    Dim column As DataColumn
                    ' Every String column is set to "" and every numeric column to 0 first, so
                    ' columns not filled below are not DBNull.
                    For Each column In alerts.Columns
                        If column.DataType Is GetType(String) Then alert(column) = ""
                        If column.DataType Is GetType(Integer) OrElse column.DataType Is GetType(Long) OrElse
                           column.DataType Is GetType(Decimal) Then alert(column) = 0
                    Next
                    alert("AlertKind") = "Warning" : alert("DomainKey") = "Reminders"
                    alert("CategoryKey") = ReminderKind : alert("Severity") = 2
                    alert("Title") = Convert.ToString(row("Title"), CultureInfo.InvariantCulture)
                    alert("AlertText") = Convert.ToString(row("AlertText"), CultureInfo.InvariantCulture)
                    alert("CountValue") = 1D : alert("DocumentDate") = CDate(row("EventAt")).Date
                    alert("DueDate") = CDate(row("FireAt")).Date : alert("ActionType") = "None"
                    alert("ActionCaption") = "" : alert("BackdatedReminderID") = CLng(row("ReminderID"))
                    TelvaBexAlertCenterService.ImportBackdatedCostAlert(alerts, alert)
                Next
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' pairs alternates parameter name and value and must have an even length. A Nothing value is
    ''' sent as DBNull, and every command gets a 300-second timeout.
    ''' </summary>
    Private Shared Function BuildCommand(ByVal con As SqlConnection, ByVal tx As SqlTransaction,
                                         ByVal sql As String, ByVal ParamArray pairs() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, con) With {.CommandTimeout = 300}
        If tx IsNot Nothing Then cmd.Transaction = tx
        For i = 0 To pairs.Length - 1 Step 2
            cmd.Parameters.AddWithValue(CStr(pairs(i)), If(pairs(i + 1), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Runs a command and returns its first result set as a DataTable; Execute below is the
    ''' non-query counterpart.
    ''' </summary>
    Private Shared Function Query(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal ParamArray pairs() As Object) As DataTable
        Using cmd = BuildCommand(con, tx, sql, pairs)
            Dim t As New DataTable()
            Using da As New SqlDataAdapter(cmd)
                da.Fill(t)
            End Using
            Return t
        End Using
    End Function

    Private Shared Sub Execute(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal ParamArray pairs() As Object)
        Using cmd = BuildCommand(con, tx, sql, pairs)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Walks the InnerException chain and returns the Number of the first SqlException, or 0 when
    ''' there is none; callers compare it with 1205, SQL Server's deadlock-victim error.
    ''' </summary>
    Private Shared Function SqlErrorNumber(ByVal ex As Exception) As Integer
        Dim current = ex
        While current IsNot Nothing
            Dim sqlEx = TryCast(current, SqlException)
            If sqlEx IsNot Nothing Then Return sqlEx.Number
            current = current.InnerException
        End While
        Return 0
    End Function
End Class
