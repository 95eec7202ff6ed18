Imports System.Data.SqlClient
Imports System.Threading

''' <summary>
''' The company worker loop: claims pending jobs, runs them through
''' <see cref="SilaServiceJobExecutors"/>, records the outcome, enqueues due
''' automatic kinds, and heartbeats under the shared worker lease so two machines
''' never run the loop at once.
''' </summary>
Public NotInheritable Class SilaServiceJobWorker

    ''' <summary>Max jobs run per tick, one after another, before yielding.</summary>
    Public Const BatchSize As Integer = 5
    ''' <summary>
    ''' Lease window for a claimed job. While a job runs, the worker renews it on a
    ''' background heartbeat (see <see cref="ExecuteWithRenewal"/>).
    ''' </summary>
    Private Const JobLeaseMinutes As Integer = 2
    ''' <summary>
    ''' The worker lease is taken at the start of each tick and released at its end.
    ''' </summary>
    Private Const WorkerLeaseMinutes As Integer = 2
    Private Const BusyWaitSeconds As Integer = 1
    Private Const IdleWaitSeconds As Integer = 30
    ''' <summary>
    ''' Wait after a tick that ran fewer than BatchSize jobs.
    ''' </summary>
    Private Const IdlePollSeconds As Integer = 3
    ''' <summary>Wait when the queue is not set up or switched off for the company.</summary>
    Private Const NotReadyWaitSeconds As Integer = 30
    Private Const OtherWorkerWaitSeconds As Integer = 15

    ''' <summary>
    ''' Serialises Start and Stop so only one loop task owns the cancellation source.
    ''' </summary>
    Private Shared ReadOnly gate As New Object()
    Private Shared cancellation As CancellationTokenSource
    Private Shared running As Task
    Private Shared scope As String = ""

    Private Sub New()
    End Sub

    ''' <summary>Last observable worker state line.</summary>
    Public Shared Property LastState As String = "متوقف"

    ''' <summary>Starts the loop once per company scope; a scope change restarts cleanly.</summary>
    Public Shared Sub Start(connection As String)
        SyncLock gate
            ' Same scope with a live task is a no-op, so repeated calls never start a second
            ' loop.
            If scope = connection AndAlso running IsNot Nothing AndAlso Not running.IsCompleted Then Return
            ' The old loop is cancelled but not awaited, so it may still be finishing its
            ' current tick.
            If cancellation IsNot Nothing Then cancellation.Cancel()
            scope = connection
            LastState = "بدء عامل مهام سيلا"
            cancellation = New CancellationTokenSource()
            ' Captured locally so each loop watches its own source even after the field is
            ' replaced.
            Dim token = cancellation.Token
            running = Task.Run(Async Function()
                                   Do While Not token.IsCancellationRequested
                                       ' Used when Tick throws, so a failing cycle retries
                                       ' after 30 seconds.
                                       Dim wait = 30
                                       Try
                                           wait = Tick(connection, token)
                                       Catch ex As OperationCanceledException
                                           Exit Do
                                       Catch ex As Exception
                                           ' Any other error is only recorded; the loop keeps
                                           ' running.
                                           LastState = "تعذر إكمال دورة مهام سيلا: " & ex.GetType().Name
                                       End Try
                                       Try
                                           ' Passing the token lets Stop cut the wait short
                                           ' instead of sleeping it out.
                                           Await Task.Delay(TimeSpan.FromSeconds(wait), token).ConfigureAwait(False)
                                       Catch ex As OperationCanceledException
                                           Exit Do
                                       End Try
                                   Loop
                               End Function)
        End SyncLock
    End Sub

    ''' <summary>Graceful stop.</summary>
    Public Shared Sub [Stop]()
        SyncLock gate
            ' Clearing the scope makes the next Start begin a fresh loop for any connection.
            scope = ""
            If cancellation IsNot Nothing Then cancellation.Cancel()
            LastState = "متوقف"
        End SyncLock
    End Sub

    ''' <summary>
    ''' One dispatch cycle: enqueues every automatic kind whose interval has come due,
    ''' then claims and runs up to <see cref="BatchSize"/> jobs. The return value is
    ''' the suggested wait in seconds.
    ''' </summary>
    Public Shared Function Tick(connection As String, token As CancellationToken) As Integer
        If Not VelratoServiceJobRepository.Ready(connection) Then
            LastState = "طابور مهام سيلا غير مهيأ لهذه الشركة"
            Return NotReadyWaitSeconds
        End If
        If Not VelratoServiceJobRepository.JobsSwitchOn(connection) Then
            LastState = "طابور مهام سيلا معطل لهذه الشركة"
            Return NotReadyWaitSeconds
        End If

        ' A fresh id each tick; since the lease is released in Finally, another machine can
        ' take over between ticks.
        Dim workerID = Guid.NewGuid()
        If Not VelratoServiceJobRepository.TryTakeWorkerLease(connection, workerID, SilaMainDeviceIdentity.MachineName, HostMode(), WorkerLeaseMinutes) Then
            LastState = "يعمل عامل المهام على جهاز آخر"
            Return OtherWorkerWaitSeconds
        End If

        Try
            VelratoServiceJobRepository.Heartbeat(connection, workerID, StatusLine())
            Dim nowUtc = DateTime.UtcNow
            Dim hour = DateTime.Now.Hour
            Try
                Using server = New SqlConnection(connection)
                    server.Open()
                    ' Due checks and the allowed-hour window use the database server clock so
                    ' all machines agree; if the query fails, the local clock values stand.
                    Using command = New SqlCommand("SELECT SYSUTCDATETIME(), DATEPART(hour,GETDATE())", server) With {.CommandTimeout = 30}
                        Using reader = command.ExecuteReader()
                            If reader.Read() Then
                                nowUtc = reader.GetDateTime(0)
                                hour = reader.GetInt32(1)
                            End If
                        End Using
                    End Using
                End Using
            Catch
            End Try
            For Each kind In VelratoServiceJobRepository.ReadKinds(connection)
                ' Only enabled kinds with an interval are enqueued automatically, and only
                ' inside their allowed hours.
                If kind.Enabled AndAlso kind.IntervalMinutes.HasValue AndAlso VelratoServiceJobKinds.IsScheduledDue(kind.IntervalMinutes, kind.LastRunUtc, nowUtc) AndAlso VelratoServiceJobKinds.InAllowedWindow(kind.AllowedHourFrom, kind.AllowedHourTo, hour) Then
                    VelratoServiceJobRepository.Enqueue(connection, kind.Kind, "", Nothing, 5, Nothing, SilaMainDeviceIdentity.MachineName)
                End If
            Next

            Dim processed = 0
            For slot = 1 To BatchSize
                ' Checked before each claim so a stopped worker never claims another job.
                token.ThrowIfCancellationRequested()
                VelratoServiceJobRepository.Heartbeat(connection, workerID, StatusLine())
                Dim job = VelratoServiceJobRepository.TryClaimNext(connection, SilaMainDeviceIdentity.MachineName, JobLeaseMinutes)
                If job Is Nothing Then Exit For
                Dim watch = System.Diagnostics.Stopwatch.StartNew()
                Dim outcome As SilaServiceJobOutcome
                ' A company service run never carries an interactive user context.
                Using SilaExecutionUserContext.BeginCompanyServiceScope()
                    outcome = ExecuteWithRenewal(connection, job, token, workerID)
                End Using
                watch.Stop()
                ' The cap keeps CInt from overflowing on very long runs.
                Dim elapsed = CInt(Math.Min(watch.ElapsedMilliseconds, Integer.MaxValue - 1))
                ' Without a lease token the outcome is not written to the job row, though the
                ' kind is still marked as run below.
                If job.LeaseToken.HasValue Then
                    If outcome.Success Then
                        VelratoServiceJobRepository.Complete(connection, job.JobID, job.LeaseToken.Value, outcome.ResultCode, outcome.ResultText, outcome.RowsAffected, elapsed)
                        LastState = "تمت: " & VelratoServiceJobKinds.ArabicCaption(job.Kind)
                    Else
                        VelratoServiceJobRepository.Fail(connection, job.JobID, job.LeaseToken.Value, outcome.ResultText, elapsed)
                        LastState = "فشلت: " & VelratoServiceJobKinds.ArabicCaption(job.Kind)
                    End If
                End If
                ' The kind's last-run note is updated after every claimed job, whether it
                ' succeeded or failed.
                VelratoServiceJobRepository.MarkKindRun(connection, job.Kind, If(outcome.Success, "تم: ", "تعذر: ") & outcome.ResultText)
                processed += 1
            Next
            If processed = 0 Then LastState = "يعمل عامل المهام؛ لا مهام جديدة"
            VelratoServiceJobRepository.Heartbeat(connection, workerID, StatusLine())
            ' A full batch suggests more work is waiting, so the next tick comes after 1
            ' second instead of 3.
            Return If(processed >= BatchSize, BusyWaitSeconds, IdlePollSeconds)
        Finally
            ' Released even on error or cancellation so the lease does not block other
            ' machines until it expires.
            VelratoServiceJobRepository.ReleaseWorkerLease(connection, workerID)
        End Try
    End Function

    ''' <summary>
    ''' Runs one claimed job on a background task while the job lease and the worker
    ''' heartbeat are renewed every minute.
    ''' </summary>
    Private Shared Function ExecuteWithRenewal(connection As String, job As VelratoServiceJob, token As CancellationToken, lease As Guid) As SilaServiceJobOutcome
        ' The job runs on its own task so this thread stays free to renew leases.
        Dim work = Task.Run(Function() SilaServiceJobExecutors.Execute(job, connection))
        ' Renewing every 60 seconds keeps the 2-minute job lease from expiring during long
        ' jobs.
        ' A stop does not end this wait: the job task can't be cancelled, so its lease is
        ' renewed until it finishes and its outcome is recorded.
        Do While Not work.Wait(TimeSpan.FromSeconds(60))
            If job.LeaseToken.HasValue Then VelratoServiceJobRepository.Renew(connection, job.JobID, job.LeaseToken.Value, JobLeaseMinutes)
            VelratoServiceJobRepository.Heartbeat(connection, lease, StatusLine())
        Loop
        ' Execute catches its own exceptions, so Result normally yields an outcome rather than
        ' throwing.
        Return work.Result
    End Function

    Private Shared Function HostMode() As String
        Return If(SilaHeadlessCompanyHost.IsHeadless, "service", "desktop")
    End Function

    ''' <summary>One-line worker summary.</summary>
    Public Shared Function StatusLine() As String
        Return "خدمات سيلا: الطابور — " & LastState
    End Function

End Class
