Imports System.Threading

''' <summary>
''' THE AUTO-TRIGGERS around a manual cycle (plan sections 3 b, c, 10): run an
''' automatic pass shortly after sign-in (5 seconds), then every 30 minutes,
''' but only when the user has been idle 60 seconds and is connected. Never
''' interrupts work (it waits for idle), and the not-allowed situations are
''' left alone instead of looping. A manual pass has priority: when one is
''' running an automatic pass is not started and is reported as busy at once.
''' </summary>
Public NotInheritable Class VelratoOfflineAutoSync
    Implements IDisposable

    Public Const FirstDelaySeconds As Integer = 5
    Public Const PeriodMinutes As Integer = 30
    Public Const IdleSecondsNeeded As Integer = 60
    Public Const RetryIdleSeconds As Integer = 15

    ' The auto pass uses the code's own default mode (always "all" for now).
    Public DefaultMode As String = "all"

    ' Counts how many automatic-pass timers were ever created, for the
    ' diagnostics screen (0 = inert). CyclesStarted counts real passes that
    ' were claimed and started.
    Public Shared TimersCreated As Integer
    Public Shared CyclesStarted As Integer

    Private ReadOnly _env As VelratoOfflineAutoSyncEnvironment
    Private _startTimer As System.Windows.Forms.Timer
    Private _periodTimer As System.Windows.Forms.Timer
    Private _cancel As CancellationTokenSource
    Private _disposed As Boolean
    ' Internal one-automatic-pass per instance guard (the runner also guards
    ' per process).
    Private _active As Integer

    ''' <summary>Takes a copy of the host environment; the host fills the delegates.</summary>
    Public Sub New(environment As VelratoOfflineAutoSyncEnvironment)
        ' Fails fast so every later member can read _env without a null check; the delegates
        ' inside it may still be null.
        If environment Is Nothing Then Throw New ArgumentNullException("environment")
        _env = environment
    End Sub

    ''' <summary>The gate (suggestion 7): automation is on AND there is a complete store.</summary>
    Public Function IsEligible() As Boolean
        ' A null or throwing sense counts as not eligible, so a broken host closes the gate
        ' instead of throwing out of a timer tick; only OutOfMemoryException escapes.
        Try
            Return _env.SwitchOn IsNot Nothing AndAlso _env.SwitchOn.Invoke() AndAlso _
                   _env.IsProvisioned IsNot Nothing AndAlso _env.IsProvisioned.Invoke()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    ''' <summary>Starts the trigger timers (once) when eligible: 5 seconds after sign-in, then every 30 minutes.</summary>
    Public Sub Start()
        ' The start timer marks that timers exist, so repeated calls create none. When not
        ' eligible nothing is created, and a later Start can try again.
        If _disposed OrElse _startTimer IsNot Nothing Then Return
        If Not IsEligible() Then Return
        ' Dispose cancels this source, so a pass still running sees cancellation through its
        ' token.
        _cancel = New CancellationTokenSource()
        _startTimer = New System.Windows.Forms.Timer() With {.Interval = 5 * 1000}
        Interlocked.Increment(TimersCreated)   ' one more automatic-pass timer exists
        AddHandler _startTimer.Tick, AddressOf StartTimerTick
        _startTimer.Start()
        ' The 30-minute timer; each tick re-arms its interval (plan section 10).
        _periodTimer = New System.Windows.Forms.Timer() With {.Interval = 30 * 60 * 1000}
        Interlocked.Increment(TimersCreated)
        AddHandler _periodTimer.Tick, AddressOf PeriodTimerTick
        _periodTimer.Start()
    End Sub

    Private Sub StartTimerTick(sender As Object, e As EventArgs)
        ' Stopped before triggering, so the sign-in pass is tried once even when TriggerAsync
        ' answers busy or not allowed.
        _startTimer.Stop()                     ' one shot
        TriggerAsync("signin", False)
    End Sub

    ' The 30-minute tick. Re-arms the timer according to due-vs-postponed
    ' (plan section 10): a genuinely due pass (connected, idle, store not busy)
    ' leaves the 30-minute interval in place; when the user is busy/disconnected,
    ' or the store is open in a consuming screen, the interval drops to 15
    ' seconds so the pass is caught one tick after the user leaves. TriggerAsync
    ' then performs the pass (it enforces its own gates). Public so tests can
    ' drive it without a Windows timer.
    Private Sub PeriodTimerTick(sender As Object, e As EventArgs)
        PeriodicTick()
    End Sub

    Public Function PeriodicTick() As Boolean
        If _disposed Then Return False
        If Not IsEligible() Then Return False
        ' A null IdleSeconds reads as 0 (active), so periodic passes never run without an idle
        ' sense; a null IsConnected reads as connected.
        Dim idle As Integer = If(_env.IdleSeconds Is Nothing, 0, _env.IdleSeconds.Invoke())
        Dim connected As Boolean = If(_env.IsConnected Is Nothing, True, _env.IsConnected.Invoke())
        Dim storeBusy As Boolean = _env.IsSaving IsNot Nothing AndAlso _env.IsSaving.Invoke()
        ' The interval is chosen before the gate below: 15 * 1000 = 15000 ms while postponed, 30 *
        ' 60 * 1000 = 1800000 ms once due.
        If _periodTimer IsNot Nothing Then
            If connected AndAlso idle >= IdleSecondsNeeded AndAlso Not storeBusy Then
                _periodTimer.Interval = PeriodMinutes * 60 * 1000      ' genuinely due
            Else
                _periodTimer.Interval = RetryIdleSeconds * 1000        ' busy/disconnected/store: re-check soon
            End If
        End If
        ' Same conditions as the interval choice. True means a pass was requested, not that one
        ' started, since TriggerAsync may still answer busy.
        If Not connected OrElse idle < IdleSecondsNeeded OrElse storeBusy Then Return False
        TriggerAsync("periodic", False)
        Return True
    End Function

    ''' <summary>
    ''' Performs one automatic pass when the rules allow it. Returns a completed
    ''' status at once for the not-allowed situations (never a deferral loop); a
    ''' pass that is running returns "busy" at once; otherwise runs the
    ''' one pass off the UI thread and returns its status (the caller may ignore
    ''' the task — the status event is raised through the host's Post too).
    ''' </summary>
    Public Function TriggerAsync(reason As String, manual As Boolean,
                                 Optional mode As String = Nothing) As Task(Of VelratoOfflineRunnerStatus)
        ' Not-allowed calls finish synchronously: "off" when the switch is off or missing,
        ' otherwise "not_provisioned". This also applies after Dispose.
        If _disposed OrElse Not IsEligible() Then
            Dim switchOn As Boolean
            Try
                switchOn = _env.SwitchOn IsNot Nothing AndAlso _env.SwitchOn.Invoke()
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                switchOn = False
            End Try
            Return Task.FromResult(New VelratoOfflineRunnerStatus() With
                {.Result = If(switchOn, "not_provisioned", "off")})
        End If
        ' Manual always wins: while one is running the automatic pass starts
        ' nothing and reports busy at once (skips are not queued).
        If SilaOfflineSyncRunner.IsRunning OrElse Interlocked.CompareExchange(_active, 1, 0) <> 0 Then
            ' Reached when the runner reports a pass or this instance already holds _active.
            ' CompareExchange claims the slot atomically, so two triggers at once cannot both
            ' start.
            Return Task.FromResult(New VelratoOfflineRunnerStatus() With {.Result = "busy"})
        End If
        ' A real pass is starting: count it; paths that end without starting
        ' stay uncounted.
        Interlocked.Increment(CyclesStarted)
        ' Without a prior Start there is no token source, and the pass runs uncancellable.
        Dim token As CancellationToken =
            If(_cancel Is Nothing, CancellationToken.None, _cancel.Token)
        Dim options As VelratoOfflineRunnerOptions
        Try
            ' A null BuildOptions or null options throws here. The catch releases _active so the
            ' guard is not left claimed, and rethrows to the caller; CyclesStarted has already
            ' counted it.
            options = _env.BuildOptions.Invoke()
            ' Precedence: the argument, then DefaultMode, then "all"; an empty string counts as
            ' unset.
            options.Mode = If(String.IsNullOrEmpty(mode),
                              If(String.IsNullOrEmpty(DefaultMode), "all", DefaultMode), mode)
        Catch ex As Exception
            Interlocked.Exchange(_active, 0)
            Throw
        End Try
        ' From here on, Execute owns releasing _active.
        Return Task.Run(Function() Execute(options, token))
    End Function

    Private Function Execute(options As VelratoOfflineRunnerOptions, token As CancellationToken) _
            As VelratoOfflineRunnerStatus
        Dim status As VelratoOfflineRunnerStatus
        Try
            ' A null store means it cannot open right now and is reported as "store_busy", not
            ' "error". The store is disposed before the status is raised.
            Using store As VelratoOfflineStore = _env.OpenStore.Invoke()
                If store Is Nothing Then
                    status = New VelratoOfflineRunnerStatus() With
                        {.Result = "store_busy", .LastRunUtc = DateTime.UtcNow}
                Else
                    status = SilaOfflineSyncRunner.RunCycle(store, options, token)
                End If
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Any failure from OpenStore or RunCycle becomes an "error" status carrying only the
            ' exception type name.
            status = New VelratoOfflineRunnerStatus() With
                {.Result = "error", .Message = ex.GetType().Name, .LastRunUtc = DateTime.UtcNow}
        End Try
        ' Released before Raise, so a StatusChanged handler that triggers again is not refused by
        ' this instance's guard.
        Interlocked.Exchange(_active, 0)
        Raise(status)
        Return status
    End Function

    Public Event StatusChanged As Action(Of VelratoOfflineRunnerStatus)

    Private Sub Raise(status As VelratoOfflineRunnerStatus)
        ' With Post, the event goes through the host's marshalling. Without it, handlers run on
        ' the thread-pool thread that ran Execute.
        If _env.Post IsNot Nothing Then
            _env.Post.Invoke(Sub()
                          RaiseEvent StatusChanged(status)
                      End Sub)
        Else
            RaiseEvent StatusChanged(status)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _disposed Then Return
        _disposed = True
        Try
            If _cancel IsNot Nothing Then
                ' Cancelled before disposal so a running pass is told to stop. Disposing the
                ' timers ends all further ticks.
                _cancel.Cancel()
                _cancel.Dispose()
            End If
        Catch ex As ObjectDisposedException
            ' already disposed: nothing to cancel
        End Try
        If _startTimer IsNot Nothing Then _startTimer.Dispose()
        If _periodTimer IsNot Nothing Then _periodTimer.Dispose()
    End Sub

End Class
