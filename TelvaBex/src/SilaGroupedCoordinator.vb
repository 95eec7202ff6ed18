' Coordinates one grouped licensing scope at a time. A caller selects a context, fresh or from the
' persisted index, and commits server responses into the index and a per-scope snapshot. Later it
' evaluates, checkpoints or resets against that stored state using a guarded local clock.
' State-touching members take _gate, and index work runs inside the store's ExecuteWithLock, so
' _gate is always acquired before the store lock. Contexts carry an epoch, and re-minting _current
' with a new epoch makes older context objects fail IsCurrent, so callers re-read Current after
' Commit, BeginReset or a reset or revision failure.
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.IO
Imports System.Linq

Public NotInheritable Class SilaGroupedCoordinator
    ''' <summary>
    ''' Shared by every coordinator in the process and advanced with Interlocked.Increment, so
    ''' epochs are unique across instances. If the counter wraps past Long.MaxValue, the increment
    ''' yields a non-positive value, which the epoch checks turn into an exception.
    ''' </summary>
    Private Shared _nextEpoch As Long
    ''' <summary>
    ''' Serializes all mutable members below. Within a public call, _gate is held before any
    ''' IndexStore.ExecuteWithLock, and a re-entrant call on the same thread (SyncLock is
    ''' re-entrant) keeps that order.
    ''' </summary>
    Private ReadOnly _gate As New Object()
    Private ReadOnly _store As SilaGroupedStateStore
    Private ReadOnly _utc As Func(Of DateTime)
    Private ReadOnly _elapsed As Func(Of TimeSpan)
    ''' <summary>
    ''' Keyed by context.SnapshotPath. Each entry pairs a wall-clock start with a monotonic start,
    ''' plus a server anchor once a device lease has been committed.
    ''' </summary>
    Private ReadOnly _clocks As New Dictionary(Of String, ScopeClock)(StringComparer.Ordinal)
    ''' <summary>
    ''' Keyed by FailureKey and holding the last non-lease result code per attempt. Only codes that
    ''' IsDefinitiveAttemptFailure accepts block later evaluations.
    ''' </summary>
    Private ReadOnly _failures As New Dictionary(Of String, String)(StringComparer.Ordinal)
    ''' <summary>
    ''' Keyed by AssociationKey. False means a response promoted the context but the confirmation
    ''' callback has not yet succeeded; True means the association was confirmed or a device lease
    ''' was committed. SelectContext consults it to re-mark remembered scopes as grouped.
    ''' </summary>
    Private ReadOnly _associations As New Dictionary(Of String, Boolean)(StringComparer.Ordinal)
    ''' <summary>
    ''' Denied responses waiting to be written. The private LoadIndex folds them into the index,
    ''' saves, and only then clears the list, so a failed save keeps them for the next load.
    ''' </summary>
    Private ReadOnly _unpersistedDenials As New List(Of VelratoGroupedResponse)()
    Private _current As VelratoGroupedContext
    Private _lastResult As VelratoGroupedStateResult
    ''' <summary>
    ''' Gates Commit and EvaluateCore. Without it, only an Activate that returns a DeviceLease and
    ''' supplies a persistence callback can make progress.
    ''' </summary>
    Private _associationConfirmed As Boolean
    ''' <summary>
    ''' A counter rather than a flag, so nested WithExplicitReplacement calls keep it above zero
    ''' until the outermost one returns. Commit requires it to be positive before allowing
    ''' corrupt-mark repair.
    ''' </summary>
    Private _replacementDepth As Integer
    ''' <summary>
    ''' Used by Commit both as how far a mark's observed time may run ahead of the server time
    ''' before repair triggers, and as the maximum gap between local and server time for that repair
    ''' to apply.
    ''' </summary>
    Friend Shared ReadOnly FutureMarkRepairTolerance As TimeSpan = TimeSpan.FromMinutes(10)

    ''' <summary>
    ''' Both clocks can be injected. By default the wall clock is DateTime.UtcNow and the monotonic
    ''' clock is a Stopwatch started here, so elapsed values begin near zero for each coordinator.
    ''' </summary>
    Public Sub New(paths As VelratoGroupedPaths, Optional utcClock As Func(Of DateTime) = Nothing,
                   Optional elapsedClock As Func(Of TimeSpan) = Nothing)
        If paths Is Nothing Then Throw New ArgumentNullException("paths")
        _store = New SilaGroupedStateStore(paths)
        _utc = If(utcClock, Function() DateTime.UtcNow)
        Dim watch = Stopwatch.StartNew()
        ' The lambda captures the local Stopwatch, which keeps running for the coordinator's
        ' lifetime.
        _elapsed = If(elapsedClock, Function() watch.Elapsed)
    End Sub

    Friend ReadOnly Property StoragePaths As VelratoGroupedPaths
        Get
            Return _store.Paths
        End Get
    End Property

    ' [PR41] Encodes the one legal storage exception at the coordinator trust
    ' boundary. Ordinary evaluation and unrelated reset authority still receive
    ' the strict witness verdict.
    Friend Function WithExplicitReplacement(Of T)(operation As Func(Of T)) As T
        ' Takes _gate, then the store lock, and raises _replacementDepth only for the duration of
        ' operation. The Finally restores the depth even when operation throws, so later ordinary
        ' commits cannot inherit repair permission.
        SyncLock _gate
            Return _store.IndexStore.ExecuteWithLock(Function()
                                                         _replacementDepth += 1
                                                         Try
                                                             Return operation()
                                                         Finally
                                                             _replacementDepth -= 1
                                                         End Try
                                                     End Function)
        End SyncLock
    End Function

    Friend Function SavedBindings() As IList(Of Tuple(Of Guid, String, Long, Long))
        SyncLock _gate
            ' Projects each persisted scope mark to (Business, Code, Agreement, Seat) without
            ' initializing anything. A missing index file yields an empty list.
            Return _store.IndexStore.ExecuteWithLock(Of IList(Of Tuple(Of Guid, String, Long, Long)))(Function()
                                                         Dim rows As New List(Of Tuple(Of Guid, String, Long, Long))()
                                                         If Not File.Exists(_store.Paths.IndexPath) Then Return rows
                                                         Try
                                                             For Each mark In _store.LoadIndex(False).Scopes
                                                                 rows.Add(Tuple.Create(mark.Business, mark.Code, mark.Agreement, mark.Seat))
                                                             Next
                                                         Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is System.Security.Cryptography.CryptographicException
                                                         End Try
                                                         Return rows
                                                     End Function)
        End SyncLock
    End Function

    Public ReadOnly Property Current As VelratoGroupedContext
        Get
            SyncLock _gate
                Return _current
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property LastResult As VelratoGroupedStateResult
        Get
            SyncLock _gate
                Return _lastResult
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Mints a new epoch for every call, even when the arguments repeat, so any context object
    ''' returned earlier becomes stale. The new context starts with an empty reset id and device
    ''' generation 0; BindKnownIdentity fills these in from the index later.
    ''' </summary>
    Public Function SelectContext(registryKey As String, associationId As Guid, business As Guid,
                                  groupedRequired As Boolean, activationCode As String,
                                  Optional agreement As Long = 0, Optional seat As Long = 0) As VelratoGroupedContext
        SyncLock _gate
            Dim epoch = Threading.Interlocked.Increment(_nextEpoch)
            If epoch <= 0 Then Throw New InvalidOperationException("Context epoch exhausted.")
            _current = New VelratoGroupedContext(_store.Paths, registryKey, associationId, business, groupedRequired, activationCode, agreement, seat, epoch, Guid.Empty, 0)
            'A live context may be minted with groupedRequired=False before
            'initData's org block is parsed. Initialization content is not
            'association proof; only an explicit replacement answer or a durable
            'activation response may confirm SaaS identity for this registry.
            _associationConfirmed = groupedRequired
            Dim confirmed As Boolean
            ' Example: a first call with groupedRequired False and no entry stays legacy and
            ' unconfirmed. After a committed device lease stores True for the same key, a repeat
            ' call with False yields GroupedRequired True and confirmed True. If the stored value
            ' is False, the context becomes grouped but remains unconfirmed.
            If _associations.TryGetValue(AssociationKey(_current), confirmed) Then
                _associationConfirmed = groupedRequired OrElse confirmed
                _current = New VelratoGroupedContext(_store.Paths, registryKey, associationId, business, True, activationCode, agreement, seat, epoch, Guid.Empty, 0)
            End If
            ' A fresh selection drops the previous result so LastResult never describes another
            ' epoch.
            _lastResult = Nothing
            Return _current
        End SyncLock
    End Function

    Private Shared Function AssociationKey(context As VelratoGroupedContext) As String
        ' The "N" format gives 32 hex digits without hyphens. The activation code is appended
        ' verbatim, and VB's & treats a Nothing code as empty.
        Return context.AssociationId.ToString("N") & ":" & context.BusinessId.ToString("N") & ":" & context.ActivationCode
    End Function

    Public Function SelectSavedContext(registryKey As String, associationId As Guid, business As Guid) As VelratoGroupedSavedBindingResult
        SyncLock _gate
            ' State is cleared before validation, so even the ArgumentException below leaves no
            ' current context. That exception is thrown outside the Try and reaches the caller.
            _current = Nothing
            _lastResult = Nothing
            _associationConfirmed = False
            If String.IsNullOrWhiteSpace(registryKey) OrElse associationId = Guid.Empty OrElse business = Guid.Empty Then
                Throw New ArgumentException("Explicit grouped registry identity required.")
            End If

            'A saved binding can only be selected from an initialized Sila
            'authority. Pristine BIs must never create SilaState/State while
            'processing password input; otherwise a failed seed combination can
            'erase the intended initData repair path.
            Try
                ' Returns MissingBinding without opening the store when neither the application
                ' directory nor the initialization file exists, so no state is created for a
                ' pristine install.
                If Not Directory.Exists(_store.Paths.ApplicationDirectory) AndAlso Not File.Exists(_store.Paths.InitializationPath) Then _
                    Return New VelratoGroupedSavedBindingResult(SilaGroupedSavedBindingStatus.MissingBinding, Nothing)

                Return _store.IndexStore.ExecuteWithLock(Of VelratoGroupedSavedBindingResult)(Function()
                    Dim marks = _store.LoadIndex(False).Scopes.FindAll(Function(mark) mark.Business = business)
                    If marks.Count = 0 Then Return New VelratoGroupedSavedBindingResult(SilaGroupedSavedBindingStatus.MissingBinding, Nothing)

                    ' Chooses the newest binding by ServerUtc, breaking ties by Generation.
                    ' Because the comparison uses >=, a later entry in list order wins a full tie.
                    ' Example: A(t=10, g=3), B(t=10, g=5), C(t=9, g=9) selects B.
                    Dim selected = marks(0)
                    If marks.Count > 1 Then
                        For Each candidate In marks
                            If candidate.ServerUtc > selected.ServerUtc OrElse
                               (candidate.ServerUtc = selected.ServerUtc AndAlso candidate.Generation >= selected.Generation) Then selected = candidate
                        Next
                        VelratoActivationLog.Note("Grouped", "SelectSavedContext", "LATEST_COMPANY_BINDING", "count=" & marks.Count.ToString())
                    End If

                    ' Re-enters SelectContext while holding _gate and the store lock. Passing
                    ' groupedRequired True makes the saved binding count as a confirmed
                    ' association.
                    Dim context = SelectContext(registryKey, associationId, business, True, selected.Code, selected.Agreement, selected.Seat)
                    Return New VelratoGroupedSavedBindingResult(SilaGroupedSavedBindingStatus.Bound, context)
                End Function)
            Catch ex As Exception
                _current = Nothing
                _lastResult = Nothing
                _associationConfirmed = False
                VelratoActivationLog.Note("Grouped", "SelectSavedContext", "StateUnavailable",
                    "error=" & ex.GetType().Name &
                    " hashNow=" & Path.GetFileName(_store.Paths.ApplicationDirectory) &
                    " folders=" & VelratoGroupedRootResolver.StoredFolderCount(Path.GetDirectoryName(Path.GetDirectoryName(_store.Paths.ApplicationDirectory))).ToString())
                Return New VelratoGroupedSavedBindingResult(SilaGroupedSavedBindingStatus.StateUnavailable, Nothing)
            End Try
        End SyncLock
    End Function

    Public Sub ForgetReleasedBusiness(business As Guid, Optional replacementSaved As Boolean = False)
        ' Checked before taking _gate. The current context and the in-memory maps are left
        ' untouched by this method.
        If business = Guid.Empty Then Throw New ArgumentException("Business identity required.")
        SyncLock _gate
            'Final release is destructive. Never initialize or materialize a
            'missing authority just to forget it; a non-grouped code carries no
            'grouped footprint and therefore has nothing to clear.
            If Not Directory.Exists(_store.Paths.ApplicationDirectory) AndAlso
               Not File.Exists(_store.Paths.InitializationPath) Then Return
            _store.IndexStore.ExecuteWithLock(Function()
                                                  'Final release and explicit replacement first seal every active
                                                  'lease for the local scope. Owned runtime logouts then self-retire;
                                                  'logout success cannot be a precondition for grouped revocation.
                                                  Dim index = If(replacementSaved,
                                                                 _store.LoadIndexForExplicitReplacement(),
                                                                 _store.LoadIndex(False))
                                                  _store.RetireScopes(index, index.Scopes.FindAll(Function(mark) mark.Business = business))
                                                  ' Retirement is saved before cleanup is retried, so
                                                  ' the index already records it whatever cleanup
                                                  ' does.
                                                  _store.SaveIndex(index)
                                                  _store.RetryRetiredCleanup(index)
                                                  Return True
                                              End Function)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Callers invoke this inside IndexStore.ExecuteWithLock. The explicitReplacement argument
    ''' chooses the replacement loader over LoadIndex(allowInitialize).
    ''' </summary>
    Private Function LoadIndex(allowInitialize As Boolean, Optional explicitReplacement As Boolean = False) As VelratoGroupedAuthorityIndex
        Dim index = If(explicitReplacement, _store.LoadIndexForExplicitReplacement(), _store.LoadIndex(allowInitialize))
        If _unpersistedDenials.Count > 0 Then
            ' Queued denials are applied in arrival order, and one save covers them all.
            For Each denial In _unpersistedDenials
                index.AcceptDenial(denial)
            Next
            _store.SaveIndex(index)
            _unpersistedDenials.Clear()
        End If
        Return index
    End Function

    ''' <summary>
    ''' Resets only the context and result. Association flags, attempt failures and clock anchors
    ''' survive for a later selection.
    ''' </summary>
    Public Sub ClearContext()
        SyncLock _gate
            _current = Nothing
            _lastResult = Nothing
        End SyncLock
    End Sub

    Private Function IsCurrent(context As VelratoGroupedContext) As Boolean
        ' Compares the epoch and every identity field, and requires the very same Paths instance.
        ' Promote and BindKnownIdentity keep the epoch, so they do not stale a caller's context;
        ' WithObservedReset does.
        Return context IsNot Nothing AndAlso _current IsNot Nothing AndAlso
               context.Epoch = _current.Epoch AndAlso context.RegistryKey = _current.RegistryKey AndAlso
               context.AssociationId = _current.AssociationId AndAlso context.BusinessId = _current.BusinessId AndAlso
               context.ActivationCode = _current.ActivationCode AndAlso context.Paths Is _current.Paths
    End Function

    ''' <summary>
    ''' Not published. Stale-context paths return it bare so LastResult keeps describing the current
    ''' context.
    ''' </summary>
    Private Shared Function Failure(status As String) As VelratoGroupedStateResult
        Return New VelratoGroupedStateResult(status, False, Nothing, Nothing, DateTime.MinValue, False)
    End Function

    Private Function Publish(result As VelratoGroupedStateResult) As VelratoGroupedStateResult
        ' Records the result for LastResult and passes it through, so callers can wrap any return
        ' in Publish.
        _lastResult = result
        Return result
    End Function

    ''' <summary>
    ''' Creates the anchor lazily on first use for a snapshot path and reuses it afterwards, so
    ''' elapsed time is always measured from the first use.
    ''' </summary>
    Private Function ClockFor(context As VelratoGroupedContext) As ScopeClock
        Dim key = context.SnapshotPath
        Dim clock As ScopeClock = Nothing
        If Not _clocks.TryGetValue(key, clock) Then
            clock = New ScopeClock() With {.StartedUtc = UtcNow(), .StartedElapsed = _elapsed()}
            _clocks.Add(key, clock)
        End If
        Return clock
    End Function

    Private Function UtcNow() As DateTime
        Dim value = _utc()
        ' Rejects local clocks that are not Kind Utc, equal to MinValue, or within 91 days of
        ' MaxValue. The thrown exception surfaces through each caller's own catch.
        If value.Kind <> DateTimeKind.Utc OrElse value <= DateTime.MinValue OrElse value >= DateTime.MaxValue.AddDays(-91) Then
            Throw New InvalidDataException("Invalid grouped local clock.")
        End If
        Return value
    End Function

    Private Function NowFor(context As VelratoGroupedContext, observed As DateTime) As DateTime
        Dim clock = ClockFor(context)
        ' Once Commit has anchored a server time, resolution uses that anchor plus the monotonic
        ' time since it. Before then, it uses the local start anchor. Both paths receive the
        ' mark's observed time for comparison.
        If clock.ServerUtc.HasValue Then
            Return LicenseRuntimePolicy.ResolveUtc(UtcNow(), clock.ServerUtc, NonnegativeElapsed(_elapsed() - clock.ServerElapsed), observed)
        End If
        Dim candidate = UtcNow()
        ' Drift is only traced, with seconds computed as observed minus local. The offline
        ' resolution below still runs.
        If LicenseRuntimePolicy.IsToleratedClockDrift(candidate, observed) Then _
            Trace.WriteLine("Grouped license clock drift tolerated. Seconds=" & CLng((observed - candidate).TotalSeconds).ToString())
        Return LicenseRuntimePolicy.ResolveOfflineUtc(candidate, clock.StartedUtc, NonnegativeElapsed(_elapsed() - clock.StartedElapsed), observed)
    End Function

    Private Shared Function NonnegativeElapsed(value As TimeSpan) As TimeSpan
        ' A negative difference can arise only from an elapsed clock that went backwards, for
        ' example an injected one. That is treated as corrupt time rather than clamped to zero.
        If value < TimeSpan.Zero Then Throw New InvalidDataException("Monotonic grouped clock moved backwards.")
        Return value
    End Function

    Private Shared Function FailureKey(context As VelratoGroupedContext, request As VelratoGroupedRequest) As String
        ' Resource leases get a per-resource key, and everything else uses the bare snapshot path.
        ' Example: path P with kind "seat" and key "k1" gives "P|seat:k1"; a device lease gives
        ' "P". EvaluateCore checks both forms.
        Return context.SnapshotPath & If(request.Operation = SilaGroupedOperation.ResourceLease,
            "|" & request.ResourceKind & ":" & request.ResourceKey, "")
    End Function

    Public Function Commit(context As VelratoGroupedContext, response As VelratoGroupedResponse,
                           Optional persistConfirmedAssociation As Action = Nothing) As VelratoGroupedStateResult
        SyncLock _gate
            If Not IsCurrent(context) Then Return Failure("STALE_CONTEXT")
            ' The response must belong to this epoch and match a request rebuilt from the current
            ' context. When both sides carry an agreement id, the agreement and device seat must
            ' also agree.
            If response Is Nothing OrElse response.Request Is Nothing OrElse response.Request.Epoch <> context.Epoch OrElse
               Not VelratoGroupedPolicy.IsCurrentResponse(response, context.CreateRequest(response.Request.Operation, response.Request.ResourceKind, response.Request.ResourceKey, response.Request.ExpectedResourceSeatId)) OrElse
                (_current.AgreementId > 0 AndAlso response.AgreementId > 0 AndAlso
                 (response.AgreementId <> _current.AgreementId OrElse response.DeviceSeatId <> _current.DeviceSeatId)) Then _
                Return Publish(Failure("INVALID_CONTEXT_RESPONSE"))
            Dim request = response.Request
            Dim attemptKey = FailureKey(context, request)
            Try
                'Terminal authority states with no snapshotPath are not evidence that
                'this scoped seat is attempt-invalid. Publish them, but leave the most
                'recent verified local snapshot available until its deadline.
                If response.Outcome = SilaGroupedOutcome.TransportUnavailable Then
                    ' A lost transport on a replacement activation fails outright. In every other
                    ' case the stored snapshot is re-evaluated, and the failure map is left
                    ' untouched.
                    If request.Operation = SilaGroupedOperation.Activate AndAlso request.ReplacementRequestId <> Guid.Empty Then Return Publish(Failure("TransportUnavailable"))
                    Return Publish(EvaluateCore(_current, request))
                End If
                If response.Outcome <> SilaGroupedOutcome.DeviceLease AndAlso response.Outcome <> SilaGroupedOutcome.ResourceLease AndAlso
                   response.Outcome <> SilaGroupedOutcome.Denied Then
                    ' Recorded before deciding, so a later EvaluateCore sees this code if it is
                    ' definitive.
                    _failures(attemptKey) = response.ResultCode
                    'SaaS activation is the pre-device bootstrap transaction. Its
                    'inconclusive retries must not demote an existing non-grouped
                    'grouped requirement or force selector ceremony before the device
                    'has wrapped its first grouped snapshot.
                    If request.Operation <> SilaGroupedOperation.Activate AndAlso
                       Not IsDefinitiveAttemptFailure(response.ResultCode) Then
                        ' Non-definitive failures of non-activation calls fall back to the last
                        ' stored snapshot, which remains usable until its own deadline.
                        Return Publish(EvaluateCore(_current, request))
                    End If
                    Return Publish(Failure(response.ResultCode))
                End If
                ' The validated response replaces the original for every step below.
                response = VelratoGroupedPersistence.Validate(response)
                'No grouped snapshot or later reissue is possible before the
                'local installation can be associated with SaaS identity; a
                'successful unknown org must therefore remain seat discovery.
                If Not _associationConfirmed Then
                    ' Note the prefix here uses ResultCode, while the confirmed path below uses
                    ' Scope. A denial in this branch is not queued for persistence.
                    If request.Operation = SilaGroupedOperation.Activate AndAlso response.Outcome = SilaGroupedOutcome.Denied Then Return Publish(Failure("DENIED_" & response.ResultCode))
                    If request.Operation <> SilaGroupedOperation.Activate OrElse response.Outcome <> SilaGroupedOutcome.DeviceLease OrElse persistConfirmedAssociation Is Nothing Then Return Publish(Failure("EXPLICIT_ASSOCIATION_REQUIRED"))
                End If

                Return _store.IndexStore.ExecuteWithLock(Of VelratoGroupedStateResult)(Function()
                        ' Queued before LoadIndex on the next line, which folds it into the index
                        ' and saves it within this same lock.
                        If response.Outcome = SilaGroupedOutcome.Denied Then _unpersistedDenials.Add(response)
                        'Only an explicit receipt replacement may update a company mark
                        'for a different seat. Ordinary activation responses remain
                        'sole-writer CAS mutations and cannot erase grouped corruption.
                        Dim allowCorruptRepair = _replacementDepth > 0 AndAlso request.ReplacementRequestId <> Guid.Empty AndAlso
                            request.Operation = SilaGroupedOperation.Activate AndAlso
                            response.Outcome = SilaGroupedOutcome.DeviceLease
                        ' Initialization is allowed only for an activation that granted a device
                        ' lease. Repair mode uses the explicit-replacement loader.
                        Dim index = LoadIndex(response.Outcome = SilaGroupedOutcome.DeviceLease AndAlso
                            request.Operation = SilaGroupedOperation.Activate, allowCorruptRepair), mark = index.Find(context.BusinessId, context.ActivationCode)
                        ' A denial clears the attempt's recorded failure, since the server has
                        ' given a definite answer.
                        If response.Outcome = SilaGroupedOutcome.Denied Then _failures.Remove(attemptKey) : Return Publish(Failure("DENIED_" & response.Scope.ToString()))
                        If response.Outcome = SilaGroupedOutcome.DeviceLease Then
                            ' Outside repair mode, an existing mark must name the same agreement
                            ' and seat, with a server time and agreement version that are not
                            ' older. If the agreement version is unchanged, profile version and
                            ' activity code must match too. Example: mark version 4 with profile
                            ' 2, response version 4 with profile 3 is stale; version 5 with
                            ' profile 3 passes.
                            If Not allowCorruptRepair AndAlso mark IsNot Nothing AndAlso
                               Not (mark.Agreement = response.AgreementId AndAlso mark.Seat = response.DeviceSeatId AndAlso
                                    response.ServerUtc.Value >= mark.ServerUtc AndAlso
                                    response.DeviceTerms.AgreementVersion >= mark.AgreementVersion AndAlso
                                    (response.DeviceTerms.AgreementVersion <> mark.AgreementVersion OrElse
                                     (response.DeviceTerms.ProfileVersion = mark.ProfileVersion AndAlso
                                      response.DeviceTerms.ActivityCode = mark.ActivityCode))) Then Return Publish(Failure("STALE_AUTHORITY"))
                            Dim reset = index.ResetFor(response.AgreementId, response.DeviceSeatId)
                            ' In repair mode an existing reset becomes resolved, with its barrier
                            ' set one second before the response time, so the snapshot below
                            ' records it as recovered.
                            If allowCorruptRepair AndAlso reset IsNot Nothing Then
                                index.Resets.Remove(reset)
                                reset = New VelratoGroupedResetTicket(reset.Request, response.ServerUtc.Value.AddSeconds(-1), reset.ResetId, False)
                                index.Resets.Add(reset)
                            End If
                            ' Outside repair mode the reset must already be observed by this
                            ' context, pending resets clear only through Activate, the code and
                            ' fingerprint must match the reset request, and the server time must
                            ' be strictly after the barrier. ObservePending may re-mint _current,
                            ' which stales the caller's context.
                            If Not allowCorruptRepair AndAlso reset IsNot Nothing AndAlso
                               (context.ObservedResetId <> reset.ResetId OrElse
                                (reset.IsPending AndAlso request.Operation <> SilaGroupedOperation.Activate) OrElse
                                request.ActivationCode <> reset.Request.ActivationCode OrElse
                                request.DeviceFingerprint <> reset.Request.DeviceFingerprint OrElse
                                response.ServerUtc.Value <= reset.BarrierUtc) Then ObservePending(reset) : Return Publish(Failure(If(reset.IsPending, "RESET_PENDING", "RESET_REFRESH_REQUIRED")))
                            ' Trusted time starts at the server's time. A prior mark can only
                            ' adjust it when not repairing.
                            Dim trusted = response.ServerUtc.Value, hasServerMark = Not allowCorruptRepair AndAlso mark IsNot Nothing
                            'Protocol skew control: an isolated server clock whose observed time is
                            'moderately ahead of the monotonic trust interval, while the derived UTC
                            'still advanced, must heal immediately rather than per failed retry.
                            If hasServerMark AndAlso mark.ObservedUtc - trusted > FutureMarkRepairTolerance AndAlso trusted > mark.ServerUtc AndAlso Math.Abs((UtcNow() - trusted).TotalMinutes) <= FutureMarkRepairTolerance.TotalMinutes Then
                                VelratoActivationLog.Note("Grouped", "Commit", "CLOCK_HIGHWATER_REPAIRED", "aheadMin=" & CLng((mark.ObservedUtc - trusted).TotalMinutes).ToString(Globalization.CultureInfo.InvariantCulture))
                            Else
                                ' Otherwise trusted time is never lowered below the mark's
                                ' observed time. It is raised to the locally resolved time only if
                                ' an anchor already exists, because ContainsKey avoids creating
                                ' one that ClockFor would.
                                If hasServerMark AndAlso mark.ObservedUtc > trusted Then trusted = mark.ObservedUtc
                                If hasServerMark AndAlso _clocks.ContainsKey(context.SnapshotPath) Then
                                    Dim localNow = NowFor(context, mark.ObservedUtc)
                                    If localNow > trusted Then trusted = localNow
                                End If
                            End If
                            If Not VelratoGroupedPolicy.IsDeviceLeaseUsable(response, request, trusted, index.Denials) Then Return Publish(Failure("AUTHORITY_OR_LEASE_DENIED"))
                            ' Reaching here unconfirmed means this is an Activate with a callback.
                            ' The association is recorded as known but unconfirmed before the
                            ' callback runs.
                            If Not _associationConfirmed Then _current = Promote(_current, response) : _associations(AssociationKey(_current)) = False
                            If request.Operation = SilaGroupedOperation.Activate AndAlso persistConfirmedAssociation IsNot Nothing Then
                                ' The callback runs under both _gate and the store lock.
                                ' Afterwards the context must still be current and the on-disk
                                ' generation unchanged, or nothing is saved.
                                persistConfirmedAssociation()
                                If Not IsCurrent(context) Then Return Failure("STALE_CONTEXT")
                                If _store.LoadIndex(False).Generation <> index.Generation Then Return Publish(Failure("AUTHORITY_CHANGED_DURING_CALLBACK"))
                                _associationConfirmed = True
                                _associations(AssociationKey(_current)) = True
                            End If
                            Dim snapshot = New VelratoGroupedSnapshot() With {.Device = response, .ObservedUtc = trusted, .RecoveredResetId = If(reset Is Nothing, Guid.Empty, reset.ResetId)}
                            ' A pending reset is replaced by a resolved ticket with the same id
                            ' and barrier, and that change is persisted with the snapshot.
                            If reset IsNot Nothing AndAlso reset.IsPending Then index.Resets.Remove(reset) : index.Resets.Add(New VelratoGroupedResetTicket(reset.Request, reset.BarrierUtc, reset.ResetId, False))
                            ' A false return from SaveSnapshot is reported as CleanupPending on
                            ' the result rather than as a failure.
                            Dim committed = _store.SaveSnapshot(_current, index, snapshot, request.Operation = SilaGroupedOperation.Activate)
                            'The persisted index is now authoritative. Publish the selector
                            'before optional historical root cleanup so its retry cannot
                            'manufacture a false activation denial after a valid grant.
                            VelratoGroupedRootResolver.SaveCurrent(_current.Paths)
                            _current = Promote(_current, response)
                            Dim clock = ClockFor(_current)
                            ' Anchors this scope's clock at the trusted time and the current
                            ' monotonic reading. Later NowFor calls measure from this pair.
                            clock.ServerUtc = trusted : clock.ServerElapsed = _elapsed()
                            _associations(AssociationKey(_current)) = True
                            _failures.Remove(attemptKey)
                            ' A new epoch carries the recovered reset id and the snapshot's device
                            ' generation, so the caller must re-read Current before the next call.
                            _current = WithObservedReset(_current, snapshot.RecoveredResetId, snapshot.DeviceGeneration)
                            Return Publish(New VelratoGroupedStateResult("ACTIVE", True, response, Nothing, trusted, True) With {.CleanupPending = Not committed})
                        End If
                        ' Only ResourceLease outcomes reach this point. Example: a context with
                        ' DeviceGeneration 0, never bound, fails as STALE_DEVICE_REVISION even
                        ' when a mark exists.
                        If mark Is Nothing OrElse context.DeviceGeneration = 0 OrElse context.DeviceGeneration <> mark.DeviceGeneration Then Return Publish(Failure("STALE_DEVICE_REVISION"))
                        Dim snapshotState = _store.LoadSnapshot(_current, mark), resourceReset = index.ResetFor(response.AgreementId, response.DeviceSeatId)
                        ' Any reset on the seat must be resolved, and both the mark and the
                        ' context must have observed that same reset id.
                        If snapshotState Is Nothing OrElse (resourceReset IsNot Nothing AndAlso (resourceReset.IsPending OrElse mark.RecoveredResetId <> resourceReset.ResetId OrElse context.ObservedResetId <> resourceReset.ResetId)) Then Return Publish(Failure("MISSING_OR_RESET_DEVICE"))
                        Dim effectiveNow = NowFor(_current, mark.ObservedUtc)
                        ' A definitive failure stored under the bare device key blocks resource
                        ' grants as well.
                        If effectiveNow < mark.ObservedUtc OrElse (_failures.ContainsKey(context.SnapshotPath) AndAlso IsDefinitiveAttemptFailure(_failures(context.SnapshotPath))) Then
                            Return Publish(Failure("DEVICE_CLOCK_OR_ATTEMPT_DENIED"))
                        End If
                        Dim stored = snapshotState.Resources.Find(Function(x) x.Request.ResourceKind = request.ResourceKind AndAlso x.Request.ResourceKey = request.ResourceKey)
                        If Not VelratoGroupedPolicy.CanUseAfterResourceAttempt(stored, response, snapshotState.Device, request, effectiveNow, index.Denials) Then Return Publish(Failure("RESOURCE_DENIED"))
                        ' Any previous grant for the same kind and key is replaced. The snapshot's
                        ' observed time advances to effectiveNow before saving.
                        If stored IsNot Nothing Then snapshotState.Resources.Remove(stored)
                        snapshotState.Resources.Add(response) : snapshotState.ObservedUtc = effectiveNow : _store.SaveSnapshot(_current, index, snapshotState, False) : _failures.Remove(attemptKey)
                        Return Publish(New VelratoGroupedStateResult("ACTIVE_RESOURCE", True, snapshotState.Device, response, effectiveNow, False))
                    End Function)
            Catch ex As Exception
                ' Catches exceptions from the lock, the store, the callback and the clock. A
                ' context that went stale meanwhile reports STALE_CONTEXT unpublished.
                If Not IsCurrent(context) Then Return Failure("STALE_CONTEXT")
                ' This code is not definitive, so EvaluateCore will not block on it later,
                ' although it replaces any earlier code stored for this attempt.
                _failures(attemptKey) = "PERSISTENCE_OR_PROTOCOL_FAILURE"
                Dim failed = Failure("PERSISTENCE_OR_PROTOCOL_FAILURE")
                failed.Failure = ex
                Return Publish(failed)
            End Try
        End SyncLock
    End Function

    Private Shared Function Promote(context As VelratoGroupedContext, response As VelratoGroupedResponse) As VelratoGroupedContext
        ' Keeps the epoch, reset id and device generation, takes the agreement and seat from the
        ' response, and forces GroupedRequired to True.
        Return New VelratoGroupedContext(context.Paths, context.RegistryKey, context.AssociationId, context.BusinessId,
                                      True, context.ActivationCode, response.AgreementId, response.DeviceSeatId, context.Epoch,
                                      context.ObservedResetId, context.DeviceGeneration)
    End Function

    Private Shared Function WithObservedReset(context As VelratoGroupedContext, resetId As Guid,
                                              Optional deviceGeneration As Long = -1) As VelratoGroupedContext
        ' Every call consumes a fresh epoch, so all earlier context objects become stale. The
        ' default of -1 keeps the existing device generation.
        Dim epoch = Threading.Interlocked.Increment(_nextEpoch)
        If epoch <= 0 Then Throw New InvalidOperationException("Context epoch exhausted.")
        Return New VelratoGroupedContext(context.Paths, context.RegistryKey, context.AssociationId, context.BusinessId,
            context.GroupedRequired, context.ActivationCode, context.AgreementId, context.DeviceSeatId, epoch, resetId,
            If(deviceGeneration < 0, context.DeviceGeneration, deviceGeneration))
    End Function

    Private Sub ObservePending(pending As VelratoGroupedResetTicket)
        ' Re-mints only when the reset id differs, so repeated reports of the same reset do not
        ' churn epochs.
        If _current.ObservedResetId <> pending.ResetId Then _current = WithObservedReset(_current, pending.ResetId)
    End Sub

    Public Function Evaluate(context As VelratoGroupedContext, Optional request As VelratoGroupedRequest = Nothing) As VelratoGroupedStateResult
        SyncLock _gate
            If Not IsCurrent(context) Then Return Failure("STALE_CONTEXT")
            Try
                If Not _current.GroupedRequired Then Return Publish(Failure("LEGACY_CONTEXT"))
                ' A first check covers only fields known before binding. After BindKnownIdentity,
                ' MatchesRequest also checks the expected agreement and seat, plus the operation.
                If request IsNot Nothing AndAlso (request.Epoch <> _current.Epoch OrElse request.AppCode <> _current.Paths.AppCode OrElse
                                                  request.DeviceFingerprint <> _current.Paths.DeviceFingerprint OrElse
                                                  request.BusinessId <> _current.BusinessId OrElse
                                                  request.ActivationCode <> _current.ActivationCode) Then Return Publish(Failure("INVALID_CONTEXT_REQUEST"))
                BindKnownIdentity()
                ' With no request given, a device lease request is built from the bound context.
                If request Is Nothing Then request = _current.CreateRequest(SilaGroupedOperation.DeviceLease, Nothing, Nothing, 0)
                If Not MatchesRequest(_current, request) Then Return Publish(Failure("INVALID_CONTEXT_REQUEST"))
                Return Publish(EvaluateCore(_current, request))
            Catch ex As Exception
                VelratoActivationLog.Note("Grouped", "EvaluateException", ex.GetType().Name, Nothing)
                Return Publish(Failure("STATE_UNAVAILABLE"))
            End Try
        End SyncLock
    End Function

    Private Sub BindKnownIdentity()
        ' Binding is skipped once both the agreement id and the device generation are positive.
        If _current.AgreementId > 0 AndAlso _current.DeviceGeneration > 0 Then Return
        _store.IndexStore.ExecuteWithLock(Function()
            Dim mark = LoadIndex(False, False).Find(_current.BusinessId, _current.ActivationCode)
            If mark Is Nothing Then Throw New InvalidDataException("No persisted scoped identity.")
            ' A known agreement must match the persisted one, and so must the seat. Binding adopts
            ' the mark's agreement, seat, reset id and generation while keeping the epoch.
            If _current.AgreementId > 0 AndAlso (_current.AgreementId <> mark.Agreement OrElse _current.DeviceSeatId <> mark.Seat) Then
                Throw New InvalidDataException("Persisted scoped identity mismatch.")
            End If
            _current = New VelratoGroupedContext(_current.Paths, _current.RegistryKey, _current.AssociationId,
                                              _current.BusinessId, True, _current.ActivationCode, mark.Agreement,
                                              mark.Seat, _current.Epoch, mark.RecoveredResetId, mark.DeviceGeneration)
            Return True
        End Function)
    End Sub

    Private Shared Function MatchesRequest(context As VelratoGroupedContext, request As VelratoGroupedRequest) As Boolean
        ' Only DeviceLease, ResourceLease and Activate requests pass.
        Return request.Epoch = context.Epoch AndAlso request.AppCode = context.Paths.AppCode AndAlso
               request.DeviceFingerprint = context.Paths.DeviceFingerprint AndAlso
               request.BusinessId = context.BusinessId AndAlso request.ActivationCode = context.ActivationCode AndAlso
               request.ExpectedAgreementId = context.AgreementId AndAlso request.ExpectedDeviceSeatId = context.DeviceSeatId AndAlso
               (request.Operation = SilaGroupedOperation.DeviceLease OrElse request.Operation = SilaGroupedOperation.ResourceLease OrElse request.Operation = SilaGroupedOperation.Activate)
    End Function

    Private Shared Function IsDefinitiveAttemptFailure(status As String) As Boolean
        ' Only the segment before the first "|" counts. Example: "CODE_NOT_FOUND|x" is definitive,
        ' while Nothing becomes "" and is not.
        Select Case (If(status, "")).Split("|"c)(0)
            Case "SERVER_BINDING_MISSING", "CODE_BOUND_ELSEWHERE", "CODE_NOT_FOUND"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The checks run in this order: legacy context, association, mark, reset, recorded failure,
    ''' snapshot, generation, clock rollback, then policy. Nothing is persisted except folded
    ''' denials. The result is returned unpublished for the caller to publish.
    ''' </summary>
    Private Function EvaluateCore(context As VelratoGroupedContext, request As VelratoGroupedRequest) As VelratoGroupedStateResult
        If Not context.GroupedRequired Then Return Failure("LEGACY_CONTEXT")
        If Not _associationConfirmed Then Return Failure("EXPLICIT_ASSOCIATION_REQUIRED")
        Return _store.IndexStore.ExecuteWithLock(Of VelratoGroupedStateResult)(Function()
                Dim index = LoadIndex(False), mark = index.Find(context.BusinessId, context.ActivationCode)
                If mark Is Nothing Then Return Failure("MISSING_SCOPE")
                Dim reset = index.ResetFor(mark.Agreement, mark.Seat)
                If reset IsNot Nothing AndAlso (reset.IsPending OrElse mark.RecoveredResetId <> reset.ResetId) Then ObservePending(reset) : Return Failure(If(reset.IsPending, "RESET_PENDING", "RESET_REFRESH_REQUIRED"))
                Dim failureState As String = Nothing
                ' The per-resource key is tried first, then the bare device key.
                If _failures.TryGetValue(FailureKey(context, request), failureState) OrElse _failures.TryGetValue(context.SnapshotPath, failureState) Then
                    If IsDefinitiveAttemptFailure(failureState) Then Return Failure(failureState)
                End If
                Dim snapshot = _store.LoadSnapshot(context, mark)
                If snapshot Is Nothing Then Return Failure("INVALID_OR_MISSING_SCOPE")
                ' A generation change re-mints _current with the snapshot's generation and a new
                ' epoch. The failure is reported once; a retry using the new Current proceeds past
                ' this check.
                If context.DeviceGeneration <> snapshot.DeviceGeneration Then _current = WithObservedReset(_current, _current.ObservedResetId, snapshot.DeviceGeneration) : Return Failure("DEVICE_REVISION_CHANGED")
                Dim effectiveNow = NowFor(context, mark.ObservedUtc)
                If effectiveNow < mark.ObservedUtc Then Return Failure("CLOCK_ROLLBACK")
                Dim usable = VelratoGroupedPolicy.IsDeviceLeaseUsable(snapshot.Device, request, effectiveNow, index.Denials), resource As VelratoGroupedResponse = Nothing
                If request.Operation = SilaGroupedOperation.ResourceLease Then
                    resource = snapshot.Resources.Find(Function(x) x.Request.ResourceKind = request.ResourceKind AndAlso x.Request.ResourceKey = request.ResourceKey)
                    ' A resource lease is usable only if the device lease is usable too.
                    usable = usable AndAlso VelratoGroupedPolicy.IsResourceLeaseUsable(resource, snapshot.Device, request, effectiveNow, index.Denials)
                End If
                ' effectiveNow is included even when use is denied.
                Return New VelratoGroupedStateResult(If(usable, "ACTIVE", "AUTHORITY_OR_LEASE_DENIED"), usable, snapshot.Device, resource, effectiveNow, False)
            End Function)
    End Function

    Public Function Checkpoint(context As VelratoGroupedContext) As VelratoGroupedStateResult
        SyncLock _gate
            If Not IsCurrent(context) Then Return Failure("STALE_CONTEXT")
            Try
                If Not _current.GroupedRequired Then Return Publish(Failure("LEGACY_CONTEXT"))
                BindKnownIdentity()
                ' Evaluates a plain device lease. When it is allowed, the mark's observed time
                ' only moves forward, and later effective times behind it fail as CLOCK_ROLLBACK.
                Return _store.IndexStore.ExecuteWithLock(Of VelratoGroupedStateResult)(Function()
                        Dim status = EvaluateCore(_current, _current.CreateRequest(SilaGroupedOperation.DeviceLease, Nothing, Nothing, 0))
                        If Not status.Allowed Then Return Publish(status)
                        Dim index = LoadIndex(False, False), mark = index.Find(context.BusinessId, context.ActivationCode)
                        If status.TrustedNowUtc > mark.ObservedUtc Then mark.ObservedUtc = status.TrustedNowUtc : _store.SaveIndex(index)
                        _store.RetryRetiredCleanup(index)
                        Return Publish(status)
                    End Function)
            Catch ex As Exception
                ' Any failure, including the exceptions BindKnownIdentity throws, becomes
                ' CHECKPOINT_UNAVAILABLE.
                Return Publish(Failure("CHECKPOINT_UNAVAILABLE"))
            End Try
        End SyncLock
    End Function

    Public Function BeginReset(context As VelratoGroupedContext) As VelratoGroupedResetTicket
        SyncLock _gate
            ' Stale or legacy contexts get Nothing. Other exceptions are not caught and reach the
            ' caller.
            If Not IsCurrent(context) OrElse Not _current.GroupedRequired Then Return Nothing
            BindKnownIdentity()
            Return _store.IndexStore.ExecuteWithLock(Of VelratoGroupedResetTicket)(Function()
                    Dim index = LoadIndex(False, False), mark = index.Find(context.BusinessId, context.ActivationCode)
                    If mark Is Nothing OrElse mark.Agreement <> _current.AgreementId OrElse mark.Seat <> _current.DeviceSeatId Then _
                        Throw New InvalidDataException("Reset requires exact persisted device identity.")
                    ' The barrier becomes the latest of: the existing barrier or the mark's server
                    ' time, any scope on the same seat, and any denial on the same seat. Example:
                    ' 10:00, a scope at 10:05 and a denial at 10:07 give 10:07, so Commit then
                    ' needs a later server time.
                    Dim existing = index.ResetFor(mark.Agreement, mark.Seat), barrier = If(existing Is Nothing, mark.ServerUtc, existing.BarrierUtc)
                    For Each seat In index.Scopes
                        If seat.Agreement = mark.Agreement AndAlso seat.Seat = mark.Seat AndAlso seat.ServerUtc > barrier Then barrier = seat.ServerUtc
                    Next
                    For Each denial In index.Denials
                        If denial.AgreementId = mark.Agreement AndAlso denial.DeviceSeatId = mark.Seat AndAlso denial.ServerUtc.Value > barrier Then barrier = denial.ServerUtc.Value
                    Next
                    If existing IsNot Nothing Then index.Resets.Remove(existing)
                    existing = New VelratoGroupedResetTicket(_current.CreateRequest(SilaGroupedOperation.StopDevice, Nothing, Nothing, 0), barrier, Guid.NewGuid(), True)
                    index.Resets.Add(existing)
                    ' The index records the pending reset before the seat is purged. _current
                    ' moves to a new epoch and LastResult is set directly to RESET_PENDING.
                    _store.SaveIndex(index) : _current = WithObservedReset(_current, existing.ResetId) : _lastResult = Failure("RESET_PENDING")
                    _store.PurgeSeat(index, mark.Agreement, mark.Seat)
                    ' The returned request is built from the re-minted context, so it carries the
                    ' new epoch.
                    Return New VelratoGroupedResetTicket(_current.CreateRequest(SilaGroupedOperation.StopDevice, Nothing, Nothing, 0), existing.BarrierUtc, existing.ResetId, True)
                End Function)
        End SyncLock
    End Function

    ''' <summary>
    ''' StartedUtc and StartedElapsed are set when the clock is created. ServerUtc stays Nothing
    ''' until a device lease commit, which makes NowFor use the offline path.
    ''' </summary>
    Private NotInheritable Class ScopeClock
        Friend StartedUtc As DateTime
        Friend StartedElapsed As TimeSpan
        Friend ServerUtc As DateTime?
        Friend ServerElapsed As TimeSpan
    End Class
End Class
