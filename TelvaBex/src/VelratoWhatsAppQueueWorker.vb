' Processes at most one queued outbox job per call for a single device and sends it through the
' provider. A call checks entitlement and the device, takes a two-minute worker lease, runs store
' maintenance, claims a job, and then checks cancellation, the session key, the session connection
' and seat authorization. Media jobs also pass an upload stage. Every state change goes through
' _store.Transition or ReturnClaimForSessionRecovery, which take the outbox id, the status the job
' is expected to be in, and the job's LeaseToken. Once a job reaches Sending, any interruption
' records UnknownOutcome instead of a retry, and the worker lease is released in a Finally on
' every path.
Imports System.Security.Cryptography

''' <summary>
''' Each instance is bound to one store, one provider and one entitlement check, and ProcessOneAsync
''' can be called repeatedly for different device fingerprints.
''' </summary>
Public NotInheritable Class VelratoWhatsAppQueueWorker
    ''' <summary>
    ''' Used in three places: a claimed job with more attempts than this fails at once, a
    ''' pre-dispatch retry at or above it fails, and it caps the backoff exponent.
    ''' </summary>
    Private Const MaximumAutomaticAttempts As Integer = 5
    ''' <summary>
    ''' Shown when the session key cannot be resolved or the provider rejects the credential. In
    ''' every such case the job is returned to the queue and not failed.
    ''' </summary>
    Private Const SessionKeyMissingMessage As String =
        "انقطع ربط واتساب بهذا الجهاز؛ سيبقى الطلب في الطابور. افتح «إدارة الجلسة» واضغط «ربط جلسة موجودة»."
    Private ReadOnly _store As ISilaWhatsAppQueueStore
    Private ReadOnly _provider As ISilaWhatsAppProvider
    ''' <summary>
    ''' Evaluated again at several checkpoints rather than once, so a change in permission takes
    ''' effect between the steps of a single job.
    ''' </summary>
    Private ReadOnly _entitled As Func(Of Boolean)
    Private ReadOnly _clock As ISilaWhatsAppClock
    Private ReadOnly _random As ISilaWhatsAppRandom
    Private ReadOnly _delay As ISilaWhatsAppDelay
    Private ReadOnly _sessionKeyResolver As ISilaWhatsAppSessionApiKeyResolver
    Private ReadOnly _heartbeatScheduler As ISilaWhatsAppHeartbeatScheduler
    Private ReadOnly _authorizationMonitor As ISilaWhatsAppAuthorizationMonitor
    ''' <summary>
    ''' Owner key for the hourly maintenance gate and the status sync gate, fixed by the constructor
    ''' through ResolveMaintenanceOwnerKey.
    ''' </summary>
    Private ReadOnly _runtimeOwnerKey As String
    ''' <summary>
    ''' Machine name and process id joined by "|". It is shared by every instance in this process
    ''' that gets no explicit key and whose store is not a SilaWhatsAppQueueRepository.
    ''' </summary>
    Private Shared ReadOnly ProcessMaintenanceOwnerKey As String =
        Environment.MachineName & "|" & Process.GetCurrentProcess().Id.ToString()
    Private ReadOnly _recoveryGate As ISilaWhatsAppSessionRecoveryGate
    ''' <summary>
    ''' When True, each dispatch first asks the provider for the session status and refuses unless
    ''' it is Connected. Idle status refreshes also run only when this is True.
    ''' </summary>
    Private ReadOnly _requireConnectedSession As Boolean
    ''' <summary>
    ''' Fixed wait before retrying a job whose credential was rejected, used both before dispatch
    ''' and after a send result.
    ''' </summary>
    Private Shared ReadOnly CredentialRetryDelay As TimeSpan = TimeSpan.FromMinutes(5)
    ''' <summary>
    ''' Optional. When it is set, each ProcessOneAsync begins an operation from it that authorizes
    ''' and monitors the session key.
    ''' </summary>
    Private ReadOnly _resourceAuthorization As VelratoWhatsAppResourceAuthorization

    ''' <summary>
    ''' Core constructor that takes the entitlement check as a plain delegate. The public
    ''' constructor builds that delegate from a policy and a user id.
    ''' </summary>
    Friend Sub New(store As ISilaWhatsAppQueueStore,
                   provider As ISilaWhatsAppProvider,
                   entitled As Func(Of Boolean),
                   clock As ISilaWhatsAppClock,
                   random As ISilaWhatsAppRandom,
                   delay As ISilaWhatsAppDelay,
                   Optional sessionKeyResolver As ISilaWhatsAppSessionApiKeyResolver = Nothing,
                   Optional heartbeatScheduler As ISilaWhatsAppHeartbeatScheduler = Nothing,
                   Optional authorizationMonitor As ISilaWhatsAppAuthorizationMonitor = Nothing,
                   Optional runtimeOwnerKey As String = Nothing,
                   Optional recoveryGate As ISilaWhatsAppSessionRecoveryGate = Nothing,
                   Optional requireConnectedSession As Boolean = False,
                   Optional resourceAuthorization As VelratoWhatsAppResourceAuthorization = Nothing)
        ' The store, provider, entitlement, clock, random and delay are required. The remaining
        ' dependencies may be Nothing.
        If store Is Nothing Then Throw New ArgumentNullException(NameOf(store))
        If provider Is Nothing Then Throw New ArgumentNullException(NameOf(provider))
        If entitled Is Nothing Then Throw New ArgumentNullException(NameOf(entitled))
        If clock Is Nothing OrElse random Is Nothing OrElse delay Is Nothing Then
            Throw New ArgumentNullException(NameOf(clock))
        End If
        _store = store
        _provider = provider
        _entitled = entitled
        _clock = clock
        _random = random
        _delay = delay
        _sessionKeyResolver = sessionKeyResolver
        ' The heartbeat scheduler and the authorization monitor fall back to concrete instances,
        ' because the upload and send stages always start them. The key resolver, recovery gate
        ' and resource authorization stay Nothing, and their checks are then skipped.
        _heartbeatScheduler = If(heartbeatScheduler, New SilaWhatsAppHeartbeatScheduler())
        _authorizationMonitor = If(authorizationMonitor, New SilaWhatsAppAuthorizationMonitor())
        _runtimeOwnerKey = ResolveMaintenanceOwnerKey(store, runtimeOwnerKey)
        _recoveryGate = recoveryGate
        _requireConnectedSession = requireConnectedSession
        _resourceAuthorization = resourceAuthorization
    End Sub

    ''' <summary>
    ''' Public entry point: entitlement becomes the policy's answer for the given authenticated user
    ''' id, asked again at each check.
    ''' </summary>
    Public Sub New(store As ISilaWhatsAppQueueStore,
                   provider As ISilaWhatsAppProvider,
                   authorizationPolicy As ISilaWhatsAppRuntimeAuthorizationPolicy,
                   authenticatedUserId As Long?,
                   clock As ISilaWhatsAppClock,
                   random As ISilaWhatsAppRandom,
                   delay As ISilaWhatsAppDelay,
                   Optional sessionKeyResolver As ISilaWhatsAppSessionApiKeyResolver = Nothing,
                   Optional heartbeatScheduler As ISilaWhatsAppHeartbeatScheduler = Nothing,
                   Optional authorizationMonitor As ISilaWhatsAppAuthorizationMonitor = Nothing,
                   Optional runtimeOwnerKey As String = Nothing,
                   Optional recoveryGate As ISilaWhatsAppSessionRecoveryGate = Nothing,
                   Optional requireConnectedSession As Boolean = False,
                   Optional resourceAuthorization As VelratoWhatsAppResourceAuthorization = Nothing)
        Me.New(store, provider, CreateAuthorizationCheck(authorizationPolicy, authenticatedUserId),
               clock, random, delay, sessionKeyResolver, heartbeatScheduler, authorizationMonitor,
               runtimeOwnerKey, recoveryGate, requireConnectedSession, resourceAuthorization)
    End Sub

    Private Shared Function CreateAuthorizationCheck(
        authorizationPolicy As ISilaWhatsAppRuntimeAuthorizationPolicy,
        authenticatedUserId As Long?) As Func(Of Boolean)
        If authorizationPolicy Is Nothing Then Throw New ArgumentNullException(NameOf(authorizationPolicy))
        ' The lambda captures the policy and the user id, so every call to _entitled goes back to
        ' the policy instead of using a cached answer.
        Return Function() authorizationPolicy.CanProcessQueue(authenticatedUserId)
    End Function

    Private Shared Function ResolveMaintenanceOwnerKey(store As ISilaWhatsAppQueueStore, requestedOwnerKey As String) As String
        ' An explicit key wins after trimming, so " node-a " becomes "node-a". Otherwise the
        ' repository's own maintenance key is used, and the process-wide key is the last fallback.
        If Not String.IsNullOrWhiteSpace(requestedOwnerKey) Then Return requestedOwnerKey.Trim()
        Dim repository = TryCast(store, SilaWhatsAppQueueRepository)
        Return If(repository IsNot Nothing, repository.MaintenanceOwnerKey, ProcessMaintenanceOwnerKey)
    End Function

    ''' <summary>
    ''' Resets the status sync gate for this worker's owner key. RefreshIdleSessionStatusAsync must
    ''' enter that gate before it queries the provider.
    ''' </summary>
    Friend Sub RequestStatusSync()
        SilaWhatsAppStatusSyncGate.Reset(_runtimeOwnerKey)
    End Sub

    ''' <summary>
    ''' Writes a session status only when the store also implements ISilaWhatsAppSessionStatusSink.
    ''' Unknown is never written.
    ''' </summary>
    Private Sub RecordStatus(device As SilaWhatsAppDeviceConfiguration,
                             status As SilaWhatsAppSessionStatus)
        Dim sink = TryCast(_store, ISilaWhatsAppSessionStatusSink)
        If sink Is Nothing OrElse device Is Nothing OrElse status = SilaWhatsAppSessionStatus.Unknown Then Return
        Try
            sink.RecordSessionStatus(device.DeviceFingerprint, device.SessionId, status)
        Catch
            ' Status recording is best effort; sending/status must not stop for a cache write.
        End Try
    End Sub

    ''' <summary>
    ''' Without a gate nothing is pending. If the gate itself throws, recovery is assumed to be
    ''' pending, so ProcessOneAsync returns before it takes a lease.
    ''' </summary>
    Private Function RecoveryPending(sessionId As String) As Boolean
        If _recoveryGate Is Nothing Then Return False
        Try
            Return _recoveryGate.IsRecoveryPending(sessionId)
        Catch
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the attachment is usable, otherwise the first failing code in this
    ''' order: missing attachment, stored validation code, metadata policy, empty bytes, missing
    ''' file name or hash, hash mismatch.
    ''' </summary>
    Private Shared Function AttachmentDiagnostic(attachment As SilaWhatsAppOutboxAttachment) As String
        If attachment Is Nothing Then Return "WA_ATTACHMENT_MISSING"
        If Not String.IsNullOrWhiteSpace(attachment.ValidationDiagnosticCode) Then Return attachment.ValidationDiagnosticCode
        Dim metadataDiagnostic As String = VelratoWhatsAppAttachmentPolicy.ValidateMetadata(attachment)
        If Not String.IsNullOrWhiteSpace(metadataDiagnostic) Then Return metadataDiagnostic
        If attachment.TemporaryBytes Is Nothing OrElse attachment.TemporaryBytes.Length = 0 Then Return "WA_ATTACHMENT_BYTES_MISSING"
        If String.IsNullOrWhiteSpace(attachment.SafeFileName) OrElse String.IsNullOrWhiteSpace(attachment.Sha256) Then Return "WA_ATTACHMENT_INVALID"
        Using sha = SHA256.Create()
            ' BitConverter yields "AB-01-…", and removing the hyphens and lowercasing gives
            ' "ab01…". The comparison with the trimmed stored hash also ignores case.
            Dim actual = BitConverter.ToString(sha.ComputeHash(attachment.TemporaryBytes)).Replace("-", String.Empty).ToLowerInvariant()
            Return If(String.Equals(actual, attachment.Sha256.Trim(), StringComparison.OrdinalIgnoreCase), Nothing, "WA_ATTACHMENT_HASH_MISMATCH")
        End Using
    End Function

    ''' <summary>
    ''' Trimmed and lowercased, so " Image " needs an upload. A Nothing kind becomes empty and takes
    ''' the text path.
    ''' </summary>
    Private Shared Function RequiresAttachmentUpload(messageKind As String) As Boolean
        Dim normalized As String = (If(messageKind, String.Empty)).Trim().ToLowerInvariant()
        Return normalized = "image" OrElse normalized = "document" OrElse normalized = "video" OrElse normalized = "audio" OrElse normalized = "sticker"
    End Function

    ''' <summary>
    ''' The subset of uploaded kinds that needs ISilaWhatsAppExtendedMediaProvider. Image and
    ''' document go through the base provider.
    ''' </summary>
    Private Shared Function RequiresExtendedMediaCapability(attachmentKind As String) As Boolean
        Dim normalized As String = (If(attachmentKind, String.Empty)).Trim().ToLowerInvariant()
        Return normalized = "video" OrElse normalized = "audio" OrElse normalized = "sticker"
    End Function

    ''' <summary>
    ''' Callback for the heartbeat scheduler. AndAlso short-circuits, so the job lease is renewed
    ''' only after entitlement holds and the worker lease renewal succeeds. Both are extended to now
    ''' plus two minutes, and any exception counts as a lost lease.
    ''' </summary>
    Private Function RenewHeartbeat(deviceFingerprint As String,
                                    workerToken As String,
                                    outboxId As Long,
                                    status As VelratoWhatsAppJobStatus,
                                    jobLeaseToken As String) As Boolean
        Try
            Return _entitled() AndAlso _store.RenewWorkerLease(deviceFingerprint, workerToken, _clock.UtcNow().AddMinutes(2)) AndAlso
                   _store.RenewJobLease(outboxId, status, jobLeaseToken, _clock.UtcNow().AddMinutes(2))
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True means the job was moved to Cancelled and the caller must stop. The source dispatch veto
    ''' is checked before the store's own cancellation flag. An exception from
    ''' IsCancellationRequested here is not caught, so it reaches the Finally in ProcessOneAsync.
    ''' </summary>
    Private Function CancelBeforeDispatch(job As SilaWhatsAppOutboxJob, currentStatus As VelratoWhatsAppJobStatus) As Boolean
        Dim dispatchGate = TryCast(_store, ISilaWhatsAppSourceDispatchGate)
        If dispatchGate IsNot Nothing Then
            ' Starts False, so a throwing SourceDispatchAllowed leaves the job vetoed and it is
            ' cancelled with CRM_SOURCE_POLICY_STOPPED.
            Dim sourceDispatchAllowed As Boolean = False
            Try
                sourceDispatchAllowed = dispatchGate.SourceDispatchAllowed(job.OutboxId)
            Catch
                ' A veto store is authoritative. If veto status cannot be read, keep sending blocked.
            End Try
            If Not sourceDispatchAllowed Then
                _store.Transition(job.OutboxId, currentStatus, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.Cancelled, _clock.UtcNow(),
                                  "CRM_SOURCE_POLICY_STOPPED",
                                  Nothing, Nothing, Nothing,
                                  "أوقف الإرسال بسبب صلاحية المصدر أو حالة التواصل؛ راجع سجل CRM.")
                Return True
            End If
        End If
        If Not _store.IsCancellationRequested(job.OutboxId) Then Return False
        _store.Transition(job.OutboxId, currentStatus, job.LeaseToken,
                          VelratoWhatsAppJobStatus.Cancelled, _clock.UtcNow(),
                          "WA_CANCELLED_BEFORE_DISPATCH", Nothing, Nothing, Nothing)
        Return True
    End Function

    ''' <summary>
    ''' Used after dispatch. A failed read counts as a cancellation, which turns even an accepted
    ''' send into UnknownOutcome instead of Accepted.
    ''' </summary>
    Private Function IsCancellationRequestedFailSafe(outboxId As Long) As Boolean
        Try
            Return _store.IsCancellationRequested(outboxId)
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' A Nothing result gives WA_UPLOAD_FAILED. Success with a blank URL gives
    ''' WA_UPLOAD_URL_MISSING, and a failure without its own code gives WA_UPLOAD_REJECTED.
    ''' </summary>
    Private Shared Function UploadFailureDiagnostic(upload As SilaWhatsAppMediaUploadResult) As String
        If upload Is Nothing Then Return "WA_UPLOAD_FAILED"
        If upload.Success AndAlso String.IsNullOrWhiteSpace(upload.PublicUrl) Then Return "WA_UPLOAD_URL_MISSING"
        If String.IsNullOrWhiteSpace(upload.DiagnosticCode) Then Return "WA_UPLOAD_REJECTED"
        Return upload.DiagnosticCode
    End Function

    ''' <summary>
    ''' The order of the checks decides the outcome. A rejected credential waits a fixed five
    ''' minutes. A rate limit waits for the provider's Retry-After or one minute. Neither consults
    ''' the batch policy or the attempt limit. Only after those does a batch that does not retry
    ''' definite failures fail the job for a non-transient code, then exhausted attempts, then
    ''' exponential backoff.
    ''' </summary>
    Private Sub SchedulePreDispatchRetry(job As SilaWhatsAppOutboxJob,
                                         currentStatus As VelratoWhatsAppJobStatus,
                                         diagnosticCode As String,
                                         retryAfter As TimeSpan?,
                                         userMessage As String)
        Dim rateLimited As Boolean = String.Equals(diagnosticCode, "WA_RATE_LIMITED", StringComparison.Ordinal)
        If IsCredentialRejected(diagnosticCode) Then
            _store.Transition(job.OutboxId, currentStatus, job.LeaseToken,
                              VelratoWhatsAppJobStatus.Pending, _clock.UtcNow(), diagnosticCode,
                              _clock.UtcNow().Add(CredentialRetryDelay), Nothing, Nothing,
                              SessionKeyMissingMessage)
            Return
        End If
        If rateLimited Then
            ' Example: a RetryAfter of 90 seconds makes the job eligible at now plus 90 seconds.
            ' Without one, it becomes eligible one minute from now.
            Dim rateLimitedNotBefore As DateTime = CType(_clock.UtcNow(), DateTime).Add(If(retryAfter, TimeSpan.FromMinutes(1)))
            _store.Transition(job.OutboxId, currentStatus, job.LeaseToken,
                              VelratoWhatsAppJobStatus.Pending, _clock.UtcNow(),
                              diagnosticCode, rateLimitedNotBefore, Nothing, Nothing, userMessage)
            Return
        End If
        ' The batch policy is read only after the credential and rate-limit cases have returned. A
        ' job with no batch may get Nothing or a policy without BatchId, and either skips the next
        ' check.
        Dim batchPolicy As SilaWhatsAppBatchExecutionPolicy = _store.GetBatchExecutionPolicy(job.BatchId)
        ' Applies only to batch jobs whose policy disables retrying definite failures.
        ' WA_UPLOAD_TRANSPORT and WA_PROVIDER_TRANSIENT still fall through to the attempt limit
        ' and backoff.
        If Not rateLimited AndAlso batchPolicy IsNot Nothing AndAlso
           batchPolicy.BatchId.HasValue AndAlso Not batchPolicy.RetryDefiniteFailures AndAlso
           Not IsSafePreDispatchTransient(diagnosticCode) Then
            _store.Transition(job.OutboxId, currentStatus, job.LeaseToken,
                              VelratoWhatsAppJobStatus.Failed, _clock.UtcNow(), diagnosticCode,
                              Nothing, Nothing, Nothing, userMessage)
            Return
        End If
        ' Example: with AttemptCount 5 the job fails as WA_ATTEMPTS_EXHAUSTED, while with 4 it is
        ' rescheduled with backoff.
        If job.AttemptCount >= MaximumAutomaticAttempts Then
            _store.Transition(job.OutboxId, currentStatus, job.LeaseToken,
                              VelratoWhatsAppJobStatus.Failed, _clock.UtcNow(),
                              "WA_ATTEMPTS_EXHAUSTED", Nothing, Nothing, Nothing, userMessage)
            Return
        End If
        ' A provider RetryAfter replaces the computed backoff entirely, even when it is shorter.
        Dim notBefore As DateTime = CType(_clock.UtcNow(), DateTime).Add(If(retryAfter, BoundedBackoff(job.AttemptCount)))
        _store.Transition(job.OutboxId, currentStatus, job.LeaseToken,
                          VelratoWhatsAppJobStatus.Pending, _clock.UtcNow(),
                          diagnosticCode, notBefore, Nothing, Nothing, userMessage)
    End Sub

    Private Shared Function IsCredentialRejected(diagnosticCode As String) As Boolean
        Return String.Equals(diagnosticCode, "WA_CREDENTIAL_REJECTED", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Pacing after an accepted send: a random delay in DelayMin..DelayMax seconds, clamped so that
    ''' max is at least min and min is at least 0. On every PauseEveryCount-th accepted message the
    ''' pause range is used instead. A longer Retry-After from the provider wins.
    ''' </summary>
    Private Function AcceptedDelay(policy As SilaWhatsAppBatchExecutionPolicy,
                                   retryAfter As TimeSpan?) As TimeSpan
        If policy Is Nothing Then policy = SilaWhatsAppBatchExecutionPolicy.ForStandalone()
        Dim minimumSeconds As Integer = Math.Max(0, policy.DelayMinSeconds)
        Dim maximumSeconds As Integer = Math.Max(minimumSeconds, policy.DelayMaxSeconds)
        ' Example: with PauseEveryCount 10 and AcceptedCount 20, the pause range applies.
        ' AcceptedCount 0 is excluded so that a fresh batch never starts with a pause.
        If policy.PauseEveryCount.HasValue AndAlso policy.PauseEveryCount.Value > 0 AndAlso
           policy.AcceptedCount > 0 AndAlso policy.AcceptedCount Mod policy.PauseEveryCount.Value = 0 AndAlso
           policy.PauseMinSeconds.HasValue AndAlso policy.PauseMaxSeconds.HasValue Then
            minimumSeconds = Math.Max(0, policy.PauseMinSeconds.Value)
            maximumSeconds = Math.Max(minimumSeconds, policy.PauseMaxSeconds.Value)
        End If
        Dim minimumMilliseconds As Integer = checkedSecondsToMilliseconds(minimumSeconds)
        Dim maximumMilliseconds As Integer = checkedSecondsToMilliseconds(maximumSeconds)
        Dim milliseconds As Integer
        ' A saturated minimum forces the longest representable delay.
        If minimumMilliseconds = Integer.MaxValue Then
            milliseconds = Integer.MaxValue
        ElseIf maximumMilliseconds = Integer.MaxValue Then
            ' The max + 1 used in the last branch would overflow Integer here. The code therefore
            ' picks MaxValue on a coin flip, and otherwise draws from min up to but excluding
            ' MaxValue.
            milliseconds = If(_random.NextDelayMilliseconds(0, 2) = 1, Integer.MaxValue, _random.NextDelayMilliseconds(minimumMilliseconds, Integer.MaxValue))
        Else
            ' The upper bound is passed one past the largest wanted value, so the maximum is
            ' reachable. Example: 5 to 10 seconds draws from 5000 through 10000 ms.
            milliseconds = _random.NextDelayMilliseconds(minimumMilliseconds, maximumMilliseconds + 1)
        End If
        Dim selectedDelay As TimeSpan = TimeSpan.FromMilliseconds(milliseconds)
        If retryAfter.HasValue AndAlso retryAfter.Value > selectedDelay Then selectedDelay = retryAfter.Value
        Return selectedDelay
    End Function

    ''' <summary>
    ''' Saturates instead of multiplying, so the multiplication cannot overflow. For example,
    ''' 2147482 becomes 2147482000 ms, and 2147483 or more becomes Integer.MaxValue.
    ''' </summary>
    Private Shared Function checkedSecondsToMilliseconds(seconds As Integer) As Integer
        If seconds >= 2147483 Then Return Integer.MaxValue
        Return seconds * 1000
    End Function

    ''' <summary>
    ''' The exponent is attemptCount - 1, clamped to 0..5, and the base is 60 s times 2^exponent,
    ''' capped at 30 minutes. Up to 1000 ms of jitter is added. Examples: attempt 1 waits about 60
    ''' s, attempt 3 about 240 s, attempt 5 about 16 minutes.
    ''' </summary>
    Private Function BoundedBackoff(attemptCount As Integer) As TimeSpan
        Dim exponent As Integer = Math.Min(Math.Max(attemptCount - 1, 0), MaximumAutomaticAttempts)
        Dim baseMilliseconds As Long = Math.Min(1800000L, 60000L * (CLng(1) << exponent))
        Return TimeSpan.FromMilliseconds(baseMilliseconds + _random.NextDelayMilliseconds(0, 1001))
    End Function

    ''' <summary>
    ''' Codes that the batch "no retry of definite failures" rule still retries, because they
    ''' describe transport or provider conditions.
    ''' </summary>
    Private Shared Function IsSafePreDispatchTransient(diagnosticCode As String) As Boolean
        Return String.Equals(diagnosticCode, "WA_UPLOAD_TRANSPORT", StringComparison.Ordinal) OrElse
               String.Equals(diagnosticCode, "WA_PROVIDER_TRANSIENT", StringComparison.Ordinal) OrElse
               String.Equals(diagnosticCode, "WA_RATE_LIMITED", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Returns True only when a job was accepted and its pacing delay has finished. No job, every
    ''' skip, every retry, every failure and every unknown outcome return False.
    ''' </summary>
    Public Async Function ProcessOneAsync(deviceFingerprint As String,
                                          cancellationToken As System.Threading.CancellationToken) As Task(Of Boolean)
        ' Checked before any store access or lease.
        If Not _entitled() Then Return False
        Dim resourceOperation As VelratoWhatsAppResourceAuthorization = Nothing
        Try
            ' If the resource operation cannot begin, the call ends before any lease is taken.
            resourceOperation = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        Catch
            Return False
        End Try
        Dim device = _store.GetDevice(deviceFingerprint)
        ' The device must exist, be enabled and have a session id.
        If device Is Nothing OrElse Not device.Enabled OrElse String.IsNullOrWhiteSpace(device.SessionId) Then Return False
        ' Shared queue members never dispatch, and only Independent and SharedQueueDispatcher
        ' continue. Any other mode returns False.
        If device.Mode = VelratoWhatsAppDeviceMode.SharedQueueMember Then Return False
        If device.Mode <> VelratoWhatsAppDeviceMode.Independent AndAlso
           device.Mode <> VelratoWhatsAppDeviceMode.SharedQueueDispatcher Then Return False
        If RecoveryPending(device.SessionId) Then Return False
        Dim now = _clock.UtcNow()
        ' The worker lease runs from now to now plus two minutes. A blank token means it was not
        ' acquired, so nothing was claimed and there is nothing to release.
        Dim workerToken = _store.TryAcquireWorkerLease(device.DeviceFingerprint, device.SessionId,
                                                       Environment.MachineName, now, now.AddMinutes(2))
        If String.IsNullOrWhiteSpace(workerToken) Then Return False
        ' From here on, the Finally releases the worker lease on every exit, including exceptions.
        Try
            ' Checked again because time may have passed while the lease was being acquired.
            If Not _entitled() Then Return False
            ' Runs with the same now, before ClaimOne, on every call that holds the lease.
            _store.RecoverExpired(now)
            ' Attachment byte purging and cleanup run only when the maintenance gate for this
            ' owner key admits the call.
            If SilaWhatsAppHourlyMaintenanceGate.TryEnter(_runtimeOwnerKey, now) Then
                _store.PurgeAcceptedAttachmentBytes(now)
                _store.CleanupExpiredAttachmentBytes(now)
            End If
            Dim claimFingerprint = device.DeviceFingerprint
            ' The job lease uses the same two-minute window as the worker lease. The returned job
            ' is in Claimed status, and its LeaseToken accompanies every later Transition.
            Dim job = _store.ClaimOne(claimFingerprint, device.SessionId, workerToken,
                                      Environment.MachineName, now, now.AddMinutes(2))
            ' An idle call may refresh the displayed session status, but it still reports that no
            ' work was done.
            If job Is Nothing Then
                Await RefreshIdleSessionStatusAsync(device, cancellationToken).ConfigureAwait(False)
                Return False
            End If
            ' Example: a claimed job with AttemptCount 6 fails immediately, without contacting the
            ' provider.
            If job.AttemptCount > MaximumAutomaticAttempts Then
                _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Claimed, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.Failed, _clock.UtcNow(),
                                  "WA_ATTEMPTS_EXHAUSTED", Nothing, Nothing, Nothing)
                Return False
            End If
            If CancelBeforeDispatch(job, VelratoWhatsAppJobStatus.Claimed) Then Return False
            ' Host shutdown before dispatch returns the job to Pending with notBefore = now, so it
            ' is eligible again at once.
            If cancellationToken.IsCancellationRequested Then
                _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Claimed, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.Pending, now,
                                  "WA_SEND_CANCELLED_BEFORE_DISPATCH", now, Nothing, Nothing, Nothing)
                Return False
            End If
            If Not _entitled() OrElse cancellationToken.IsCancellationRequested Then
                _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Claimed, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.Pending, _clock.UtcNow(),
                                  "WA_SEND_STOPPED_BEFORE_DISPATCH", _clock.UtcNow(), Nothing, Nothing, Nothing)
                Return False
            End If
            ' Both leases are renewed before the session key and status calls, which may be slow.
            ' If either renewal fails, the job goes back to Pending.
            If Not _store.RenewWorkerLease(device.DeviceFingerprint, workerToken, _clock.UtcNow().AddMinutes(2)) OrElse
               Not _store.RenewJobLease(job.OutboxId, VelratoWhatsAppJobStatus.Claimed, job.LeaseToken,
                                        _clock.UtcNow().AddMinutes(2)) Then
                _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Claimed, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.Pending, _clock.UtcNow(),
                                  "WA_JOB_LEASE_RENEW_FAILED", _clock.UtcNow(), Nothing, Nothing, Nothing)
                Return False
            End If
            Dim sessionKey As String
            ' Jobs in this block go back through ReturnClaimForSessionRecovery instead of
            ' Transition. A recovery-required exception and any other resolver failure get
            ' different codes.
            Try
                sessionKey = If(_sessionKeyResolver Is Nothing,
                    Nothing,
                    _sessionKeyResolver.GetSessionApiKey(job.SessionId))
            Catch recoveryRequired As VelratoWhatsAppSessionRecoveryRequiredException
                _store.ReturnClaimForSessionRecovery(job.OutboxId, VelratoWhatsAppJobStatus.Claimed,
                                                     job.LeaseToken, _clock.UtcNow(),
                                                     "WA_SESSION_KEY_RECOVERY_REQUIRED",
                                                     "يلزم إكمال استعادة مفتاح جلسة واتساب قبل الإرسال.")
                Return False
            Catch
                _store.ReturnClaimForSessionRecovery(job.OutboxId, VelratoWhatsAppJobStatus.Claimed,
                                                     job.LeaseToken, _clock.UtcNow(),
                                                     "WA_SESSION_KEY_RESOLUTION_FAILED", SessionKeyMissingMessage)
                Return False
            End Try
            ' A missing resolver also lands here, because it leaves the key as Nothing.
            If String.IsNullOrWhiteSpace(sessionKey) Then
                _store.ReturnClaimForSessionRecovery(job.OutboxId, VelratoWhatsAppJobStatus.Claimed,
                                                     job.LeaseToken, _clock.UtcNow(),
                                                     "WA_SESSION_KEY_UNAVAILABLE", SessionKeyMissingMessage)
                Return False
            End If
            If _requireConnectedSession Then
                Dim connectionStatus As SilaWhatsAppSessionStatusResult
                Try
                    ' Makes sure the resource operation is still current before the network call.
                    resourceOperation?.EnsureCurrent()
                    connectionStatus = Await _provider.GetSessionStatusAsync(
                        sessionKey, cancellationToken).ConfigureAwait(False)
                Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
                    _store.ReturnClaimForSessionRecovery(job.OutboxId, VelratoWhatsAppJobStatus.Claimed,
                                                         job.LeaseToken, _clock.UtcNow(),
                                                         "WA_SEND_CANCELLED_BEFORE_DISPATCH",
                                                         "أُلغي الإرسال قبل الاتصال بمزود واتساب.")
                    Return False
                Catch
                    _store.ReturnClaimForSessionRecovery(job.OutboxId, VelratoWhatsAppJobStatus.Claimed,
                                                         job.LeaseToken, _clock.UtcNow(),
                                                         "WA_SESSION_STATUS_UNAVAILABLE",
                                                         "تعذر التحقق من اتصال جلسة واتساب؛ سيبقى الطلب في الطابور.")
                    Return False
                End Try
                ' The observed status is recorded even when it blocks the send, so what is
                ' displayed tracks the provider.
                If connectionStatus IsNot Nothing Then RecordStatus(device, connectionStatus.Status)
                If connectionStatus Is Nothing OrElse connectionStatus.Status <> SilaWhatsAppSessionStatus.Connected Then
                    _store.ReturnClaimForSessionRecovery(job.OutboxId, VelratoWhatsAppJobStatus.Claimed,
                                                         job.LeaseToken, _clock.UtcNow(),
                                                         "WA_SESSION_NOT_CONNECTED", "جلسة واتساب غير متصلة بعد؛ سيستأنف الإرسال تلقائيًا بعد الربط.")
                    Return False
                End If
            End If
            Dim providerAuthorization As String = Nothing
            ' AuthorizeAsync yields the provider authorization string that later checks and
            ' monitors compare against. Any failure returns the claim as WA_RESOURCE_SEAT_REQUIRED
            ' and reports the seat refusal.
            If resourceOperation IsNot Nothing Then
                Try
                    providerAuthorization = Await resourceOperation.AuthorizeAsync(
                        sessionKey, cancellationToken).ConfigureAwait(False)
                Catch ex As Exception
                    _store.ReturnClaimForSessionRecovery(job.OutboxId, VelratoWhatsAppJobStatus.Claimed,
                                                         job.LeaseToken, _clock.UtcNow(),
                                                         "WA_RESOURCE_SEAT_REQUIRED",
                                                         VelratoWhatsAppFailureDiagnostics.SeatRefusalUserMessage(ex))
                    VelratoWhatsAppFailureDiagnostics.TryReportSeatRefusal(
                        ex, _clock.UtcNow(), VelratoWhatsAppFailureDiagnostics.SeatRefusalReporter)
                    Return False
                End Try
            End If
            ' Full check for pre-dispatch checkpoints: entitlement plus the resource operation's
            ' IsAuthorizedAsync, which is blocked on synchronously.
            Dim entitledForDispatch As Func(Of Boolean) =
                Function()
                    If _entitled() Then
                        If resourceOperation IsNot Nothing Then
                            Return resourceOperation.IsAuthorizedAsync(sessionKey, providerAuthorization,
                                                                       cancellationToken).GetAwaiter().GetResult()
                        End If
                        Return True
                    End If
                    Return False
                End Function
            ' Cheaper local check used by the authorization monitors during both the upload and
            ' the send, so periodic checks do not call IsAuthorizedAsync.
            Dim entitledOnlyForUpload As Func(Of Boolean) =
                Function()
                    Return _entitled() AndAlso
                        (resourceOperation Is Nothing OrElse
                         resourceOperation.IsLocallyAuthorized(providerAuthorization))
                End Function
            ' The attachment fields are filled in only after a successful upload.
            Dim request As New SilaWhatsAppSendRequest With {
                .Recipient = job.RecipientE164, .Text = job.Text, .RequestId = job.RequestId,
                .DeviceFingerprint = device.DeviceFingerprint
            }
            ' Tracks the status the job is currently in, Claimed and then Uploading for media.
            ' Every Transition and RenewJobLease must name this status.
            Dim activeJobStatus As VelratoWhatsAppJobStatus = VelratoWhatsAppJobStatus.Claimed
            Dim temporaryAttachment As SilaWhatsAppOutboxAttachment = Nothing
            Dim extendedMedia As ISilaWhatsAppExtendedMediaProvider = Nothing
            ' Media path: Claimed to Uploading, then validate, upload, and attach the public URL
            ' to the request.
            If RequiresAttachmentUpload(job.MessageKind) Then
                If CancelBeforeDispatch(job, VelratoWhatsAppJobStatus.Claimed) Then Return False
                ' If the store refuses Claimed to Uploading, the call stops without any further
                ' transition.
                If Not _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Claimed, job.LeaseToken,
                                         VelratoWhatsAppJobStatus.Uploading, _clock.UtcNow(),
                                         Nothing, Nothing, Nothing, Nothing, Nothing) Then Return False
                activeJobStatus = VelratoWhatsAppJobStatus.Uploading
                If Not entitledForDispatch() OrElse cancellationToken.IsCancellationRequested OrElse
                   Not _store.RenewWorkerLease(device.DeviceFingerprint, workerToken, _clock.UtcNow().AddMinutes(2)) OrElse
                   Not _store.RenewJobLease(job.OutboxId, activeJobStatus, job.LeaseToken,
                                            _clock.UtcNow().AddMinutes(2)) Then
                    _store.Transition(job.OutboxId, activeJobStatus, job.LeaseToken,
                                      VelratoWhatsAppJobStatus.Pending, _clock.UtcNow(),
                                      "WA_UPLOAD_STOPPED_BEFORE_DISPATCH", _clock.UtcNow(), Nothing, Nothing, Nothing)
                    Return False
                End If
                ' An invalid attachment fails the job permanently with user message
                ' "AttachmentInvalid"; it is not retried.
                temporaryAttachment = _store.GetAttachment(job.OutboxId)
                Dim attachmentDiagnosticCode As String = AttachmentDiagnostic(temporaryAttachment)
                If Not String.IsNullOrWhiteSpace(attachmentDiagnosticCode) Then
                    _store.Transition(job.OutboxId, activeJobStatus, job.LeaseToken,
                                      VelratoWhatsAppJobStatus.Failed, _clock.UtcNow(),
                                      attachmentDiagnosticCode, Nothing, Nothing, Nothing, "AttachmentInvalid")
                    Return False
                End If
                Dim upload As SilaWhatsAppMediaUploadResult
                Try
                    Dim uploadLeaseLost As Boolean = False
                    ' The linked source is cancelled by the host token, by heartbeat lease loss or
                    ' by authorization loss. The flag separates lease loss when the upload returns
                    ' despite the cancellation.
                    Using uploadCancellation = System.Threading.CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
                        Dim markUploadLeaseLost As Action = Sub()
                                                                uploadLeaseLost = True
                                                                uploadCancellation.Cancel()
                                                            End Sub
                        Dim cancelUpload As Action = Sub() uploadCancellation.Cancel()
                        ' Leaving this Using block disposes both watches and the heartbeat before
                        ' uploadLeaseLost is read.
                        Using authorizationWatch = _authorizationMonitor.Start(entitledOnlyForUpload, cancelUpload, cancellationToken),
                              resourceWatch = If(resourceOperation Is Nothing, Nothing,
                                                 resourceOperation.StartMonitoring(sessionKey,
                                                                                   providerAuthorization,
                                                                                   cancelUpload,
                                                                                   cancellationToken)),
                              heartbeat = _heartbeatScheduler.Start(
                                  Function()
                                      Return RenewHeartbeat(device.DeviceFingerprint, workerToken,
                                                            job.OutboxId, activeJobStatus,
                                                            job.LeaseToken)
                                  End Function,
                                  markUploadLeaseLost, cancellationToken)
                            upload = Await _provider.UploadMediaAsync(
                                sessionKey,
                                New SilaWhatsAppMediaUploadRequest With {
                                    .Content = temporaryAttachment.TemporaryBytes,
                                    .FileName = temporaryAttachment.SafeFileName,
                                    .MimeType = temporaryAttachment.MimeType
                                },
                                uploadCancellation.Token).ConfigureAwait(False)
                        End Using
                        If uploadLeaseLost Then
                            _store.Transition(job.OutboxId, activeJobStatus, job.LeaseToken,
                                              VelratoWhatsAppJobStatus.Pending, _clock.UtcNow(),
                                              "WA_UPLOAD_LEASE_LOST", _clock.UtcNow(), Nothing, Nothing, Nothing)
                            Return False
                        End If
                    End Using
                Catch ex As OperationCanceledException
                    _store.Transition(job.OutboxId, activeJobStatus, job.LeaseToken,
                                      VelratoWhatsAppJobStatus.Pending, _clock.UtcNow(),
                                      "WA_UPLOAD_CANCELLED_BEFORE_SEND", _clock.UtcNow(), Nothing, Nothing, Nothing)
                    Return False
                Catch ex As Exception
                    SchedulePreDispatchRetry(job, activeJobStatus, "WA_UPLOAD_TRANSPORT", Nothing, Nothing)
                    Return False
                End Try
                ' Checks repeated because the upload may have taken long enough for a cancellation
                ' or a loss of authorization.
                If CancelBeforeDispatch(job, activeJobStatus) Then Return False
                If Not entitledForDispatch() OrElse cancellationToken.IsCancellationRequested Then
                    _store.Transition(job.OutboxId, activeJobStatus, job.LeaseToken,
                                      VelratoWhatsAppJobStatus.Pending, _clock.UtcNow(),
                                      "WA_UPLOAD_STOPPED_BEFORE_SEND", _clock.UtcNow(), Nothing, Nothing, Nothing)
                    Return False
                End If
                ' Example: Success False with WA_RATE_LIMITED and RetryAfter 90 s puts the job
                ' back to Pending until now plus 90 s.
                If upload Is Nothing OrElse Not upload.Success OrElse String.IsNullOrWhiteSpace(upload.PublicUrl) Then
                    SchedulePreDispatchRetry(job, activeJobStatus,
                                             UploadFailureDiagnostic(upload), upload?.RetryAfter,
                                             upload?.UserMessageArabic)
                    Return False
                End If
                request.AttachmentUrl = upload.PublicUrl
                request.AttachmentFileName = temporaryAttachment.SafeFileName
                request.AttachmentMimeType = temporaryAttachment.MimeType
                ' The capability is checked against the attachment's own kind after the upload. A
                ' provider without extended media fails the job permanently.
                If RequiresExtendedMediaCapability(temporaryAttachment.AttachmentKind) Then
                    extendedMedia = TryCast(_provider, ISilaWhatsAppExtendedMediaProvider)
                    If extendedMedia Is Nothing Then
                        _store.Transition(job.OutboxId, activeJobStatus, job.LeaseToken,
                                          VelratoWhatsAppJobStatus.Failed, _clock.UtcNow(),
                                          "WA_PROVIDER_CAPABILITY_UNAVAILABLE", Nothing, Nothing, Nothing, "ProviderCapabilityUnavailable")
                        Return False
                    End If
                End If
            End If
            ' Last gate before dispatch for both text and media jobs: cancellation, entitlement,
            ' the host token, and both lease renewals.
            If CancelBeforeDispatch(job, activeJobStatus) Then Return False
            If Not entitledForDispatch() OrElse cancellationToken.IsCancellationRequested OrElse
               Not _store.RenewWorkerLease(device.DeviceFingerprint, workerToken, _clock.UtcNow().AddMinutes(2)) OrElse
               Not _store.RenewJobLease(job.OutboxId, activeJobStatus, job.LeaseToken,
                                        _clock.UtcNow().AddMinutes(2)) Then
                _store.Transition(job.OutboxId, activeJobStatus, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.Pending, _clock.UtcNow(),
                                  "WA_SEND_STOPPED_BEFORE_DISPATCH", _clock.UtcNow(), Nothing, Nothing, Nothing)
                Return False
            End If
            ' Entering Sending is the dividing line. Problems before it send the job back to
            ' Pending or Failed, and problems after it give UnknownOutcome.
            Dim dispatchStartedAt As DateTime = _clock.UtcNow()
            If Not _store.Transition(job.OutboxId, activeJobStatus, job.LeaseToken,
                                     VelratoWhatsAppJobStatus.Sending, dispatchStartedAt,
                                     Nothing, Nothing, Nothing, Nothing, Nothing) Then
                ' The refusal may come from a concurrent cancellation, so CancelBeforeDispatch
                ' records it if one is requested. Its result is not needed because the call stops
                ' either way.
                CancelBeforeDispatch(job, activeJobStatus)
                Return False
            End If
            ' Flags set by the watch callbacks so the catch can tell lease loss from a requested
            ' stop.
            Dim sendLeaseLost As Boolean = False
            Dim sendStopRequested As Boolean = False
            Dim result As SilaWhatsAppSendResult
            Try
                Using sendCancellation = System.Threading.CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
                    Dim markLeaseLost As Action = Sub()
                                                      sendLeaseLost = True
                                                      sendCancellation.Cancel()
                                                  End Sub
                    ' Authorization loss and a store cancellation request have the same effect, so
                    ' both set sendStopRequested.
                    Dim cancelAuthorizationLoss As Action = Sub()
                                                                sendStopRequested = True
                                                                sendCancellation.Cancel()
                                                            End Sub
                    Dim cancelRequested As Action = Sub()
                                                        sendStopRequested = True
                                                        sendCancellation.Cancel()
                                                    End Sub
                    ' Four watches run during the send: local authorization, the resource seat
                    ' monitor, the store cancellation flag and the heartbeat. The cancellation
                    ' watch reuses the authorization monitor with a predicate that is True while
                    ' no cancellation is requested.
                    Using authorizationWatch = _authorizationMonitor.Start(entitledOnlyForUpload,
                                                                           cancelAuthorizationLoss,
                                                                           cancellationToken),
                          resourceWatch = If(resourceOperation Is Nothing, Nothing,
                                             resourceOperation.StartMonitoring(sessionKey,
                                                                               providerAuthorization,
                                                                               cancelAuthorizationLoss,
                                                                               cancellationToken)),
                          cancellationWatch = _authorizationMonitor.Start(
                              Function()
                                  Return Not _store.IsCancellationRequested(job.OutboxId)
                              End Function,
                              cancelRequested,
                              cancellationToken),
                          heartbeat = _heartbeatScheduler.Start(
                              Function()
                                  Return RenewHeartbeat(device.DeviceFingerprint, workerToken,
                                                        job.OutboxId, VelratoWhatsAppJobStatus.Sending,
                                                        job.LeaseToken)
                              End Function,
                              markLeaseLost, cancellationToken)
                        ' An attachment's kind takes priority over MessageKind, and Nothing
                        ' becomes "Text". Unrecognized kinds are sent as text. Video, audio and
                        ' sticker use extendedMedia, which was set during upload for those
                        ' attachment kinds.
                        Select Case If(If(temporaryAttachment IsNot Nothing,
                                          temporaryAttachment.AttachmentKind,
                                          If(job.MessageKind, "Text")), "Text").Trim().ToLowerInvariant()
                            Case "image"
                                result = Await _provider.SendImageAsync(
                                    sessionKey, request, sendCancellation.Token).ConfigureAwait(False)
                            Case "document"
                                result = Await _provider.SendDocumentAsync(
                                    sessionKey, request, sendCancellation.Token).ConfigureAwait(False)
                            Case "video"
                                result = Await extendedMedia.SendVideoAsync(
                                    sessionKey, request, sendCancellation.Token).ConfigureAwait(False)
                            Case "audio"
                                result = Await extendedMedia.SendAudioAsync(
                                    sessionKey, request, sendCancellation.Token).ConfigureAwait(False)
                            Case "sticker"
                                result = Await extendedMedia.SendStickerAsync(
                                    sessionKey, request, sendCancellation.Token).ConfigureAwait(False)
                            Case Else
                                result = Await _provider.SendTextAsync(
                                    sessionKey, request, sendCancellation.Token).ConfigureAwait(False)
                        End Select
                    End Using
                    ' The send returned even though the heartbeat lost the lease, so the message
                    ' may have gone out and the outcome is unknown.
                    If sendLeaseLost Then
                        _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Sending, job.LeaseToken,
                                          VelratoWhatsAppJobStatus.UnknownOutcome, _clock.UtcNow(),
                                          "WA_SEND_LEASE_LOST_UNKNOWN",
                                          Nothing, Nothing, Nothing, Nothing)
                        Return False
                    End If
                End Using
            Catch ex As OperationCanceledException
                Dim cancellationDiagnostic = VelratoWhatsAppFailureDiagnostics.FromException(
                    ex, "WA_SEND_OUTCOME_UNKNOWN", "تعذر تأكيد نتيجة إرسال واتساب.")
                Dim userCancelledAfterDispatch =
                    cancellationToken.IsCancellationRequested OrElse sendStopRequested
                Dim diagnosticCode =
                    If(sendLeaseLost, "WA_SEND_LEASE_LOST_UNKNOWN",
                    If(userCancelledAfterDispatch, "WA_SEND_CANCELLED_AFTER_DISPATCH_UNKNOWN",
                       cancellationDiagnostic.DiagnosticCode))
                Dim arabicMessage =
                    If(sendLeaseLost, "تعذر تجديد حجز عامل الإرسال في قاعدة البيانات؛ نتيجة الإرسال غير مؤكدة.",
                    If(userCancelledAfterDispatch, "توقفت عملية الإرسال بعد بدء الطلب؛ راجع المستلم قبل إعادة الإرسال.",
                       cancellationDiagnostic.UserMessageArabic))
                _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Sending, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.UnknownOutcome, _clock.UtcNow(),
                                  diagnosticCode,
                                  Nothing, Nothing,
                                  VelratoWhatsAppFailureDiagnostics.TechnicalStatus(cancellationDiagnostic),
                                  arabicMessage)
                Return False
            Catch caught As Exception
                Dim unknownDiagnostic = VelratoWhatsAppFailureDiagnostics.FromException(
                    caught, "WA_SEND_OUTCOME_UNKNOWN",
                    "حدث خطأ أثناء الإرسال؛ تعذر تأكيد النتيجة. راجع التفاصيل التقنية.")
                _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Sending, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.UnknownOutcome, _clock.UtcNow(),
                                  unknownDiagnostic.DiagnosticCode,
                                  Nothing, Nothing,
                                  VelratoWhatsAppFailureDiagnostics.TechnicalStatus(unknownDiagnostic),
                                  unknownDiagnostic.UserMessageArabic)
                Return False
            End Try
            ' A cancellation flag raised during the send, or a failure to read it, overrides even
            ' an accepted result and gives UnknownOutcome.
            If IsCancellationRequestedFailSafe(job.OutboxId) Then
                _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Sending, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.UnknownOutcome, _clock.UtcNow(),
                                  "WA_SEND_CANCELLED_AFTER_DISPATCH_UNKNOWN",
                                  Nothing, Nothing, Nothing, Nothing)
                Return False
            End If
            Dim completedAt As DateTime = _clock.UtcNow()
            ' If the Accepted transition is refused, the call returns False without pacing.
            ' Otherwise the batch's next send time is persisted as completedAt plus the delay, and
            ' the worker waits that delay while still holding its worker lease.
            If result IsNot Nothing AndAlso result.Accepted Then
                If Not _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Sending, job.LeaseToken,
                                         VelratoWhatsAppJobStatus.Accepted, completedAt,
                                         Nothing, Nothing, result.ProviderMessageId,
                                         result.ProviderStatus, result.UserMessageArabic) Then
                    Return False
                End If
                Dim policy = _store.GetBatchExecutionPolicy(job.BatchId)
                Dim delay_val = AcceptedDelay(policy, result.RetryAfter)
                If job.BatchId.HasValue Then _store.PersistBatchNotBefore(job.BatchId.Value, completedAt.Add(delay_val))
                Await _delay.DelayAsync(delay_val, cancellationToken).ConfigureAwait(False)
                Return True
            ElseIf result IsNot Nothing AndAlso result.UnknownOutcome Then
                _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Sending, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.UnknownOutcome, completedAt,
                                  result.DiagnosticCode, Nothing, result.ProviderMessageId,
                                  result.ProviderStatus, result.UserMessageArabic)
                Return False
            ElseIf result Is Nothing Then
                _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Sending, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.UnknownOutcome, completedAt,
                                  "WA_SEND_OUTCOME_UNKNOWN", Nothing, Nothing, Nothing, Nothing)
                Return False
            ElseIf result IsNot Nothing AndAlso result.Failed AndAlso
                   String.Equals(result.DiagnosticCode, "WA_RATE_LIMITED", StringComparison.Ordinal) Then
                Dim rateLimitedUntil As DateTime = completedAt.Add(If(result.RetryAfter, TimeSpan.FromMinutes(1)))
                _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Sending, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.Pending, completedAt,
                                  result.DiagnosticCode, rateLimitedUntil,
                                  result.ProviderMessageId, result.ProviderStatus,
                                  result.UserMessageArabic)
                Return False
            ElseIf result.Failed AndAlso IsCredentialRejected(result.DiagnosticCode) Then
                _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Sending, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.Pending, completedAt,
                                  result.DiagnosticCode, completedAt.Add(CredentialRetryDelay),
                                  result.ProviderMessageId, result.ProviderStatus,
                                  SessionKeyMissingMessage)
                Return False
            Else
                _store.Transition(job.OutboxId, VelratoWhatsAppJobStatus.Sending, job.LeaseToken,
                                  VelratoWhatsAppJobStatus.Failed, completedAt,
                                  result.DiagnosticCode, Nothing,
                                  result.ProviderMessageId, result.ProviderStatus,
                                  result.UserMessageArabic)
                Return False
            End If
        Finally
            ' Runs on every exit after a token was acquired, including the accepted path after its
            ' pacing delay.
            _store.ReleaseWorkerLease(device.DeviceFingerprint, workerToken)
        End Try
    End Function

    ''' <summary>
    ''' Updates the displayed session status when no job was claimed. It runs only with a
    ''' connected-session requirement, a status sink store, and admission through the status sync
    ''' gate.
    ''' </summary>
    Private Async Function RefreshIdleSessionStatusAsync(device As SilaWhatsAppDeviceConfiguration,
                                                         cancellationToken As System.Threading.CancellationToken) As Task
        If Not _requireConnectedSession OrElse device Is Nothing OrElse
           String.IsNullOrWhiteSpace(device.SessionId) OrElse
           TypeOf _store IsNot ISilaWhatsAppSessionStatusSink OrElse
           Not SilaWhatsAppStatusSyncGate.TryEnter(_runtimeOwnerKey, _clock.UtcNow()) Then
            Return
        End If
        Try
            Dim sessionKey = If(_sessionKeyResolver Is Nothing,
                Nothing,
                _sessionKeyResolver.GetSessionApiKey(device.SessionId))
            ' With no resolver or a blank key there is nothing to query. A resolver exception is
            ' swallowed by the last catch.
            If String.IsNullOrWhiteSpace(sessionKey) Then Return
            Dim status As SilaWhatsAppSessionStatusResult =
                Await _provider.GetSessionStatusAsync(sessionKey, cancellationToken).ConfigureAwait(False)
            ' A Nothing result maps to Unknown, which RecordStatus then skips, so what is
            ' displayed stays unchanged.
            RecordStatus(device, If(status Is Nothing, SilaWhatsAppSessionStatus.Unknown, status.Status))
        Catch ex As VelratoWhatsAppProviderException When String.Equals(
              ex.DiagnosticCode, "WA_SESSION_NOT_FOUND", StringComparison.Ordinal) AndAlso
              Not TypeOf _provider Is ISilaWhatsAppCloudBrokerProvider
            ' The configured session was not found by a local provider, so show it as disconnected.
            ' The cloud broker omits disconnected sessions from its list, so there the absence
            ' is not read as disconnected.
            RecordStatus(device, SilaWhatsAppSessionStatus.Disconnected)
        Catch
            ' Idle status display is informative only.
        End Try
    End Function
End Class
