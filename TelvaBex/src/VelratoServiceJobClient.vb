''' <summary>
''' Desk-side client that talks to the WinService through the database queue table.
''' </summary>
Public NotInheritable Class VelratoServiceJobClient
    ''' <summary>
    ''' Delay between status reads of a queued job.
    ''' </summary>
    Private Const PollMilliseconds As Integer = 500
    ''' <summary>
    ''' Consecutive empty reads allowed before giving up: 40 reads at 500 ms each is roughly 20
    ''' seconds plus the read time.
    ''' </summary>
    Private Const MaxReadFailures As Integer = 40

    Private Shared ReadOnly cacheGate As New Object()
    ''' <summary>
    ''' Keyed by "database|kind", case-insensitive. Each entry stores the UTC time it was taken and
    ''' the ShouldUseService answer, and is reused for 60 seconds.
    ''' </summary>
    Private Shared ReadOnly answerCache As New Dictionary(Of String, KeyValuePair(Of DateTime, Boolean))(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly slimCacheGate As New Object()
    ''' <summary>
    ''' Per-database desk-slimming answers with their UTC timestamps, reused for 5 minutes.
    ''' </summary>
    Private Shared ReadOnly deskSlimmingCache As New Dictionary(Of String, KeyValuePair(Of DateTime, Boolean))(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Databases whose slimming flag is being refreshed in the background, so that at most one
    ''' refresh per database is started at a time.
    ''' </summary>
    Private Shared ReadOnly deskSlimmingRefreshing As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Decides the service path only when all four repository checks pass. IsWorkerAlive is called
    ''' with 180. A connection string that cannot be parsed means local execution.
    ''' </summary>
    Public Shared Function ShouldUseService(companyConnectionString As String, kind As String) As Boolean
        Dim cacheKey As String
        ' The cache key uses only the catalog name, so companies sharing a database name on
        ' different servers share an entry.
        Try
            cacheKey = New Data.SqlClient.SqlConnectionStringBuilder(companyConnectionString).InitialCatalog & "|" & kind
        Catch
            Return False
        End Try

        SyncLock cacheGate
            Dim cached As KeyValuePair(Of DateTime, Boolean)
            If answerCache.TryGetValue(cacheKey, cached) AndAlso DateTime.UtcNow - cached.Key < TimeSpan.FromSeconds(60) Then
                Return cached.Value
            End If
        End SyncLock

        ' The lock is released while the database is queried, so concurrent callers may each query
        ' and the last write wins. The checks short-circuit left to right.
        Dim answer As Boolean = VelratoServiceJobRepository.Ready(companyConnectionString) AndAlso
                                VelratoServiceJobRepository.JobsSwitchOn(companyConnectionString) AndAlso
                                VelratoServiceJobRepository.KindEnabled(companyConnectionString, kind) AndAlso
                                VelratoServiceJobRepository.IsWorkerAlive(companyConnectionString, 180)

        SyncLock cacheGate
            answerCache(cacheKey) = New KeyValuePair(Of DateTime, Boolean)(DateTime.UtcNow, answer)
        End SyncLock

        Return answer
    End Function

    ''' <summary>
    ''' Same pattern as ShouldUseService for the desk-slimming flag, but with a 5-minute lifetime
    ''' and a per-database key.
    ''' </summary>
    Public Shared Function DeskSlimmingOn(companyConnectionString As String) As Boolean
        Dim databaseName As String
        Try
            databaseName = New Data.SqlClient.SqlConnectionStringBuilder(companyConnectionString).InitialCatalog
        Catch
            Return False
        End Try

        SyncLock slimCacheGate
            Dim cached As KeyValuePair(Of DateTime, Boolean)
            If deskSlimmingCache.TryGetValue(databaseName, cached) AndAlso DateTime.UtcNow - cached.Key < TimeSpan.FromMinutes(5) Then
                Return cached.Value
            End If
        End SyncLock

        Dim answer As Boolean = VelratoServiceJobRepository.DeskSlimmingOn(companyConnectionString)

        SyncLock slimCacheGate
            deskSlimmingCache(databaseName) = New KeyValuePair(Of DateTime, Boolean)(DateTime.UtcNow, answer)
        End SyncLock

        Return answer
    End Function

    ''' <summary>
    ''' UI helper: returns the cached value immediately and refreshes it in the background.
    ''' </summary>
    Public Shared Function DeskSlimmingCachedOn(companyConnectionString As String) As Boolean
        ' Never waits on the database. A missing or stale entry still returns the old value, or
        ' False if none exists, while a refresh is started.
        Dim databaseName As String
        Try
            databaseName = New Data.SqlClient.SqlConnectionStringBuilder(companyConnectionString).InitialCatalog
        Catch
            Return False
        End Try

        Dim cachedValue As Boolean = False
        Dim cachedFresh As Boolean = False
        Dim shouldRefresh As Boolean = False
        SyncLock slimCacheGate
            Dim cached As KeyValuePair(Of DateTime, Boolean)
            If deskSlimmingCache.TryGetValue(databaseName, cached) Then
                cachedValue = cached.Value
                cachedFresh = DateTime.UtcNow - cached.Key < TimeSpan.FromMinutes(5)
            End If

            If Not cachedFresh Then
                ' HashSet.Add returns False when a refresh for this database is already running,
                ' which prevents duplicate background tasks.
                shouldRefresh = deskSlimmingRefreshing.Add(databaseName)
            End If
        End SyncLock

        If shouldRefresh Then
            ' Copied to a local so the lambda captures this call's value.
            Dim company = companyConnectionString
            Task.Run(Sub()
                         Try
                             ' DeskSlimmingOn stores the new value in the cache. Errors are
                             ' swallowed, so the old value stays in use.
                             DeskSlimmingOn(company)
                         Catch
                         Finally
                             ' Always clears the in-progress mark, so a later call can try again
                             ' after a failure.
                             SyncLock slimCacheGate
                                 deskSlimmingRefreshing.Remove(databaseName)
                             End SyncLock
                         End Try
                     End Sub)
        End If

        Return cachedValue
    End Function

    ''' <summary>
    ''' Clears both caches and the refresh marks. A refresh already running still writes its result
    ''' when it ends, and another refresh for the same database may start meanwhile.
    ''' </summary>
    Public Shared Sub ForgetCache()
        SyncLock cacheGate
            answerCache.Clear()
        End SyncLock
        SyncLock slimCacheGate
            deskSlimmingCache.Clear()
            deskSlimmingRefreshing.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Builds a success result from a finished queue row; an empty ResultCode becomes 0.
    ''' </summary>
    Private Shared Function ServiceDone(job As VelratoServiceJob) As SilaServiceJobRunResult
        Return New SilaServiceJobRunResult() With {
            .RanOn = "service",
            .JobID = job.JobID,
            .Outcome = New SilaServiceJobOutcome() With {
                .Success = True,
                .ResultCode = If(job.ResultCode, 0),
                .ResultText = job.ResultText,
                .RowsAffected = job.RowsAffected
            }
        }
    End Function

    ''' <summary>
    ''' Builds a failure from the row; an empty ResultCode becomes 1 and an empty text gets a
    ''' default message.
    ''' </summary>
    Private Shared Function ServiceFailedFromRow(job As VelratoServiceJob) As SilaServiceJobRunResult
        Return New SilaServiceJobRunResult() With {
            .RanOn = "service",
            .JobID = job.JobID,
            .Outcome = New SilaServiceJobOutcome() With {
                .Success = False,
                .ResultCode = If(job.ResultCode, 1),
                .ResultText = If(String.IsNullOrEmpty(job.ResultText), "فشلت المهمة على الجهاز الرئيسي.", job.ResultText),
                .RowsAffected = job.RowsAffected
            }
        }
    End Function

    ''' <summary>
    ''' Builds a failure raised on the client side, such as enqueue or tracking failures, with code
    ''' 1 and no row count.
    ''' </summary>
    Private Shared Function ServiceFailed(jobId As Long, text As String) As SilaServiceJobRunResult
        Return New SilaServiceJobRunResult() With {
            .RanOn = "service",
            .JobID = jobId,
            .Outcome = New SilaServiceJobOutcome() With {
                .Success = False,
                .ResultCode = 1,
                .ResultText = text
            }
        }
    End Function

    ''' <summary>
    ''' Runs localAction directly when the service is not usable. Otherwise it enqueues a job and
    ''' polls its row every 500 ms until done, failed or cancelled. It can fall back to running
    ''' localAction when the job is still pending after the wait limit, or when the worker looks
    ''' dead and its lease has expired.
    ''' </summary>
    Public Shared Async Function RunAsync(companyConnectionString As String, kind As String, scopeKey As String,
                                          payload As String, requestedByUser As Long?,
                                          localAction As Func(Of SilaServiceJobOutcome),
                                          Optional progress As IProgress(Of String) = Nothing) _
                 As System.Threading.Tasks.Task(Of SilaServiceJobRunResult)

        If Not ShouldUseService(companyConnectionString, kind) Then
            Return Await RunLocal(localAction).ConfigureAwait(False)
        End If

        Dim jobId As Long = VelratoServiceJobRepository.Enqueue(companyConnectionString, kind, scopeKey, payload, 1,
                                                             requestedByUser, Environment.MachineName)
        ' A non-positive ID means the enqueue did not succeed, so it is retried exactly once.
        If jobId <= 0 Then

            jobId = VelratoServiceJobRepository.Enqueue(companyConnectionString, kind, scopeKey, payload, 1,
                                                     requestedByUser, Environment.MachineName)
            If jobId <= 0 Then
                ' The returned result carries the non-positive ID from the second attempt.
                Return ServiceFailed(jobId, "تعذر إرسال المهمة إلى الجهاز الرئيسي؛ أعد المحاولة أو نفّذها محليًا.")
            End If
        End If

        ' This limit is checked only while the job is in a state other than those named below; a
        ' running job is not timed out here.
        Dim waitSeconds As Integer = VelratoServiceJobRepository.WaitSeconds(companyConnectionString)
        Dim watch = Stopwatch.StartNew()
        Dim reportedRunning As Boolean = False
        Dim readFailures As Integer = 0

        Do
            Dim job As VelratoServiceJob = VelratoServiceJobRepository.Read(companyConnectionString, jobId)
            ' Only consecutive empty reads count, because a successful read resets the counter.
            If job Is Nothing Then
                readFailures += 1
                If readFailures > MaxReadFailures Then
                    Return ServiceFailed(jobId, "تعذر متابعة المهمة على الجهاز الرئيسي.")
                End If
            Else
                readFailures = 0
                Select Case job.State
                    Case "done"
                        Return ServiceDone(job)
                    Case "failed"
                        Return ServiceFailedFromRow(job)
                    Case "cancelled"
                        Return ServiceFailed(jobId, "أُلغيت المهمة على الجهاز الرئيسي.")
                    Case "running"
                        ' Running is reported once, while waiting is reported on every poll.
                        If Not reportedRunning Then
                            reportedRunning = True
                            If progress IsNot Nothing Then progress.Report("يعمل على الجهاز الرئيسي…")
                        End If

                        ' Falls back only when the worker is not alive and the lease has passed.
                        ' RecoverExpired runs first, then the job must be cancelled successfully.
                        ' If the cancel fails, polling simply continues.
                        If Not VelratoServiceJobRepository.IsWorkerAlive(companyConnectionString, 180) AndAlso
                           job.LeaseUntilUtc.HasValue AndAlso job.LeaseUntilUtc.Value <= DateTime.UtcNow Then
                            VelratoServiceJobRepository.RecoverExpired(companyConnectionString)
                            If VelratoServiceJobRepository.TryCancelPending(companyConnectionString, jobId) Then
                                Trace.WriteLine("JOB_FALLBACK_LOCAL " & kind & " worker_dead")
                                Return Await RunLocal(localAction).ConfigureAwait(False)
                            End If
                        End If
                    Case Else
                        If progress IsNot Nothing Then progress.Report("في انتظار الجهاز الرئيسي…")
                        If watch.Elapsed.TotalSeconds >= waitSeconds Then
                            ' If the cancel fails, polling continues without another timeout check
                            ' until the state changes.
                            If VelratoServiceJobRepository.TryCancelPending(companyConnectionString, jobId) Then
                                Trace.WriteLine("JOB_FALLBACK_LOCAL " & kind & " pending_timeout")
                                Return Await RunLocal(localAction).ConfigureAwait(False)
                            End If
                        End If
                End Select
            End If

            ' ConfigureAwait(False) lets polling resume on any thread, which keeps the blocking
            ' GetResult caller in RebuildStockBalances from deadlocking.
            Await Task.Delay(PollMilliseconds).ConfigureAwait(False)
        Loop
    End Function

    ''' <summary>
    ''' Runs the action on the thread pool and wraps its outcome with JobID 0 and RanOn "local". An
    ''' exception thrown by the action propagates to the caller through Await.
    ''' </summary>
    Private Shared Async Function RunLocal(localAction As Func(Of SilaServiceJobOutcome)) _
        As System.Threading.Tasks.Task(Of SilaServiceJobRunResult)

        Dim outcome As SilaServiceJobOutcome = Await Task.Run(localAction).ConfigureAwait(False)
        Return New SilaServiceJobRunResult() With {
            .RanOn = "local",
            .JobID = 0,
            .Outcome = outcome
        }
    End Function
End Class
