' Decides offline, from a saved company card and a set of injected machine facts and clocks,
' whether work may go on, and turns each refusal into a short reason code and an Arabic line.
' Evaluate wraps EvaluateCore, which checks that the card is complete and for this product, then
' branches on the card's route. The grouped route builds a SilaLicenseSession whose registry and
' transport delegates throw and lets it judge the saved lease; the legacy and cloud routes check
' the card's grant directly. Both routes end in a clone-mark check and a days-left countdown, and
' every refusal is built through Refuse. RefusalLine and DaysLeftLine map a decision to the text
' shown to the operator.
Imports System.Globalization
Imports System.Text

''' <summary>
''' Decides whether work may continue offline, from one saved company card
''' and with no registry or network access.
''' </summary>
Public NotInheritable Class SilaOfflineLicence

    ''' <summary>
    ''' Operator-facing lines. The Format constants each take one {0} placeholder, filled with
    ''' InvariantCulture so numbers and dates always use ASCII digits.
    ''' </summary>
    Public Const NotVerifiableMessage As String = _
        "تعذر التحقق من ترخيص هذا الجهاز دون اتصال. اتصل بالإنترنت وافتح البرنامج مرة."
    Public Const NotAvailableMessage As String = _
        "العمل دون اتصال غير متاح في هذا الترخيص."
    Public Const GraceExceededMessage As String = _
        "مضت مدة طويلة دون اتصال بالإنترنت. اتصل بالإنترنت ليتجدد التحقق تلقائيًا؛ التفعيل محفوظ."
    Public Const RenewalNeededMessage As String = _
        "يلزم الاتصال بالإنترنت لتجديد التحقق من الاشتراك؛ التفعيل محفوظ."
    Public Const SubscriptionEndedFormat As String = _
        "انتهى الاشتراك بتاريخ {0}. بعد التجديد اتصل بالإنترنت ليصل التجديد بنفس الكود."
    Public Const DaysLeftFormat As String = _
        "بقي {0} يومًا للعمل دون إنترنت. اتصل بالإنترنت مرة قبل انتهائها."
    Public Const AnotherDeviceMessage As String = _
        "تجهيز العمل دون اتصال لهذا الترخيص تم على جهاز آخر. افتح البرنامج على هذا الجهاز والإنترنت متصل مرة واحدة."
    Public Const ClockMessage As String = _
        "تاريخ الجهاز أقدم من آخر مرة اتصل فيها البرنامج. صحّح التاريخ والوقت ثم أعد المحاولة."
    Public Const GraceDaysFormat As String = _
        "مضى أكثر من {0} يومًا دون اتصال بالإنترنت. افتح البرنامج والإنترنت متصل مرة واحدة ليتجدد التحقق؛ التفعيل محفوظ."

    ''' <summary>
    ''' Private so the class cannot be instantiated; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The Arabic refusal line for a specific denial, so the operator sees
    ''' the reason rather than a generic line.
    ''' </summary>
    Public Shared Function RefusalLine(decision As SilaOfflineLicenceDecision, card As SilaOfflineCompanyCard) As String
        ' A missing decision is shown as the generic not-verifiable line rather than failing, and
        ' an allowed decision yields an empty line.
        If decision Is Nothing Then Return NotVerifiableMessage
        If decision.Allowed Then Return String.Empty

        Select Case decision.Reason
            Case "grace"
                ' BlockDays comes only from the card's grant, so a "grace" refusal from the
                ' grouped route, whose card may carry no grant, falls back to the decision's own
                ' message. For example, BlockDays 30 gives the grace line with 30 in it.
                Dim blockDays = If(card IsNot Nothing AndAlso card.LicenceGrant IsNot Nothing, _
                                   card.LicenceGrant.BlockDays, 0)
                If blockDays > 0 Then
                    Return String.Format(CultureInfo.InvariantCulture, GraceDaysFormat, blockDays)
                End If
                Return decision.Message
            ' A wrong machine hash and a clone mark both mean the offline setup belongs to another
            ' device, so they share one line.
            Case "grant-device", "clone"
                Return AnotherDeviceMessage
            Case "CLOCK_ROLLBACK"
                Return ClockMessage
            ' Other reasons, such as "expired", already carry their formatted message from Refuse.
            Case Else
                Return decision.Message
        End Select
    End Function

    ''' <summary>The Arabic countdown line for the days left before the offline grace runs out.</summary>
    Public Shared Function DaysLeftLine(daysLeft As Integer) As String
        Return String.Format(CultureInfo.InvariantCulture, DaysLeftFormat, daysLeft)
    End Function

    Public Shared Function Allow(Optional daysLeft As Integer = 0) As SilaOfflineLicenceDecision
        ' A negative countdown is clamped to 0, so DaysLeft is never negative.
        Return New SilaOfflineLicenceDecision(SilaOfflineLicenceOutcome.Allowed, "ok", String.Empty, _
                                              If(daysLeft < 0, 0, daysLeft))
    End Function

    Public Shared Function Refuse(outcome As SilaOfflineLicenceOutcome, reason As String,
                                  Optional message As String = Nothing) As SilaOfflineLicenceDecision
        ' Refuse can never yield an allowed decision; a caller passing Allowed gets NotVerifiable
        ' instead.
        If outcome = SilaOfflineLicenceOutcome.Allowed Then outcome = SilaOfflineLicenceOutcome.NotVerifiable
        Dim text = message
        ' With no message given, the default text follows the outcome; only GraceExceeded and
        ' NotAvailable have their own lines.
        If String.IsNullOrEmpty(text) Then
            Select Case outcome
                Case SilaOfflineLicenceOutcome.GraceExceeded
                    text = GraceExceededMessage
                Case SilaOfflineLicenceOutcome.NotAvailable
                    text = NotAvailableMessage
                Case Else
                    text = NotVerifiableMessage
            End Select
        End If
        ' An empty reason becomes "unknown", so Reason is never empty. Refusals always carry 0
        ' days left.
        Return New SilaOfflineLicenceDecision(outcome, If(String.IsNullOrEmpty(reason), "unknown", reason), text, 0)
    End Function

    ''' <summary>
    ''' Fails closed: a missing or incomplete card, a different product, any
    ''' mismatch or any exception refuses; only a card that passes every check
    ''' allows work.
    ''' </summary>
    Public Shared Function Evaluate(card As SilaOfflineCompanyCard,
                                    env As SilaOfflineLicenceEnvironment) As SilaOfflineLicenceDecision
        Try
            ' Every failure in EvaluateCore or the session, including the registry and network
            ' delegates below when they throw, becomes a NotVerifiable "exception" refusal. The
            ' filter lets OutOfMemoryException propagate.
            Return EvaluateCore(card, env)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "exception")
        End Try
    End Function

    Private Shared Function EvaluateCore(card As SilaOfflineCompanyCard,
                                         env As SilaOfflineLicenceEnvironment) As SilaOfflineLicenceDecision
        If card Is Nothing OrElse env Is Nothing Then
            Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "card")
        End If

        Dim facts = card.Licence
        If facts Is Nothing OrElse Not facts.IsComplete() Then
            Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "card-incomplete")
        End If
        ' A blank product name in the environment refuses as well. The product comparison trims
        ' both sides and ignores case, and a mismatch is reported as NotAvailable, not
        ' NotVerifiable.
        If String.IsNullOrWhiteSpace(env.SilaProductName) OrElse
           Not String.Equals(facts.Product.Trim(), env.SilaProductName.Trim(), StringComparison.OrdinalIgnoreCase) Then
            Return Refuse(SilaOfflineLicenceOutcome.NotAvailable, "product")
        End If

        Select Case facts.Route
            Case "grouped"
                Dim machine = env.DeviceFingerprint
                Dim fingerprintProvider = env.DeviceFingerprintProvider
                ' When a provider is set it replaces the static fingerprint and is called on each
                ' evaluation.
                If fingerprintProvider IsNot Nothing Then machine = fingerprintProvider.Invoke()
                ' All four inputs are needed later: the root, app code and machine to resolve the
                ' grouped root, and the clone-mark delegate after the lease is accepted.
                If String.IsNullOrWhiteSpace(env.LicenceRoot) OrElse
                   String.IsNullOrWhiteSpace(env.AppCode) OrElse
                   String.IsNullOrWhiteSpace(machine) OrElse
                   env.SavedStatePrecedesCloneMark Is Nothing Then
                    Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "environment")
                End If

                Dim businessId = facts.BusinessId
                Dim associationId = facts.AssociationId
                ' With no saved database name, the company is keyed by the business id as 32 hex
                ' digits without hyphens. The session below gets its identity straight from the
                ' card's facts and throws on any registry read, registry write or transport call.
                Dim selectedCompany = If(String.IsNullOrWhiteSpace(card.Database),
                                         businessId.ToString("N"), card.Database.Trim())

                ' The saved card only selects the company; the session evaluates it
                ' from the saved licence state, with no registry or network access.
                Dim session As New SilaLicenseSession(
                    Function() New SilaGroupedCoordinator(
                        VelratoGroupedRootResolver.Resolve(env.LicenceRoot, env.AppCode, machine),
                        env.UtcNow, env.Elapsed),
                    Function() env.AppCode,
                    Function(configuration As String, registryKey As String) _
                        New VelratoCompanyStartupIdentity(registryKey, SilaCompanyStartupIdentityStatus.EstablishedIdentity,
                                                       New VelratoCompanyBusinessIdentity(registryKey, businessId, associationId, True, businessId)),
                    AddressOf RefuseRegistryCapture,
                    AddressOf RefuseRegistryWrite,
                    AddressOf RefuseTransport,
                    AddressOf IgnorePublication,
                    Nothing)
                ' The same value is passed for both arguments.
                session.SelectCompany(selectedCompany, selectedCompany)

                Dim work = session.CaptureWork()
                ' Only grouped work is judged here. Any other route refuses with "route-" plus the
                ' lowercase enum name.
                If work.Route <> SilaLicenseRoute.Grouped Then
                    Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "route-" & work.Route.ToString().ToLowerInvariant())
                End If

                Dim result = session.Evaluate(work)
                If result Is Nothing Then Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "no-result")

                If Not result.Allowed Then
                    ' Only this exact status, compared case-sensitively, is broken down into
                    ' expiry, grace or renewal. Every other status becomes a sanitised code.
                    If String.Equals(result.Status, "AUTHORITY_OR_LEASE_DENIED", StringComparison.Ordinal) Then
                        Return ClassifyLeaseDenied(session, result)
                    End If
                    Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, ReasonCode(result.Status))
                End If

                Dim lease = result.DeviceLease
                ' DaysLeftInWarning reads ServerUtc.Value, LeaseUntilUtc.Value and DeviceTerms
                ' without checks, so an incomplete lease is refused here with "lease-shape" rather
                ' than surfacing as "exception".
                If lease Is Nothing OrElse lease.DeviceTerms Is Nothing OrElse
                   lease.ServerUtc Is Nothing OrElse lease.LeaseUntilUtc Is Nothing OrElse
                   result.TrustedNowUtc = DateTime.MinValue Then
                    Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "lease-shape")
                End If

                ' A clone must never be masked by an allow.
                If env.SavedStatePrecedesCloneMark.Invoke(lease.ServerUtc) Then
                    Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "clone")
                End If

                ' The countdown uses the session's trusted time, not env.UtcNow.
                Return Allow(DaysLeftInWarning(lease, result.TrustedNowUtc))
            Case "legacy", "cloud"
                ' Legacy and cloud cards are judged from their saved grant alone, without a
                ' session. Any other route string counts as an incomplete card.
                Return EvaluateGrant(card, facts, env)
            Case Else
                Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "card-incomplete")
        End Select
    End Function

    ''' <summary>
    ''' Turns a lease denial into its specific reason: the subscription ended,
    ''' the offline grace ran out, a saved denial, or a renewal that needs
    ''' the internet.
    ''' </summary>
    Private Shared Function ClassifyLeaseDenied(session As SilaLicenseSession,
                                                result As VelratoGroupedStateResult) As SilaOfflineLicenceDecision
        Dim lease = result.DeviceLease
        ' The subscription-end and grace checks run only when the lease carries terms and a
        ' trusted time. Otherwise the denial falls through to the saved-denial and renewal checks.
        If lease IsNot Nothing AndAlso lease.DeviceTerms IsNot Nothing AndAlso
           result.TrustedNowUtc > DateTime.MinValue Then
            Dim terms = lease.DeviceTerms
            If result.TrustedNowUtc >= terms.ValidUntilUtc Then
                ' The date shown is ValidUntilUtc moved forward two hours, formatted yyyy/MM/dd.
                Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "expired",
                              String.Format(CultureInfo.InvariantCulture, SubscriptionEndedFormat,
                                            terms.ValidUntilUtc.AddHours(2).ToString("yyyy/MM/dd",
                                                                                     CultureInfo.InvariantCulture)))
            End If
            ' Offline grace runs from the lease's server time. For example, a server time S with
            ' OfflineBlockDays 14 runs out at S+14 days.
            If lease.ServerUtc IsNot Nothing AndAlso
               result.TrustedNowUtc >= lease.ServerUtc.Value.AddDays(terms.OfflineBlockDays) Then
                Return Refuse(SilaOfflineLicenceOutcome.GraceExceeded, "grace", GraceExceededMessage)
            End If
        End If

        If HasSavedDenial(session, result) Then
            Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "stopped")
        End If

        ' A denial matching none of the cases above is reported as a renewal that needs the
        ' internet, under the GraceExceeded outcome.
        Return Refuse(SilaOfflineLicenceOutcome.GraceExceeded, "lease", RenewalNeededMessage)
    End Function

    Private Shared Function HasSavedDenial(session As SilaLicenseSession,
                                           result As VelratoGroupedStateResult) As Boolean
        Try
            Dim lease = result.DeviceLease
            ' Captures the work again only to reach the agreement context; a context without a
            ' positive agreement id counts as no saved denial.
            Dim context = session.CaptureWork().Context
            If lease Is Nothing OrElse context Is Nothing OrElse
               context.AgreementId <= 0 OrElse result.TrustedNowUtc = DateTime.MinValue Then
                Return False
            End If
            ' The answer is whatever the policy reports for this lease against a DeviceLease
            ' request built from the context, with an empty response list. Any failure counts as
            ' false.
            Return VelratoGroupedPolicy.IsDeviceLeaseUsable(
                lease, context.CreateRequest(SilaGroupedOperation.DeviceLease, Nothing, Nothing, 0), _
                         result.TrustedNowUtc, New List(Of VelratoGroupedResponse)())
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Days left before the lease or the offline grace runs out, counted only
    ''' inside the warning window (0 outside it).
    ''' </summary>
    Private Shared Function DaysLeftInWarning(lease As VelratoGroupedResponse,
                                              trustedNowUtc As DateTime) As Integer
        Dim terms = lease.DeviceTerms
        ' Exhaustion is the earlier of grace end (server time plus OfflineBlockDays) and lease
        ' end.
        Dim exhaustion = lease.ServerUtc.Value.AddDays(terms.OfflineBlockDays)
        If lease.LeaseUntilUtc.Value < exhaustion Then exhaustion = lease.LeaseUntilUtc.Value
        ' The window is the stretch of the grace after the first OfflineWarningDays, at least one
        ' day. For example, block 14 and warning 10 give 4.
        Dim window = Math.Max(1, terms.OfflineBlockDays - terms.OfflineWarningDays)
        Dim left = exhaustion - trustedNowUtc
        ' Outside the window, or once exhaustion has passed, the countdown is 0. For example, with
        ' exhaustion 2.8 days away and a 4-day window, Ceiling gives 3.
        If left <= TimeSpan.Zero OrElse left > TimeSpan.FromDays(window) Then Return 0
        Return Math.Max(1, CInt(Math.Ceiling(left.TotalDays)))
    End Function

    Private Shared Function EvaluateGrant(card As SilaOfflineCompanyCard, facts As SilaOfflineLicenceFacts,
                                          env As SilaOfflineLicenceEnvironment) As SilaOfflineLicenceDecision
        Dim grant = card.LicenceGrant
        If grant Is Nothing Then Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-missing")
        ' The grant must have been issued for the same route as the card, compared
        ' case-sensitively.
        If Not String.Equals(grant.Route, facts.Route, StringComparison.Ordinal) Then
            Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-route")
        End If
        ' AndAlso binds tighter than OrElse, so this reads: an unknown time source, or 0 ≤
        ' WarningDays < BlockDays ≤ 365 broken, or either timestamp unset.
        If grant.TimeSource <> "server" AndAlso grant.TimeSource <> "licence-clock" OrElse
           grant.WarningDays < 0 OrElse grant.BlockDays <= grant.WarningDays OrElse
           grant.BlockDays > 365 OrElse grant.ConfirmedUtc = DateTime.MinValue OrElse
           grant.SeenUtc = DateTime.MinValue Then
            Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-shape")
        End If
        ' The card must name a company key, and the grant's key must match it exactly.
        If String.IsNullOrEmpty(card.CompanyKey) OrElse
           Not String.Equals(grant.CompanyKey, card.CompanyKey, StringComparison.Ordinal) Then
            Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-company")
        End If
        If grant.BusinessId <> facts.BusinessId Then
            Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-business")
        End If

        ' A hash that cannot be read can never pass as the granted machine.
        Dim machine = env.MachineHash
        ' A provider, when set, replaces the static hash.
        Dim hashProvider = env.MachineHashProvider
        If hashProvider IsNot Nothing Then machine = hashProvider.Invoke()
        If String.IsNullOrEmpty(machine) OrElse env.SavedStatePrecedesCloneMark Is Nothing Then
            Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "environment")
        End If
        ' The comparison is ordinal, so case or whitespace differences refuse as "grant-device".
        If Not String.Equals(machine, grant.Machine, StringComparison.Ordinal) Then
            Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "grant-device")
        End If
        ' A grant older than the saved clone mark must never be allowed.
        If env.SavedStatePrecedesCloneMark.Invoke(grant.ConfirmedUtc) Then
            Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "clone")
        End If

        ' The system clock is used only when no UtcNow delegate is injected.
        Dim nowUtc = If(env.UtcNow Is Nothing, DateTime.UtcNow, env.UtcNow.Invoke())
        ' The latest moment the grant is known to have existed. The clock must not be behind it.
        Dim knownUtc = If(grant.SeenUtc > grant.ConfirmedUtc, grant.SeenUtc, grant.ConfirmedUtc)
        If nowUtc < knownUtc Then
            ' Small drift is tolerated and the clock is pinned to knownUtc, so time never runs
            ' backward. Larger drift refuses as CLOCK_ROLLBACK. For example, a grant seen at T+3
            ' days with the clock at T+2 days either counts as T+3 or is refused.
            If Not LicenseRuntimePolicy.IsToleratedClockDrift(nowUtc, knownUtc) Then
                Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "CLOCK_ROLLBACK")
            End If
            nowUtc = knownUtc
        End If

        ' The expiry check uses the pinned clock. A grant without LicenceUntilUtc never expires
        ' here.
        If grant.LicenceUntilUtc IsNot Nothing AndAlso nowUtc >= grant.LicenceUntilUtc.Value Then
            Return Refuse(SilaOfflineLicenceOutcome.NotVerifiable, "expired",
                          String.Format(CultureInfo.InvariantCulture, SubscriptionEndedFormat,
                                        grant.LicenceUntilUtc.Value.AddHours(2).ToString("yyyy/MM/dd",
                                                                                         CultureInfo.InvariantCulture)))
        End If

        ' Grace counts from ConfirmedUtc, not SeenUtc, so seeing the grant again offline does not
        ' extend it.
        Dim graceDeadline = grant.ConfirmedUtc.AddDays(grant.BlockDays)
        If nowUtc >= graceDeadline Then
            Return Refuse(SilaOfflineLicenceOutcome.GraceExceeded, "grace", GraceExceededMessage)
        End If
        Return Allow(DaysLeftBefore(graceDeadline, nowUtc, grant.WarningDays, grant.BlockDays))
    End Function

    Private Shared Function DaysLeftBefore(deadline As DateTime, nowUtc As DateTime,
                                           warningDays As Integer, blockDays As Integer) As Integer
        ' The countdown starts once WarningDays have passed since confirmation. For example, block
        ' 30 and warning 20 give a 10-day window. Then 7.5 days before the deadline shows 8, and
        ' 15 days before shows 0.
        Dim window = Math.Max(1, blockDays - warningDays)
        Dim left = deadline - nowUtc
        If left <= TimeSpan.Zero OrElse left > TimeSpan.FromDays(window) Then Return 0
        Return Math.Max(1, CInt(Math.Ceiling(left.TotalDays)))
    End Function

    ''' <summary>
    ''' A licence status reduced to a short stable code that can never carry
    ''' server prose; with no usable character it becomes "unknown".
    ''' </summary>
    Private Shared Function ReasonCode(status As String) As String
        ' Only the text before the first "|" counts, and a null status is treated as empty.
        Dim head = (If(status, String.Empty)).Split("|"c)(0)
        Dim code As New StringBuilder()
        ' Keeps only ASCII letters, digits and underscore. For example, "AUTH DENIED|detail"
        ' becomes "AUTHDENIED".
        For Each c In head
            If (c >= "A"c AndAlso c <= "Z"c) OrElse (c >= "a"c AndAlso c <= "z"c) OrElse
               (c >= "0"c AndAlso c <= "9"c) OrElse c = "_"c Then code.Append(c)
        Next
        If code.Length = 0 Then Return "unknown"
        ' Codes are capped at 48 characters.
        If code.Length > 48 Then code.Length = 48
        Return code.ToString()
    End Function

    Private Shared Function RefuseRegistryCapture(configuration As String, registryKey As String) As VelratoCompanyBusinessIdentity
        ' Any registry read the session attempts fails with a fixed code. The throw reaches
        ' Evaluate's catch if the session lets it through.
        Throw New InvalidOperationException("OFFLINE_NO_REGISTRY")
    End Function

    Private Shared Function RefuseRegistryWrite(configuration As String, registryKey As String, prior As Guid,
                                                central As Guid, association As Guid) As VelratoCompanyBusinessIdentity
        ' Registry writes fail the same way, so an offline check never changes saved identity.
        Throw New InvalidOperationException("OFFLINE_NO_REGISTRY")
    End Function

    Private Shared Function RefuseTransport(request As VelratoGroupedRequest, password As String,
                                            timeout As Integer) As VelratoGroupedResponse
        ' Network calls always throw, keeping the grouped evaluation offline.
        Throw New InvalidOperationException("OFFLINE_NO_NETWORK")
    End Function

    ''' <summary>
    ''' A deliberate no-op, so evaluation results are not published from the offline check.
    ''' </summary>
    Private Shared Sub IgnorePublication(work As SilaLicenseWork, result As VelratoGroupedStateResult)
    End Sub

End Class
