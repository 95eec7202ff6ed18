''' <summary>
''' The composition layer for the connection-lost story: connection monitor
''' -> main-screen button -> "work offline" -> desk, connecting everything
''' without replacing anything. The coordinator owns the HOST-SIDE state
''' only: consecutive failure counting (pulses), loss detection,
''' showing/hiding the button, and the throttled ask at loss / behavior after
''' choosing "work offline" (gated by the automatic mode). It never mounts a
''' desk itself - it raises "open the desk" and the host opens the desk
''' normally, so this class manages NO mode flag and NO navigation
''' bookkeeping.
'''
''' Detection: consecutive pulse failures confirm a loss. The pulses come from
''' the host's own timer; this class runs no background pulse.
'''
''' The senses are injected so the coordinator stays testable without a form:
''' the host decides what "eligible" means, whether offline data exists,
''' whether the user is available right now (idle/busy), and wires the
''' callbacks.
''' </summary>
Public NotInheritable Class VelratoOfflineLossCoordinator
    ''' <summary>Consecutive pulse failures that confirm a real loss (plan default).</summary>
    Public Const FailuresToLose As Integer = 2
    ''' <summary>Minimum gap between two asks (suggestion 3.1: at most one ask per 10 minutes).</summary>
    Public Const AskGapMinutes As Integer = 10
    ''' <summary>Minimum gap between two automatic work cycles after reconnect (suggestion 2.5).</summary>
    Public Const CycleGapSeconds As Integer = 60

    Private ReadOnly _env As VelratoOfflineLossEnvironment
    Private _failures As Integer
    Private _lost As Boolean
    Private _outageEligible As Boolean
    Private _buttonShown As Boolean
    Private _askedThisOutage As Boolean
    ''' <summary>
    ''' MinValue means never asked and is tested explicitly below, so the first ask is never
    ''' throttled.
    ''' </summary>
    Private _lastAsk As DateTime = DateTime.MinValue
    ''' <summary>
    ''' MinValue makes the first reconnect always clear the 60-second gap.
    ''' </summary>
    Private _lastCycle As DateTime = DateTime.MinValue

    ''' <summary>Takes a copy of the host environment; the host fills the delegates.</summary>
    Public Sub New(environment As VelratoOfflineLossEnvironment)
        If environment Is Nothing Then Throw New ArgumentNullException("environment")
        _env = environment
    End Sub

    ''' <summary>True while a loss is confirmed and not yet cleared.</summary>
    Public ReadOnly Property IsLost As Boolean
        Get
            Return _lost
        End Get
    End Property

    ''' <summary>Whether the host reported the button visible (1:1 mirror).</summary>
    Public ReadOnly Property ButtonShown As Boolean
        Get
            Return _buttonShown
        End Get
    End Property

    ''' <summary>
    ''' Only differences between Clock values are used, so any consistent injected clock works for
    ''' tests.
    ''' </summary>
    Private Function Clock() As DateTime
        If _env.Now IsNot Nothing Then Return _env.Now.Invoke()
        Return DateTime.UtcNow
    End Function

    ''' <summary>
    ''' A null or throwing sense reads as false, so the button, asks and cycles are skipped rather
    ''' than throwing into the host timer.
    ''' </summary>
    Private Function Check(f As Func(Of Boolean)) As Boolean
        Try
            Return f IsNot Nothing AndAlso f()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    ''' <summary>Feed every connectivity pulse result here, from the host's own UI timer.</summary>
    Public Sub OnProbe(ok As Boolean)
        If ok Then
            ' Any success resets the count, so failures must be consecutive: fail, ok, fail never
            ' confirms a loss.
            Dim hadFailures As Boolean = (_failures > 0)
            _failures = 0
            If (hadFailures OrElse _lost) AndAlso _lost Then
                ' A confirmed loss just cleared. This class manages no mode
                ' and opens nothing: during a desk it tells the user to
                ' continue; on the main screen the notice comes up and they
                ' simply open the desk normally.
                Dim wasEligible As Boolean = _outageEligible
                _lost = False
                _outageEligible = False
                _askedThisOutage = False
                ' Reconnect effects happen only for outages where the button was shown; other
                ' outages clear silently.
                If wasEligible Then
                    SetButton(False)
                    ' The desk banner flips to the reconnect wording now.
                    VelratoOfflineNotices.DeskTopLine = VelratoOfflineNotices.ReconnectedDeskLine
                    If _env.ShowReconnectNotice IsNot Nothing Then _env.ShowReconnectNotice.Invoke()
                    ' Suggestion 2.5: one automatic work cycle as soon as the
                    ' connection is back, with a gap after the last cycle. No
                    ' cycle when the gate is closed.
                    Dim at As DateTime = Clock()
                    ' Example: cycles start at clock 0 s and 65 s, but not at 40 s.
                    If (at - _lastCycle).TotalSeconds >= CycleGapSeconds AndAlso Check(_env.Eligible) Then
                        _lastCycle = at
                        If _env.StartCycle IsNot Nothing Then _env.StartCycle.Invoke()
                    End If
                End If
            End If
            Return
        End If
        ' Counting continues through the outage, so every failed pulse from the second onward
        ' re-evaluates the gate below.
        _failures += 1
        If _failures < FailuresToLose Then Return
        ' Only the confirming pulse resets the per-outage flags; later pulses in the same outage
        ' keep them.
        If Not _lost Then
            _lost = True
            _askedThisOutage = False
            ' The ask is decided once at the loss (suggestion 3.1): the
            ' outage's eligibility is recorded below so a later pulse in the
            ' same outage never re-opens an ask.
            _outageEligible = False
        End If
        ' Checked on every failed pulse, so the button can appear later in the outage once both
        ' hold; it is never hidden here.
        If Not Check(_env.Eligible) OrElse Not Check(_env.HasOfflineData) Then Return
        _outageEligible = True
        SetButton(True)
        If _askedThisOutage Then Return
        Dim now As DateTime = Clock()
        ' An ask within 10 minutes of the last one is dropped for the whole outage, not postponed.
        If _lastAsk <> DateTime.MinValue AndAlso (now - _lastAsk).TotalMinutes < AskGapMinutes Then
            _askedThisOutage = True
            Return
        End If
        ' A busy user is not marked as asked, so the next failed pulse tries again.
        If Not Check(_env.UserAvailable) Then Return
        _askedThisOutage = True
        _lastAsk = now
        ' A "no" answer still uses up the outage's one ask.
        If Check(_env.AutomaticMode) Then
            VelratoOfflineNotices.DeskTopLine = VelratoOfflineNotices.AutoLine
            If _env.OpenDesk IsNot Nothing Then _env.OpenDesk.Invoke(True)
        ElseIf _env.Ask IsNot Nothing AndAlso _env.Ask.Invoke() Then
            VelratoOfflineNotices.DeskTopLine = String.Empty
            If _env.OpenDesk IsNot Nothing Then _env.OpenDesk.Invoke(False)
        End If
    End Sub

    Private Sub SetButton(visible As Boolean)
        ' The callback fires only on a change, so ButtonShown mirrors what the host was last told.
        If _buttonShown = visible Then Return
        _buttonShown = visible
        If _env.SetButtonVisible IsNot Nothing Then _env.SetButtonVisible.Invoke(visible)
    End Sub

    ''' <summary>
    ''' The user clicked "work offline" on the main button: open the desk the
    ''' same way the ask's "yes" opens it (no mode flag exists or is needed).
    ''' </summary>
    Public Sub OpenFromButton()
        ' The banner is cleared so an auto or reconnect line does not show on a desk opened by
        ' hand.
        If _env.OpenDesk IsNot Nothing Then
            VelratoOfflineNotices.DeskTopLine = String.Empty
            _env.OpenDesk.Invoke(False)
        End If
    End Sub
End Class
