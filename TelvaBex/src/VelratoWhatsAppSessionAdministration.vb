' Administers the WhatsApp session bound to one device for a single authenticated administrator:
' previewing and linking sessions, connecting, refreshing, updating, deleting, rotating the
' session key, and finishing deletions or rotations that were interrupted. Each operation takes
' the coordinator lock and validates a fresh device-state snapshot with one of the Require*State
' guards. It then calls the provider, reads state again and compares it with the first snapshot
' before writing metadata against a row version. An optional resource scope is rechecked around
' awaits. Destructive steps first suspend and drain workers and take a worker fence while the key
' or deletion store records the transition.
Imports System.Threading

''' <summary>
''' Operations that take expectedUser reject it unless it equals the user captured at construction
''' and the policy allows admin mutation. The state guards below acquire no lock themselves. In this
''' class they are called only from inside a block that already holds the coordinator lock, so their
''' read-then-check sequence is serialized against the other operations here.
''' </summary>
Friend NotInheritable Class VelratoWhatsAppSessionAdministration
    ''' <summary>
    ''' Shared across every instance. When set, InjectBoundary calls it with a step name between the
    ''' deletion steps of ResolvePreparedByDeleteAsync, so a delegate that throws stops the sequence
    ''' at exactly that point.
    ''' </summary>
    Friend Shared Property TestBoundaryFault As Action(Of String)
    ''' <summary>
    ''' Shared hook that WriteMetadataWithSemanticCas calls with 1 before the first metadata write
    ''' and with 2 before the single retry, so a delegate can act between the state check and the
    ''' write.
    ''' </summary>
    Friend Shared Property TestBeforeMetadataWrite As Action(Of Integer)

    ''' <summary>
    ''' The property is copied to a local first, so a concurrent reset to Nothing between the null
    ''' check and the call cannot produce a null invocation.
    ''' </summary>
    Private Shared Sub InjectBoundary(ByVal name As String)
        Dim fault = TestBoundaryFault
        If fault IsNot Nothing Then fault(name)
    End Sub

    ''' <summary>
    ''' The only user id accepted as expectedUser. It is fixed for the lifetime of the instance.
    ''' </summary>
    Private ReadOnly _authenticatedUser As Long
    Private ReadOnly _authorization As SilaWhatsAppAuthenticatedAuthorizationPolicy
    Private ReadOnly _provider As ISilaWhatsAppProvider
    Private ReadOnly _keyStore As VelratoWhatsAppSessionKeyStore
    ''' <summary>
    ''' Called afresh by every guard. Each result is treated as a snapshot, which is why operations
    ''' read it before and after provider calls and compare the two.
    ''' </summary>
    Private ReadOnly _stateReader As Func(Of SilaWhatsAppCenterDeviceState)
    ''' <summary>
    ''' Receives the new details and the row version of the snapshot the write is based on.
    ''' WriteMetadataWithSemanticCas expects a stale version to surface as InvalidOperationException
    ''' with message WA_SESSION_BINDING_CHANGED.
    ''' </summary>
    Private ReadOnly _metadataWriter As Action(Of VelratoWhatsAppSessionDetails, Byte())
    ''' <summary>
    ''' AcquireAsync yields a disposable held by a Using block. Operations block on it synchronously
    ''' or await it, so calls are serialized per coordinator.
    ''' </summary>
    Private ReadOnly _coordinator As ISilaWhatsAppAdministrationOperationCoordinator
    ''' <summary>
    ''' SuspendAndDrainAsync returns a reservation. Release takes a flag saying whether workers
    ''' should resume, and each caller decides that flag from its own outcome.
    ''' </summary>
    Private ReadOnly _quiescence As ISilaWhatsAppWorkerQuiescenceController
    Private ReadOnly _workerFence As ISilaWhatsAppWorkerFence
    ''' <summary>
    ''' Used only by the prepared-rotation recovery paths. The constructor falls back to the normal
    ''' worker fence when none is given.
    ''' </summary>
    Private ReadOnly _recoveryFence As ISilaWhatsAppWorkerFence
    ''' <summary>
    ''' Optional. Every operation that needs it throws WA_SESSION_DELETE_RECOVERY_UNAVAILABLE before
    ''' taking the lock when it is Nothing.
    ''' </summary>
    Private ReadOnly _deletionStore As ISilaWhatsAppPreparedDeletionStore
    ''' <summary>
    ''' Optional. When Nothing, every resourceScope below is Nothing, so all EnsureCurrent and
    ''' AuthorizeAsync steps are skipped and stored phone numbers are kept.
    ''' </summary>
    Private ReadOnly _resourceAuthorization As VelratoWhatsAppResourceAuthorization

    Friend Sub New(ByVal authenticatedUser As Long,
                   ByVal authorization As SilaWhatsAppAuthenticatedAuthorizationPolicy,
                   ByVal provider As ISilaWhatsAppProvider,
                   ByVal keyStore As VelratoWhatsAppSessionKeyStore,
                   ByVal stateReader As Func(Of SilaWhatsAppCenterDeviceState),
                   ByVal metadataWriter As Action(Of VelratoWhatsAppSessionDetails, Byte()),
                   ByVal coordinator As ISilaWhatsAppAdministrationOperationCoordinator,
                   ByVal quiescence As ISilaWhatsAppWorkerQuiescenceController,
                   ByVal workerFence As ISilaWhatsAppWorkerFence,
                   Optional ByVal deletionStore As ISilaWhatsAppPreparedDeletionStore = Nothing,
                   Optional ByVal recoveryFence As ISilaWhatsAppWorkerFence = Nothing,
                   Optional ByVal resourceAuthorization As VelratoWhatsAppResourceAuthorization = Nothing)
        ' The eight required collaborators are checked together and reported under one parameter
        ' name. Only deletionStore, recoveryFence and resourceAuthorization may be Nothing.
        If authorization Is Nothing OrElse provider Is Nothing OrElse keyStore Is Nothing OrElse
           stateReader Is Nothing OrElse metadataWriter Is Nothing OrElse coordinator Is Nothing OrElse
           quiescence Is Nothing OrElse workerFence Is Nothing Then
            Throw New ArgumentNullException("administrationDependency")
        End If
        _authenticatedUser = authenticatedUser
        _authorization = authorization
        _provider = provider
        _keyStore = keyStore
        _stateReader = stateReader
        _metadataWriter = metadataWriter
        _coordinator = coordinator
        _quiescence = quiescence
        _workerFence = workerFence
        _deletionStore = deletionStore
        _resourceAuthorization = resourceAuthorization
        _recoveryFence = If(recoveryFence, workerFence)
    End Sub

    ''' <summary>
    ''' LinkAsync requires this. It is called with the previous session id, the new metadata and the
    ''' row version it was based on, and returns the number of messages moved. A
    ''' WA_ADMIN_STATE_CHANGED failure gets one retry against a fresh state.
    ''' </summary>
    Friend Property SessionLinker As Func(Of String, VelratoWhatsAppSessionDetails, Byte(), Integer)

    ''' <summary>
    ''' When set, PreviewLinkAsync fills OtherDevicesBound from it using the selected session id.
    ''' When unset, the count is reported as 0.
    ''' </summary>
    Friend Property OtherBindingCounter As Func(Of String, Integer)

    ''' <summary>
    ''' When set, it is called with the current session id, or Nothing when no session is bound, to
    ''' fill QueuedToMove. When unset, the count is 0.
    ''' </summary>
    Friend Property QueuedToMoveCounter As Func(Of String, Integer)

    ''' <summary>
    ''' Preconditions for linking. Unlike RequireNormalState it accepts a device with no bound
    ''' session, because linking may attach the first one. Authorization is checked before the state
    ''' is read, so an unauthorized caller never learns anything about the device condition.
    ''' </summary>
    Private Function RequireLinkState(ByVal expectedUser As Long) As SilaWhatsAppCenterDeviceState
        RequireAdministrator(expectedUser)
        Dim state = _stateReader()
        If state Is Nothing OrElse Not state.Exists Then
            Throw New InvalidOperationException("WA_DEVICE_STATE_MISSING")
        End If
        If Not state.IsEnabled Then
            Throw New InvalidOperationException("WA_DEVICE_DISABLED")
        End If
        If (state.Mode <> VelratoWhatsAppDeviceMode.Independent AndAlso
            state.Mode <> VelratoWhatsAppDeviceMode.SharedQueueDispatcher) Then
            Throw New InvalidOperationException("WA_DEVICE_NOT_DISPATCHER")
        End If
        ' Linking is refused while either phase of a previous deletion is outstanding. Those must
        ' be finished through the cleanup operations first.
        If Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) OrElse
           Not String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) Then
            Throw New InvalidOperationException("WA_SESSION_RECOVERY_MUST_COMPLETE")
        End If
        ' The key-recovery check applies only when a session is already bound, because the key
        ' store is queried per session id.
        If Not String.IsNullOrWhiteSpace(state.SessionId) Then
            Dim pending As Boolean
            Try
                pending = _keyStore.GetRecoveryStatus(state.SessionId).Pending
            Catch ex As SilaWhatsAppProtectedStorageException
                pending = False
            End Try
            If pending Then Throw New VelratoWhatsAppSessionRecoveryRequiredException()
        End If
        Return state
    End Function

    ''' <summary>
    ''' Guards against the device binding changing between PreviewLinkAsync and LinkAsync. The
    ''' preview carries the trimmed session id seen at preview time, or Nothing. For example, a
    ''' preview taken with nothing bound compares "" with "" and passes. If session "A" was bound
    ''' meanwhile, "A" versus "" throws WA_ADMIN_STATE_CHANGED.
    ''' </summary>
    Private Shared Sub RequireSameLinkTarget(ByVal state As SilaWhatsAppCenterDeviceState,
                                             ByVal preview As VelratoWhatsAppSessionLinkPreview)
        If Not String.Equals((If(state.SessionId, String.Empty)).Trim(), If(preview.CurrentSessionId, String.Empty), StringComparison.Ordinal) Then
            Throw New InvalidOperationException("WA_ADMIN_STATE_CHANGED")
        End If
    End Sub

    ''' <summary>
    ''' Finishes a deletion that DeleteAsync or ResolvePreparedByDeleteAsync left half done. It runs
    ''' synchronously and blocks on the coordinator, which is why CompletePendingDeletionAsync runs
    ''' it on the thread pool. It refuses to run while any key recovery is outstanding.
    ''' </summary>
    Friend Sub RetryPendingLocalCleanup(ByVal expectedUser As Long)
        If _deletionStore Is Nothing Then Throw New InvalidOperationException("WA_SESSION_DELETE_RECOVERY_UNAVAILABLE")
        ' GetResult blocks the calling thread and rethrows the original exception rather than an
        ' AggregateException.
        Using _coordinator.AcquireAsync(CancellationToken.None).GetAwaiter().GetResult()
            If _keyStore.HasAnyRecovery() Then Throw New VelratoWhatsAppSessionRecoveryRequiredException()
            Dim state = RequireCleanupState(expectedUser)
            ' RequireCleanupState has already rejected two different non-blank pending ids, so a
            ' single id serves both the remote and the local phase.
            Dim sessionId = If(state.PendingRemoteCleanupSessionId, state.PendingLocalCleanupSessionId)
            If String.IsNullOrWhiteSpace(sessionId) Then Return
            ' The remote phase runs first. A 404 with an exact not-found code counts as already
            ' deleted, while any other provider failure propagates and leaves both markers set for
            ' a later retry.
            If Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) Then
                Try
                    _provider.DeleteSessionAsync(sessionId, CancellationToken.None).GetAwaiter().GetResult()
                Catch ex As VelratoWhatsAppProviderException When IsExactAlreadyAbsent(ex)
                End Try
                _deletionStore.CompleteRemoteDeletion(sessionId, expectedUser)
                ' State is re-read because CompleteRemoteDeletion runs against the deletion store.
                ' The local phase then decides from the fresh snapshot, which also re-checks
                ' authorization and that no session has been bound since.
                state = RequireCleanupState(expectedUser)
            End If
            ' The key is cleared before the local phase is marked complete. A failure between the
            ' two leaves the local marker in place, so the next run clears the key again.
            If Not String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) Then
                _keyStore.Clear(sessionId)
                _deletionStore.CompleteLocalDeletion(sessionId)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Reports the id still awaiting deletion, preferring the remote-phase id over the local-phase
    ''' id and treating blank ids as absent. It takes no lock and performs no authorization check.
    ''' It returns Nothing when the state is missing or nothing is pending.
    ''' </summary>
    Friend Function ReadPendingDeletion() As String
        Dim state = _stateReader()
        If state Is Nothing OrElse Not state.Exists Then Return Nothing

        If Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) Then
            Return state.PendingRemoteCleanupSessionId
        End If
        If Not String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) Then
            Return state.PendingLocalCleanupSessionId
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a not-completed result. nonRetryable both sets CanUnlinkLocally, which lets a caller
    ''' offer UnlinkPendingDeletionLocally, and selects the first of the two fixed user messages. A
    ''' retryable failure gets the second message.
    ''' </summary>
    Private Shared Function PendingDeletionFailure(ByVal code As String,
                                                   ByVal nonRetryable As Boolean) As VelratoWhatsAppPendingDeletionResult
        Return New VelratoWhatsAppPendingDeletionResult() With {
            .Completed = False,
            .CanUnlinkLocally = nonRetryable,
            .DiagnosticCode = code,
            .UserMessageArabic = If(nonRetryable,
            "تعذر حذف الجلسة من حساب واتساب. يمكنك إزالتها من هذا الجهاز فقط ثم إنشاء جلسة جديدة.",
            "تعذر إكمال حذف الجلسة الآن. أعد المحاولة بعد قليل.")}
    End Function

    ''' <summary>
    ''' Walks the exception chain from outermost to innermost and returns the first usable code. A
    ''' provider exception's non-blank DiagnosticCode wins at its level. Otherwise a message
    ''' starting with "WA_" is cut at its first colon and trimmed, and is kept only if it has no
    ''' space. For example, "WA_BROKER_UNAUTHORIZED: expired" gives WA_BROKER_UNAUTHORIZED, while
    ''' "WA_ call failed" is skipped and the inner exception is tried.
    ''' </summary>
    Private Shared Function ClassifyDeletionFailureCode(ByVal ex As Exception) As String
        Dim cursor As Exception = ex
        Do While cursor IsNot Nothing
            Dim providerFailure = TryCast(cursor, VelratoWhatsAppProviderException)
            If providerFailure IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(providerFailure.DiagnosticCode) Then
                Return providerFailure.DiagnosticCode
            End If
            Dim m = cursor.Message
            If Not String.IsNullOrEmpty(m) AndAlso m.StartsWith("WA_", StringComparison.Ordinal) Then
                Dim i = m.IndexOf(":"c)
                Dim c = (If(i > 0, m.Substring(0, i), m)).Trim()
                If c.IndexOf(" "c) < 0 Then Return c
            End If
            cursor = cursor.InnerException
        Loop
        ' Reached when no level of the chain yields a code, for example for an
        ' OperationCanceledException with its default message.
        Return "WA_SESSION_DELETE_FAILED"
    End Function

    ''' <summary>
    ''' A failure is final when its code is one of the four broker or ownership codes. Failing that,
    ''' it is final when any provider exception in the chain carries HTTP 404. This is broader than
    ''' IsExactAlreadyAbsent: a 404 with an unrecognised diagnostic code is not treated as success,
    ''' but the user is offered the local unlink.
    ''' </summary>
    Private Shared Function IsNonRetryableDeletionFailure(ByVal ex As Exception,
                                                           ByVal code As String) As Boolean
        Select Case code
            Case "WA_BROKER_NOT_AVAILABLE", "WA_BROKER_NOT_CONFIGURED", "WA_SESSION_OWNED_ELSEWHERE",
                 "WA_BROKER_UNAUTHORIZED"
                Return True
        End Select
        Dim cursor As Exception = ex
        Do While cursor IsNot Nothing
            Dim providerFailure = TryCast(cursor, VelratoWhatsAppProviderException)
            If providerFailure IsNot Nothing AndAlso providerFailure.HttpStatusCode.HasValue Then
                Select Case providerFailure.HttpStatusCode.Value
                    Case 404
                        Return True
                End Select
            End If
            cursor = cursor.InnerException
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Abandons the remote phase. The remote deletion is marked complete without calling the
    ''' provider, and then the local key is cleared as in RetryPendingLocalCleanup. It returns False
    ''' when nothing is pending and True once both markers have been handled. It does not check for
    ''' outstanding key recoveries.
    ''' </summary>
    Friend Function UnlinkPendingDeletionLocally(ByVal expectedUser As Long) As Boolean
        If _deletionStore Is Nothing Then Throw New InvalidOperationException("WA_SESSION_DELETE_RECOVERY_UNAVAILABLE")
        Using _coordinator.AcquireAsync(CancellationToken.None).GetAwaiter().GetResult()
            Dim state = RequireCleanupState(expectedUser)
            Dim sessionId = If(Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId),
                            state.PendingRemoteCleanupSessionId,
                            state.PendingLocalCleanupSessionId)
            If String.IsNullOrWhiteSpace(sessionId) Then Return False
            If Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) Then
                _deletionStore.CompleteRemoteDeletion(sessionId, expectedUser)
                state = RequireCleanupState(expectedUser)
            End If
            ' The same clear-then-mark order as RetryPendingLocalCleanup applies, so an
            ' interruption leaves the local marker set and the next call repeats the clear.
            If Not String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) Then
                _keyStore.Clear(sessionId)
                _deletionStore.CompleteLocalDeletion(sessionId)
            End If
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Returns the key store's overall recovery status, not tied to any one session, to an
    ''' authorized caller under the lock.
    ''' </summary>
    Friend Function GetRecoveryStatus(ByVal expectedUser As Long) As SilaWhatsAppSessionRecoveryStatus
        Using _coordinator.AcquireAsync(CancellationToken.None).GetAwaiter().GetResult()
            RequireAdministrator(expectedUser)
            Return _keyStore.GetAnyRecoveryStatus()
        End Using
    End Function

    ''' <summary>
    ''' With no pending recovery session it only checks authorization and reports the overall
    ''' status. Otherwise it first confirms that the pending session is still tied to this device
    ''' before asking the key store to recover it locally.
    ''' </summary>
    Friend Function RecoverLocal(ByVal expectedUser As Long) As SilaWhatsAppSessionRecoveryStatus
        Using _coordinator.AcquireAsync(CancellationToken.None).GetAwaiter().GetResult()
            Dim sessionId = _keyStore.PendingRecoverySessionForAdministration()
            If String.IsNullOrWhiteSpace(sessionId) Then
                RequireAdministrator(expectedUser)
                Return _keyStore.GetAnyRecoveryStatus()
            End If
            RequireRecoveryBinding(expectedUser, sessionId)
            Return _keyStore.RecoverLocal(sessionId)
        End Using
    End Function

    ''' <summary>
    ''' Shared entry check for both ResolvePrepared operations. It needs a pending recovery session
    ''' whose state is exactly Prepared and which is still tied to this device, and it returns that
    ''' session's id.
    ''' </summary>
    Private Function RequirePreparedRecoveryBinding(ByVal expectedUser As Long) As String
        RequireAdministrator(expectedUser)
        Dim sessionId = _keyStore.PendingRecoverySessionForAdministration()
        If String.IsNullOrWhiteSpace(sessionId) Then Throw New InvalidOperationException("WA_SESSION_KEY_RECOVERY_NOT_FOUND")
        If _keyStore.GetRecoveryStatus(sessionId).State <> VelratoWhatsAppSessionRecoveryState.Prepared Then Throw New InvalidOperationException("WA_SESSION_KEY_PREPARED_RESOLUTION_REQUIRED")
        RequireRecoveryBinding(expectedUser, sessionId)
        Return sessionId
    End Function

    ''' <summary>
    ''' A recovering session is still tied to this device when it is the bound session or either
    ''' pending cleanup id. It is also accepted when nothing at all is bound or pending and the key
    ''' store holds no primary key for it, the state after a deletion has finished but its rotation
    ''' record remains. For example, binding "B" with a recovery for "A" throws
    ''' WA_SESSION_RECOVERY_BINDING_CHANGED.
    ''' </summary>
    Private Function RequireRecoveryBinding(ByVal expectedUser As Long,
                                            ByVal sessionId As String) As SilaWhatsAppCenterDeviceState
        RequireAdministrator(expectedUser)
        Dim state = _stateReader()
        If state Is Nothing OrElse Not state.Exists Then Throw New InvalidOperationException("WA_DEVICE_STATE_MISSING")

        If String.Equals(state.SessionId, sessionId, StringComparison.Ordinal) OrElse
           String.Equals(state.PendingRemoteCleanupSessionId, sessionId, StringComparison.Ordinal) OrElse
           String.Equals(state.PendingLocalCleanupSessionId, sessionId, StringComparison.Ordinal) Then
            Return state
        End If

        If String.IsNullOrWhiteSpace(state.SessionId) AndAlso
           String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) AndAlso
           String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) AndAlso
           Not _keyStore.HasPrimaryKey(sessionId) Then
            Return state
        End If
        Throw New InvalidOperationException("WA_SESSION_RECOVERY_BINDING_CHANGED")
    End Function

    ''' <summary>
    ''' Needs only a non-blank fingerprint, not Exists or a bound session. This lets the recovery
    ''' fence be taken while the device is between sessions.
    ''' </summary>
    Private Function CurrentDeviceFingerprint() As String
        Dim state = _stateReader()
        If state Is Nothing OrElse String.IsNullOrWhiteSpace(state.DeviceFingerprint) Then
            Throw New InvalidOperationException("WA_DEVICE_STATE_MISSING")
        End If
        Return state.DeviceFingerprint
    End Function

    ''' <summary>
    ''' Decides whether workers resume after a committed rotation. They resume only when the device
    ''' is in full normal condition, still bound to this session, with no pending cleanup and no
    ''' pending recovery. Any exception, including an authorization failure, yields False, so the
    ''' operation still completes but leaves workers suspended.
    ''' </summary>
    Private Function CanResumeAfterRecovery(ByVal expectedUser As Long,
                                            ByVal sessionId As String) As Boolean
        Try
            RequireAdministrator(expectedUser)
            Dim state = _stateReader()
            Return state IsNot Nothing AndAlso state.Exists AndAlso state.IsEnabled AndAlso
                (state.Mode = VelratoWhatsAppDeviceMode.Independent OrElse state.Mode = VelratoWhatsAppDeviceMode.SharedQueueDispatcher) AndAlso
               String.Equals(state.SessionId, sessionId, StringComparison.Ordinal) AndAlso
               String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) AndAlso
               String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) AndAlso
               Not _keyStore.GetRecoveryStatus(sessionId).Pending
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Both conditions must hold. The id must match the constructor's user, and the authorization
    ''' policy must still permit admin mutation for that user at this moment.
    ''' </summary>
    Private Sub RequireAdministrator(ByVal expectedUser As Long)
        If expectedUser <> _authenticatedUser OrElse Not _authorization.CanAdminMutate(expectedUser) Then
            Throw New InvalidOperationException("WA_ADMIN_MUTATION_UNAUTHORIZED")
        End If
    End Sub

    ''' <summary>
    ''' Only a 404 carrying one of the two listed diagnostic codes counts as the remote session
    ''' already being gone. Other 404s, other statuses, a missing status and Nothing all return
    ''' False, so the caller's catch filter lets them propagate.
    ''' </summary>
    Private Shared Function IsExactAlreadyAbsent(ByVal failure As VelratoWhatsAppProviderException) As Boolean
        If failure Is Nothing Then Return False

        If failure.HttpStatusCode.HasValue Then
            Select Case failure.HttpStatusCode.Value
                Case 404
                    Return String.Equals(failure.DiagnosticCode, "WA_SESSION_REQUEST_FAILED", StringComparison.Ordinal) OrElse
                           String.Equals(failure.DiagnosticCode, "WA_SESSION_NOT_FOUND", StringComparison.Ordinal)
            End Select
        End If

        Return False
    End Function

    ''' <summary>
    ''' Preconditions for operating on a bound session. The caller must be authorized. The device
    ''' must exist, be enabled and be in a dispatcher mode, with a session bound, no deletion phase
    ''' pending and no key recovery pending for that session. Key store failures propagate
    ''' unchanged.
    ''' </summary>
    Private Function RequireNormalState(ByVal expectedUser As Long) As SilaWhatsAppCenterDeviceState
        If expectedUser <> _authenticatedUser OrElse Not _authorization.CanAdminMutate(expectedUser) Then
            Throw New InvalidOperationException("WA_ADMIN_MUTATION_UNAUTHORIZED")
        End If
        Dim state = _stateReader()
        If state Is Nothing OrElse Not state.Exists Then
            Throw New InvalidOperationException("WA_DEVICE_STATE_MISSING")
        End If
        If Not state.IsEnabled Then
            Throw New InvalidOperationException("WA_DEVICE_DISABLED")
        End If
        If state.Mode <> VelratoWhatsAppDeviceMode.Independent AndAlso state.Mode <> VelratoWhatsAppDeviceMode.SharedQueueDispatcher Then
            Throw New InvalidOperationException("WA_DEVICE_NOT_DISPATCHER")
        End If
        If String.IsNullOrWhiteSpace(state.SessionId) Then
            Throw New InvalidOperationException("WA_SESSION_NOT_CONFIGURED")
        End If
        If Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) OrElse
           Not String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) Then
            Throw New InvalidOperationException("WA_SESSION_RECOVERY_MUST_COMPLETE")
        End If
        If _keyStore.GetRecoveryStatus(state.SessionId).Pending Then
            Throw New VelratoWhatsAppSessionRecoveryRequiredException()
        End If
        Return state
    End Function

    ''' <summary>
    ''' Mirror of RequireNormalState for a device with no session. Any outstanding key recovery in
    ''' the store blocks it, and it is checked before the device state is read.
    ''' </summary>
    Private Function RequireUnboundState(ByVal expectedUser As Long) As SilaWhatsAppCenterDeviceState
        RequireAdministrator(expectedUser)
        If _keyStore.HasAnyRecovery() Then Throw New VelratoWhatsAppSessionRecoveryRequiredException()
        Dim state = _stateReader()
        If state Is Nothing OrElse Not state.Exists Then Throw New InvalidOperationException("WA_DEVICE_STATE_MISSING")
        If Not state.IsEnabled Then Throw New InvalidOperationException("WA_DEVICE_DISABLED")
        If state.Mode <> VelratoWhatsAppDeviceMode.Independent AndAlso state.Mode <> VelratoWhatsAppDeviceMode.SharedQueueDispatcher Then
            Throw New InvalidOperationException("WA_DEVICE_NOT_DISPATCHER")
        End If
        If Not String.IsNullOrWhiteSpace(state.SessionId) Then Throw New InvalidOperationException("WA_SESSION_ALREADY_EXISTS")
        If Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) OrElse
           Not String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) Then Throw New InvalidOperationException("WA_SESSION_RECOVERY_MUST_COMPLETE")
        Return state
    End Function

    ''' <summary>
    ''' Reuses the full field comparison. Since both snapshots come from RequireUnboundState,
    ''' SessionId is blank in each and a plain state change is the only failure reported.
    ''' </summary>
    Private Shared Sub RequireSameUnboundSecurityBinding(ByVal before As SilaWhatsAppCenterDeviceState,
                                                         ByVal after As SilaWhatsAppCenterDeviceState)
        If Not SameSecurityState(before, after) Then Throw New InvalidOperationException("WA_ADMIN_STATE_CHANGED")
    End Sub

    ''' <summary>
    ''' Entries are matched ordinally on phone, so they must already use the same form that
    ''' Normalize produces. One malformed entry rejects the whole list. For example, two entries
    ''' with the same number give WA_REMOTE_SESSION_AMBIGUOUS. No match returns Nothing, and an
    ''' empty list also returns Nothing.
    ''' </summary>
    Private Shared Function FindUniqueRemotePhoneMatch(ByVal sessions As IList(Of VelratoWhatsAppRemoteSessionSummary),
                                                       ByVal normalizedPhone As String) As VelratoWhatsAppRemoteSessionSummary
        If sessions Is Nothing Then Throw New InvalidOperationException("WA_REMOTE_SESSION_LIST_INVALID")
        Dim match As VelratoWhatsAppRemoteSessionSummary = Nothing
        For Each session In sessions
            If session Is Nothing OrElse String.IsNullOrWhiteSpace(session.SessionId) OrElse
               String.IsNullOrWhiteSpace(session.PhoneNumber) Then
                Throw New InvalidOperationException("WA_REMOTE_SESSION_LIST_INVALID")
            End If
            If String.Equals(session.PhoneNumber, normalizedPhone, StringComparison.Ordinal) Then
                If match IsNot Nothing Then Throw New InvalidOperationException("WA_REMOTE_SESSION_AMBIGUOUS")
                match = session
            End If
        Next
        Return match
    End Function

    ''' <summary>
    ''' Used straight after TryBeginRotation. It skips RequireNormalState's pending-recovery check
    ''' and instead demands that this exact session is still bound and its recovery state is
    ''' Prepared. Any other recovery state is reported as recovery required.
    ''' </summary>
    Private Function RequirePreparedNormalState(ByVal expectedUser As Long,
                                                ByVal sessionId As String) As SilaWhatsAppCenterDeviceState
        Dim state = RequireNormalStateAllowingPrepared(expectedUser)
        If Not String.Equals(state.SessionId, sessionId, StringComparison.Ordinal) Then
            Throw New InvalidOperationException("WA_SESSION_BINDING_CHANGED")
        End If
        If _keyStore.GetRecoveryStatus(sessionId).State <> VelratoWhatsAppSessionRecoveryState.Prepared Then
            Throw New VelratoWhatsAppSessionRecoveryRequiredException()
        End If
        Return state
    End Function

    ''' <summary>
    ''' RequireNormalState without the key-recovery check. The field checks run in the same order,
    ''' so the error codes are the same.
    ''' </summary>
    Private Function RequireNormalStateAllowingPrepared(ByVal expectedUser As Long) As SilaWhatsAppCenterDeviceState
        If expectedUser <> _authenticatedUser OrElse Not _authorization.CanAdminMutate(expectedUser) Then
            Throw New InvalidOperationException("WA_ADMIN_MUTATION_UNAUTHORIZED")
        End If
        Dim state = _stateReader()
        If state Is Nothing OrElse Not state.Exists Then Throw New InvalidOperationException("WA_DEVICE_STATE_MISSING")
        If Not state.IsEnabled Then Throw New InvalidOperationException("WA_DEVICE_DISABLED")
        If state.Mode <> VelratoWhatsAppDeviceMode.Independent AndAlso state.Mode <> VelratoWhatsAppDeviceMode.SharedQueueDispatcher Then
            Throw New InvalidOperationException("WA_DEVICE_NOT_DISPATCHER")
        End If
        If String.IsNullOrWhiteSpace(state.SessionId) Then Throw New InvalidOperationException("WA_SESSION_NOT_CONFIGURED")
        If Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) OrElse
           Not String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) Then Throw New InvalidOperationException("WA_SESSION_RECOVERY_MUST_COMPLETE")
        Return state
    End Function

    ''' <summary>
    ''' Cleanup is valid only when the device has no bound session. When nothing is pending, the
    ''' state is returned and the callers see blank ids and stop. Two non-blank pending ids that
    ''' differ are refused as a binding change.
    ''' </summary>
    Private Function RequireCleanupState(ByVal expectedUser As Long) As SilaWhatsAppCenterDeviceState
        RequireAdministrator(expectedUser)
        Dim state = _stateReader()
        If state Is Nothing OrElse Not state.Exists Then Throw New InvalidOperationException("WA_DEVICE_STATE_MISSING")
        If Not String.IsNullOrWhiteSpace(state.SessionId) Then Throw New InvalidOperationException("WA_SESSION_RECOVERY_BINDING_CHANGED")
        If String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) AndAlso
           String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) Then Return state
        If Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) AndAlso
           Not String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) AndAlso
           Not String.Equals(state.PendingRemoteCleanupSessionId, state.PendingLocalCleanupSessionId, StringComparison.Ordinal) Then
            Throw New InvalidOperationException("WA_SESSION_RECOVERY_BINDING_CHANGED")
        End If
        Return state
    End Function

    ''' <summary>
    ''' A blank provided id means the caller named no session and is accepted. Otherwise the trimmed
    ''' id must equal the bound session ordinally. For example, " abc " matches "abc" but "ABC" does
    ''' not.
    ''' </summary>
    Private Shared Sub RequireProvidedBinding(ByVal providedSessionId As String,
                                              ByVal authoritativeSessionId As String)
        If Not String.IsNullOrWhiteSpace(providedSessionId) AndAlso
           Not String.Equals(providedSessionId.Trim(), authoritativeSessionId, StringComparison.Ordinal) Then
            Throw New InvalidOperationException("WA_SESSION_BINDING_CHANGED")
        End If
    End Sub

    ''' <summary>
    ''' A session id change gets its own code, WA_SESSION_BINDING_CHANGED, while any other
    ''' difference among the compared fields gives WA_ADMIN_STATE_CHANGED. A null snapshot counts as
    ''' a binding change.
    ''' </summary>
    Private Shared Sub RequireSameSecurityBinding(ByVal before As SilaWhatsAppCenterDeviceState,
                                                  ByVal after As SilaWhatsAppCenterDeviceState)
        If before Is Nothing OrElse after Is Nothing OrElse
           Not String.Equals(before.SessionId, after.SessionId, StringComparison.Ordinal) Then
            Throw New InvalidOperationException("WA_SESSION_BINDING_CHANGED")
        End If
        If Not SameSecurityState(before, after) Then
            Throw New InvalidOperationException("WA_ADMIN_STATE_CHANGED")
        End If
    End Sub

    ''' <summary>
    ''' The comparison leaves out RowVersion. A concurrent write that touched none of these fields
    ''' therefore still compares equal, which lets WriteMetadataWithSemanticCas retry against a
    ''' newer version. Nullable.Equals treats two missing values as equal.
    ''' </summary>
    Private Shared Function SameSecurityState(ByVal before As SilaWhatsAppCenterDeviceState,
                                              ByVal after As SilaWhatsAppCenterDeviceState) As Boolean
        Return before IsNot Nothing AndAlso after IsNot Nothing AndAlso
               before.Exists = after.Exists AndAlso
               before.DeviceConfigId = after.DeviceConfigId AndAlso
               before.IsEnabled = after.IsEnabled AndAlso
               before.Mode = after.Mode AndAlso
               String.Equals(before.DeviceFingerprint, after.DeviceFingerprint, StringComparison.Ordinal) AndAlso
               String.Equals(before.OriginalFingerprint, after.OriginalFingerprint, StringComparison.Ordinal) AndAlso
               String.Equals(before.DispatcherFingerprint, after.DispatcherFingerprint, StringComparison.Ordinal) AndAlso
               String.Equals(before.SessionId, after.SessionId, StringComparison.Ordinal) AndAlso
               String.Equals(before.ConnectedNumber, after.ConnectedNumber, StringComparison.Ordinal) AndAlso
               before.SessionStatus = after.SessionStatus AndAlso
               String.Equals(before.PendingRemoteCleanupSessionId, after.PendingRemoteCleanupSessionId, StringComparison.Ordinal) AndAlso
               String.Equals(before.PendingLocalCleanupSessionId, after.PendingLocalCleanupSessionId, StringComparison.Ordinal) AndAlso
               Nullable.Equals(before.CreatedByUser, after.CreatedByUser) AndAlso
               Nullable.Equals(before.UpdatedByUser, after.UpdatedByUser) AndAlso
               Nullable.Equals(before.CreatedAtUtc, after.CreatedAtUtc)
    End Function

    ''' <summary>
    ''' Optimistic write with one semantic retry. The first attempt uses the version of the latest
    ''' checked snapshot. If the writer reports a stale version, state is re-read, its security
    ''' fields are compared with the original baseline, and the write is repeated once with the new
    ''' version. For example, baseline version 5 with an unrelated write leading to 6 succeeds on
    ''' retry. A changed SessionId throws, and a second stale write propagates.
    ''' </summary>
    Private Sub WriteMetadataWithSemanticCas(ByVal details As VelratoWhatsAppSessionDetails,
                                             ByVal baseline As SilaWhatsAppCenterDeviceState,
                                             ByVal authoritative As SilaWhatsAppCenterDeviceState,
                                             ByVal expectedUser As Long)
        Try
            Dim hook = TestBeforeMetadataWrite
            If hook IsNot Nothing Then hook(1)
            _metadataWriter(details, authoritative.RowVersion)
        Catch ex As InvalidOperationException When String.Equals(ex.Message, "WA_SESSION_BINDING_CHANGED", StringComparison.Ordinal)
            Dim current = RequireNormalState(expectedUser)
            RequireSameSecurityBinding(baseline, current)
            Dim hook = TestBeforeMetadataWrite
            If hook IsNot Nothing Then hook(2)
            _metadataWriter(details, current.RowVersion)
        End Try
    End Sub

    ''' <summary>
    ''' The routing credential provider argument is Nothing when the provider does not implement
    ''' that interface, and the choice of source is left to the credential source.
    ''' </summary>
    Private Function LoadSessionKey(ByVal sessionId As String) As String
        Return VelratoWhatsAppSessionCredentialSource.LoadForDispatch(
            _keyStore,
            TryCast(_provider, ISilaWhatsAppRoutingCredentialProvider),
            sessionId)
    End Function

    ''' <summary>
    ''' Runs the synchronous load on the thread pool, so the awaiting caller does not block while
    ''' the credential is read.
    ''' </summary>
    Private Function LoadSessionKeyAsync(ByVal sessionId As String) As Task(Of String)
        Return Task.Run(Function() LoadSessionKey(sessionId))
    End Function

    ''' <summary>
    ''' Provider features are optional interfaces discovered by cast. A missing one fails with a
    ''' single code, before any state is read in the callers that check it first.
    ''' </summary>
    Private Function RequireCapability(Of T As Class)() As T
        Dim capability = TryCast(_provider, T)
        If capability Is Nothing Then
            Throw New InvalidOperationException("WA_PROVIDER_CAPABILITY_UNAVAILABLE")
        End If
        Return capability
    End Function

    ''' <summary>
    ''' Read-only step before LinkAsync. The pasted text is parsed and the adoption capability
    ''' checked before the lock is taken. The preview records the trimmed current session id, so
    ''' LinkAsync can detect a binding change in between, and it flags whether linking would replace
    ''' a different session.
    ''' </summary>
    Friend Async Function PreviewLinkAsync(ByVal expectedUser As Long,
                                           ByVal pastedText As String,
                                           ByVal cancellationToken As CancellationToken) As Task(Of VelratoWhatsAppSessionLinkPreview)
        Dim reference As VelratoWhatsAppSessionReference = Nothing
        If Not VelratoWhatsAppSessionReference.TryParse(pastedText, reference) Then
            Throw New InvalidOperationException("WA_SESSION_LINK_REFERENCE_INVALID")
        End If
        Dim adoption = RequireCapability(Of ISilaWhatsAppSessionAdoptionProvider)()
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            Dim state = RequireLinkState(expectedUser)
            ' A reference without an API key is accepted only when it names the session already
            ' bound. Linking to any other session requires the key.
            If Not reference.HasApiKey AndAlso
               Not String.Equals(reference.SessionId, (If(state.SessionId, String.Empty)).Trim(), StringComparison.Ordinal) Then
                Throw New InvalidOperationException("WA_SESSION_LINK_KEY_REQUIRED")
            End If
            Dim selected = Await adoption.ResolveExistingSessionAsync(reference, cancellationToken).ConfigureAwait(False)
            If selected Is Nothing OrElse String.IsNullOrWhiteSpace(selected.SessionId) Then
                Throw New InvalidOperationException("WA_SESSION_LINK_NOT_FOUND")
            End If
            Dim currentSessionId = (If(state.SessionId, String.Empty)).Trim()
            ' For example, current "A" and selected "B" replace the other session, which makes
            ' LinkAsync drain workers. Current "A" and selected "A", or nothing bound, do not.
            Dim replacesOtherSession = currentSessionId.Length > 0 AndAlso
                                       Not String.Equals(currentSessionId, selected.SessionId, StringComparison.Ordinal)
            Return New VelratoWhatsAppSessionLinkPreview() With {
                .SessionId = selected.SessionId,
                .Name = selected.Name,
                .PhoneNumber = selected.PhoneNumber,
                .Status = selected.Status,
                .CurrentSessionId = If(currentSessionId.Length = 0, Nothing, currentSessionId),
                .ReplacesOtherSession = replacesOtherSession,
                .CurrentPhoneNumber = state.ConnectedNumber,
                .OtherDevicesBound = If(_OtherBindingCounter Is Nothing, 0, _OtherBindingCounter(selected.SessionId)),
                .QueuedToMove = If(_QueuedToMoveCounter Is Nothing, 0, _QueuedToMoveCounter(If(currentSessionId.Length = 0, Nothing, currentSessionId)))
            }
        End Using
    End Function

    ''' <summary>
    ''' Commits a preview from PreviewLinkAsync. The steps are: re-check the target; create a
    ''' routing credential; optionally authorize a connected session; drain workers if another
    ''' session is replaced; re-check; save the key; run the linker. Failures before the linker
    ''' leave the old binding in place.
    ''' </summary>
    Friend Async Function LinkAsync(ByVal expectedUser As Long,
                                    ByVal preview As VelratoWhatsAppSessionLinkPreview,
                                    ByVal cancellationToken As CancellationToken) As Task(Of VelratoWhatsAppSessionLinkResult)
        If preview Is Nothing OrElse String.IsNullOrWhiteSpace(preview.SessionId) Then
            Throw New ArgumentNullException(NameOf(preview))
        End If
        If _SessionLinker Is Nothing Then Throw New InvalidOperationException("WA_PROVIDER_CAPABILITY_UNAVAILABLE")
        Dim routingProvider = TryCast(_provider, ISilaWhatsAppRoutingCredentialProvider)
        If routingProvider Is Nothing Then Throw New InvalidOperationException("WA_PROVIDER_CAPABILITY_UNAVAILABLE")
        ' Nothing when no resource authorization is configured. Every later use of the scope is
        ' guarded by a Nothing check.
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim state = RequireLinkState(expectedUser)
            RequireSameLinkTarget(state, preview)
            Dim currentSessionId = (If(state.SessionId, String.Empty)).Trim()
            ' The credential is created on the thread pool, and a blank result is reported as the
            ' session not being found.
            Dim routingCredential = Await Task.Run(
                Function() routingProvider.TryCreateRoutingCredential(preview.SessionId)).ConfigureAwait(False)
            If String.IsNullOrWhiteSpace(routingCredential) Then
                Throw New InvalidOperationException("WA_SESSION_LINK_NOT_FOUND")
            End If
            Dim recipientNumber = preview.PhoneNumber
            ' For a connected session under a resource scope, the value returned by the
            ' authorization replaces the preview's phone number in both the stored metadata and
            ' the result.
            If preview.Status = SilaWhatsAppSessionStatus.Connected AndAlso resourceScope IsNot Nothing Then
                Dim scopedCredential = Await resourceScope.AuthorizeAsync(
                    routingCredential,
                    cancellationToken).ConfigureAwait(False)
                recipientNumber = scopedCredential
                resourceScope.EnsureCurrent()
            End If

            Dim reservation As ISilaWhatsAppWorkerQuiescenceReservation = Nothing
            ' Workers are drained only when another session is replaced. Draining awaits, so the
            ' state is validated again right after.
            If preview.ReplacesOtherSession Then
                reservation = Await _quiescence.SuspendAndDrainAsync(cancellationToken).ConfigureAwait(False)
            End If
            Try
                state = RequireLinkState(expectedUser)
                RequireSameLinkTarget(state, preview)
                Try
                    _keyStore.Save(preview.SessionId, routingCredential)
                Catch ex As SilaWhatsAppProtectedStorageException
                End Try
                VelratoWhatsAppSessionCredentialSource.Forget(_keyStore, preview.SessionId)
                Dim metadata = New VelratoWhatsAppSessionDetails() With {
                    .SessionId = preview.SessionId,
                    .Status = preview.Status,
                    .PhoneNumber = recipientNumber
                }
                Dim movedMessages As Integer
                Try
                    ' The previous session id, which may be empty, is passed so the linker can
                    ' move queued messages from it. The row version ties the change to the
                    ' snapshot just validated.
                    movedMessages = _SessionLinker(state.SessionId, metadata, state.RowVersion)
                Catch ex As InvalidOperationException When String.Equals(ex.Message, "WA_ADMIN_STATE_CHANGED", StringComparison.Ordinal)
                    ' After a concurrent state change, the link target is re-validated and the
                    ' linker retried once with the fresh version. A second failure propagates.
                    Dim current = RequireLinkState(expectedUser)
                    RequireSameLinkTarget(current, preview)
                    movedMessages = _SessionLinker(current.SessionId, metadata, current.RowVersion)
                End Try
                ' The replaced session's key is dropped only after the linker has succeeded.
                ' Errors while clearing it are ignored, so a link already committed is still
                ' reported.
                If preview.ReplacesOtherSession AndAlso
                   Not String.IsNullOrWhiteSpace(preview.CurrentSessionId) Then
                    Try
                        _keyStore.Clear(preview.CurrentSessionId)
                    Catch
                    End Try
                    VelratoWhatsAppSessionCredentialSource.Forget(_keyStore, preview.CurrentSessionId)
                End If
                Return New VelratoWhatsAppSessionLinkResult() With {
                    .SessionId = preview.SessionId,
                    .Status = preview.Status,
                    .PhoneNumber = recipientNumber,
                    .MovedMessages = movedMessages
                }
            Finally
                ' In a Finally block, so workers are told to resume whether or not the link
                ' succeeded.
                If reservation IsNot Nothing Then reservation.Release(True)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Read-only lookup, for an unbound device, of the one remote session registered to a phone
    ''' number. The device state is captured before and after the remote listing and must not change
    ''' in between.
    ''' </summary>
    Friend Async Function FindUnboundRemoteSessionAsync(ByVal expectedUser As Long,
                                                        ByVal phoneNumber As String,
                                                        ByVal cancellationToken As CancellationToken) As Task(Of VelratoWhatsAppRemoteSessionSummary)
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim expected = RequireUnboundState(expectedUser)
            Dim discovery = RequireCapability(Of ISilaWhatsAppRemoteSessionDiscoveryProvider)()
            Dim normalizedPhone = VelratoWhatsAppE164.Normalize(phoneNumber)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim sessions = Await discovery.ListRemoteSessionsAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim current = RequireUnboundState(expectedUser)
            RequireSameUnboundSecurityBinding(expected, current)
            Return FindUniqueRemotePhoneMatch(sessions, normalizedPhone)
        End Using
    End Function

    ''' <summary>
    ''' Deletes a remote session only when the caller's id equals the unique session that the remote
    ''' list shows for the normalized phone number. The device must be unbound, and its state must
    ''' not change across the listing.
    ''' </summary>
    Friend Async Function DeleteUnboundRemoteSessionAsync(ByVal expectedUser As Long,
                                                          ByVal providedSessionId As String,
                                                          ByVal phoneNumber As String,
                                                          ByVal cancellationToken As CancellationToken) As Task
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        ' Checked after the resource operation has begun but before the lock, so a blank id never
        ' reaches the provider.
        If String.IsNullOrWhiteSpace(providedSessionId) Then Throw New ArgumentException("Remote session id is required.", NameOf(providedSessionId))
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim expected = RequireUnboundState(expectedUser)
            Dim discovery = RequireCapability(Of ISilaWhatsAppRemoteSessionDiscoveryProvider)()
            Dim normalizedPhone = VelratoWhatsAppE164.Normalize(phoneNumber)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim sessions = Await discovery.ListRemoteSessionsAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim current = RequireUnboundState(expectedUser)
            RequireSameUnboundSecurityBinding(expected, current)
            Dim match = FindUniqueRemotePhoneMatch(sessions, normalizedPhone)
            If match Is Nothing Then Throw New InvalidOperationException("WA_REMOTE_SESSION_NOT_FOUND")
            If Not String.Equals(match.SessionId, providedSessionId, StringComparison.Ordinal) Then Throw New InvalidOperationException("WA_REMOTE_SESSION_ID_MISMATCH")
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Await _provider.DeleteSessionAsync(match.SessionId, cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            ' This last comparison runs after the remote deletion, so a change detected here is
            ' reported even though the remote session is already gone.
            RequireSameUnboundSecurityBinding(current, RequireUnboundState(expectedUser))
        End Using
    End Function

    ''' <summary>
    ''' The Finally block nulls request.ProxyUrl and the returned details' ApiKey on every exit
    ''' path, so the caller's request object is changed by this call. The provider's reply must name
    ''' the bound session. The summary is built before the metadata write.
    ''' </summary>
    Friend Async Function UpdateAsync(ByVal expectedUser As Long,
                                      ByVal request As SilaWhatsAppSessionUpdateRequest,
                                      ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionAdministrationSummary)
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Dim details As VelratoWhatsAppSessionDetails = Nothing
        Try
            Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
                If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                Dim provider = RequireCapability(Of ISilaWhatsAppSessionAdministrationProvider)()
                Dim expected = RequireNormalState(expectedUser)
                If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                details = Await provider.UpdateSessionAsync(expected.SessionId, request, cancellationToken).ConfigureAwait(False)
                If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                ' A reply for any other session, or no reply, is rejected before anything is
                ' written.
                If details Is Nothing OrElse Not String.Equals(details.SessionId, expected.SessionId, StringComparison.Ordinal) Then
                    Throw New InvalidOperationException("WA_SESSION_BINDING_CHANGED")
                End If
                Dim currentState = RequireNormalState(expectedUser)
                RequireSameSecurityBinding(expected, currentState)
                Dim summary As New SilaWhatsAppSessionAdministrationSummary() With {
                    .SessionId = details.SessionId,
                    .Status = details.Status,
                    .PhoneNumber = details.PhoneNumber
                }
                WriteMetadataWithSemanticCas(details, expected, currentState, expectedUser)
                Return summary
            End Using
        Finally
            request.ProxyUrl = Nothing
            If details IsNot Nothing Then details.ApiKey = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Starts a connection and returns the status plus any QR payload. Outcomes needing metadata
    ''' are written first; seat refusal, QR timeout and cancellation are then rethrown in that
    ''' order. When not connected, a QR fetch limited to 30 seconds follows. When connected, the
    ''' number is confirmed through the resource scope if one exists.
    ''' </summary>
    Friend Async Function ConnectAsync(ByVal expectedUser As Long,
                                       ByVal providedSessionId As String,
                                       ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionConnectionResult)
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim expected = RequireNormalState(expectedUser)
            RequireProvidedBinding(providedSessionId, expected.SessionId)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim result = Await _provider.ConnectSessionAsync(expected.SessionId, cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            If result Is Nothing Then Throw New InvalidOperationException("WA_SESSION_RESPONSE_INVALID")
            Dim currentState = RequireNormalState(expectedUser)
            RequireSameSecurityBinding(expected, currentState)

            ' A QR included in the connect response is kept as a fallback for the separate QR
            ' fetch below.
            Dim responseQr = If(String.IsNullOrWhiteSpace(result.QrPayload), Nothing, result.QrPayload.Trim())
            Dim qrPayload = responseQr
            Dim effectiveStatus = result.Status
            Dim cancelledBeforeQr As OperationCanceledException = Nothing
            Dim qrTimeout As InvalidOperationException = Nothing

            If effectiveStatus <> SilaWhatsAppSessionStatus.Connected Then
                Using qrTimeoutSource = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken)
                    ' The linked source cancels on the caller's token or after 30 seconds,
                    ' whichever comes first. The check below tells the two apart by looking at the
                    ' caller's token.
                    qrTimeoutSource.CancelAfter(TimeSpan.FromSeconds(30))
                    Try
                        If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                        Dim qr = Await _provider.GetQrCodeAsync(expected.SessionId, qrTimeoutSource.Token).ConfigureAwait(False)
                        If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                        If qr IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(qr.QrPayload) Then
                            qrPayload = qr.QrPayload.Trim()
                        End If
                    Catch ex As OperationCanceledException
                        ' Caller cancellation is held until metadata is written. A timeout becomes
                        ' WA_SESSION_QR_TIMEOUT only when no QR payload is available. With a
                        ' fallback QR, the timeout and the two exception types caught after this
                        ' are ignored.
                        If cancellationToken.IsCancellationRequested Then
                            cancelledBeforeQr = ex
                        ElseIf String.IsNullOrWhiteSpace(qrPayload) Then
                            qrTimeout = New InvalidOperationException("WA_SESSION_QR_TIMEOUT", ex)
                        End If
                    Catch ex As VelratoWhatsAppProviderException When Not String.IsNullOrWhiteSpace(qrPayload)
                    Catch ex As InvalidOperationException When Not String.IsNullOrWhiteSpace(qrPayload)
                    End Try
                End Using

                currentState = RequireNormalState(expectedUser)
                RequireSameSecurityBinding(expected, currentState)
                ' Whenever a QR is being returned, the status is forced into a scan-type state.
                ' For example, Disconnected with a QR becomes NeedScan, while NeedPasskey with a
                ' QR stays as it is. Without a QR the status is left unchanged.
                If Not (String.IsNullOrWhiteSpace(qrPayload) OrElse
                   effectiveStatus = SilaWhatsAppSessionStatus.Connecting OrElse
                   effectiveStatus = SilaWhatsAppSessionStatus.NeedScan OrElse
                   effectiveStatus = SilaWhatsAppSessionStatus.NeedPasskey) Then
                    effectiveStatus = SilaWhatsAppSessionStatus.NeedScan
                End If
            Else
                ' A connected session needs no scan, so any QR from the connect response is
                ' discarded.
                qrPayload = Nothing
            End If

            ' Defaults to the stored number. Only a successful scoped authorization replaces it.
            Dim connectedNumber = currentState.ConnectedNumber
            Dim seatRefusal As VelratoWhatsAppSeatRefusedException = Nothing
            ' Authorization runs only for a connected session under a resource scope. A seat
            ' refusal is captured, metadata is still written with the stored number, and the
            ' refusal is thrown afterwards.
            If effectiveStatus = SilaWhatsAppSessionStatus.Connected AndAlso resourceScope IsNot Nothing Then
                If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                Try
                    Dim scopedCredential = Await LoadSessionKeyAsync(expected.SessionId).ConfigureAwait(False)
                    connectedNumber = Await resourceScope.AuthorizeAsync(
                        scopedCredential,
                        cancellationToken).ConfigureAwait(False)
                Catch ex As VelratoWhatsAppSeatRefusedException
                    seatRefusal = ex
                Catch ex As InvalidOperationException When VelratoWhatsAppSeatRefusedException.IsResourceRefusal(ex)
                    seatRefusal = VelratoWhatsAppSeatRefusedException.Wrap(ex)
                End Try
                ' After a successful authorization, state is re-read so the metadata write is
                ' based on the newest checked snapshot.
                If seatRefusal Is Nothing Then
                    If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                    currentState = RequireNormalState(expectedUser)
                    RequireSameSecurityBinding(expected, currentState)
                End If
            End If

            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            WriteMetadataWithSemanticCas(
                New VelratoWhatsAppSessionDetails() With {
                    .SessionId = expected.SessionId,
                    .Status = effectiveStatus,
                    .PhoneNumber = connectedNumber
                },
                expected,
                currentState,
                expectedUser)
            If seatRefusal IsNot Nothing Then Throw seatRefusal

            If qrTimeout IsNot Nothing Then Throw qrTimeout
            If cancelledBeforeQr IsNot Nothing Then Throw cancelledBeforeQr
            ' Catches a cancellation that arrived after every provider call had returned, so it is
            ' still reported rather than a result.
            cancellationToken.ThrowIfCancellationRequested()
            Return New SilaWhatsAppSessionConnectionResult() With {
                .Status = effectiveStatus,
                .QrPayload = qrPayload
            }
        End Using
    End Function

    ''' <summary>
    ''' Queries status with the session's own key rather than its id. The status and, when connected
    ''' under a resource scope, the authorized number are written back. The stored number is kept
    ''' otherwise. A seat refusal is thrown after the write, and the key reference is dropped on
    ''' exit.
    ''' </summary>
    Friend Async Function RefreshStatusAsync(ByVal expectedUser As Long,
                                             ByVal providedSessionId As String,
                                             ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionStatusResult)
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim expected = RequireNormalState(expectedUser)
            RequireProvidedBinding(providedSessionId, expected.SessionId)
            Dim apiKey = Await LoadSessionKeyAsync(expected.SessionId).ConfigureAwait(False)
            Try
                If String.IsNullOrWhiteSpace(apiKey) Then
                    Throw New InvalidOperationException("WA_SESSION_CREDENTIAL_UNAVAILABLE")
                End If
                If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                Dim status = Await _provider.GetSessionStatusAsync(apiKey, cancellationToken).ConfigureAwait(False)
                If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                Dim detectedNumber As String = Nothing
                Dim seatRefusal As VelratoWhatsAppSeatRefusedException = Nothing
                ' The null check on status here allows the authorization step to be skipped. A
                ' null status is still rejected below, before anything is written.
                If status IsNot Nothing AndAlso status.Status = SilaWhatsAppSessionStatus.Connected AndAlso
                   resourceScope IsNot Nothing Then
                    If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                    Try
                        ' Verify and capture the sender number before metadata write.
                        detectedNumber = Await resourceScope.AuthorizeAsync(
                            apiKey,
                            cancellationToken).ConfigureAwait(False)
                    Catch ex As VelratoWhatsAppSeatRefusedException
                        seatRefusal = ex
                    Catch ex As InvalidOperationException When VelratoWhatsAppSeatRefusedException.IsResourceRefusal(ex)
                        seatRefusal = VelratoWhatsAppSeatRefusedException.Wrap(ex)
                    End Try

                    If seatRefusal Is Nothing AndAlso resourceScope IsNot Nothing Then
                        resourceScope.EnsureCurrent()
                    End If
                End If

                If status Is Nothing Then Throw New InvalidOperationException("WA_SESSION_RESPONSE_INVALID")
                ' The comparison baseline is the snapshot taken before the key was loaded, so any
                ' binding or security change during the remote calls aborts the write.
                Dim current = RequireNormalState(expectedUser)
                RequireSameSecurityBinding(expected, current)
                WriteMetadataWithSemanticCas(
                    New VelratoWhatsAppSessionDetails() With {
                        .SessionId = expected.SessionId,
                        .Status = status.Status,
                        .PhoneNumber = If(detectedNumber, current.ConnectedNumber)
                    },
                    expected,
                    current,
                    expectedUser)
                If seatRefusal IsNot Nothing Then Throw seatRefusal
                Return status
            Finally
                apiKey = Nothing
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Disconnects the bound session and records the status the provider reports, keeping the
    ''' stored phone number. The state is re-validated against the pre-call snapshot before the
    ''' write.
    ''' </summary>
    Friend Async Function DisconnectAsync(ByVal expectedUser As Long,
                                          ByVal providedSessionId As String,
                                          ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionStatusResult)
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim expected = RequireNormalState(expectedUser)
            RequireProvidedBinding(providedSessionId, expected.SessionId)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim result = Await _provider.DisconnectSessionAsync(expected.SessionId, cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim current = RequireNormalState(expectedUser)
            RequireSameSecurityBinding(expected, current)
            WriteMetadataWithSemanticCas(
                New VelratoWhatsAppSessionDetails() With {
                    .SessionId = expected.SessionId,
                    .Status = result.Status,
                    .PhoneNumber = current.ConnectedNumber
                },
                expected,
                current,
                expectedUser)
            Return result
        End Using
    End Function

    ''' <summary>
    ''' Deletes the bound session in recorded phases. Workers are drained and state re-validated.
    ''' Under the fence, BeginConfirmedDeletion starts the deletion. The remote session is deleted,
    ''' with an exact not-found treated as done, then the key is cleared and the local phase
    ''' completed. Failure midway leaves work for the pending-deletion operations.
    ''' </summary>
    Friend Async Function DeleteAsync(ByVal expectedUser As Long,
                                      ByVal providedSessionId As String,
                                      ByVal cancellationToken As CancellationToken) As Task
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        If _deletionStore Is Nothing Then Throw New InvalidOperationException("WA_SESSION_DELETE_RECOVERY_UNAVAILABLE")
        ' A broker provider that reports administration as unavailable stops the deletion before
        ' the lock or any state change.
        Dim brokeredDeletion = TryCast(_provider, ISilaWhatsAppCloudBrokerProvider)
        If brokeredDeletion IsNot Nothing AndAlso Not brokeredDeletion.AdministrationAvailable Then
            Throw New InvalidOperationException("WA_BROKER_NOT_AVAILABLE")
        End If
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            Dim reservation As ISilaWhatsAppWorkerQuiescenceReservation = Nothing
            Dim expected As SilaWhatsAppCenterDeviceState = Nothing
            Dim sessionId As String = Nothing
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim configuration = RequireNormalState(expectedUser)
            RequireProvidedBinding(providedSessionId, configuration.SessionId)
            sessionId = configuration.SessionId
            ' The reservation is taken outside the Try, so a failed drain leaves nothing to
            ' release. State is read again afterwards because the drain awaits.
            reservation = Await _quiescence.SuspendAndDrainAsync(cancellationToken).ConfigureAwait(False)
            Try
                expected = RequireNormalState(expectedUser)
                RequireProvidedBinding(providedSessionId, expected.SessionId)
                sessionId = expected.SessionId

                ' The fence is held only while the deletion store starts the confirmed deletion,
                ' and it is released before the remote call.
                Using workerFence = _workerFence.AcquireFence(expected.DeviceFingerprint, sessionId)
                    If workerFence Is Nothing Then Throw New InvalidOperationException("WA_WORKER_FENCE_FAILED")
                    _deletionStore.BeginConfirmedDeletion(sessionId, expectedUser)
                End Using
                Try
                    If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                    Await _provider.DeleteSessionAsync(sessionId, cancellationToken).ConfigureAwait(False)
                    If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                Catch ex As VelratoWhatsAppProviderException When IsExactAlreadyAbsent(ex)
                End Try
                _deletionStore.CompleteRemoteDeletion(sessionId, expectedUser)
                ' The key is cleared only after the remote erase has returned or is
                ' confirmed absent; a failure before that leaves the key intact.
                _keyStore.Clear(sessionId)
                _deletionStore.CompleteLocalDeletion(sessionId)
            Finally
                ' Workers are never resumed after a deletion attempt, whether it succeeded or
                ' failed.
                reservation.Release(False)
            End Try
        End Using

    End Function

    ''' <summary>
    ''' Never throws. Every failure becomes a result whose code comes from
    ''' ClassifyDeletionFailureCode. For example, cancellation before the task starts yields the
    ''' fallback WA_SESSION_DELETE_FAILED, which is retryable. A run that ends with work still
    ''' pending reports a retryable WA_SESSION_RECOVERY_MUST_COMPLETE.
    ''' </summary>
    Friend Async Function CompletePendingDeletionAsync(ByVal expectedUser As Long,
                                                       ByVal cancellationToken As CancellationToken) As Task(Of VelratoWhatsAppPendingDeletionResult)
        Try
            Await Task.Run(Sub() RetryPendingLocalCleanup(expectedUser), cancellationToken).ConfigureAwait(False)
            ' Read after the locked cleanup returns, so it reflects state without holding the
            ' coordinator.
            If ReadPendingDeletion() Is Nothing Then
                Return New VelratoWhatsAppPendingDeletionResult() With {
                    .Completed = True,
                    .CanUnlinkLocally = False,
                    .DiagnosticCode = String.Empty,
                    .UserMessageArabic = "تم حذف الجلسة السابقة. يمكنك الآن إنشاء جلسة جديدة."}
            End If
            Return PendingDeletionFailure("WA_SESSION_RECOVERY_MUST_COMPLETE", False)
        Catch ex As Exception
            Dim code = ClassifyDeletionFailureCode(ex)
            Return PendingDeletionFailure(code, IsNonRetryableDeletionFailure(ex, code))
        End Try
    End Function

    ''' <summary>
    ''' Restarting is allowed only when the stored status is Connected. Nothing is written
    ''' afterwards, but the state must match the pre-call snapshot or the call fails.
    ''' </summary>
    Friend Async Function RestartAsync(ByVal expectedUser As Long,
                                       ByVal cancellationToken As CancellationToken) As Task
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim provider = RequireCapability(Of ISilaWhatsAppSessionAdministrationProvider)()
            Dim expected = RequireNormalState(expectedUser)
            If expected.SessionStatus <> SilaWhatsAppSessionStatus.Connected Then
                Throw New InvalidOperationException("WA_SESSION_RESTART_REQUIRES_CONNECTED")
            End If
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Await provider.RestartSessionAsync(expected.SessionId, cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            RequireSameSecurityBinding(expected, RequireNormalState(expectedUser))
        End Using
    End Function

    ''' <summary>
    ''' Read-only call with the session's key. The key reference is dropped on exit, and the state
    ''' must be unchanged once the provider returns.
    ''' </summary>
    Friend Async Function GetUserInfoAsync(ByVal expectedUser As Long,
                                           ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionUserInfo)
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim provider = RequireCapability(Of ISilaWhatsAppSessionAdministrationProvider)()
            Dim expected = RequireNormalState(expectedUser)
            Dim apiKey = Await LoadSessionKeyAsync(expected.SessionId).ConfigureAwait(False)
            Try
                If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                Dim info = Await provider.GetSessionUserInfoAsync(apiKey, cancellationToken).ConfigureAwait(False)
                If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                RequireSameSecurityBinding(expected, RequireNormalState(expectedUser))
                Return info
            Finally
                apiKey = Nothing
            End Try
        End Using
    End Function

    ''' <summary>
    ''' page and perPage go to the provider exactly as given. The logs are returned only when the
    ''' state is unchanged after the call.
    ''' </summary>
    Friend Async Function GetLogsAsync(ByVal expectedUser As Long,
                                       ByVal page As Integer,
                                       ByVal perPage As Integer,
                                       ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppSessionLogPage)
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim provider = RequireCapability(Of ISilaWhatsAppSessionAdministrationProvider)()
            Dim expected = RequireNormalState(expectedUser)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim logs = Await provider.GetSessionLogsAsync(expected.SessionId, page, perPage, cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            RequireSameSecurityBinding(expected, RequireNormalState(expectedUser))
            Return logs
        End Using
    End Function

    ''' <summary>
    ''' The recipient is normalized before the check, and a missing provider result is rejected.
    ''' Like the other read-only calls, the answer is returned only when the state has not changed.
    ''' </summary>
    Friend Async Function CheckPhoneAsync(ByVal expectedUser As Long,
                                          ByVal recipientE164 As String,
                                          ByVal cancellationToken As CancellationToken) As Task(Of SilaWhatsAppPhoneVerificationResult)
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim provider = RequireCapability(Of ISilaWhatsAppPhoneVerificationProvider)()
            Dim expected = RequireNormalState(expectedUser)
            Dim apiKey = Await LoadSessionKeyAsync(expected.SessionId).ConfigureAwait(False)
            Try
                If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                Dim result = Await provider.IsOnWhatsAppAsync(apiKey,
                                                              VelratoWhatsAppE164.Normalize(recipientE164),
                                                              cancellationToken).ConfigureAwait(False)
                If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                If result Is Nothing Then
                    Throw New InvalidOperationException("WA_PHONE_VERIFICATION_RESULT_INVALID")
                End If
                RequireSameSecurityBinding(expected, RequireNormalState(expectedUser))
                Return result
            Finally
                apiKey = Nothing
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Rotates the session's key with workers drained. Under the fence the key store opens a
    ''' rotation, which must end up Prepared. The provider issues a new key; the store records it
    ''' and commits. Any failure after the rotation opens leaves it in the key store for the
    ''' recovery operations. Workers resume only when CanResumeAfterRecovery approves.
    ''' </summary>
    Friend Async Function RegenerateKeyAsync(ByVal expectedUser As Long,
                                             ByVal cancellationToken As CancellationToken) As Task
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim provider = RequireCapability(Of ISilaWhatsAppSessionAdministrationProvider)()
            Dim expected = RequireNormalState(expectedUser)
            Dim reservation = Await _quiescence.SuspendAndDrainAsync(cancellationToken).ConfigureAwait(False)
            ' Starts False, so every failure path releases the reservation without resuming
            ' workers.
            Dim resumeWorkers As Boolean
            Try
                Dim candidate As String = Nothing
                Dim commit As SilaWhatsAppRotationCommitResult = Nothing
                Dim current As SilaWhatsAppCenterDeviceState = Nothing
                Dim rotation As SilaWhatsAppRotationReservation
                ' Re-validated after the drain, since the binding may have changed while waiting.
                expected = RequireNormalState(expectedUser)
                Using workerFence = _workerFence.AcquireFence(expected.DeviceFingerprint, expected.SessionId)
                    If workerFence Is Nothing Then Throw New InvalidOperationException("WA_WORKER_FENCE_FAILED")
                    rotation = _keyStore.TryBeginRotation(expected.SessionId)
                End Using
                ' A rotation that cannot be opened is reported as recovery required rather than
                ' retried here.
                If Not rotation.Acquired Then Throw New VelratoWhatsAppSessionRecoveryRequiredException()
                expected = RequirePreparedNormalState(expectedUser, expected.SessionId)
                Try
                    If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                    candidate = Await provider.RegenerateSessionApiKeyAsync(expected.SessionId,
                                                                            cancellationToken).ConfigureAwait(False)
                    If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                Catch
                    Throw
                End Try
                ' A blank key or a store that refuses to record it leaves the rotation unresolved
                ' and raises recovery required. The candidate is dropped from the local variable
                ' once recorded.
                If String.IsNullOrWhiteSpace(candidate) OrElse
                   Not _keyStore.RecordRemoteSuccess(rotation.OperationId, candidate) Then
                    Throw New VelratoWhatsAppSessionRecoveryRequiredException()
                End If
                candidate = Nothing
                commit = _keyStore.CommitCandidate(rotation.OperationId)
                If commit Is Nothing OrElse
                   Not commit.Committed Then Throw New VelratoWhatsAppSessionRecoveryRequiredException()

                current = RequireNormalState(expectedUser)
                RequireSameSecurityBinding(expected, current)
                resumeWorkers = CanResumeAfterRecovery(expectedUser, expected.SessionId)
            Finally
                reservation.Release(resumeWorkers)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Completes a rotation left in the Prepared state by issuing a fresh key. The rotation is
    ''' reopened under the recovery fence, keyed by the current fingerprint rather than a bound
    ''' session, and the new key is recorded and committed. The binding is checked again afterwards,
    ''' and workers resume only when CanResumeAfterRecovery approves.
    ''' </summary>
    Friend Async Function ResolvePreparedByRegenerateAsync(ByVal expectedUser As Long,
                                                           ByVal cancellationToken As CancellationToken) As Task
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim provider = RequireCapability(Of ISilaWhatsAppSessionAdministrationProvider)()
            Dim sessionId = RequirePreparedRecoveryBinding(expectedUser)
            Dim reservation = Await _quiescence.SuspendAndDrainAsync(cancellationToken).ConfigureAwait(False)
            Dim resumeWorkers As Boolean
            Try
                Dim commit As SilaWhatsAppRotationCommitResult = Nothing
                Dim rotation As SilaWhatsAppRotationReservation
                ' Re-checked after the drain. The fingerprint lookup works even when the device
                ' currently has no bound session.
                RequireRecoveryBinding(expectedUser, sessionId)
                Using workerFence = _recoveryFence.AcquireFence(CurrentDeviceFingerprint(), sessionId)
                    If workerFence Is Nothing Then Throw New InvalidOperationException("WA_WORKER_FENCE_FAILED")
                    rotation = _keyStore.TryOpenPreparedRotation(sessionId)
                End Using
                If Not rotation.Acquired Then Throw New VelratoWhatsAppSessionRecoveryRequiredException()
                Dim candidate As String = Nothing
                If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                candidate = Await provider.RegenerateSessionApiKeyAsync(sessionId,
                                                                        cancellationToken).ConfigureAwait(False)
                If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                If String.IsNullOrWhiteSpace(candidate) OrElse
                   Not _keyStore.RecordRemoteSuccess(rotation.OperationId, candidate) Then
                    Throw New VelratoWhatsAppSessionRecoveryRequiredException()
                End If
                candidate = Nothing
                commit = _keyStore.CommitCandidate(rotation.OperationId)
                If commit Is Nothing OrElse Not commit.Committed Then
                    Throw New VelratoWhatsAppSessionRecoveryRequiredException()
                End If
                RequireRecoveryBinding(expectedUser, sessionId)
                resumeWorkers = CanResumeAfterRecovery(expectedUser, sessionId)
            Finally
                reservation.Release(resumeWorkers)
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Resolves a Prepared rotation by deleting its session. Each stage runs only if the state
    ''' shows it still outstanding, so a call after a partial run resumes where that run stopped.
    ''' First the deletion is started if the session is still bound, then the remote phase, then the
    ''' local phase. The rotation record is cleared only once nothing remains.
    ''' </summary>
    Friend Async Function ResolvePreparedByDeleteAsync(ByVal expectedUser As Long,
                                                       ByVal cancellationToken As CancellationToken) As Task
        Dim resourceScope = If(_resourceAuthorization Is Nothing, Nothing, _resourceAuthorization.BeginOperation())
        If _deletionStore Is Nothing Then Throw New InvalidOperationException("WA_SESSION_DELETE_RECOVERY_UNAVAILABLE")
        Using operationLock = Await _coordinator.AcquireAsync(cancellationToken).ConfigureAwait(False)
            If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
            Dim sessionId = RequirePreparedRecoveryBinding(expectedUser)
            Dim reservation = Await _quiescence.SuspendAndDrainAsync(cancellationToken).ConfigureAwait(False)
            Try
                Dim state = RequireRecoveryBinding(expectedUser, sessionId)
                ' Only a session that is still bound needs the deletion started. Otherwise an
                ' earlier run already did it, and the pending ids drive the remaining stages.
                If String.Equals(state.SessionId, sessionId, StringComparison.Ordinal) Then
                    Using workerFence = _recoveryFence.AcquireFence(state.DeviceFingerprint, sessionId)
                        If workerFence Is Nothing Then Throw New InvalidOperationException("WA_WORKER_FENCE_FAILED")
                        _deletionStore.BeginConfirmedDeletion(sessionId, expectedUser)
                    End Using
                    state = RequireRecoveryBinding(expectedUser, sessionId)
                End If
                If String.Equals(state.PendingRemoteCleanupSessionId, sessionId, StringComparison.Ordinal) Then
                    Try
                        If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                        Await _provider.DeleteSessionAsync(sessionId, cancellationToken).ConfigureAwait(False)
                        If resourceScope IsNot Nothing Then resourceScope.EnsureCurrent()
                    Catch ex As VelratoWhatsAppProviderException When IsExactAlreadyAbsent(ex)
                    End Try
                    ' The boundary hooks sit between each persisted step, so an interruption can
                    ' be placed after any one of them.
                    InjectBoundary("delete-remote-returned")
                    _deletionStore.CompleteRemoteDeletion(sessionId, expectedUser)
                    InjectBoundary("delete-remote-completed")
                    state = RequireRecoveryBinding(expectedUser, sessionId)
                End If
                ' The key is cleared before the local phase is marked complete, matching the order
                ' used in the other cleanup paths.
                If String.Equals(state.PendingLocalCleanupSessionId, sessionId, StringComparison.Ordinal) Then
                    _keyStore.Clear(sessionId)
                    InjectBoundary("delete-key-cleared")
                    _deletionStore.CompleteLocalDeletion(sessionId)
                    InjectBoundary("delete-local-completed")
                    state = RequireRecoveryBinding(expectedUser, sessionId)
                End If
                ' Before the rotation record is removed, the device must show no bound or pending
                ' session and the key store must hold no primary key for this session. Anything
                ' left over fails with WA_SESSION_DELETE_RECOVERY_INCOMPLETE.
                If Not String.IsNullOrWhiteSpace(state.SessionId) OrElse
                   Not String.IsNullOrWhiteSpace(state.PendingRemoteCleanupSessionId) OrElse
                   Not String.IsNullOrWhiteSpace(state.PendingLocalCleanupSessionId) OrElse
                   _keyStore.HasPrimaryKey(sessionId) Then
                    Throw New InvalidOperationException("WA_SESSION_DELETE_RECOVERY_INCOMPLETE")
                End If
                _keyStore.ClearRotationAfterConfirmedDeletion(sessionId)
                InjectBoundary("delete-rotation-cleared")
            Finally
                ' Workers are never resumed here, because the session that they served has been
                ' deleted or is still being deleted.
                reservation.Release(False)
            End Try
        End Using
    End Function
End Class
