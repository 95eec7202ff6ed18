' Keeps the activation runtime's license state in step across three places: the JSON activation
' store, the compatibility table in DorteNex.StoreDataSet, and in-memory state (GlobalVariables
' plus module fields such as _localAuthorityDecision and _lastObservedUtc). Writers such as
' SaveCurrentLicenseSnapshot and PersistRecoveredUnprovenLicense save to the JSON store first and
' update memory afterwards. Loaders such as ApplyLocalLicenseRow and ApplyExtendedJsonLicenseState
' copy stored values back into globals. The clock fields are read and written under
' LicenseClockLock, and they give a license time anchored on a server timestamp or on a first
' machine reading. A locally disabled license is switched back on unless the persisted authority
' fields prove a server stop.
#Region "License authority startup"
Imports Newtonsoft.Json.Linq
Imports System.Net.Http
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports Newtonsoft.Json

Partial Public Module SilaActivationRuntime

    ''' <summary>
    ''' Persists the current globals together with an authority decision. Afterwards it updates
    ''' in-memory state, so if the JSON save throws, memory is left as it was. authority must not be
    ''' Nothing here, because its Kind is read before ApplyInMemoryAuthority's own null check runs.
    ''' </summary>
    Private Sub SaveCurrentLicenseSnapshot(confirmedLicFlag As Boolean, moduleText As String, authority As VelratoLicenseAuthorityDecision)
        ' A stop has to carry a real decision time. Without one it would be saved with a guessed
        ' time and could not later pass the time checks in HasPersistedAuthoritativeStop.
        If authority.Kind = SilaLicenseAuthorityKind.AuthoritativeStop AndAlso (Not authority.ConfirmedAtUtc.HasValue OrElse authority.ConfirmedAtUtc.Value = DateTime.MinValue) Then
            Throw New InvalidOperationException("An authoritative stop requires a confirmed server decision time.")
        End If

        ' Only AuthoritativeStop and any other kind are told apart in the store; an Inconclusive
        ' kind is saved as ACTIVE, although ApplyInMemoryAuthority records it as INCONCLUSIVE.
        Dim decision = If(authority.Kind = SilaLicenseAuthorityKind.AuthoritativeStop, "AUTHORITATIVE_STOP", "ACTIVE")
        Dim scope = authority.StopScope.ToString().ToUpperInvariant()
        ' The two-argument If unwraps the nullable: the confirmed time when present, otherwise the
        ' current machine UTC. For a stop, the check above guarantees the confirmed time is used.
        Dim nowUtc = If(authority.ConfirmedAtUtc, DateTime.UtcNow)
        ' Dates at or within one day of DateTime.MinValue count as "no expiry" and collapse to
        ' MinValue; the UTC expiry argument below then becomes Nothing.
        Dim expireDate = If(GlobalVariables.ActivationExpireDate > DateTime.MinValue.AddDays(1), GlobalVariables.ActivationExpireDate, DateTime.MinValue)

        ' MinValue means never verified, so the decision time stands in; a set value is normalised
        ' before saving.
        Dim verifiedUtc = If(GlobalVariables.LastLicenseVerifiedUtc = DateTime.MinValue, nowUtc, NormalizeUtc(GlobalVariables.LastLicenseVerifiedUtc))
        Dim serverUtc = If(GlobalVariables.LastLicenseServerUtc = DateTime.MinValue, nowUtc, NormalizeUtc(GlobalVariables.LastLicenseServerUtc))

        ' Arguments are positional. The activation date falls back to local Now, trail days are
        ' parsed from text, and the device count is clamped to at least 1. The two check times are
        ' the local form of nowUtc, and the later flag is true only for a confirmed Active
        ' decision.
        JsonActivationHelper.Save_Json_Activation_Info(
            GlobalVariables.ActivationKeyCode,
            GlobalVariables.MachineSerial,
            GlobalVariables.ActivationKeyOwner,
            GlobalVariables.ActivateionType,
            If(GlobalVariables.ActivationDateTime = DateTime.MinValue, Now, GlobalVariables.ActivationDateTime),
            ParseTrailDays(GlobalVariables.ActivationTrailDays),
            expireDate,
            confirmedLicFlag,
            nowUtc.ToLocalTime(),
            nowUtc.ToLocalTime(),
            NormalizeActivationModule(moduleText),
            GlobalVariables.IsModernLicense,
            GlobalVariables.ModernLicenseKind,
            GlobalVariables.ModernLicenseStatus,
            If(expireDate > DateTime.MinValue.AddDays(1), CType(expireDate.ToUniversalTime(), DateTime?), Nothing),
            verifiedUtc,
            serverUtc,
            Math.Max(1, GlobalVariables.MaximumLicensedDevices),
            GlobalVariables.LicenseEntitlementsVersion,
            GlobalVariables.LicenseExpiryWarningDays,
            GlobalVariables.LicenseOfflineWarningDays,
            GlobalVariables.LicenseOfflineBlockDays,
            decision,
            authority.ResultCode,
            scope,
            nowUtc,
            False,
            confirmedLicFlag AndAlso authority.Kind = SilaLicenseAuthorityKind.Active,
            Nothing,
            False,
            Nothing,
            False,
            False)

        ' Only a confirmed Active decision marks the machine protected and bound, and re-anchors
        ' the license clock on serverUtc; a stop leaves the clock running as it was.
        If confirmedLicFlag AndAlso authority.Kind = SilaLicenseAuthorityKind.Active Then
            _localMachineProtected = True
            _localDeviceBindingStatus = SilaDeviceBindingStatus.Matched
            SetVerifiedServerClock(serverUtc)
        End If
        ' Done after the save so that memory never shows a decision the store failed to record.
        ApplyInMemoryAuthority(authority)
        _localLicenseSource = "PROGRAMDATA"
    End Sub

    Private Sub ApplyInMemoryAuthority(authority As VelratoLicenseAuthorityDecision)
        If authority Is Nothing Then Return

        ' Any kind other than AuthoritativeStop or Active is recorded as INCONCLUSIVE.
        _localAuthorityDecision =
            If(authority.Kind = SilaLicenseAuthorityKind.AuthoritativeStop, "AUTHORITATIVE_STOP",
               If(authority.Kind = SilaLicenseAuthorityKind.Active, "ACTIVE", "INCONCLUSIVE"))
        ' A null result code becomes an empty string rather than UNKNOWN, unlike the defaults in
        ' ResetLocalAuthorityMetadata.
        _localAuthorityResultCode = (If(authority.ResultCode, String.Empty)).Trim().ToUpperInvariant()
        _localAuthorityStopScope = authority.StopScope.ToString().ToUpperInvariant()
        ' Copied as a nullable; no MinValue filtering is done here.
        _localAuthorityDecisionUtc = authority.ConfirmedAtUtc
    End Sub

    ''' <summary>
    ''' Anchors the license clock: later readings use this server time plus the stopwatch's elapsed
    ''' time instead of the machine clock. _lastObservedUtc is reset to the server time, so it can
    ''' move backwards when the server is earlier than the last recorded reading.
    ''' </summary>
    Private Sub SetVerifiedServerClock(serverUtc As DateTime)
        SyncLock LicenseClockLock
            _serverClockUtc = NormalizeUtc(serverUtc)
            _lastObservedUtc = _serverClockUtc
            _serverClock = Stopwatch.StartNew()
        End SyncLock
    End Sub


    ''' <summary>
    ''' Chooses the time source under the clock lock. With a server anchor it resolves against
    ''' server time plus elapsed time. Without one, non-subscription licenses use raw machine time.
    ''' Subscriptions start an offline anchor on the first call, and later calls resolve against
    ''' that anchor.
    ''' </summary>
    Private Function EffectiveLicenseUtcLegacy() As DateTime
        SyncLock LicenseClockLock
            Dim machineUtc = DateTime.UtcNow
            If _serverClock IsNot Nothing Then
                Return LicenseRuntimePolicy.ResolveUtc(machineUtc, _serverClockUtc, _serverClock.Elapsed, _lastObservedUtc)
            End If

            If Not String.Equals(GlobalVariables.ActivateionType, "Subscription", StringComparison.OrdinalIgnoreCase) Then
                Return machineUtc
            End If

            ' Lazy start inside the lock, so concurrent first calls create only one offline
            ' anchor; ClearLocalActivationMemory sets it back to Nothing to restart it.
            If _offlineClock Is Nothing Then
                _offlineClockUtc = machineUtc
                _offlineClock = Stopwatch.StartNew()
            End If

            Return LicenseRuntimePolicy.ResolveOfflineUtc(machineUtc, _offlineClockUtc, _offlineClock.Elapsed, _lastObservedUtc)
        End SyncLock
    End Function

    ''' <summary>
    ''' Saves a high-water mark of license time. It runs only for subscriptions bound to this
    ''' device, and only inside the activation store lock so the file write is serialised.
    ''' </summary>
    Private Sub RecordLicenseClockCheckpointLegacy()
        If Not String.Equals(GlobalVariables.ActivateionType, "Subscription", StringComparison.OrdinalIgnoreCase) Then Return
        If _localDeviceBindingStatus <> SilaDeviceBindingStatus.Matched Then Return

        JsonActivationHelper.WithActivationStoreLock(Function()
                                                         Dim observedUtc = EffectiveLicenseUtc()
                                                         ' The mark only moves forward. The store is written
                                                         ' before memory, so a failed write leaves
                                                         ' _lastObservedUtc unchanged and the same value is
                                                         ' tried again on the next call.
                                                         If observedUtc > _lastObservedUtc Then
                                                             JsonActivationHelper.RecordObservedUtc(GlobalVariables.ActivationKeyCode, observedUtc)
                                                             _lastObservedUtc = observedUtc
                                                         End If
                                                         Return True
                                                     End Function)
    End Sub

    ''' <summary>
    ''' Maps a runtime decision reason to a user message in Arabic. Expired, clock rollback and
    ''' missing expiration each get their own text; every other reason gets the general
    ''' online-verification text.
    ''' </summary>
    Public Function GetLocalLicenseDecisionMessage(decision As LicenseRuntimeDecision) As String
        Select Case decision.Reason
            Case LicenseDecisionReason.Expired
                Return "انتهى الاشتراك. بعد التجديد مع تاليون اتصل بالإنترنت ليصل التجديد بنفس الكود."
            Case LicenseDecisionReason.ClockRollbackDetected
                Return "تاريخ الجهاز غير صحيح. اضبط التاريخ والوقت أو اتصل بالإنترنت؛ التفعيل محفوظ."
            Case LicenseDecisionReason.MissingExpiration
                Return "بيانات مدة الاشتراك غير مكتملة. اتصل بالإنترنت ثم اضغط «تحديث الاشتراك»."
            Case Else
                Return "يلزم الاتصال بالإنترنت للتحقق من تفعيل هذا الجهاز."
        End Select
    End Function

    ''' <summary>
    ''' Returns every activation global to its empty default. The policy defaults (1 device; 7, 30
    ''' and 40 days) match the fallbacks in ApplyExtendedJsonLicenseState. It also drops the cached
    ''' permissions and every row of the compatibility table.
    ''' </summary>
    Private Sub ClearLocalActivationMemory()
        GlobalVariables.ActivationKeyCode = ""
        GlobalVariables.ActivationKeyOwner = ""
        GlobalVariables.MachineSerial = ""
        GlobalVariables.ActivateionType = ""
        GlobalVariables.ActivationModule = ""
        GlobalVariables.PermissionList = ""
        GlobalVariables.ActivationDateTime = DateTime.MinValue
        GlobalVariables.ActivationExpireDate = DateTime.MinValue
        GlobalVariables.ActivationTrailDays = ""
        GlobalVariables.ActivationRemainDays = ""
        GlobalVariables.IsModernLicense = False
        GlobalVariables.ModernLicenseKind = ""
        GlobalVariables.ModernLicenseStatus = ""
        GlobalVariables.LastLicenseVerifiedUtc = DateTime.MinValue
        GlobalVariables.LastLicenseServerUtc = DateTime.MinValue
        GlobalVariables.MaximumLicensedDevices = 1
        GlobalVariables.LicenseEntitlementsVersion = 0
        GlobalVariables.LicenseExpiryWarningDays = 7
        GlobalVariables.LicenseOfflineWarningDays = 30
        GlobalVariables.LicenseOfflineBlockDays = 40
        GlobalVariables.licFlag = False
        GlobalVariables.activeflg = False
        _localMachineProtected = False
        _localDeviceBindingStatus = SilaDeviceBindingStatus.VerificationRequired
        ' Clock fields are cleared under the same lock the clock readers use, so a reader never
        ' sees a stopwatch paired with a cleared anchor.
        SyncLock LicenseClockLock
            _lastObservedUtc = DateTime.MinValue
            _serverClock = Nothing
            _serverClockUtc = DateTime.MinValue
            _offlineClock = Nothing
            _offlineClockUtc = DateTime.MinValue
        End SyncLock
        _localLicenseSource = "NONE"
        _lastLocalLicenseLoadFailed = False
        _isLocalLicenseInitialized = False
        ResetLocalAuthorityMetadata()

        ' The last refresh result becomes a plain Unchanged status, so no earlier outcome is
        ' reported after the reset.
        LastRefreshResult = SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Unchanged, "", False, Nothing)
        GlobalVariables.ResetActivationPermissionCache()
        DorteNex.StoreDataSet.StoredaTable.Rows.Clear()
    End Sub

    ''' <summary>
    ''' I/O, access and security errors are reported as "pending" (True), so an unreadable reset
    ''' store counts as an unfinished cleanup; other exceptions still propagate.
    ''' </summary>
    Private ReadOnly Property IsActivationResetPendingLegacy As Boolean
        Get
            Try
                Return JsonActivationHelper.CreateResetStore().IsPending
            Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is Security.SecurityException
                Trace.TraceWarning("Activation cleanup status is unavailable: {0}", ex.GetType().Name)
                Return True
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Locks are taken in a fixed order: the activation store lock, then RefreshLock, then
    ''' LocalLicenseLock. Code that takes more than one of them should keep that order. The remote
    ''' suspension and the local clearing are both passed to the reset store, whose Execute result
    ''' is returned.
    ''' </summary>
    Private Function SuspendCodeAndClearLocalActivationLegacy() As Boolean
        Return JsonActivationHelper.WithActivationStoreLock(Function()
                                                                SyncLock RefreshLock
                                                                    SyncLock LocalLicenseLock
                                                                        Dim resetStore = JsonActivationHelper.CreateResetStore()

                                                                        Dim appName = ""
                                                                        Dim activationCode = ""
                                                                        Dim localDeviceFingerprint = ""
                                                                        Dim localDeviceIsStable = False
                                                                        ' Gathering identity is best effort: any failure
                                                                        ' leaves the blank defaults and the local cleanup
                                                                        ' still goes ahead.
                                                                        Try
                                                                            If LoadLocalLicenseCore(True, True) Then
                                                                                appName = Convert.ToString(My.Settings.ApplicationName_).Trim()
                                                                                activationCode = Convert.ToString(GlobalVariables.ActivationKeyCode).Trim()
                                                                                localDeviceFingerprint = GetCurrentDeviceFingerprint()
                                                                                ' The device counts as stable only if app name, code
                                                                                ' and fingerprint are all non-blank, the binding
                                                                                ' policy reports Matched, and the stored serial
                                                                                ' equals the fingerprint exactly under ordinal
                                                                                ' comparison.
                                                                                localDeviceIsStable =
                                                                                    Not String.IsNullOrWhiteSpace(appName) _
                                                                                    AndAlso Not String.IsNullOrWhiteSpace(activationCode) _
                                                                                    AndAlso Not String.IsNullOrWhiteSpace(localDeviceFingerprint) _
                                                                                    AndAlso VelratoDeviceBindingPolicy.Evaluate(
                                                                                        GlobalVariables.MachineSerial,
                                                                                        localDeviceFingerprint,
                                                                                        True) = SilaDeviceBindingStatus.Matched _
                                                                                    AndAlso String.Equals(
                                                                                        GlobalVariables.MachineSerial,
                                                                                        localDeviceFingerprint,
                                                                                        StringComparison.Ordinal)
                                                                            End If
                                                                        Catch ex As Exception
                                                                            Trace.TraceWarning("Activation identity unavailable for remote suspension; continuing local cleanup: {0}", ex.GetType().Name)
                                                                        End Try

                                                                        ' The left side of AndAlso runs first, so
                                                                        ' DeleteCurrentActivation is always called, even
                                                                        ' with blank identity. The function returns True
                                                                        ' only when that call succeeds and the device was
                                                                        ' also judged stable.
                                                                        Return resetStore.Execute(
                                                                            Function() RemoteLicenseText.DeleteCurrentActivation(appName, activationCode, localDeviceFingerprint) _
                                                                                AndAlso localDeviceIsStable,
                                                                            AddressOf ClearLocalActivationMemory)
                                                                    End SyncLock
                                                                End SyncLock
                                                            End Function)
    End Function


    ''' <summary>
    ''' Adds one row to the compatibility table from a JSON model; existing rows are kept, not
    ''' replaced. With repairMirror it also rewrites the compatibility store using the same values.
    ''' A Nothing model does nothing.
    ''' </summary>
    Private Sub RestoreLocalLicenseFromJson(actModel As LicenseJsonData, Optional repairMirror As Boolean = True)
        If actModel Is Nothing Then Exit Sub

        Dim dr = DorteNex.StoreDataSet.StoredaTable.NewRow()
        dr("System_ACTIVATION") = actModel.System_ACTIVATION
        dr("System_Serial") = actModel.System_Serial
        dr("System_onwer") = actModel.System_onwer
        dr("System_date") = actModel.System_date
        dr("lastonlinecheck") = actModel.lastonlinecheck
        dr("nextonlineckeck") = actModel.nextonlineckeck
        dr("lic_flg") = actModel.lic_flg
        dr("ActivationType") = actModel.ActivationType
        dr("System_Expiredate") = actModel.System_Expiredate
        dr("System_TrailDays") = actModel.System_TrailDays
        ' The module text is normalised here and again in the mirror write below, so the row and
        ' the store hold the same value.
        dr("ActivationModule") = NormalizeActivationModule(actModel.ActivationModule)
        DorteNex.StoreDataSet.StoredaTable.Rows.Add(dr)
        If repairMirror Then
            ' Errors from the mirror write are swallowed, so the row already added to the table
            ' stays even if the write fails.
            Try
                DorteNex.StoreDataSet.Save_Activation_Info(
                    actModel.System_ACTIVATION,
                    actModel.System_Serial,
                    actModel.System_onwer,
                    actModel.ActivationType,
                    CStr(actModel.System_date),
                    CStr(actModel.System_TrailDays),
                    CStr(actModel.System_Expiredate),
                    actModel.lic_flg,
                    CStr(actModel.lastonlinecheck),
                    CStr(actModel.nextonlineckeck),
                    NormalizeActivationModule(actModel.ActivationModule))
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies one compatibility row into the globals through the Safe* helpers. A missing
    ''' activation date becomes Now and a missing license flag becomes False.
    ''' </summary>
    Private Sub ApplyLocalLicenseRow(dr As DataRow)
        GlobalVariables.ActivationKeyCode = SafeText(dr("System_ACTIVATION"))
        GlobalVariables.ActivationKeyOwner = SafeText(dr("System_onwer"))
        GlobalVariables.ActivateionType = SafeText(dr("ActivationType"))
        GlobalVariables.ActivationDateTime = SafeDate(dr("System_date"), Now)
        GlobalVariables.licFlag = SafeBoolean(dr("lic_flg"), False)
        GlobalVariables.ActivationModule = NormalizeActivationModule(dr("ActivationModule"))
        GlobalVariables.MachineSerial = SafeText(dr("System_Serial"))
        ' Only "Trail Version" and "Subscription" (any letter case) read an expiry date and trail
        ' days. Every other type is treated as non-expiring, with MinValue expiry and "0" days.
        ' ActivationRemainDays is set only on that branch.
        If String.Equals(GlobalVariables.ActivateionType, "Trail Version", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(GlobalVariables.ActivateionType, "Subscription", StringComparison.OrdinalIgnoreCase) Then
            GlobalVariables.ActivationExpireDate = SafeDate(dr("System_Expiredate"), DateTime.MinValue)
            GlobalVariables.ActivationTrailDays = SafeText(dr("System_TrailDays"))
        Else
            GlobalVariables.ActivationExpireDate = DateTime.MinValue
            GlobalVariables.ActivationRemainDays = "0"
            GlobalVariables.ActivationTrailDays = "0"
        End If
        ' Cached permissions depend on the module and type just loaded, so they are rebuilt.
        GlobalVariables.ResetActivationPermissionCache()
    End Sub

    ''' <summary>
    ''' Overlays the JSON-only fields on top of the row state. Authority fields are read for every
    ''' model, while licensing details are applied only to modern licenses. When a non-modern model
    ''' is loaded, earlier ModernLicenseKind and ModernLicenseStatus values are left as they were.
    ''' </summary>
    Private Sub ApplyExtendedJsonLicenseState(model As LicenseJsonData)
        If model Is Nothing Then
            GlobalVariables.IsModernLicense = False
            ResetLocalAuthorityMetadata()
            Exit Sub
        End If

        _lastObservedUtc = model.LastObservedUtc
        ' Null stored fields become UNKNOWN, UNKNOWN and NONE, the same defaults
        ' ResetLocalAuthorityMetadata writes.
        _localAuthorityDecision = (If(model.AuthorityDecision, "UNKNOWN")).Trim().ToUpperInvariant()
        _localAuthorityResultCode = (If(model.AuthorityResultCode, "UNKNOWN")).Trim().ToUpperInvariant()
        _localAuthorityStopScope = (If(model.AuthorityStopScope, "NONE")).Trim().ToUpperInvariant()
        ' A MinValue decision time means none was recorded, so it becomes Nothing and
        ' HasPersistedAuthoritativeStop cannot treat it as proof.
        _localAuthorityDecisionUtc = If(model.AuthorityDecisionUtc <> DateTime.MinValue, CType(NormalizeUtc(model.AuthorityDecisionUtc), DateTime?), Nothing)
        GlobalVariables.IsModernLicense = model.IsModernLicense
        If GlobalVariables.IsModernLicense Then
            GlobalVariables.ModernLicenseKind = model.LicenseKind
            _billingStartsAtUtc = model.BillingStartsAtUtc
            _allowEarlyActivation = model.AllowEarlyActivation
            GlobalVariables.ModernLicenseStatus = model.LicenseStatus
            GlobalVariables.LastLicenseVerifiedUtc = NormalizeUtc(model.LastVerifiedUtc)
            GlobalVariables.LastLicenseServerUtc = NormalizeUtc(model.LastServerUtc)
            GlobalVariables.MaximumLicensedDevices = Math.Max(1, model.MaximumDevices)
            GlobalVariables.LicenseEntitlementsVersion = model.EntitlementsVersion
            ' Non-positive stored values fall back to defaults: for example an OfflineBlockDays of
            ' 0 gives 40, and 45 is kept as 45.
            GlobalVariables.LicenseExpiryWarningDays =
                If(model.ExpiryWarningDays > 0, model.ExpiryWarningDays, 7)
            GlobalVariables.LicenseOfflineWarningDays =
                If(model.OfflineWarningDays > 0, model.OfflineWarningDays, 30)
            GlobalVariables.LicenseOfflineBlockDays =
                If(model.OfflineBlockDays > 0, model.OfflineBlockDays, 40)
            ' When present, the JSON expiry replaces the date taken from the row, converted to
            ' local time; when absent, the row's date stays.
            If model.ValidUntilUtc.HasValue Then
                GlobalVariables.ActivationExpireDate =
                    NormalizeUtc(model.ValidUntilUtc.Value).ToLocalTime()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies a server-supplied modern state. Billing fields are copied when the state carries
    ''' them. Without them they are cleared, unless preserveBillingMetadata keeps the previous
    ''' values. Warning-day values are copied as given, with no positive-value fallback.
    ''' </summary>
    Private Sub ApplyModernGlobals(
        state As VelratoClientLicenseState,
        preserveBillingMetadata As Boolean)
        GlobalVariables.IsModernLicense = True
        If state.HasBillingMetadata Then
            _billingStartsAtUtc = state.BillingStartsAtUtc
            _allowEarlyActivation = state.AllowEarlyActivation
        ElseIf Not preserveBillingMetadata Then
            _billingStartsAtUtc = Nothing
            _allowEarlyActivation = False
        End If
        GlobalVariables.ModernLicenseKind = state.LicenseKindText
        GlobalVariables.ModernLicenseStatus = state.LicenseStatus
        GlobalVariables.LastLicenseVerifiedUtc = NormalizeUtc(state.LastVerifiedUtc)
        GlobalVariables.LastLicenseServerUtc = NormalizeUtc(state.LastServerUtc)
        GlobalVariables.MaximumLicensedDevices = Math.Max(1, state.MaximumDevices)
        GlobalVariables.LicenseEntitlementsVersion = state.EntitlementsVersion
        GlobalVariables.LicenseExpiryWarningDays = state.ExpiryWarningDays
        GlobalVariables.LicenseOfflineWarningDays = state.OfflineWarningDays
        GlobalVariables.LicenseOfflineBlockDays = state.OfflineBlockDays
    End Sub

    ''' <summary>
    ''' Proof of a stop counts only on a protected machine whose binding is Matched; otherwise
    ''' stored stop fields are ignored.
    ''' </summary>
    Private Function HasPersistedAuthoritativeStop() As Boolean
        If Not _localMachineProtected OrElse _localDeviceBindingStatus <> SilaDeviceBindingStatus.Matched Then
            Return False
        End If

        Dim authority = SilaLicenseAuthorityPolicy.Classify(
            _localAuthorityResultCode,
            _localAuthorityDecision,
            _localAuthorityStopScope,
            _localAuthorityDecisionUtc)
        If authority.Kind = SilaLicenseAuthorityKind.AuthoritativeStop Then
            Return True
        End If

        ' A second route for stored legacy disables: AUTHORITATIVE_STOP with LEGACY_DISABLED and
        ' LICENSE scope plus a real decision time counts as a stop even when Classify does not
        ' return AuthoritativeStop.
        Return String.Equals(_localAuthorityDecision, "AUTHORITATIVE_STOP", StringComparison.OrdinalIgnoreCase) _
            AndAlso String.Equals(_localAuthorityResultCode, "LEGACY_DISABLED", StringComparison.OrdinalIgnoreCase) _
            AndAlso String.Equals(_localAuthorityStopScope, "LICENSE", StringComparison.OrdinalIgnoreCase) _
            AndAlso _localAuthorityDecisionUtc.HasValue _
            AndAlso _localAuthorityDecisionUtc.Value <> DateTime.MinValue
    End Function

    ''' <summary>
    ''' Changes memory only: it logs the stored decision and result, then switches licFlag back on.
    ''' Saving that change is left to PersistRecoveredUnprovenLicense.
    ''' </summary>
    Private Sub RecoverUnprovenDisabledLicense()
        Trace.WriteLine(
            "Recovered a locally disabled license without authoritative stop evidence. " &
            "Source=" & _localLicenseSource &
            "; StoredDecision=" & _localAuthorityDecision &
            "; StoredResult=" & _localAuthorityResultCode)
        GlobalVariables.licFlag = True
    End Sub

    ''' <summary>
    ''' Returns True only when it actually turned a disabled flag back on. An already enabled flag,
    ''' or a proven stop, returns False and changes nothing.
    ''' </summary>
    Private Function ApplyEffectiveLocalAuthorityState() As Boolean
        If GlobalVariables.licFlag OrElse HasPersistedAuthoritativeStop() Then Return False

        RecoverUnprovenDisabledLicense()
        Return True
    End Function

    ''' <summary>
    ''' Clears billing metadata and sets the authority fields to the "nothing recorded" values that
    ''' HasPersistedAuthoritativeStop cannot mistake for a stop.
    ''' </summary>
    Private Sub ResetLocalAuthorityMetadata()
        _billingStartsAtUtc = Nothing
        _allowEarlyActivation = False
        _localAuthorityDecision = "UNKNOWN"
        _localAuthorityResultCode = "UNKNOWN"
        _localAuthorityStopScope = "NONE"
        _localAuthorityDecisionUtc = Nothing
    End Sub

    ''' <summary>
    ''' Saves a re-enabled license as INCONCLUSIVE with result LOCAL_RECOVERY, so the store no
    ''' longer holds an unproven disable. Failures are only logged; licFlag stays True in memory
    ''' either way.
    ''' </summary>
    Private Sub PersistRecoveredUnprovenLicense()
        Try
            Dim expireDate = If(GlobalVariables.ActivationExpireDate > DateTime.MinValue.AddDays(1),
                                GlobalVariables.ActivationExpireDate,
                                DateTime.MinValue)
            ' Keeps any stored decision time; only when none exists is the current machine time
            ' used.
            Dim decisionUtc = If(_localAuthorityDecisionUtc.HasValue,
                                 NormalizeUtc(_localAuthorityDecisionUtc.Value),
                                 DateTime.UtcNow)
            ' The check time falls back in order: the last verification, then the activation date
            ' in UTC, then the decision time.
            Dim verifiedUtc = If(GlobalVariables.LastLicenseVerifiedUtc <> DateTime.MinValue,
                                 NormalizeUtc(GlobalVariables.LastLicenseVerifiedUtc),
                                 If(GlobalVariables.ActivationDateTime <> DateTime.MinValue,
                                    GlobalVariables.ActivationDateTime.ToUniversalTime(),
                                    decisionUtc))

            JsonActivationHelper.Save_Json_Activation_Info(
                GlobalVariables.ActivationKeyCode,
                GlobalVariables.MachineSerial,
                GlobalVariables.ActivationKeyOwner,
                GlobalVariables.ActivateionType,
                If(GlobalVariables.ActivationDateTime = DateTime.MinValue, Now, GlobalVariables.ActivationDateTime),
                ParseTrailDays(GlobalVariables.ActivationTrailDays),
                expireDate,
                True,
                verifiedUtc.ToLocalTime(),
                verifiedUtc.ToLocalTime(),
                GlobalVariables.ActivationModule,
                GlobalVariables.IsModernLicense,
                GlobalVariables.ModernLicenseKind,
                GlobalVariables.ModernLicenseStatus,
                If(expireDate > DateTime.MinValue.AddDays(1), CType(expireDate.ToUniversalTime(), DateTime?), Nothing),
                GlobalVariables.LastLicenseVerifiedUtc,
                GlobalVariables.LastLicenseServerUtc,
                Math.Max(1, GlobalVariables.MaximumLicensedDevices),
                GlobalVariables.LicenseEntitlementsVersion,
                GlobalVariables.LicenseExpiryWarningDays,
                GlobalVariables.LicenseOfflineWarningDays,
                GlobalVariables.LicenseOfflineBlockDays,
                "INCONCLUSIVE",
                "LOCAL_RECOVERY",
                "NONE",
                decisionUtc,
                False,
                False,
                Nothing,
                False,
                Nothing,
                False,
                False)
            ' The in-memory authority fields are set only after the save succeeds, so they match
            ' what was written.
            _localAuthorityDecision = "INCONCLUSIVE"
            _localAuthorityResultCode = "LOCAL_RECOVERY"
            _localAuthorityStopScope = "NONE"
            _localAuthorityDecisionUtc = decisionUtc
            _localLicenseSource = "PROGRAMDATA_RECOVERED"
            ' The compatibility store is updated last; its failures are logged separately and do
            ' not undo the JSON save.
            TryRepairCompatibilityMirror()
        Catch ex As Exception
            Trace.WriteLine("Recovered activation could not be persisted yet. ErrorType=" & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the license flag in the compatibility store to true; any exception is logged by type
    ''' name only.
    ''' </summary>
    Private Sub TryRepairCompatibilityMirror()
        Try
            DorteNex.StoreDataSet.Update_LicenseStatus(True)
        Catch ex As Exception
            Trace.WriteLine("Recovered compatibility activation mirror was not updated. ErrorType=" & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Copies a license known only from the compatibility store into the JSON store as a non-modern
    ''' license. It does nothing unless key, serial and type are all non-blank.
    ''' </summary>
    Private Sub PersistCompatibilityLicenseAsModernPrimary()
        If String.IsNullOrWhiteSpace(GlobalVariables.ActivationKeyCode) OrElse
           String.IsNullOrWhiteSpace(GlobalVariables.MachineSerial) OrElse
           String.IsNullOrWhiteSpace(GlobalVariables.ActivateionType) Then
            Return
        End If

        Try
            Dim expireDate = If(GlobalVariables.ActivationExpireDate > DateTime.MinValue.AddDays(1), GlobalVariables.ActivationExpireDate, DateTime.MinValue)
            ' The timestamps come from the activation date rather than the current time; only a
            ' missing date falls back to machine UTC.
            Dim nowUtc = If(GlobalVariables.ActivationDateTime = DateTime.MinValue,
                            DateTime.UtcNow,
                            GlobalVariables.ActivationDateTime.ToUniversalTime())
            ' The default policy values used elsewhere are written here (1 device; 0 entitlements;
            ' 7, 30 and 40 days), with a MinValue server time and UNKNOWN/UNKNOWN/NONE authority
            ' fields.
            JsonActivationHelper.Save_Json_Activation_Info(
                GlobalVariables.ActivationKeyCode,
                GlobalVariables.MachineSerial,
                GlobalVariables.ActivationKeyOwner,
                GlobalVariables.ActivateionType,
                If(GlobalVariables.ActivationDateTime = DateTime.MinValue, Now, GlobalVariables.ActivationDateTime),
                ParseTrailDays(GlobalVariables.ActivationTrailDays),
                expireDate,
                GlobalVariables.licFlag,
                nowUtc.ToLocalTime(),
                nowUtc.ToLocalTime(),
                GlobalVariables.ActivationModule,
                False,
                "",
                "",
                Nothing,
                nowUtc,
                DateTime.MinValue,
                1,
                0,
                7,
                30,
                40,
                "UNKNOWN",
                "UNKNOWN",
                "NONE",
                nowUtc,
                False,
                False,
                Nothing,
                False,
                Nothing,
                False,
                False)
            ' The source is marked migrated only after a successful save; on failure it keeps its
            ' previous value and only the error type is logged.
            _localLicenseSource = "COMPATIBILITY_MIGRATED"
        Catch ex As Exception
            Trace.WriteLine("Compatibility license migration was deferred. ErrorType=" & ex.GetType().Name)
        End Try
    End Sub

End Module
#End Region
