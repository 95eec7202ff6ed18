' Static rules that choose a trusted current time and turn license terms into a
' LicenseRuntimeDecision. ResolveUtc and ResolveOfflineUtc compute an effective time from the wall
' clock, a verified server time or session start, monotonic elapsed time, and the last observed
' time. Evaluate first handles the wall clock moving backward, then dispatches by kind to the
' perpetual offline-age check or to the expiry check. Results are built only through Allowed,
' Advisory and Blocked. Subscriptions and unknown kinds can be blocked; perpetual and trial
' results stay allowed and only add a reason and flags.
Option Strict On
Option Explicit On
Option Infer Off

Imports System

Public NotInheritable Class LicenseRuntimePolicy
    ''' <summary>
    ''' Backward clock movement up to this size is treated as ordinary drift rather than rollback.
    ''' </summary>
    Public Shared ReadOnly ClockRollbackTolerance As TimeSpan = TimeSpan.FromHours(24)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' With no verified server time the local clock is returned as is; otherwise the result is
    ''' server time plus elapsed, never earlier than observedUtc, e.g. server 10:00 plus 2h is
    ''' 12:00, but observed 13:00 gives 13:00.
    ''' </summary>
    Public Shared Function ResolveUtc(ByVal localUtc As Date, ByVal verifiedServerUtc As Date?, ByVal elapsed As TimeSpan, ByVal observedUtc As Date) As Date
        If Not verifiedServerUtc.HasValue Then Return localUtc

        Dim protectedUtc As Date = verifiedServerUtc.Value.Add(elapsed)
        Return If(protectedUtc < observedUtc, observedUtc, protectedUtc)
    End Function

    ''' <summary>
    ''' True only when the local time is strictly behind the observed time by at most 24h, e.g. 11h
    ''' behind is drift, 25h behind or equal times are not.
    ''' </summary>
    Public Shared Function IsToleratedClockDrift(ByVal localUtc As Date, ByVal observedUtc As Date) As Boolean
        Return localUtc < observedUtc AndAlso observedUtc - localUtc <= ClockRollbackTolerance
    End Function

    Public Shared Function ResolveOfflineUtc(ByVal localUtc As Date, ByVal sessionStartedUtc As Date, ByVal elapsed As TimeSpan, ByVal observedUtc As Date) As Date
        ' Offline advisory counts only monotonic elapsed time from an already
        ' trusted boundary. It must not move forward merely because the current
        ' wall clock is fast; small ordinary drift is ignored rather than charged.
        If IsToleratedClockDrift(localUtc, observedUtc) Then
            ' Within tolerance the wall clock is ignored and only non-negative elapsed time is
            ' added to the observed time.
            Return observedUtc.Add(If(elapsed < TimeSpan.Zero, TimeSpan.Zero, elapsed))
        End If
        ' A backward jump beyond tolerance is returned unchanged rather than replaced with a
        ' protected value.
        If localUtc < observedUtc Then Return localUtc

        ' Otherwise the later of local time and session start plus elapsed wins, e.g. start 08:00
        ' plus 3h gives 11:00; local 10:30 yields 11:00, local 12:00 yields 12:00.
        Dim protectedStartUtc As Date = sessionStartedUtc.Add(If(elapsed < TimeSpan.Zero, TimeSpan.Zero, elapsed))
        Return If(localUtc > protectedStartUtc, localUtc, protectedStartUtc)
    End Function

    Public Shared Function HaveLicenseTermsChanged(ByVal previousKind As String, ByVal previousExpiry As Date,
                                                   ByVal currentKind As String, ByVal currentExpiry As Date) As Boolean
        ' Kinds compare case-insensitively, and two null kinds count as equal; expiries compare by
        ' exact ticks, so any difference counts as a change.
        Return Not String.Equals(previousKind, currentKind, StringComparison.OrdinalIgnoreCase) OrElse
               previousExpiry <> currentExpiry
    End Function

    Public Shared Function Evaluate(ByVal kind As LicenseKind, ByVal validUntilUtc As Date?, ByVal lastSuccessfulCheckUtc As Date,
                                    ByVal nowUtc As Date, ByVal expiryWarningDays As Integer,
                                    ByVal perpetualOfflineWarningDays As Integer, ByVal perpetualOfflineBlockDays As Integer) As LicenseRuntimeDecision
        ' Small drift pins now to the last successful check, so zero time is counted instead of
        ' reporting rollback.
        If IsToleratedClockDrift(nowUtc, lastSuccessfulCheckUtc) Then nowUtc = lastSuccessfulCheckUtc
        ' A larger rollback blocks a subscription but only advises an online check for other
        ' kinds.
        If nowUtc < lastSuccessfulCheckUtc Then
            Return If(kind = LicenseKind.Subscription,
                      [Blocked](LicenseDecisionReason.ClockRollbackDetected, requiresOnlineCheck:=True),
                      Advisory(LicenseDecisionReason.ClockRollbackDetected, showExpiryWarning:=False, requiresOnlineCheck:=True))
        End If

        Select Case kind
            Case LicenseKind.Perpetual
                Return EvaluatePerpetual(lastSuccessfulCheckUtc, nowUtc, perpetualOfflineWarningDays, perpetualOfflineBlockDays)
            Case LicenseKind.Trial
                Return EvaluateExpiring(validUntilUtc, nowUtc, expiryWarningDays, enforceExpiry:=False)
            Case LicenseKind.Subscription
                Return EvaluateExpiring(validUntilUtc, nowUtc, expiryWarningDays, enforceExpiry:=True)
            Case Else
                Return [Blocked](LicenseDecisionReason.UnsupportedLicenseKind, requiresOnlineCheck:=True)
        End Select
    End Function

    Private Shared Function EvaluatePerpetual(ByVal lastSuccessfulCheckUtc As Date, ByVal nowUtc As Date,
                                              ByVal warningDays As Integer, ByVal blockDays As Integer) As LicenseRuntimeDecision
        ' Fractional days, e.g. 20.5 days with warning 14 and block 30 exceeds only the warning
        ' threshold and returns an advisory requiring an online check.
        Dim elapsedDays As Double = (nowUtc - lastSuccessfulCheckUtc).TotalDays
        If elapsedDays > blockDays Then Return Advisory(LicenseDecisionReason.OnlineCheckRequired, False, True)
        If elapsedDays > warningDays Then Return Advisory(LicenseDecisionReason.OnlineCheckRequired, False, True)
        Return Allowed()
    End Function

    Private Shared Function EvaluateExpiring(ByVal validUntilUtc As Date?, ByVal nowUtc As Date, ByVal warningDays As Integer,
                                             ByVal enforceExpiry As Boolean) As LicenseRuntimeDecision
        ' Without an expiry, subscriptions are blocked and trials remain allowed with an
        ' online-check request.
        If Not validUntilUtc.HasValue Then
            Return If(enforceExpiry, [Blocked](LicenseDecisionReason.MissingExpiration, True),
                      Advisory(LicenseDecisionReason.MissingExpiration, False, True))
        End If
        If enforceExpiry AndAlso nowUtc >= validUntilUtc.Value Then Return [Blocked](LicenseDecisionReason.Expired, True)
        If nowUtc > validUntilUtc.Value Then Return Advisory(LicenseDecisionReason.Expired, False, True)
        ' Negative warning days are clamped to zero; e.g. expiry in 5 days with 7 warning days
        ' sets the warning flag and needs no online check.
        If validUntilUtc.Value <= nowUtc.AddDays(Math.Max(0, warningDays)) Then Return Advisory(LicenseDecisionReason.ExpiringSoon, True, False)
        Return Allowed()
    End Function

    Private Shared Function Allowed() As LicenseRuntimeDecision
        Return New LicenseRuntimeDecision(True, LicenseDecisionReason.None, False, False)
    End Function

    ''' <summary>
    ''' Still allowed; the reason and flags tell the caller what to surface.
    ''' </summary>
    Private Shared Function Advisory(ByVal reason As LicenseDecisionReason, ByVal showExpiryWarning As Boolean,
                                     ByVal requiresOnlineCheck As Boolean) As LicenseRuntimeDecision
        Return New LicenseRuntimeDecision(True, reason, showExpiryWarning, requiresOnlineCheck)
    End Function

    Private Shared Function [Blocked](ByVal reason As LicenseDecisionReason, ByVal requiresOnlineCheck As Boolean) As LicenseRuntimeDecision
        Return New LicenseRuntimeDecision(False, reason, False, requiresOnlineCheck)
    End Function
End Class
