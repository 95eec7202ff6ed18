' Brings up the locally stored activation and refreshes it against the activation service, all
' from process-wide globals and module fields. Local initialization runs under LocalLicenseLock:
' it loads the store, checks the identity fields and device binding, honours a persisted
' authoritative stop, then evaluates the license. An online refresh holds the activation store
' lock and then RefreshLock. It queries the modern service first and may fall back to a legacy
' server row, re-checking the queried identity so that responses for a replaced identity are
' dropped. Core refresh outcomes pass through SetLastResult, and the stop checks compare callers'
' results against LastRefreshResult.
Imports System.Diagnostics
Imports TelvaBex.JsonActivationHelper

Partial Public Module SilaActivationRuntime

    ''' <summary>
    ''' Checks run in a fixed order: load, identity completeness, device binding, persisted stop,
    ''' local evaluation. The first failing check decides the returned status, and only Ready
    ''' carries an empty message.
    ''' </summary>
    Private Function EnsureLocalLicenseInitializedCore(forceReload As Boolean) As SilaLocalLicenseInitializationResult
        SyncLock LocalLicenseLock
            ' A forced reload clears the flag so the next line reads the store again; without it,
            ' the later checks run on globals that are already loaded.
            If forceReload Then _isLocalLicenseInitialized = False
            ' Because of AndAlso, LoadLocalLicense runs only while the module is not marked
            ' initialized.
            If Not _isLocalLicenseInitialized AndAlso Not LoadLocalLicense(True) Then
                ' A recorded load failure means stored data exists but could not be read;
                ' otherwise nothing usable was found and activation is required.
                Dim status = If(_lastLocalLicenseLoadFailed, SilaLocalLicenseInitializationStatus.LocalDataUnreadable, SilaLocalLicenseInitializationStatus.ActivationRequired)
                Return SilaLocalLicenseInitializationResult.FromStatus(status, If(status = SilaLocalLicenseInitializationStatus.LocalDataUnreadable, "تعذر قراءة بيانات التفعيل على هذا الجهاز. أعد تشغيل البرنامج، وإن تكرر فتواصل مع سيلا.", "هذا الجهاز غير مفعّل. أدخل كود التفعيل للمتابعة."))
            End If
            ' Any blank key code, machine serial or activation type counts as incomplete. Clearing
            ' the flag makes the next call reload instead of trusting these globals.
            If String.IsNullOrWhiteSpace(GlobalVariables.ActivationKeyCode) OrElse String.IsNullOrWhiteSpace(GlobalVariables.MachineSerial) OrElse String.IsNullOrWhiteSpace(GlobalVariables.ActivateionType) Then
                _isLocalLicenseInitialized = False
                Return SilaLocalLicenseInitializationResult.FromStatus(SilaLocalLicenseInitializationStatus.ActivationRequired, "بيانات التفعيل على هذا الجهاز غير مكتملة. أدخل كود التفعيل للمتابعة.")
            End If
            ' The binding result is kept in a field because EvaluateLocalLicenseLegacy reads it,
            ' so it must be set before EvaluateLocalLicense runs below.
            _localDeviceBindingStatus = VelratoDeviceBindingPolicy.Evaluate(GlobalVariables.MachineSerial, GetCurrentDeviceFingerprint(), _localMachineProtected)
            If _localDeviceBindingStatus <> SilaDeviceBindingStatus.Matched Then
                ' Both the stored serial and the current fingerprint are logged only through
                ' DiagnosticHash, never as raw values.
                VelratoActivationLog.Note("Standalone", "Initialize", "DEVICE_MISMATCH", "oldHash=" & DiagnosticHash(GlobalVariables.MachineSerial) & " newHash=" & DiagnosticHash(GetCurrentDeviceFingerprint()))
                CaptureActivationDiagnostic("DEVICE_MISMATCH")
                GlobalVariables.licFlag = False
                ' Mismatch maps to DeviceMismatch and Unavailable to DeviceUnavailable; any other
                ' non-Matched value maps to OnlineCheckRequired. Only DeviceMismatch gets the
                ' other-device message, and both remaining statuses get the internet-required
                ' message.
                Dim status = If(_localDeviceBindingStatus = SilaDeviceBindingStatus.Mismatch, SilaLocalLicenseInitializationStatus.DeviceMismatch, If(_localDeviceBindingStatus = SilaDeviceBindingStatus.Unavailable, SilaLocalLicenseInitializationStatus.DeviceUnavailable, SilaLocalLicenseInitializationStatus.OnlineCheckRequired))
                Return SilaLocalLicenseInitializationResult.FromStatus(status, If(status = SilaLocalLicenseInitializationStatus.DeviceMismatch, "بيانات التفعيل المحفوظة تخص جهازًا آخر. أدخل كود التفعيل لتفعيل هذا الجهاز.", "يلزم الاتصال بالإنترنت للتحقق من هذا الجهاز."))
            End If
            ' A stored stop wins over any local evaluation. It is reported from the persisted
            ' code, scope and decision time, without calling ApplyEffectiveLocalAuthorityState.
            If HasPersistedAuthoritativeStop() Then
                VelratoActivationLog.Append("Standalone", "Startup", _localAuthorityResultCode, 0, Nothing)
                Return SilaLocalLicenseInitializationResult.FromStatus(SilaLocalLicenseInitializationStatus.AuthoritativeStop, BuildAuthoritativeStopMessage(_localAuthorityResultCode, _localAuthorityStopScope, _localAuthorityDecisionUtc))
            End If
            ' Applied before EvaluateLocalLicense so the evaluation sees the effective authority
            ' state.
            ApplyEffectiveLocalAuthorityState()
            Dim localDecision As LicenseRuntimeDecision = EvaluateLocalLicense(Nothing)
            If Not localDecision.IsAllowed Then
                ' Only the reason and the license source are traced; the user sees the message
                ' built from the decision.
                Trace.WriteLine("Local license data was not recognized. Reason=" & localDecision.Reason.ToString() & "; Source=" & _localLicenseSource)
                Return SilaLocalLicenseInitializationResult.FromStatus(SilaLocalLicenseInitializationStatus.InvalidOrExpired, GetLocalLicenseDecisionMessage(localDecision))
            End If
            ' The trace records type, modern flag, source, authority fields and the entitlement
            ' count taken from ActivationModule.
            Trace.WriteLine("Local license ready. Type=" & GlobalVariables.ActivateionType & "; Modern=" & GlobalVariables.IsModernLicense.ToString() & "; Source=" & _localLicenseSource & "; Authority=" & _localAuthorityDecision & "; Result=" & _localAuthorityResultCode & "; Entitlements=" & CountActivationPermissions(GlobalVariables.ActivationModule).ToString())
            Return SilaLocalLicenseInitializationResult.FromStatus(SilaLocalLicenseInitializationStatus.Ready, "")
        End SyncLock
    End Function

    ''' <summary>
    ''' Runs the core refresh inside the activation store lock, so the store lock is taken before
    ''' RefreshLock. An exception escaping either becomes an Error result that is not passed through
    ''' SetLastResult, so LastRefreshResult keeps its previous value.
    ''' </summary>
    Private Function TryRefreshLicenseOnlineLegacy(mode As SilaLicenseRefreshMode, Optional serverTimeoutSeconds As Integer = 8) As SilaLicenseRefreshResult
        Try
            Return JsonActivationHelper.WithActivationStoreLock(Of SilaLicenseRefreshResult)(Function() TryRefreshLicenseOnlineCore(mode, serverTimeoutSeconds))
        Catch ex As Exception
            Return SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Error, "تعذر التحقق من التفعيل حاليًا. أعد المحاولة لاحقًا؛ التفعيل محفوظ.", False, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Tries the modern service first. Only an active or stop answer from it is final; otherwise
    ''' VelratoActivationFallbackPolicy decides whether the legacy row query may run. Results leave
    ''' through SetLastResult, apart from a throw from SetLastResult itself.
    ''' </summary>
    Private Function TryRefreshLicenseOnlineCore(mode As SilaLicenseRefreshMode, serverTimeoutSeconds As Integer) As SilaLicenseRefreshResult
        Dim licenseFlag As Boolean
        SyncLock RefreshLock
            Try
                ' The query always uses the identity freshly read from the store rather than
                ' whatever is in memory.
                If Not LoadLocalLicense(True) Then
                    Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Inconclusive, "تعذر قراءة بيانات التفعيل على هذا الجهاز. أعد تشغيل البرنامج ثم أعد المحاولة.", False, Nothing))
                End If
                ' Identity and previous terms are captured before any Save call below overwrites
                ' the globals, so change detection compares before and after.
                Dim applicationCode = Convert.ToString(My.Settings.ApplicationName_).Trim()
                Dim activationCode = If(GlobalVariables.ActivationKeyCode, String.Empty).Trim()
                Dim fingerprint = GetCurrentDeviceFingerprint()
                Dim ownerName = If(GlobalVariables.ActivationKeyOwner, String.Empty)
                Dim previousType = GlobalVariables.ActivateionType
                Dim previousExpireDate As Date = GlobalVariables.ActivationExpireDate
                ' Passes True as the protection argument, unlike initialization, which passes the
                ' stored _localMachineProtected value.
                If String.IsNullOrWhiteSpace(fingerprint) OrElse VelratoDeviceBindingPolicy.Evaluate(GlobalVariables.MachineSerial, fingerprint, True) <> SilaDeviceBindingStatus.Matched Then
                    Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Inconclusive, "بيانات التفعيل المحفوظة تخص جهازًا آخر. أدخل كود التفعيل لتفعيل هذا الجهاز.", False, SilaLicenseAuthorityPolicy.Classify("LOCAL_DEVICE_UNVERIFIED", "INCONCLUSIVE", Nothing, Nothing)))
                End If
                If String.IsNullOrWhiteSpace(applicationCode) OrElse String.IsNullOrWhiteSpace(activationCode) OrElse String.IsNullOrWhiteSpace(fingerprint) Then
                    Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Inconclusive, "بيانات التفعيل على هذا الجهاز غير مكتملة. أدخل كود التفعيل للمتابعة.", False, SilaLicenseAuthorityPolicy.Classify("LOCAL_IDENTITY_MISSING", "INCONCLUSIVE", Nothing, Nothing)))
                End If
                ' Connectivity is checked before the service is built, and both offline results
                ' tell the user the activation is kept.
                If Not HasInternet() Then
                    Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.NoInternet, "لا يوجد اتصال بالإنترنت. تحقق من الاتصال ثم أعد المحاولة؛ التفعيل محفوظ.", False, SilaLicenseAuthorityPolicy.Unavailable("NO_INTERNET")))
                End If
                If Not CanOpenActivationServer(serverTimeoutSeconds) Then
                    Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.ServerUnavailable, "تعذر الاتصال بخدمة التفعيل حاليًا. أعد المحاولة لاحقًا؛ التفعيل محفوظ.", False, SilaLicenseAuthorityPolicy.Unavailable("SERVER_UNAVAILABLE")))
                End If
                Dim serverState As VelratoClientLicenseState = Nothing
                Dim service As New VelratoModernActivationService(GetActivationConnectionString(serverTimeoutSeconds), serverTimeoutSeconds)
                ' serverState is passed to receive the server's license state; refreshed alone is
                ' not treated as enough to use it.
                Dim refreshed = service.TryRefresh(applicationCode, activationCode, fingerprint, TelvaBexModule.TelvaBexVersion, serverState)
                If refreshed AndAlso serverState IsNot Nothing Then
                    ' After the network round trip, a change in any queried identity part (for
                    ' example a new key code saved meanwhile) means the response belongs to an
                    ' older identity and is discarded.
                    If Not IsRefreshIdentityCurrent(applicationCode, activationCode, fingerprint) Then
                        Return SetLastResult(CreateStaleRefreshResult())
                    End If
                    Dim serverDecision As VelratoLicenseAuthorityDecision = serverState.AuthorityDecision
                    TraceAuthorityDecision("MODERN_SERVER", serverDecision)
                    ' State is saved only when the decision is Active and the state is successful.
                    ' Modules are compared after normalization with ordinal comparison, and terms
                    ' are compared between the captured previous values and the globals as they
                    ' are after the save.
                    If serverDecision.Kind = SilaLicenseAuthorityKind.Active AndAlso serverState.IsSuccessful Then
                        Dim previousModules = NormalizeActivationModule(GlobalVariables.ActivationModule)
                        SaveModernLicenseState(serverState, activationCode, ownerName, fingerprint, False)
                        Dim modulesChanged = Not String.Equals(NormalizeActivationModule(serverState.EntitlementsPipe), previousModules, StringComparison.Ordinal)
                        Dim termsChanged = LicenseRuntimePolicy.HaveLicenseTermsChanged(previousType, previousExpireDate, GlobalVariables.ActivateionType, GlobalVariables.ActivationExpireDate)
                        ' Success is returned when either modules or terms changed, but the
                        ' modules-changed argument reports module changes only.
                        Return SetLastResult(SilaLicenseRefreshResult.FromStatus(If(modulesChanged OrElse termsChanged, SilaLicenseRefreshStatus.Success, SilaLicenseRefreshStatus.Unchanged), If(modulesChanged OrElse termsChanged, "تم تحديث بيانات الاشتراك.", "لا يوجد تحديث جديد؛ التفعيل الحالي ساري."), modulesChanged, serverDecision))
                    End If
                    If serverDecision.Kind = SilaLicenseAuthorityKind.AuthoritativeStop Then
                        ' The stop is persisted before being logged and returned, so a later
                        ' HasPersistedAuthoritativeStop check sees it.
                        SaveAuthoritativeStopState(serverState, serverDecision)
                        VelratoActivationLog.Append("Standalone", "Refresh", serverDecision.ResultCode, 0, Nothing)
                        Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.InvalidLicenseConfirmed, BuildAuthoritativeStopMessage(serverDecision.ResultCode, serverDecision.StopScope.ToString(), serverDecision.ConfirmedAtUtc), False, serverDecision))
                    End If
                    ' This handles a modern answer that is neither active nor a stop. The result
                    ' carries the server's result code through WithSupportCode.
                    If Not VelratoActivationFallbackPolicy.CanUseLegacy(refreshed, serverState, GlobalVariables.IsModernLicense) Then
                        Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Inconclusive, WithSupportCode("لم يكتمل التحقق من التفعيل. أعد المحاولة لاحقًا؛ التفعيل محفوظ.", serverState.ResultCode), False, serverDecision))
                    End If
                End If
                ' Repeats the policy for the case where the refresh failed or returned no state,
                ' this time without a support code or decision.
                If Not VelratoActivationFallbackPolicy.CanUseLegacy(refreshed, serverState, GlobalVariables.IsModernLicense) Then
                    Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Inconclusive, "لم يكتمل التحقق من التفعيل. أعد المحاولة لاحقًا؛ التفعيل محفوظ.", False, Nothing))
                End If
                ' The identity is checked both before and after the legacy row query, because that
                ' query is another round trip during which the identity can change.
                If Not IsRefreshIdentityCurrent(applicationCode, activationCode, fingerprint) Then
                    Return SetLastResult(CreateStaleRefreshResult())
                End If
                Dim row As DataRow = LoadServerLicenseRow(activationCode, fingerprint, applicationCode, True)
                If Not IsRefreshIdentityCurrent(applicationCode, activationCode, fingerprint) Then
                    Return SetLastResult(CreateStaleRefreshResult())
                End If
                ' A missing row leaves the stored activation untouched and reports Inconclusive.
                If row Is Nothing Then
                    Dim missingRowDecision = SilaLicenseAuthorityPolicy.Classify("LEGACY_ROW_MISSING", "INCONCLUSIVE", Nothing, Nothing)
                    TraceAuthorityDecision("LEGACY_SERVER", missingRowDecision)
                    Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Inconclusive, "لم يُعثر على سجل هذا الكود. أعد المحاولة لاحقًا؛ التفعيل محفوظ.", False, missingRowDecision))
                End If
                ' LIC_FLG must parse as a Boolean; an unparsable value is Inconclusive rather than
                ' being treated as disabled.
                If Not TryReadBoolean(row("LIC_FLG"), licenseFlag) Then
                    Dim invalidFlagDecision = SilaLicenseAuthorityPolicy.Classify("LEGACY_FLAG_INVALID", "INCONCLUSIVE", Nothing, Nothing)
                    TraceAuthorityDecision("LEGACY_SERVER", invalidFlagDecision)
                    Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Inconclusive, "لم يكتمل التحقق من التفعيل. أعد المحاولة لاحقًا؛ التفعيل محفوظ.", False, invalidFlagDecision))
                End If
                Dim serverModules = NormalizeActivationModule(row("ActivationModule"))
                ' CDate throws on a DBNull or non-date value, so the general handler below turns
                ' such a row into an Error result.
                Dim serverDecisionUtc As Date = NormalizeUtc(CDate(row("DecisionUtc")))
                Dim localModules = NormalizeActivationModule(GlobalVariables.ActivationModule)
                ' A false flag is the only legacy outcome that persists a License-scoped stop,
                ' stamped with the row's decision time.
                If Not licenseFlag Then
                    Dim disabledDecision As New VelratoLicenseAuthorityDecision With {.Kind = SilaLicenseAuthorityKind.AuthoritativeStop, .ResultCode = "LEGACY_DISABLED", .StopScope = SilaLicenseStopScope.License, .ConfirmedAtUtc = serverDecisionUtc}
                    SaveConfirmedLicenseState(False, serverModules, disabledDecision)
                    TraceAuthorityDecision("LEGACY_SERVER", disabledDecision)
                    VelratoActivationLog.Append("Standalone", "Refresh", "LEGACY_DISABLED", 0, Nothing)
                    Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.InvalidLicenseConfirmed, BuildAuthoritativeStopMessage(disabledDecision.ResultCode, disabledDecision.StopScope.ToString(), disabledDecision.ConfirmedAtUtc), False, disabledDecision))
                End If
                Dim legacyModulesChanged = Not String.Equals(serverModules, localModules, StringComparison.Ordinal)
                ' When no recoverable terms can be read, nothing is saved, and activeDecision,
                ' though already built, is not reported.
                Dim legacyTerms As VelratoLegacyLicenseTerms = ReadRecoverableLegacyTerms(row, activationCode, fingerprint, applicationCode)
                Dim activeDecision = SilaLicenseAuthorityPolicy.Classify("OK", "ACTIVE", "NONE", serverDecisionUtc)
                If legacyTerms Is Nothing Then
                    Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Inconclusive, "بيانات الكود غير مكتملة على الخدمة. تواصل مع سيلا؛ التفعيل محفوظ.", False, Nothing))
                End If
                ' Saving before comparing terms lets HaveLicenseTermsChanged see the recovered
                ' type and expiry in the globals.
                SaveRecoveredLegacyActivation(row, legacyTerms, activationCode, fingerprint, applicationCode, False)
                TraceAuthorityDecision("LEGACY_SERVER", activeDecision)
                Dim legacyTermsChanged = LicenseRuntimePolicy.HaveLicenseTermsChanged(previousType, previousExpireDate, GlobalVariables.ActivateionType, GlobalVariables.ActivationExpireDate)
                If legacyModulesChanged OrElse legacyTermsChanged Then
                    Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Success, "تم تحديث بيانات الاشتراك.", legacyModulesChanged, activeDecision))
                End If
                Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Unchanged, "لا يوجد تحديث جديد؛ التفعيل الحالي ساري.", False, activeDecision))
            Catch staleEx As SilaActivationStaleAuthoritySnapshotException
                ' Reloading restores the newer persisted authority before the result is built from
                ' the module fields.
                LoadLocalLicense(True)
                Trace.WriteLine("Reloaded a newer persisted activation authority after rejecting a stale server snapshot.")
                Return SetLastResult(CreatePersistedAuthorityResultAfterStaleSnapshot())
            Catch ex As Exception
                ' The store is reloaded so the globals match it again before the Error result is
                ' recorded.
                LoadLocalLicense(True)
                Trace.WriteLine("License refresh unavailable. ErrorType=" & ex.GetType().Name)
                Return SetLastResult(SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Error, "تعذر إكمال التحقق من التفعيل. أعد المحاولة لاحقًا؛ التفعيل محفوظ.", False, SilaLicenseAuthorityPolicy.Unavailable(ex.GetType().Name)))
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Builds a result from module fields only. A persisted stop always yields
    ''' InvalidLicenseConfirmed. An active result needs licFlag set, the "ACTIVE" decision and a
    ''' decision time that is present and not MinValue. Anything else is Inconclusive and carries
    ''' the classified decision.
    ''' </summary>
    Private Function CreatePersistedAuthorityResultAfterStaleSnapshot() As SilaLicenseRefreshResult
        Dim decisionUtc = _localAuthorityDecisionUtc
        Dim decision = SilaLicenseAuthorityPolicy.Classify(_localAuthorityResultCode, _localAuthorityDecision, _localAuthorityStopScope, decisionUtc)
        If HasPersistedAuthoritativeStop() Then
            If decision.Kind <> SilaLicenseAuthorityKind.AuthoritativeStop Then
                ' When the classifier did not yield a stop, one is built by hand: scope "DEVICE"
                ' (any case) maps to Device and every other value maps to License.
                decision = New VelratoLicenseAuthorityDecision With {.Kind = SilaLicenseAuthorityKind.AuthoritativeStop, .ResultCode = _localAuthorityResultCode, .StopScope = If(String.Equals(_localAuthorityStopScope, "DEVICE", StringComparison.OrdinalIgnoreCase), SilaLicenseStopScope.Device, SilaLicenseStopScope.License), .ConfirmedAtUtc = decisionUtc}
            End If
            Return SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.InvalidLicenseConfirmed, BuildAuthoritativeStopMessage(decision.ResultCode, decision.StopScope.ToString(), decision.ConfirmedAtUtc), False, decision)
        End If
        If GlobalVariables.licFlag AndAlso String.Equals(_localAuthorityDecision, "ACTIVE", StringComparison.OrdinalIgnoreCase) AndAlso decisionUtc.HasValue AndAlso decisionUtc.Value <> Date.MinValue Then
            decision = New VelratoLicenseAuthorityDecision With {.Kind = SilaLicenseAuthorityKind.Active, .ResultCode = _localAuthorityResultCode, .StopScope = SilaLicenseStopScope.None, .ConfirmedAtUtc = decisionUtc}
            Return SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Unchanged, "لا يوجد تحديث جديد؛ التفعيل الحالي ساري.", False, decision)
        End If
        Return SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Inconclusive, "لم يكتمل التحقق من التفعيل. أعد المحاولة؛ التفعيل محفوظ.", False, decision)
    End Function

    ''' <summary>
    ''' The argument is checked before the lock is taken. The Boolean return only satisfies the
    ''' generic WithActivationStoreLock signature.
    ''' </summary>
    Private Sub ExecuteActivationReplacementTransactionLegacy(operation As Action)
        If operation Is Nothing Then Throw New ArgumentNullException("operation")
        JsonActivationHelper.WithActivationStoreLock(Of Boolean)(Function()
                                                                      operation()
                                                                      Return True
                                                                  End Function)
    End Sub

    ''' <summary>
    ''' Every part must match the queried values, ignoring case: current fingerprint, trimmed
    ''' application name, trimmed key code, and trimmed machine serial against the queried
    ''' fingerprint. For example, if the serial changed from A to B during the query while the
    ''' fingerprint stayed A, the result is False.
    ''' </summary>
    Private Function IsRefreshIdentityCurrent(queriedApplicationCode As String, queriedActivationCode As String, queriedDeviceFingerprint As String) As Boolean
        Dim currentFingerprint = GetCurrentDeviceFingerprint()
        If Not String.IsNullOrWhiteSpace(currentFingerprint) AndAlso String.Equals(currentFingerprint, queriedDeviceFingerprint, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(Convert.ToString(My.Settings.ApplicationName_).Trim(), queriedApplicationCode, StringComparison.OrdinalIgnoreCase) Then
            If String.Equals(If(GlobalVariables.ActivationKeyCode, String.Empty).Trim(), queriedActivationCode, StringComparison.OrdinalIgnoreCase) Then
                Return String.Equals(If(GlobalVariables.MachineSerial, String.Empty).Trim(), queriedDeviceFingerprint, StringComparison.OrdinalIgnoreCase)
            End If
        End If
        Return False
    End Function

    Private Function CreateStaleRefreshResult() As SilaLicenseRefreshResult
        Trace.WriteLine("Discarded activation refresh response because its queried identity is no longer current.")
        Return SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Inconclusive, "تغيرت بيانات التفعيل أثناء التحقق. أعد المحاولة؛ التفعيل محفوظ.", False, SilaLicenseAuthorityPolicy.Classify("STALE_REFRESH_IDENTITY", "INCONCLUSIVE", Nothing, Nothing))
    End Function

    Public Function ShouldStopApplication(result As SilaLicenseRefreshResult) As Boolean
        ' A result tied to license work that is no longer current never stops the application,
        ' even when it carries a stop.
        If result IsNot Nothing AndAlso result.LicenseWork IsNot Nothing AndAlso Not IsLicenseWorkCurrent(result.LicenseWork) Then Return False
        Return result IsNot Nothing AndAlso result.AuthorityKind = SilaLicenseAuthorityKind.AuthoritativeStop
    End Function

    ''' <summary>Returns True only while candidate is the latest authoritative stop result.</summary>
    Public Function IsCurrentAuthoritativeStop(candidate As SilaLicenseRefreshResult) As Boolean
        ' Tied results must be the very object last recorded as well as current. Untied results
        ' match the latest recorded stop by code (any case), scope and decision time, so an equal
        ' but separate instance still counts.
        If Not ShouldStopApplication(candidate) Then Return False
        If candidate.LicenseWork IsNot Nothing Then
            Return ReferenceEquals(candidate, LastRefreshResult) AndAlso IsLicenseWorkCurrent(candidate.LicenseWork)
        End If
        SyncLock RefreshLock
            Dim latest = LastRefreshResult
            If Not ShouldStopApplication(latest) Then Return False
            If Not String.Equals(latest.ResultCode, candidate.ResultCode, StringComparison.OrdinalIgnoreCase) OrElse latest.StopScope <> candidate.StopScope Then Return False
            ' Two missing decision times count as equal; only one missing means the results
            ' differ.
            If latest.AuthorityDecisionUtc.HasValue <> candidate.AuthorityDecisionUtc.HasValue Then Return False
            If latest.AuthorityDecisionUtc.HasValue AndAlso latest.AuthorityDecisionUtc.Value <> candidate.AuthorityDecisionUtc.Value Then Return False
            Return True
        End SyncLock
    End Function

    ''' <summary>
    ''' The clock defaults to EffectiveLicenseUtc. A device mismatch or persisted stop asks for an
    ''' online check. Legacy trial and subscription types go through LicenseRuntimePolicy, other
    ''' legacy types are allowed, and modern licenses evaluate the state built from the globals.
    ''' </summary>
    Private Function EvaluateLocalLicenseLegacy(Optional nowUtc As Date? = Nothing) As LicenseRuntimeDecision
        Dim nowValue As Date = If(nowUtc.HasValue, nowUtc.Value, EffectiveLicenseUtc())
        If _localDeviceBindingStatus <> SilaDeviceBindingStatus.Matched Then
            Return New LicenseRuntimeDecision(False, LicenseDecisionReason.OnlineCheckRequired, False, True)
        End If
        If HasPersistedAuthoritativeStop() Then
            Return New LicenseRuntimeDecision(False, LicenseDecisionReason.OnlineCheckRequired, False, True)
        End If
        ' The rollback check applies only to subscriptions: the current time must be earlier than
        ' _lastObservedUtc and outside the tolerated drift.
        If String.Equals(GlobalVariables.ActivateionType, "Subscription", StringComparison.OrdinalIgnoreCase) AndAlso nowValue < _lastObservedUtc AndAlso Not LicenseRuntimePolicy.IsToleratedClockDrift(nowValue, _lastObservedUtc) Then
            Return New LicenseRuntimeDecision(False, LicenseDecisionReason.ClockRollbackDetected, False, True)
        End If
        If Not GlobalVariables.IsModernLicense Then
            ' The type text is compared exactly as stored, apart from case.
            Dim isTrial = String.Equals(GlobalVariables.ActivateionType, "Trail Version", StringComparison.OrdinalIgnoreCase)
            Dim isSubscription = String.Equals(GlobalVariables.ActivateionType, "Subscription", StringComparison.OrdinalIgnoreCase)
            If isTrial OrElse isSubscription Then
                Dim expireUtc As Date? = Nothing
                ' An expiry at or below MinValue plus one day, such as an unset MinValue date,
                ' leaves expireUtc as Nothing instead of being converted.
                If GlobalVariables.ActivationExpireDate > Date.MinValue.AddDays(1) Then
                    expireUtc = GlobalVariables.ActivationExpireDate.ToUniversalTime()
                End If
                ' A MinValue activation date falls back to the current time, so evaluation starts
                ' from now. The last three arguments are passed unchanged to the policy.
                Return LicenseRuntimePolicy.Evaluate(If(isSubscription, LicenseKind.Subscription, LicenseKind.Trial), expireUtc, If(GlobalVariables.ActivationDateTime = Date.MinValue, nowValue, GlobalVariables.ActivationDateTime.ToUniversalTime()), nowValue, 7, 30, 40)
            End If
            Return New LicenseRuntimeDecision(True, LicenseDecisionReason.None, False, False)
        End If
        Return CreateModernStateFromGlobals().Evaluate(nowValue)
    End Function

End Module
