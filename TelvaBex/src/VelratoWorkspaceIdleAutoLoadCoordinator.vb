' Runs at most one idle-time analytics auto-load at a time across the process. Schedule swaps in a
' new request with a fresh token source and version number, cancels the one it replaces, and
' starts RunScheduledAsync. That method waits for idle, polls until the request is ready, runs the
' summary stage and then an optional movement stage, and records the context as done only if the
' request is still current. All shared fields are guarded by SyncRoot, and the version counter
' plus reference checks let a superseded run notice it is stale. Slow UI, binding or cancellation
' reports can demote health for the session, and repeated slow sessions, counted in a file, switch
' the device to on-demand.
Imports System.Threading
Imports System.Threading.Tasks

Public NotInheritable Class VelratoWorkspaceIdleAutoLoadCoordinator

    ''' <summary>
    ''' Readiness polling step. With the 30000 ms cap this allows at most 120 polls after the idle
    ''' delay.
    ''' </summary>
    Private Const RetryReadinessMilliseconds As Integer = 250
    Private Const ProgressivePauseMilliseconds As Integer = 350
    Private Const MaximumReadinessWaitMilliseconds As Integer = 30000
    ''' <summary>
    ''' The second slow incident in a session demotes health to OnDemandForSession.
    ''' </summary>
    Private Const SlowIncidentLimit As Integer = 2
    ''' <summary>
    ''' Compared with the persisted slow-session count: the third recorded slow session switches the
    ''' device to on-demand.
    ''' </summary>
    Private Const SlowSessionLimit As Integer = 3
    ''' <summary>
    ''' The report thresholds are strict: a 150 ms stall is ignored and a 151 ms stall counts.
    ''' </summary>
    Private Const UiStallLimitMilliseconds As Long = 150L
    Private Const CancellationLimitMilliseconds As Long = 500L
    Private Const BindingLimitMilliseconds As Long = 150L
    Private Const SlowSessionFileName As String = "idle-auto-slow-sessions.txt"
    Private Shared ReadOnly SyncRoot As New Object
    ''' <summary>
    ''' Holds keys of the form module::filter whose load finished all stages, compared
    ''' case-insensitively, so the same context is not auto-loaded twice. Only CancelAll clears it.
    ''' </summary>
    Private Shared ReadOnly CompletedContexts As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Holds the single in-flight request and its token source. A new request replaces these;
    ''' requests are not queued.
    ''' </summary>
    Private Shared _pendingCancellation As CancellationTokenSource
    Private Shared _pendingRequest As VelratoWorkspaceIdleAutoLoadRequest
    ''' <summary>
    ''' Incremented whenever the pending request is replaced or cleared, so a run holding an older
    ''' captured version fails its currency checks.
    ''' </summary>
    Private Shared _requestVersion As Long
    Private Shared _healthState As VelratoWorkspaceAutoLoadHealthState = VelratoWorkspaceAutoLoadHealthState.Healthy
    Private Shared _slowIncidents As Integer
    Private Shared _interactionBlocked As Boolean
    Private Shared _slowSessionRecorded As Boolean
    ''' <summary>
    ''' Holds the latest request that arrived while interaction was blocked. Only one is kept, and a
    ''' later one overwrites an earlier one.
    ''' </summary>
    Private Shared _deferredRequest As VelratoWorkspaceIdleAutoLoadRequest

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property HealthState As VelratoWorkspaceAutoLoadHealthState
        Get
            SyncLock SyncRoot
                Return _healthState
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Invalid requests, disabled auto-load, or any health state other than Healthy make this
    ''' return silently.
    ''' </summary>
    Public Shared Sub Schedule(request As VelratoWorkspaceIdleAutoLoadRequest)
        If request Is Nothing OrElse String.IsNullOrWhiteSpace(request.ModuleKey) _
            OrElse request.LoadSummaryAndVisibleChartAsync Is Nothing _
            OrElse Not VelratoWorkspacePerformanceOptions.AutoLoadAnalytics _
            OrElse HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            Return
        End If
        SyncLock SyncRoot
            ' While blocked, the request is parked instead of started;
            ' SetInteractionBlocked(False) replays it through Schedule.
            If _interactionBlocked Then
                _deferredRequest = request
                Return
            End If
        End SyncLock

        Dim cancellation As New CancellationTokenSource
        Dim version As Long
        Dim previousCancellation As CancellationTokenSource = Nothing
        Dim previousRequest As VelratoWorkspaceIdleAutoLoadRequest = Nothing
        ' The swap happens under the lock, but the old source is cancelled after the lock is
        ' released, so CancelActiveLoads and the cancellation timing report run outside SyncRoot.
        SyncLock SyncRoot
            previousCancellation = _pendingCancellation
            previousRequest = _pendingRequest
            _pendingCancellation = cancellation
            _pendingRequest = request
            _requestVersion += 1
            version = _requestVersion
        End SyncLock
        CancelOnly(previousCancellation, previousRequest)

        SilaWorkspacePerformanceTrace.Write("idle_auto.scheduled", request.ModuleKey,
                                            "delayMs=" & CInt(VelratoWorkspacePerformanceOptions.AnalyticsIdleDelay.TotalMilliseconds).ToString())
        ' This call is not awaited. RunScheduledAsync catches its own exceptions and reports them
        ' through trace events.
        RunScheduledAsync(request, version, cancellation)
    End Sub

    Public Shared Sub CancelForExplicitRequest(moduleKey As String)
        CancelCurrent(moduleKey, "explicit")
    End Sub

    ''' <summary>
    ''' A call with the current value does nothing. Blocking moves the pending request into the
    ''' deferred slot, overwriting it even when nothing is pending. Unblocking replays the deferred
    ''' request through Schedule, which rechecks options and health, so a demotion that happened
    ''' while blocked drops it.
    ''' </summary>
    Public Shared Sub SetInteractionBlocked(blocked As Boolean)
        Dim previousCancellation As CancellationTokenSource = Nothing
        Dim request As VelratoWorkspaceIdleAutoLoadRequest = Nothing
        SyncLock SyncRoot
            If _interactionBlocked = blocked Then
                Return
            End If
            _interactionBlocked = blocked
            If blocked Then
                request = _pendingRequest
                _deferredRequest = request
                previousCancellation = _pendingCancellation
                _pendingCancellation = Nothing
                _pendingRequest = Nothing
                ' The version bump makes the run being cancelled fail CanRun and EnsureCurrent
                ' even if it resumes before observing the token.
                _requestVersion += 1
            Else
                request = _deferredRequest
                _deferredRequest = Nothing
            End If
        End SyncLock

        If blocked Then
            CancelOnly(previousCancellation, request)
        ElseIf request IsNot Nothing Then
            Schedule(request)
        End If
    End Sub

    Public Shared Sub CancelModule(moduleKey As String)
        CancelCurrent(moduleKey, "deactivate")
    End Sub

    ''' <summary>
    ''' Besides cancelling, this forgets completed contexts and any deferred request, so every
    ''' context becomes eligible to auto-load again.
    ''' </summary>
    Public Shared Sub CancelAll()
        Dim cancellation As CancellationTokenSource = Nothing
        Dim request As VelratoWorkspaceIdleAutoLoadRequest = Nothing
        SyncLock SyncRoot
            cancellation = _pendingCancellation
            request = _pendingRequest
            _pendingCancellation = Nothing
            _pendingRequest = Nothing
            _requestVersion += 1
            CompletedContexts.Clear()
            _deferredRequest = Nothing
        End SyncLock
        CancelOnly(cancellation, request)
    End Sub

    ''' <summary>
    ''' Restores Healthy state and slow-incident counters for a new session. The persisted
    ''' slow-session count and AnalyticsMode are left unchanged.
    ''' </summary>
    Public Shared Sub ResetSession()
        CancelAll()
        SyncLock SyncRoot
            _slowIncidents = 0
            _interactionBlocked = False
            _slowSessionRecorded = False
            _healthState = VelratoWorkspaceAutoLoadHealthState.Healthy
        End SyncLock
    End Sub

    ''' <summary>
    ''' A UI stall counts only while an auto-load is pending, so stalls with no auto-load pending
    ''' are not charged to it.
    ''' </summary>
    Public Shared Sub ReportUiStall(blockedMilliseconds As Long)
        If blockedMilliseconds > UiStallLimitMilliseconds AndAlso HasActiveAutoLoad() Then
            RegisterSlowIncident("ui", blockedMilliseconds)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other reports, this one has no active-load condition, because CancelOnly calls it
    ''' after every cancellation it performs.
    ''' </summary>
    Public Shared Sub ReportCancellationDuration(elapsedMilliseconds As Long)
        If elapsedMilliseconds > CancellationLimitMilliseconds Then
            RegisterSlowIncident("cancel", elapsedMilliseconds)
        End If
    End Sub

    Public Shared Sub ReportBindingDuration(elapsedMilliseconds As Long)
        If elapsedMilliseconds > BindingLimitMilliseconds AndAlso HasActiveAutoLoad() Then
            RegisterSlowIncident("bind", elapsedMilliseconds)
        End If
    End Sub

    ''' <summary>
    ''' A request is considered active only while both pending fields are set; RunScheduledAsync
    ''' clears them in its Finally block.
    ''' </summary>
    Private Shared Function HasActiveAutoLoad() As Boolean
        SyncLock SyncRoot
            Return _pendingRequest IsNot Nothing AndAlso _pendingCancellation IsNot Nothing
        End SyncLock
    End Function

    ''' <summary>
    ''' Checks run in this order: cheap checks without the lock, then version and identity under the
    ''' lock, then the active-module check, and finally the request's own CanExecute predicate. A
    ''' missing predicate counts as ready.
    ''' </summary>
    Private Shared Function CanRun(request As VelratoWorkspaceIdleAutoLoadRequest,
                                   version As Long,
                                   cancellation As CancellationTokenSource) As Boolean
        If cancellation.IsCancellationRequested OrElse
           Not VelratoWorkspacePerformanceOptions.AutoLoadAnalytics OrElse
           HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            Return False
        End If
        SyncLock SyncRoot
            If _interactionBlocked OrElse version <> _requestVersion OrElse Not ReferenceEquals(_pendingRequest, request) Then
                Return False
            End If
        End SyncLock
        If Not SilaWorkspaceActiveLoadScheduler.IsActiveModule(request.ModuleKey) Then
            Return False
        End If
        Return request.CanExecute Is Nothing OrElse request.CanExecute.Invoke()
    End Function

    ''' <summary>
    ''' Identical to CanRun except the final predicate is CanContinue, because it is used between
    ''' stages after work has begun.
    ''' </summary>
    Private Shared Function CanContinueInFlight(request As VelratoWorkspaceIdleAutoLoadRequest,
                                                version As Long,
                                                cancellation As CancellationTokenSource) As Boolean
        If cancellation.IsCancellationRequested OrElse
           Not VelratoWorkspacePerformanceOptions.AutoLoadAnalytics OrElse
           HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            Return False
        End If
        SyncLock SyncRoot
            If _interactionBlocked OrElse version <> _requestVersion OrElse Not ReferenceEquals(_pendingRequest, request) Then
                Return False
            End If
        End SyncLock
        If Not SilaWorkspaceActiveLoadScheduler.IsActiveModule(request.ModuleKey) Then
            Return False
        End If
        Return request.CanContinue Is Nothing OrElse request.CanContinue.Invoke()
    End Function

    ''' <summary>
    ''' Turns a stale or cancelled state into OperationCanceledException, so RunScheduledAsync
    ''' reports it as canceled rather than failed.
    ''' </summary>
    Private Shared Sub EnsureCurrent(request As VelratoWorkspaceIdleAutoLoadRequest,
                                     version As Long,
                                     cancellation As CancellationTokenSource)
        cancellation.Token.ThrowIfCancellationRequested()
        If Not CanContinueInFlight(request, version, cancellation) Then
            Throw New OperationCanceledException(cancellation.Token)
        End If
    End Sub

    ''' <summary>
    ''' The currency recheck and the Add happen in one lock, so a cancel that lands after the last
    ''' stage prevents the context from being recorded.
    ''' </summary>
    Private Shared Function TryMarkCompleted(request As VelratoWorkspaceIdleAutoLoadRequest,
                                             version As Long,
                                             cancellation As CancellationTokenSource,
                                             contextKey As String) As Boolean
        SyncLock SyncRoot
            If cancellation.IsCancellationRequested OrElse version <> _requestVersion OrElse
               Not ReferenceEquals(_pendingRequest, request) OrElse _interactionBlocked Then
                Return False
            End If
            CompletedContexts.Add(contextKey)
            Return True
        End SyncLock
    End Function

    ''' <summary>
    ''' For example, ModuleKey " Sales " with a factory returning "Q1 " gives "Sales::Q1". With no
    ''' factory, or a factory returning Nothing, the key is "Sales::".
    ''' </summary>
    Private Shared Function ResolveContextKey(request As VelratoWorkspaceIdleAutoLoadRequest) As String
        Dim filterKey = If(request.ContextKeyFactory Is Nothing, String.Empty, request.ContextKeyFactory.Invoke())
        Return request.ModuleKey.Trim() & "::" & (If(filterKey, String.Empty)).Trim()
    End Function

    Private Shared Sub CancelCurrent(moduleKey As String, reason As String)
        Dim cancellation As CancellationTokenSource = Nothing
        Dim request As VelratoWorkspaceIdleAutoLoadRequest = Nothing
        SyncLock SyncRoot
            ' A deferred request for this module is dropped even when no matching request is
            ' pending.
            If _deferredRequest IsNot Nothing AndAlso
               String.Equals(_deferredRequest.ModuleKey, moduleKey, StringComparison.OrdinalIgnoreCase) Then
                _deferredRequest = Nothing
            End If
            ' The trace below is written only when the pending request belonged to this module.
            If _pendingRequest Is Nothing OrElse
               Not String.Equals(_pendingRequest.ModuleKey, moduleKey, StringComparison.OrdinalIgnoreCase) Then
                Return
            End If
            cancellation = _pendingCancellation
            request = _pendingRequest
            _pendingCancellation = Nothing
            _pendingRequest = Nothing
            _requestVersion += 1
        End SyncLock
        CancelOnly(cancellation, request)
        SilaWorkspacePerformanceTrace.Write("idle_auto.cancel", moduleKey, "reason=" & reason)
    End Sub

    ''' <summary>
    ''' The measured time includes CancelActiveLoads, so a slow callback over 500 ms counts as a
    ''' slow incident.
    ''' </summary>
    Private Shared Sub CancelOnly(cancellation As CancellationTokenSource,
                                  request As VelratoWorkspaceIdleAutoLoadRequest)
        If cancellation Is Nothing Then
            Return
        End If
        Dim watch = Stopwatch.StartNew
        Try
            cancellation.Cancel()
            If request IsNot Nothing AndAlso request.CancelActiveLoads IsNot Nothing Then
                request.CancelActiveLoads.Invoke()
            End If
        Catch ex As ObjectDisposedException
        Finally
            watch.Stop()
            ReportCancellationDuration(watch.ElapsedMilliseconds)
        End Try
    End Sub

    ''' <summary>
    ''' Once health has left Healthy, further incidents are neither counted nor traced.
    ''' </summary>
    Private Shared Sub RegisterSlowIncident(kind As String, elapsedMilliseconds As Long)
        Dim demote As Boolean
        SyncLock SyncRoot
            If _healthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
                Return
            End If
            _slowIncidents += 1
            demote = _slowIncidents >= SlowIncidentLimit
            If demote Then
                _healthState = VelratoWorkspaceAutoLoadHealthState.OnDemandForSession
            End If
        End SyncLock
        SilaWorkspacePerformanceTrace.Write("idle_auto.slow", "Workspace",
                                            "kind=" & kind & ";durationMs=" & elapsedMilliseconds.ToString())
        ' CancelAll and RecordSlowSession run outside the lock. CancelAll's own cancellation
        ' report is then ignored, because health is no longer Healthy.
        If demote Then
            CancelAll()
            RecordSlowSession()
        End If
    End Sub

    ''' <summary>
    ''' Guarded by a flag, so it records at most once per session until ResetSession clears the
    ''' flag. The flag stays set even if the file write fails, so there is no retry this session.
    ''' </summary>
    Private Shared Sub RecordSlowSession()
        SyncLock SyncRoot
            If _slowSessionRecorded Then
                Return
            End If
            _slowSessionRecorded = True
        End SyncLock
        Try
            Dim path = GetSlowSessionPath()
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(path))
            Dim count As Integer
            ' The file holds a plain integer. Missing or unparsable content leaves count at 0, so
            ' the write produces 1. A file containing "2" becomes 3, which meets SlowSessionLimit.
            If IO.File.Exists(path) Then Integer.TryParse(IO.File.ReadAllText(path).Trim(), count)
            count += 1
            IO.File.WriteAllText(path, count.ToString())
            If count >= SlowSessionLimit Then
                VelratoWorkspacePerformanceOptions.AnalyticsMode = VelratoWorkspaceAnalyticsMode.OnDemand
                SyncLock SyncRoot
                    _healthState = VelratoWorkspaceAutoLoadHealthState.OnDemandForDevice
                End SyncLock
            End If
        Catch ex As Exception
            SilaWorkspacePerformanceTrace.Write("idle_auto.health_save_failed", "Workspace",
                                                "exception=" & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Function GetSlowSessionPath() As String
        Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                               "VelratoTechnology",
                               "TelvaBex",
                               "Workspace",
                               SlowSessionFileName)
    End Function

    ''' <summary>
    ''' Cancelling the token during any Task.Delay raises an OperationCanceledException subtype,
    ''' which ends the run through the canceled branch.
    ''' </summary>
    Private Shared Async Function RunScheduledAsync(request As VelratoWorkspaceIdleAutoLoadRequest,
                                                    version As Long,
                                                    cancellation As CancellationTokenSource) As Task
        Try
            Await Task.Delay(VelratoWorkspacePerformanceOptions.AnalyticsIdleDelay, cancellation.Token)
            Dim elapsed As Integer
            ' Only delay time is added to elapsed, so time spent evaluating CanRun does not count
            ' toward the 30000 ms cap.
            Do While Not CanRun(request, version, cancellation) AndAlso elapsed < MaximumReadinessWaitMilliseconds
                cancellation.Token.ThrowIfCancellationRequested()
                Await Task.Delay(RetryReadinessMilliseconds, cancellation.Token)
                elapsed += RetryReadinessMilliseconds
            Loop
            ' If the request is still not ready after the cap, the run ends without a trace event.
            If Not CanRun(request, version, cancellation) Then
                Return
            End If

            Dim contextKey = ResolveContextKey(request)
            SyncLock SyncRoot
                ' The completion check comes after readiness, because the context key can depend
                ' on filter state that readiness waited for.
                If CompletedContexts.Contains(contextKey) Then
                    Return
                End If
            End SyncLock

            If request.OnStarting IsNot Nothing Then
                request.OnStarting.Invoke()
            End If
            SilaWorkspacePerformanceTrace.Write("idle_auto.start", request.ModuleKey, "scope=Summary,VisibleChart")

            Dim summaryStage = Await request.LoadSummaryAndVisibleChartAsync.Invoke(cancellation.Token)
            EnsureCurrent(request, version, cancellation)
            ' A stage result other than Committed stops the run without marking the context, so a
            ' later Schedule for the same context can retry it.
            If summaryStage <> SilaWorkspaceIdleAutoLoadStageResult.Committed Then
                SilaWorkspacePerformanceTrace.Write("idle_auto.incomplete", request.ModuleKey, "scope=Summary,VisibleChart")
                Return
            End If

            If request.LoadMovementFirstPageAsync IsNot Nothing Then
                ' The pause between the summary stage and the movement stage is cancellable, and
                ' currency is rechecked after it.
                Await Task.Delay(ProgressivePauseMilliseconds, cancellation.Token)
                EnsureCurrent(request, version, cancellation)
                SilaWorkspacePerformanceTrace.Write("idle_auto.stage", request.ModuleKey, "scope=MovementFirstPage")
                Dim movementStage = Await request.LoadMovementFirstPageAsync.Invoke(cancellation.Token)
                EnsureCurrent(request, version, cancellation)
                If movementStage <> SilaWorkspaceIdleAutoLoadStageResult.Committed Then
                    SilaWorkspacePerformanceTrace.Write("idle_auto.incomplete", request.ModuleKey, "scope=MovementFirstPage")
                    Return
                End If
            End If

            If Not TryMarkCompleted(request, version, cancellation, contextKey) Then
                SilaWorkspacePerformanceTrace.Write("idle_auto.incomplete", request.ModuleKey, "scope=Completion")
                Return
            End If
            SilaWorkspacePerformanceTrace.Write("idle_auto.complete", request.ModuleKey, contextKey)
        Catch ex As OperationCanceledException
            SilaWorkspacePerformanceTrace.Write("idle_auto.canceled", request.ModuleKey, Nothing)
        Catch ex As Exception
            SilaWorkspacePerformanceTrace.Write("idle_auto.failed", request.ModuleKey,
                                                "exception=" & ex.GetType().Name)
        Finally
            ' The pending fields are cleared only if they still hold this run's source, so a newer
            ' request scheduled meanwhile is not wiped. The source is disposed in every case.
            SyncLock SyncRoot
                If ReferenceEquals(_pendingCancellation, cancellation) Then
                    _pendingCancellation = Nothing
                    _pendingRequest = Nothing
                End If
            End SyncLock
            cancellation.Dispose()
        End Try
    End Function

End Class
