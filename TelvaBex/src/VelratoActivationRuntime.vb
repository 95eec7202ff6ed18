' Routes license checks, refreshes and activations through one shared SilaLicenseSession, choosing
' among three paths: managed cloud entitlement when SilaCloudRuntime reports it, legacy local
' storage when the captured work's route is Legacy or the thread is already inside LegacyEntry,
' and the grouped session otherwise. Evaluations, initialization and legacy writes run under
' LicenseSession.Gate so routing checks and the state they read agree. Callers pass back a
' SilaLicenseWork captured earlier, and results for a selection that has since changed come back
' as STALE_CONTEXT. A per-thread scoped pass lets repeated permission checks reuse one grouped
' result.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO

Imports System.Threading

Partial Public Module SilaActivationRuntime

    ''' <summary>
    ''' The grouped root lives under CommonApplicationData\VelratoLic and is resolved from the
    ''' trimmed application name and this device's fingerprint.
    ''' </summary>
    Private LicenseSession As New SilaLicenseSession(
        Function()
            ' The session receives a factory delegate rather than a built coordinator; the
            ' remaining constructor arguments wire it to the company registry capture, association
            ' and rebind hooks, an activation service built per call with the given timeout, and
            ' PublishGroupedMemory.
            Return New SilaGroupedCoordinator(
                VelratoGroupedRootResolver.Resolve(
                    Path.Combine(
                        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                        "VelratoLic"),
                    Convert.ToString(My.Settings.ApplicationName_).Trim(),
                    GetCurrentDeviceFingerprint()),
                Nothing,
                Nothing)
        End Function,
        Function()
            ' Reads the same setting, trimmed the same way, as the root resolver above and the
            ' coverage lookup in IsCompanySubscriptionDeleted.
            Return Convert.ToString(My.Settings.ApplicationName_).Trim()
        End Function,
        AddressOf VelratoCompanyBusinessRegistry.CaptureForStartup,
        AddressOf VelratoCompanyBusinessRegistry.Capture,
        AddressOf VelratoCompanyBusinessRegistry.AssociateConfirmedGroupedBusiness,
        Function(request As VelratoGroupedRequest, password As String, timeout As Integer) _
            New VelratoGroupedActivationService(GetActivationConnectionString(timeout), timeout).Execute(
                request, password, Environment.MachineName, TelvaBexVersion),
        AddressOf PublishGroupedMemory,
        AddressOf VelratoCompanyBusinessRegistry.RebindConfirmedGroupedBusiness)

    ''' <summary>
    ''' Because this is ThreadStatic, entering legacy storage on one thread does not let
    ''' CanUseLegacy pass on another thread.
    ''' </summary>
    <ThreadStatic> Private _legacyEntryDepth As Integer
    ''' <summary>
    ''' Compared by reference, not by value, in the scoped pass, activation and refresh paths to
    ''' tell whether a result is the one currently held.
    ''' </summary>
    Private _groupedResult As VelratoGroupedStateResult
    Private _groupedWork As SilaLicenseWork

    ''' <summary>
    ''' Callers keep this snapshot and hand it back so the session's IsCurrent can reject work whose
    ''' selection has changed in between.
    ''' </summary>
    Public Function CaptureLicenseWork() As SilaLicenseWork
        Return LicenseSession.CaptureWork()
    End Function

    Public Function AcquireResourceLicense(
        work As SilaLicenseWork, kind As String, key As String) As VelratoGroupedStateResult

        ' The timeout of 8 matches the value used for the coverage lookup and the default online
        ' refresh.
        Return LicenseSession.AcquireResource(work, kind, key, 8)
    End Function

    Public Function IsLicenseSelectionCurrent(work As SilaLicenseWork) As Boolean
        Return LicenseSession.IsSelectionCurrent(work)
    End Function

    Public Function EvaluateResourceLicense(
        work As SilaLicenseWork, kind As String, key As String) As VelratoGroupedStateResult

        Return LicenseSession.EvaluateResource(work, kind, key)
    End Function

    ''' <summary>
    ''' Exposes the session's lock object so code elsewhere can serialize with the checks in this
    ''' module.
    ''' </summary>
    Friend ReadOnly Property LicensePermissionGate As Object
        Get
            Return LicenseSession.Gate
        End Get
    End Property

    ''' <summary>
    ''' Per-thread pass state; the cached result is only considered while the depth is above zero.
    ''' </summary>
    <ThreadStatic> Private _scopedPassDepth As Integer
    <ThreadStatic> Private _scopedPassResult As VelratoGroupedStateResult

    ''' <summary>
    ''' Begin and End are meant to be paired; only the outermost Begin clears the cache, so nested
    ''' passes share it. Example: Begin, Begin gives depth 2; End gives 1 and keeps the cache; the
    ''' next End gives 0 and clears it.
    ''' </summary>
    Public Sub BeginScopedPermissionPass()

        _scopedPassDepth += 1
        If _scopedPassDepth = 1 Then
            _scopedPassResult = Nothing
        End If
    End Sub

    Public Sub EndScopedPermissionPass()

        ' The guard keeps an unmatched End from driving the depth negative; at zero the cached
        ' result is dropped.
        If _scopedPassDepth > 0 Then
            _scopedPassDepth -= 1
        End If
        If _scopedPassDepth = 0 Then
            _scopedPassResult = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Returns False only on the Legacy route, leaving the caller to decide the permission another
    ''' way; on the cloud and grouped paths it returns True with allowed set.
    ''' </summary>
    Public Function TryEvaluateScopedPermission(permissionTag As String, ByRef allowed As Boolean) As Boolean

        SyncLock LicenseSession.Gate
            If SilaCloudRuntime.UsesManagedEntitlement Then
                allowed = SilaCloudRuntime.IsCloudFeatureAllowed(permissionTag)
                Return True
            End If
            If CaptureLicenseWork().Route = SilaLicenseRoute.Legacy Then
                Return False
            End If
            allowed = False
            Dim result As VelratoGroupedStateResult = Nothing
            ' The cached result is reused only if it is still allowed, carries a device lease, is
            ' the same object now held in _groupedResult, and the published lease is usable for a
            ' fresh snapshot; once a newer result replaces the reference, the next check evaluates
            ' again.
            If _scopedPassDepth > 0 AndAlso _scopedPassResult IsNot Nothing AndAlso
                _scopedPassResult.Allowed AndAlso _scopedPassResult.DeviceLease IsNot Nothing AndAlso
                _scopedPassResult Is _groupedResult AndAlso
                IsPublishedGroupedLeaseUsable(CaptureLicenseWork()) Then
                result = _scopedPassResult
            End If
            If result Is Nothing Then
                result = LicenseSession.Evaluate(CaptureLicenseWork())
            End If
            ' Transient failures get two retries, after 100 ms and then 300 ms, with the gate
            ' still held, so other gate users can wait 400 ms plus evaluation time.
            If Not result.Allowed AndAlso IsTransientEvaluationStatus(result.Status) Then
                Thread.Sleep(100)
                result = LicenseSession.Evaluate(CaptureLicenseWork())
                If Not result.Allowed AndAlso IsTransientEvaluationStatus(result.Status) Then
                    Thread.Sleep(300)
                    result = LicenseSession.Evaluate(CaptureLicenseWork())
                End If
            End If
            ' Still transient after the retries: fall back to the held grouped result when the
            ' published lease is usable and record the transient status; otherwise the failing
            ' result stands and allowed stays False.
            If Not result.Allowed AndAlso IsTransientEvaluationStatus(result.Status) Then
                Dim transientStatus = result.Status
                If IsPublishedGroupedLeaseUsable(CaptureLicenseWork()) Then
                    result = _groupedResult
                    NoteScopedPermissionTransient(transientStatus)
                End If
            End If
            ' Only an allowed, lease-bearing result that is the held grouped result is cached;
            ' anything else clears the cache so the next check in the pass evaluates afresh.
            If _scopedPassDepth > 0 Then
                _scopedPassResult = If(result.Allowed AndAlso result.DeviceLease IsNot Nothing AndAlso
                    result Is _groupedResult, result, Nothing)
            End If
            ' Granted when any feature in the lease's device terms has a LegacyPermissionTitle
            ' equal to the tag, ignoring case; a tag "sales" matches a title "Sales".
            If result.Allowed AndAlso result.DeviceLease IsNot Nothing Then
                allowed = result.DeviceLease.DeviceTerms.Features.Any(
                    Function(feature) String.Equals(feature.LegacyPermissionTitle, permissionTag, StringComparison.OrdinalIgnoreCase))
            End If
            Return True
        End SyncLock
    End Function

    Public Function IsLicenseWorkCurrent(work As SilaLicenseWork) As Boolean
        Return LicenseSession.IsCurrent(work)
    End Function

    Public Function IsLicenseInitializationCurrent(result As SilaLocalLicenseInitializationResult) As Boolean
        ' Current only when the result exists, is not the STALE_CONTEXT marker produced by
        ' EnsureLocalLicenseInitialized, carries work, and that work is still current.
        Return result IsNot Nothing AndAlso result.Message <> "STALE_CONTEXT" AndAlso
            result.LicenseWork IsNot Nothing AndAlso LicenseSession.IsCurrent(result.LicenseWork)
    End Function

    Public Sub SelectLicenseCompany(configurationConnection As String, registryKey As String)
        LicenseSession.SelectCompany(configurationConnection, registryKey)
    End Sub

    Friend Function OnlineStartupIdentity(registryKey As String,
        ByRef configuration As String) As VelratoCompanyStartupIdentity

        Return LicenseSession.OnlineIdentity(registryKey, configuration)
    End Function

    Friend Sub SelectBranchLicenseCompany(configuration As String, registryKey As String,
        selected As VelratoCompanyStartupIdentity, Optional savedSelectionDigest As String = Nothing)

        LicenseSession.SelectCompanyRemembered(configuration, registryKey, selected, savedSelectionDigest)
    End Sub

    Friend Sub SelectVerifiedOnlineLicenseCompany(configuration As String, registryKey As String,
        selected As VelratoCompanyStartupIdentity)

        LicenseSession.SelectVerifiedCompany(configuration, registryKey, selected, False, Nothing)
    End Sub

    ''' <summary>
    ''' Local activation memory is cleared only under managed entitlement, before the cloud
    ''' selection and the session's company are cleared.
    ''' </summary>
    Public Sub ClearLicenseCompany()

        If SilaCloudRuntime.UsesManagedEntitlement Then
            ClearLocalActivationMemory()
        End If
        SilaCloudRuntime.ClearCloudSelection()
        LicenseSession.ClearCompany()
    End Sub

    Public Function DiscoverActivation(work As SilaLicenseWork, code As String, password As String) As SilaLicenseDiscovery
        Return LicenseSession.Discover(work, code, password)
    End Function

    Public Function IsCompanySubscriptionDeleted(discovery As SilaLicenseDiscovery) As Boolean

        ' A remembered identity is never reported as deleted, whatever the discovery says.
        If LicenseSession.UsingRememberedIdentity Then
            Return False
        End If
        ' Reports deleted only for an Ungrouped discovery with a locked business whose coverage
        ' lookup returns 0 as its first value and Perpetual or Trial as its second; for example
        ' (0, "Trial") gives True and (1, "Trial") gives False.
        If discovery Is Nothing OrElse discovery.Response Is Nothing OrElse
            discovery.Response.Outcome <> SilaGroupedOutcome.Ungrouped Then
            Return False
        End If
        Dim businessId = LicenseSession.LockedBusinessId()
        If businessId = Guid.Empty Then
            Return False
        End If
        ' A new activation service with an 8-second timeout is built for the lookup; a Nothing
        ' coverage yields False.
        Dim coverage As Tuple(Of Integer, String) =
            New VelratoGroupedActivationService(GetActivationConnectionString(8), 8).DescribeBusinessCoverage(
                Convert.ToString(My.Settings.ApplicationName_).Trim(), businessId,
                discovery.Response.Request.ActivationCode)
        Return coverage IsNot Nothing AndAlso coverage.Item1 = 0 AndAlso
            (coverage.Item2 = "Perpetual" OrElse coverage.Item2 = "Trial")
    End Function

    Public Function ReleaseCompanyFromDeletedSubscription(discovery As SilaLicenseDiscovery) As SilaLicenseWork

        ' Returns Nothing without touching the session when the deletion check fails; the locked
        ' business id is read again for the release call.
        If Not IsCompanySubscriptionDeleted(discovery) Then
            Return Nothing
        End If
        Dim released = LicenseSession.ReleaseGroupedCompany(discovery, LicenseSession.LockedBusinessId(),
            AddressOf VelratoCompanyBusinessRegistry.ReleaseGroupedBusiness, False)
        If released IsNot Nothing Then
            Trace.WriteLine("Grouped company released to standalone activation after its subscription was deleted.")
        End If
        Return released
    End Function

    Public Function ActivateGrouped(discovery As SilaLicenseDiscovery, business As Guid) As Boolean
        Return ActivateGroupedWithStatus(discovery, business).Allowed
    End Function

    Public Function ActivateGroupedWithStatus(discovery As SilaLicenseDiscovery, business As Guid) As VelratoGroupedStateResult

        ' Captured before Activate so SelfHealAfterActivation receives the moment the attempt
        ' began.
        Dim startedUtc = Date.UtcNow
        Dim result = LicenseSession.Activate(discovery, business, Guid.Empty, Nothing, Nothing)
        SyncLock LicenseSession.Gate
            ' Self-heal runs only if the allowed result is still the one held in _groupedResult
            ' once the gate is taken; a result superseded in between is returned without it.
            If result.Allowed AndAlso _groupedResult Is result Then
                SelfHealAfterActivation(startedUtc)
            End If
        End SyncLock
        ' Every failure except STALE_CONTEXT is appended to the activation log.
        If Not result.Allowed AndAlso result.Status <> "STALE_CONTEXT" Then
            VelratoActivationLog.Append("Grouped", "Activate", result.Status, 0, Nothing)
        End If
        Return result
    End Function

    Public Function LockedCompanyBusinessId() As Guid
        Return LicenseSession.LockedBusinessId()
    End Function

    Public Function GroupedActivationFailureMessage(status As String, lockedBusinessId As Guid) As String

        ' Returns the same fixed message used by TryRefreshLicenseOnline and
        ' ActivateDiscoveredLegacy, with no support code attached.
        If status = "BRANCH_ONLINE_REQUIRED" Then
            Return "التفعيل يحتاج الاتصال بالشركة. انتظر عودة الاتصال."
        End If
        ' Only the text before the first "|" becomes the support code, so "X|detail" gives "X"; a
        ' Nothing status gives an empty code, which WithSupportCode turns into UNKNOWN.
        Dim supportCode = If(status, "").Split("|"c)(0)
        Return WithSupportCode(GroupedActivationFailureReason(status, lockedBusinessId), supportCode)
    End Function

    Private Function GroupedActivationFailureReason(status As String, lockedBusinessId As Guid) As String
        Return VelratoActivationMessages.GroupedFailureReason(status, lockedBusinessId)
    End Function

    ''' <summary>
    ''' Inserts the bracketed code at the end of the first line and keeps any later lines; text
    ''' already containing the code is returned unchanged. Example: "Failed" &amp; NewLine &amp;
    ''' "More" with code E1 becomes "Failed [E1]" &amp; NewLine &amp; "More".
    ''' </summary>
    Friend Function WithSupportCode(text As String, status As String) As String

        Dim code = If(String.IsNullOrWhiteSpace(status), "UNKNOWN", status.Trim())
        Dim value = If(text, String.Empty)
        If value.Contains(code) Then
            Return value
        End If
        Dim index = value.IndexOf(Environment.NewLine, StringComparison.Ordinal)
        If index < 0 Then
            Return value & " [" & code & "]"
        End If
        Return value.Substring(0, index) & " [" & code & "]" & value.Substring(index)
    End Function

    ''' <summary>
    ''' Runs the caller's operation inside LegacyEntry under the gate, after refusing a remembered
    ''' identity and any discovery the session will not accept for legacy activation.
    ''' </summary>
    Public Sub ActivateDiscoveredLegacy(discovery As SilaLicenseDiscovery, operation As Action,
        Optional succeeded As Func(Of Boolean) = Nothing)

        SyncLock LicenseSession.Gate
            If LicenseSession.UsingRememberedIdentity Then
                Throw New InvalidOperationException("التفعيل يحتاج الاتصال بالشركة. انتظر عودة الاتصال.")
            End If
            If Not LicenseSession.CanActivateLegacy(discovery) Then
                Throw New InvalidOperationException("Explicit current UNGROUPED discovery required.")
            End If
            Dim startedUtc = Date.UtcNow
            LegacyEntry(Function()
                            operation()
                            Return True
                        End Function)
            ' succeeded is checked only after the operation; when it is Nothing or returns False,
            ' self-heal is skipped.
            If succeeded IsNot Nothing AndAlso succeeded() Then
                SelfHealAfterActivation(startedUtc)
            End If
            ' When the discovery's own route is Legacy, local activation memory is cleared after
            ' the operation.
            If discovery.Work.Route = SilaLicenseRoute.Legacy Then
                ClearLocalActivationMemory()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Raises this thread's depth for the duration of operation; Finally restores it even if
    ''' operation throws, so a failed legacy call does not leave legacy access open.
    ''' </summary>
    Private Function LegacyEntry(Of T)(operation As Func(Of T)) As T

        _legacyEntryDepth += 1
        Try
            Return operation()
        Finally
            _legacyEntryDepth -= 1
        End Try
    End Function

    ''' <summary>
    ''' True while nested in LegacyEntry on this thread, or when the currently captured route is
    ''' Legacy.
    ''' </summary>
    Private Function CanUseLegacy() As Boolean
        Return _legacyEntryDepth > 0 OrElse CaptureLicenseWork().Route = SilaLicenseRoute.Legacy
    End Function

    Public Function LoadLocalLicense(Optional recoverFromJson As Boolean = True) As Boolean

        SyncLock LicenseSession.Gate
            If SilaCloudRuntime.UsesManagedEntitlement Then
                Return SilaCloudRuntime.CloudEntitlementAllowed
            End If
            If CanUseLegacy() Then
                ' Wrapped in LegacyEntry so any CanUseLegacy checks reached from
                ' LoadLocalLicenseLegacy on this thread pass.
                Return LegacyEntry(Function() LoadLocalLicenseLegacy(recoverFromJson))
            End If
            Return LicenseSession.Evaluate(CaptureLicenseWork()).Allowed
        End SyncLock
    End Function

    Public Function EnsureLocalLicenseInitialized(Optional forceReload As Boolean = False,
        Optional work As SilaLicenseWork = Nothing,
        Optional checkpoint As Boolean = False) As SilaLocalLicenseInitializationResult

        SyncLock LicenseSession.Gate
            ' Work that is no longer current short-circuits to LoadFailed with the STALE_CONTEXT
            ' message that IsLicenseInitializationCurrent looks for.
            If work IsNot Nothing AndAlso Not LicenseSession.IsCurrent(work) Then
                Return New SilaLocalLicenseInitializationResult With {
                    .Status = SilaLocalLicenseInitializationStatus.LoadFailed,
                    .Message = "STALE_CONTEXT",
                    .LicenseWork = work}
            End If
            If SilaCloudRuntime.UsesManagedEntitlement Then
                Return InitializeCloudEntitlement()
            End If
            If CanUseLegacy() Then
                ' forceReload sets the failure-dialog flag and checkpoint sets the
                ' clock-checkpoint flag on the dti instance whose Run result is returned.
                Dim legacy As New dti With {.showFailureDialog = forceReload, .recordClockCheckpoint = checkpoint}
                Return LegacyEntry(Function() legacy.Run())
            End If
            ' Evaluates the supplied work or a fresh snapshot; a checkpoint is then taken on a
            ' fresh snapshot only when that evaluation allowed.
            Dim result = LicenseSession.Evaluate(If(work, CaptureLicenseWork()))
            If checkpoint AndAlso result.Allowed Then
                result = LicenseSession.Checkpoint(CaptureLicenseWork())
            End If
            ' An allowed result is replaced by a denied DEVICE_CLONE_UNVERIFIED result when the
            ' saved state predates the recorded clone mark.
            If result.Allowed AndAlso SavedActivationStatePrecedesCloneMark() Then
                result = New VelratoGroupedStateResult("DEVICE_CLONE_UNVERIFIED", False, Nothing, Nothing, Date.MinValue, False)
            End If
            ' Allowed gives Ready; a denial with a current context gives Denied unless the status
            ' is RESET_PENDING; no context or RESET_PENDING gives NotActivated; transient denials
            ' are then overridden to LoadFailed.
            Dim initializationStatus = If(result.Allowed,
                SilaLocalLicenseInitializationStatus.Ready,
                If(CaptureLicenseWork().Context IsNot Nothing AndAlso result.Status <> "RESET_PENDING",
                    SilaLocalLicenseInitializationStatus.Denied,
                    SilaLocalLicenseInitializationStatus.NotActivated))
            Dim isTransient = Not result.Allowed AndAlso IsTransientEvaluationStatus(result.Status)
            If isTransient Then
                initializationStatus = SilaLocalLicenseInitializationStatus.LoadFailed
            End If
            If Not result.Allowed Then
                VelratoActivationLog.Note("Grouped", "Initialize", result.Status, Nothing)
                CaptureActivationDiagnostic(result.Status)
            End If
            ' LicenseWork is captured again here, so it reflects the selection at the end of the
            ' call rather than the work passed in; ReasonCode is empty when allowed.
            Dim initialization = New SilaLocalLicenseInitializationResult With {
                .Status = initializationStatus,
                .Message = GroupedMessage(result),
                .LicenseWork = CaptureLicenseWork(),
                .IsTransient = isTransient,
                .Caption = GroupedCaption(result.Status),
                .ReasonCode = If(Not result.Allowed, If(result.Status, ""), "")}
            Return initialization
        End SyncLock
    End Function

    Private Function SavedActivationStatePrecedesCloneMark() As Boolean

        ' On the legacy path uses the last verification time, or, if unset, the activation time
        ' when it is more than a day past Date.MinValue; on the grouped path uses the lease's
        ' server time. If none applies, Nothing goes to the comparison.
        Dim savedUtc As Date? = Nothing
        If CanUseLegacy() Then
            If GlobalVariables.LastLicenseVerifiedUtc <> Date.MinValue Then
                savedUtc = NormalizeUtc(GlobalVariables.LastLicenseVerifiedUtc)
            ElseIf GlobalVariables.ActivationDateTime > Date.MinValue.AddDays(1) Then
                savedUtc = GlobalVariables.ActivationDateTime.ToUniversalTime()
            End If
        ElseIf _groupedResult IsNot Nothing AndAlso _groupedResult.DeviceLease IsNot Nothing Then
            If _groupedResult.DeviceLease.ServerUtc.HasValue Then
                savedUtc = _groupedResult.DeviceLease.ServerUtc.Value
            End If
        End If
        Return SilaDeviceIdentity.SavedStatePrecedesCloneMark(SilaDeviceIdentity.CloneDetectedAtUtc, savedUtc)
    End Function

    Public Function TryRefreshLicenseOnline(mode As SilaLicenseRefreshMode,
        Optional serverTimeoutSeconds As Integer = 8,
        Optional work As SilaLicenseWork = Nothing) As SilaLicenseRefreshResult

        ' Work defaults to a fresh snapshot and is echoed back in each result so callers can check
        ' currency.
        work = If(work, CaptureLicenseWork())
        ' A remembered identity cannot refresh online; this reports Inconclusive rather than a
        ' failure.
        If LicenseSession.UsingRememberedIdentity Then
            Return New SilaLicenseRefreshResult With {
                .LicenseWork = work,
                .Status = SilaLicenseRefreshStatus.Inconclusive,
                .ResultCode = "BRANCH_ONLINE_REQUIRED",
                .Message = "التفعيل يحتاج الاتصال بالشركة. انتظر عودة الاتصال."}
        End If
        If SilaCloudRuntime.UsesManagedEntitlement Then
            Try
                ' The cloud refresh runs on the thread pool and is waited on synchronously without
                ' the gate; any exception becomes ServerUnavailable.
                Task.Run(Function() SilaCloudRuntime.RefreshAsync(CancellationToken.None)).GetAwaiter().GetResult()
                If Not LicenseSession.IsCurrent(work) Then
                    Return StaleGroupedRefresh()
                End If
                Return New SilaLicenseRefreshResult With {
                    .LicenseWork = work,
                    .Status = If(SilaCloudRuntime.CloudEntitlementAllowed,
                        SilaLicenseRefreshStatus.Refreshed,
                        SilaLicenseRefreshStatus.Revoked)}
            Catch ex As Exception
                Return New SilaLicenseRefreshResult With {
                    .LicenseWork = work,
                    .Status = SilaLicenseRefreshStatus.ServerUnavailable,
                    .Message = "تعذر تجديد إذن الاتصال السحابي."}
            End Try
        End If
        ' Currency and legacy routing are checked under the gate, but the session refresh below
        ' runs outside it, so gate users are not blocked for the server call.
        SyncLock LicenseSession.Gate
            If Not LicenseSession.IsCurrent(work) Then
                Return StaleGroupedRefresh()
            End If
            If CanUseLegacy() Then
                Dim legacyResult = LegacyEntry(Function() TryRefreshLicenseOnlineLegacy(mode, serverTimeoutSeconds))
                ' The legacy result's work is overwritten with the caller's work.
                legacyResult.LicenseWork = work
                Return legacyResult
            End If
        End SyncLock
        Dim refreshed = LicenseSession.Refresh(work, serverTimeoutSeconds)
        SyncLock LicenseSession.Gate
            ' A refresh that came back stale, or is no longer the held _groupedResult once the
            ' gate is retaken, is reported as stale.
            If refreshed.Status = "STALE_CONTEXT" OrElse _groupedResult IsNot refreshed Then
                Return StaleGroupedRefresh()
            End If
            ' Returns LastRefreshResult rather than refreshed; when ShouldStopApplication holds
            ' for it, its result code is logged first.
            Dim lastResult = LastRefreshResult
            If ShouldStopApplication(lastResult) Then
                VelratoActivationLog.Append("Grouped", "DeviceLease", lastResult.ResultCode, 0, Nothing)
            End If
            Return lastResult
        End SyncLock
    End Function

    ''' <summary>
    ''' Throws unless legacy access is already allowed, then runs operation with legacy access held
    ''' for its duration.
    ''' </summary>
    Public Sub ExecuteActivationReplacementTransaction(operation As Action)

        SyncLock LicenseSession.Gate
            If Not CanUseLegacy() Then
                Throw New InvalidOperationException("Grouped activation cannot enter legacy storage.")
            End If
            LegacyEntry(Function()
                            operation()
                            Return True
                        End Function)
        End SyncLock
    End Sub

    Public Sub SaveModernLicenseState(state As VelratoClientLicenseState, activationCode As String,
        ownerName As String, deviceFingerprint As String,
        Optional allowActivationIdentityReplacement As Boolean = False)

        SyncLock LicenseSession.Gate
            ' Same guard as the replacement transaction: grouped state is refused before any
            ' legacy write starts.
            If Not CanUseLegacy() Then
                Throw New InvalidOperationException("Grouped state cannot enter legacy storage.")
            End If
            LegacyEntry(Function()
                            SaveModernLicenseStateLegacy(state, activationCode, ownerName,
                                deviceFingerprint, allowActivationIdentityReplacement)
                            Return True
                        End Function)
        End SyncLock
    End Sub

    Public Function EvaluateLocalLicense(Optional nowUtc As Date? = Nothing) As LicenseRuntimeDecision

        SyncLock LicenseSession.Gate
            If SilaCloudRuntime.UsesManagedEntitlement Then
                Dim cloudAllowed = SilaCloudRuntime.CloudEntitlementAllowed
                Dim company = SilaCloudRuntime.SelectedCloudCompany
                ' Warns for a trial ending within 3 days of trusted cloud time, or a paid
                ' subscription ending within 7. With trusted time on day 10, a trial ending day 13
                ' warns and one ending day 14 does not.
                Dim cloudWarning = cloudAllowed AndAlso (
                    (company.Lifecycle = "TrialActive" AndAlso company.TrialExpiresUtc.HasValue AndAlso
                        company.TrialExpiresUtc.Value.ToUniversalTime() <= SilaCloudRuntime.TrustedCloudUtc.AddDays(3)) OrElse
                    (company.Lifecycle = "Paid" AndAlso company.LicenseKind = "Subscription" AndAlso
                        company.LicenseExpiresUtc.HasValue AndAlso
                        company.LicenseExpiresUtc.Value.ToUniversalTime() <= SilaCloudRuntime.TrustedCloudUtc.AddDays(7)))
                ' ExpiringSoon takes precedence over Valid; a disallowed result is NotLicensed,
                ' and the last argument is the inverse of allowed.
                Return New LicenseRuntimeDecision(cloudAllowed,
                    If(cloudWarning, LicenseDecisionReason.ExpiringSoon,
                        If(cloudAllowed, LicenseDecisionReason.Valid, LicenseDecisionReason.NotLicensed)),
                    cloudWarning, Not cloudAllowed)
            End If
            If CanUseLegacy() Then
                Return LegacyEntry(Function() EvaluateLocalLicenseLegacy(nowUtc))
            End If
            Dim result = LicenseSession.Evaluate(CaptureLicenseWork())
            ' The grouped path uses a single 7-day window on the lease's ValidUntilUtc against the
            ' result's trusted time, with no trial distinction.
            Dim expiringSoon = result.Allowed AndAlso result.DeviceLease IsNot Nothing AndAlso
                result.DeviceLease.DeviceTerms.ValidUntilUtc <= result.TrustedNowUtc.AddDays(7)
            Return New LicenseRuntimeDecision(result.Allowed,
                If(expiringSoon, LicenseDecisionReason.ExpiringSoon,
                    If(result.Allowed, LicenseDecisionReason.Valid, LicenseDecisionReason.NotLicensed)),
                expiringSoon, Not result.Allowed)
        End SyncLock
    End Function

    Public Function EffectiveLicenseUtc() As Date

        SyncLock LicenseSession.Gate
            If SilaCloudRuntime.UsesManagedEntitlement Then
                Return SilaCloudRuntime.TrustedCloudUtc
            End If
            If CanUseLegacy() Then
                Return EffectiveLicenseUtcLegacy()
            End If
            ' On the grouped path, Date.MinValue is returned when no result is held.
            Return If(_groupedResult Is Nothing, Date.MinValue, _groupedResult.TrustedNowUtc)
        End SyncLock
    End Function

    ''' <summary>
    ''' Both time maps use ordinal, case-sensitive key comparison.
    ''' </summary>
    Private ReadOnly ScopedPermissionTransientTimes _
        As New Dictionary(Of String, Date)(
            StringComparer.Ordinal)

    Private ReadOnly ActivationDiagnosticTimes _
        As New Dictionary(Of String, Date)(
            StringComparer.Ordinal)

    ''' <summary>
    ''' RefreshLock, LocalLicenseLock and LicenseClockLock are objects separate from
    ''' LicenseSession.Gate, so holding one does not serialize with code locked on another.
    ''' </summary>
    Private ReadOnly RefreshLock As New Object
    Private ReadOnly LocalLicenseLock As New Object
    Private Const ProgramDataLoadAttempts As Integer = 3
    Private _lastLocalLicenseLoadFailed As Boolean
    Private _localAuthorityDecision As String = "UNKNOWN"
    Private _localAuthorityResultCode As String = "UNKNOWN"
    Private _localAuthorityStopScope As String = "NONE"
    Private _localLicenseSource As String = "NONE"
    Private _billingStartsAtUtc As Date?
    Private _allowEarlyActivation As Boolean
    Private _lastObservedUtc As Date
    Private _serverClockUtc As Date
    Private _serverClock As Stopwatch
    Private ReadOnly LicenseClockLock As New Object
    Private _offlineClockUtc As Date
    Private _offlineClock As Stopwatch
    Private _localDeviceBindingStatus As SilaDeviceBindingStatus = SilaDeviceBindingStatus.VerificationRequired

End Module
