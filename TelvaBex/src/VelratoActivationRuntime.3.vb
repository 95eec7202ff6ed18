' Turns licence outcomes into session state and user-facing messages, checks whether any
' activation is stored on disk, and loads the standalone licence from the JSON store or the
' compatibility file. Grouped cloud results go through PublishGroupedMemory, which fills the
' module's shared activation fields and LastRefreshResult. RepairThisDevice either repairs the
' standalone identity or runs a manual online refresh. It then re-checks under LicenseSession.Gate
' that the work is still current before SelfHealAfterActivation cleans up. The Legacy load and
' initialize entry points run their core logic inside
' JsonActivationHelper.WithActivationStoreLock, so the shared store table and flags are not
' changed by two loads at once.
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32

Partial Public Module SilaActivationRuntime

    ''' <summary>
    ''' Branches are tested in order and the first match sets the message. Only the final fallback
    ''' is marked transient, so a server-confirmed denial or a locally known block or expiry is
    ''' reported as a company status, not a connection problem.
    ''' </summary>
    Private Sub DescribeCloudDenial(company As SilaCloudCompany, result As SilaLocalLicenseInitializationResult)
        Dim denial = SilaCloudRuntime.LastRefreshFailure
        Dim trustedUtc = SilaCloudRuntime.TrustedCloudUtc
        result.Caption = "حالة الشركة"
        result.IsTransient = False
        ' A denial the cloud runtime confirms overrides the company's cached flags, and its server
        ' message is shown as is.
        If SilaCloudRuntime.IsConfirmedDenial(denial) Then
            result.Message = denial.Message
        ElseIf company IsNot Nothing AndAlso company.LicenseBlocked Then
            result.Message = "اشتراك هذه الشركة موقوف. تواصل مع alronor لإعادة تفعيله؛ بيانات شركتك محفوظة."
        ElseIf company IsNot Nothing AndAlso company.Lifecycle = "TrialActive" AndAlso
                company.TrialExpiresUtc.HasValue AndAlso trustedUtc < DateTime.MaxValue AndAlso
                trustedUtc >= company.TrialExpiresUtc.Value.ToUniversalTime() Then
            result.Message = "انتهت الفترة التجريبية لهذه الشركة. اضغط «التفعيل» وأدخل كود الاشتراك."
        ElseIf company IsNot Nothing AndAlso company.Lifecycle = "Paid" AndAlso
                company.LicenseKind = "Subscription" AndAlso company.LicenseExpiresUtc.HasValue AndAlso
                trustedUtc < DateTime.MaxValue AndAlso trustedUtc >= company.LicenseExpiresUtc.Value.ToUniversalTime() Then
            ' The end date is shown in local time in yyyy/MM/dd form, so a UTC expiry just after
            ' midnight can show the next local day.
            result.Message = "انتهى الاشتراك بتاريخ " & company.LicenseExpiresUtc.Value.ToLocalTime().ToString("yyyy/MM/dd") & ". بعد التجديد أعد فتح الشركة."
        Else
            result.Caption = "الاتصال بالخدمة"
            result.IsTransient = True
            result.Message = "تعذر الاتصال بخدمة alronor للتحقق من شركتك. تحقق من الإنترنت ثم أعد المحاولة؛ بيانات شركتك محفوظة."
        End If
        ' Only the transient flag and the failure's type name are traced, never its message.
        Trace.WriteLine("Cloud entitlement not ready. Transient=" & result.IsTransient.ToString() & "; Failure=" & If(denial Is Nothing, "None", denial.GetType().Name))
    End Sub

    Private Sub PublishGroupedMemory(work As SilaLicenseWork, result As VelratoGroupedStateResult)
        ' A transient failure does not wipe a lease that is already published and usable. Only
        ' LastRefreshResult is replaced with an Inconclusive result, and the activation fields
        ' from the earlier success stay in place.
        If Not result.Allowed AndAlso IsTransientEvaluationStatus(result.Status) AndAlso IsPublishedGroupedLeaseUsable(work) Then
            LastRefreshResult = New SilaLicenseRefreshResult() With {
                .Status = SilaLicenseRefreshStatus.Inconclusive,
                .Message = GroupedMessage(result),
                .ResultCode = result.Status,
                .AuthorityKind = SilaLicenseAuthorityKind.Inconclusive,
                .LicenseWork = work
            }
            Return
        End If

        ' In every other case memory is cleared first, so a denied or error result leaves the
        ' activation fields in their cleared state before the new work and result are stored.
        ClearLocalActivationMemory()
        _groupedWork = work
        _groupedResult = result
        If result.Allowed AndAlso result.DeviceLease IsNot Nothing Then
            Dim response = result.DeviceLease
            Dim terms = response.DeviceTerms
            ActivationKeyCode = work.Context.ActivationCode
            ActivationKeyOwner = terms.EffectiveDisplayName
            MachineSerial = work.Context.Paths.DeviceFingerprint
            ActivateionType = "Subscription"
            ModernLicenseKind = "Subscription"
            ModernLicenseStatus = "Active"
            IsModernLicense = True
            ' The module and the permission list both take the same entitlements value from the
            ' device terms.
            ActivationModule = terms.EntitlementsPipe
            PermissionList = terms.EntitlementsPipe
            ActivationDateTime = terms.StartsAtUtc.ToLocalTime()
            ActivationExpireDate = terms.ValidUntilUtc.ToLocalTime()
            LastLicenseVerifiedUtc = response.ServerUtc.Value
            LastLicenseServerUtc = response.ServerUtc.Value
            MaximumLicensedDevices = terms.MaxDevices
            LicenseEntitlementsVersion = terms.AgreementVersion
            ' The expiry warning is fixed at seven days, while both offline windows come from the
            ' server's terms.
            LicenseExpiryWarningDays = 7
            LicenseOfflineWarningDays = terms.OfflineWarningDays
            LicenseOfflineBlockDays = terms.OfflineBlockDays
            _localDeviceBindingStatus = SilaDeviceBindingStatus.Matched
            _isLocalLicenseInitialized = True
            licFlag = True
            activeflg = True
            ' Runs after PermissionList and the module fields are set, so the cache is rebuilt
            ' from the new values.
            ResetActivationPermissionCache()
        End If
        ' Classification example: an Ordinal, case-sensitive match means "DENIED_…" or
        ' "SERVER_BINDING_MISSING" gives Denied with ServerDenied authority. Any other disallowed
        ' status, such as a transient one with no usable lease, gives Error with Inconclusive
        ' authority.
        Dim denied = Not result.Allowed AndAlso
                     (result.Status.StartsWith("DENIED_", StringComparison.Ordinal) OrElse
                      result.Status = "SERVER_BINDING_MISSING")
        LastRefreshResult = New SilaLicenseRefreshResult() With {
            .Status = If(result.Allowed, SilaLicenseRefreshStatus.Healthy, If(denied, SilaLicenseRefreshStatus.Denied, SilaLicenseRefreshStatus.Error)),
            .Message = GroupedMessage(result),
            .ResultCode = result.Status,
            .AuthorityKind = If(result.Allowed, SilaLicenseAuthorityKind.Cloud, If(denied, SilaLicenseAuthorityKind.ServerDenied, SilaLicenseAuthorityKind.Inconclusive)),
            .LicenseWork = work
        }
    End Sub
    ''' <summary>
    ''' Only file and folder existence is checked, not content, so a present but corrupt file still
    ''' counts. The first location found returns True. Any exception is logged by type and the
    ''' answer falls back to False.
    ''' </summary>
    Public Function PeekStoredActivation() As Boolean
        Try
            ' The checks run in order: the JSON store, its ".lkg" copy, the legacy JSON path, then
            ' the compatibility DLL beside the executable.
            If IO.File.Exists(JsonActivationHelper.JsonActivationFilePath) OrElse
               IO.File.Exists(JsonActivationHelper.JsonActivationFilePath & ".lkg") OrElse
               IO.File.Exists(JsonActivationHelper.LegacyJsonActivationFilePath) OrElse
               IO.File.Exists(IO.Path.Combine(Application.StartupPath, "UserLic.dll")) Then
                Return True
            End If
            Dim groupedRoot = IO.Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData),
                "VelratoLic",
                "Grouped-v1")
            ' The grouped store counts if it has a current-key file, or if any company folder
            ' holds an authority.data file.
            If IO.File.Exists(IO.Path.Combine(groupedRoot, "current-key.dat")) Then Return True
            If IO.Directory.Exists(groupedRoot) Then
                For Each companyRoot In IO.Directory.EnumerateDirectories(groupedRoot)
                    ' Reparse points such as junctions or symbolic links are skipped, so a linked
                    ' folder cannot make a stored activation appear present.
                    If (IO.File.GetAttributes(companyRoot) And IO.FileAttributes.ReparsePoint) = 0 AndAlso
                       IO.File.Exists(IO.Path.Combine(companyRoot, "authority.data")) Then Return True
                Next
            End If
        Catch ex As Exception
            VelratoActivationLog.Note("Local", "Peek", "StateUnavailable", "error=" & ex.GetType().Name)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The counting is delegated to the resolver, pointed at the licence folder under the
    ''' machine-wide application data directory.
    ''' </summary>
    Public Function StoredActivationRootCount() As Integer
        Return VelratoGroupedRootResolver.StoredFolderCount(
            IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "VelratoLic"))
    End Function

    ''' <summary>
    ''' Returns the first eight hex characters of the SHA-256 hash of the UTF-8 text. Null is hashed
    ''' as empty text, and BitConverter gives uppercase letters.
    ''' </summary>
    Private Function DiagnosticHash(value As String) As String
        Using sha256 = System.Security.Cryptography.SHA256.Create()
            Return BitConverter.ToString(sha256.ComputeHash(Encoding.UTF8.GetBytes(If(value, "")))).Replace("-", "").Substring(0, 8)
        End Using
    End Function

    Private Sub CaptureActivationDiagnostic(reason As String)
        ' Only the listed reasons are captured and any other returns at once. The mixed-case and
        ' upper-case spellings are separate cases because the match is exact.
        Select Case reason
            Case "MissingBinding", "AmbiguousBinding", "StateUnavailable",
                 "STATE_UNAVAILABLE", "RESET_PENDING", "MISSING_SCOPE", "DEVICE_MISMATCH"
            Case Else
                Return
        End Select
        Try
            SyncLock ActivationDiagnosticTimes
                Dim last As DateTime
                ' Throttles each reason to one capture per hour. For example, a capture at 10:00
                ' blocks one at 10:30, but one at 11:00 passes because the gap is not under an
                ' hour. The dictionary is locked so concurrent callers see the same timestamp.
                If ActivationDiagnosticTimes.TryGetValue(reason, last) AndAlso DateTime.UtcNow - last < TimeSpan.FromHours(1) Then
                    Return
                End If
                ActivationDiagnosticTimes(reason) = DateTime.UtcNow
            End SyncLock
            ' Capture runs outside the lock on a synthetic exception named after the reason. Any
            ' failure in recording or capture is swallowed, so diagnostics never break activation.
            VelratoFailureDiagnostics.Capture(New InvalidOperationException(reason), "Activation." & reason, "", Nothing)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' With a storage override, only that store is cleaned and no install folders are searched.
    ''' Otherwise it gathers candidate install roots, clears stale markers under the store lock
    ''' using the repair start time, saves the current grouped root and logs the outcome. Any
    ''' exception returns False.
    ''' </summary>
    Private Function SelfHealAfterActivation(startedUtc As DateTime) As Boolean
        Try
            If Not String.IsNullOrEmpty(JsonActivationHelper.StorageRootOverride) Then
                Return JsonActivationHelper.WithActivationStoreLock(Function() JsonActivationHelper.CreateResetStore().ClearStaleMarkers(startedUtc))
            End If
            ' The set ignores case, so the same folder reached from the startup path, the registry
            ' and the Program Files scan is kept once.
            Dim candidateRoots As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {Application.StartupPath}
            For Each view In {RegistryView.Registry64, RegistryView.Registry32}
                Try
                    ' Each registry view has its own try block, so a missing or unreadable view
                    ' does not stop the other view being read.
                    Using localMachine = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, view)
                        Using key = localMachine.OpenSubKey("SOFTWARE\Velrato Technology\TelvaBex")
                            Dim installPath = If(key Is Nothing, String.Empty, Convert.ToString(key.GetValue("InstallPath")))
                            ' Only rooted install paths are accepted; blank or relative registry
                            ' values are ignored.
                            If Not String.IsNullOrWhiteSpace(installPath) AndAlso IO.Path.IsPathRooted(installPath) Then candidateRoots.Add(installPath)
                        End Using
                    End Using
                Catch
                End Try
            Next
            ' In a 32-bit process both special folders can resolve to the same directory; the set
            ' absorbs the duplicates this produces.
            For Each programRoot In New String() {Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles), Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)}
                If String.IsNullOrWhiteSpace(programRoot) OrElse Not IO.Directory.Exists(programRoot) Then Continue For
                Try
                    ' Only top-level folders whose names start with "Velrato" are scanned, and a
                    ' scan failure is logged rather than ending the repair.
                    For Each candidate In IO.Directory.EnumerateDirectories(programRoot, "Velrato*", IO.SearchOption.TopDirectoryOnly)
                        candidateRoots.Add(candidate)
                    Next
                Catch ex As Exception
                    VelratoActivationLog.Note("Local", "SelfHeal", "INSTALL_SCAN_UNAVAILABLE", "error=" & ex.GetType().Name)
                End Try
            Next
            Dim result = JsonActivationHelper.WithActivationStoreLock(
                Function() JsonActivationHelper.CreateResetStore().ClearStaleMarkers(startedUtc, candidateRoots))
            ' After the markers are cleared, the current context's paths are saved so later
            ' lookups resolve the same root. Work with no context is skipped.
            Dim work = CaptureLicenseWork()
            If work.Context IsNot Nothing Then VelratoGroupedRootResolver.SaveCurrent(work.Context.Paths)
            VelratoActivationLog.Note(If(work.Route = SilaLicenseRoute.Grouped, "Grouped", "Standalone"), "Activate",
                 If(result, "SELF_HEAL", "SELF_HEAL_PENDING"), Nothing)
            Return result
        Catch ex As Exception
            VelratoActivationLog.Note("Local", "SelfHeal", "SELF_HEAL_PENDING", "error=" & ex.GetType().Name)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Guards run in order before anything is changed: a remembered identity, missing or unrouted
    ''' work, stale work, then an unavailable device identity. Each returns early without starting a
    ''' refresh.
    ''' </summary>
    Public Function RepairThisDevice(work As SilaLicenseWork) As SilaLicenseRefreshResult
        If LicenseSession.UsingRememberedIdentity Then
            Return SilaLicenseRefreshResult.FromStatus(
                SilaLicenseRefreshStatus.Inconclusive,
                "التفعيل يحتاج الاتصال بالشركة. انتظر عودة الاتصال.", False, Nothing)
        End If
        If work Is Nothing OrElse work.Route = SilaLicenseRoute.None OrElse work.Route = SilaLicenseRoute.Unknown Then
            Return SilaLicenseRefreshResult.FromStatus(
                SilaLicenseRefreshStatus.Inconclusive,
                "اختر الشركة ثم اضغط «أصلح هذا الجهاز».", False, Nothing)
        End If
        If Not IsLicenseWorkCurrent(work) Then Return StaleGroupedRefresh()
        ' The start time is taken before the refresh, so self-healing can compare marker
        ' timestamps against the moment this repair began.
        Dim repairStartedUtc = DateTime.UtcNow
        If SilaDeviceIdentity.Current() Is Nothing Then
            Dim identityError = SilaLicenseRefreshResult.FromStatus(
                SilaLicenseRefreshStatus.Error,
                "تعذر حفظ هوية الجهاز. انسخ تقرير الدعم وأرسله إلى alronor.", False, Nothing)
            identityError.LicenseWork = work
            Return identityError
        End If
        ' The Legacy route repairs locally. Other routes run a manual online refresh for this
        ' work.
        Dim result = If(work.Route = SilaLicenseRoute.Legacy,
                        RepairStandaloneIdentity(work),
                        TryRefreshLicenseOnline(SilaLicenseRefreshMode.Manual, 8, work))
        SyncLock LicenseSession.Gate
            ' The refresh runs outside the gate, so the work is checked again under the lock. If
            ' another selection replaced it meanwhile, a stale result is returned instead of
            ' repairing.
            If result.LicenseWork Is Nothing OrElse Not IsLicenseWorkCurrent(result.LicenseWork) Then
                Return StaleGroupedRefresh()
            End If
            ' Self-healing runs only after a Healthy or Unchanged cloud-backed result. The Grouped
            ' route also needs the published grouped result to be server-confirmed.
            If (result.Status = SilaLicenseRefreshStatus.Healthy OrElse result.Status = SilaLicenseRefreshStatus.Unchanged) AndAlso
               result.AuthorityKind = SilaLicenseAuthorityKind.Cloud AndAlso
               (work.Route <> SilaLicenseRoute.Grouped OrElse (_groupedResult IsNot Nothing AndAlso _groupedResult.ServerConfirmed)) Then
                Dim selfHealed = SelfHealAfterActivation(repairStartedUtc)
                result.Message = If(selfHealed,
                    "تم التحقق من هوية الجهاز وإصلاح بيانات التفعيل.",
                    "تم التحقق من التفعيل؛ تعذر تنظيف بعض الملفات. انسخ تقرير الدعم وأرسله إلى alronor.")
            ElseIf String.IsNullOrWhiteSpace(result.Message) Then
                result.Message = "تعذر إكمال الإصلاح الآن. تحقق من الاتصال ثم أعد المحاولة."
            End If
            Return result
        End SyncLock
    End Function
    Private Function RepairStandaloneIdentity(work As SilaLicenseWork) As SilaLicenseRefreshResult
        SyncLock LicenseSession.Gate
            ' The gate is held while checking that the work is current and Legacy is allowed, and
            ' while running the repair, so the selection cannot change between the check and the
            ' run.
            If Not IsLicenseWorkCurrent(work) OrElse Not CanUseLegacy() Then Return StaleGroupedRefresh()
            Return LegacyEntry(Function() (New dtp With {.work = work}).Run())
        End SyncLock
    End Function

    Public ReadOnly Property LocalDeviceBindingStatus As SilaDeviceBindingStatus
        Get
            Return _localDeviceBindingStatus
        End Get
    End Property

    Public Function GetCurrentDeviceFingerprint() As String
        Try
            ' The serial is trimmed before use. Any failure is traced by exception type and
            ' returns String.Empty instead of throwing.
            Return Convert.ToString(DorteNex.UserInfo.Machine_Serial.Value()).Trim()
        Catch ex As Exception
            Trace.WriteLine("Device fingerprint unavailable. ErrorType=" & ex.GetType().Name)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Written by PublishGroupedMemory; callers read it to learn the last refresh outcome.
    ''' </summary>
    Public Property LastRefreshResult As SilaLicenseRefreshResult

    Public ReadOnly Property IsLocalLicenseInitialized As Boolean
        Get
            Return _isLocalLicenseInitialized
        End Get
    End Property

    Private Function LoadLocalLicenseLegacy(Optional recoverFromJson As Boolean = True) As Boolean
        ' Holds the activation store lock for the whole load, so it never interleaves with other
        ' store operations that take the same lock.
        Return JsonActivationHelper.WithActivationStoreLock(Function() LoadLocalLicenseCore(recoverFromJson))
    End Function

    Private Function LoadLocalLicenseCore(recoverFromJson As Boolean, Optional forReset As Boolean = False) As Boolean
        Try
            ' The reset check is skipped for a reset load, because the reset path itself must read
            ' the store.
            If Not forReset Then
                Dim resetStore = JsonActivationHelper.CreateResetStore()
                If resetStore.IsPending Then
                    VelratoActivationLog.Note("Standalone", "Load", "RESET_PENDING", Nothing)
                    CaptureActivationDiagnostic("RESET_PENDING")
                    ' While a reset is pending, the confirmed cleanup is resumed, memory is
                    ' cleared and the load reports False, so no licence is exposed mid-reset.
                    resetStore.ResumeConfirmedCleanup(AddressOf ClearLocalActivationMemory)
                    ClearLocalActivationMemory()
                    Return False
                End If
            End If
            ' The flags start from pessimistic values, with the binding marked
            ' VerificationRequired until it is evaluated below.
            _lastLocalLicenseLoadFailed = False
            _localMachineProtected = False
            _localDeviceBindingStatus = SilaDeviceBindingStatus.VerificationRequired
            licFlag = False
            Dim currentFingerprint = GetCurrentDeviceFingerprint()
            Dim jsonData As LicenseJsonData = Nothing
            Dim jsonLoadFailed = False
            If recoverFromJson Then
                ' Up to three reads with 80 ms pauses between them. For example, fail, fail,
                ' succeed leaves jsonLoadFailed False but _lastLocalLicenseLoadFailed still True.
                For attempt = 1 To 3
                    Try
                        jsonData = If(forReset, JsonActivationHelper.LoadForConfirmedReset(), JsonActivationHelper.Load_Json_Activation_Info())
                        jsonLoadFailed = False
                        Exit For
                    Catch ex As Exception
                        jsonLoadFailed = True
                        _lastLocalLicenseLoadFailed = True
                        Trace.WriteLine("ProgramData license load failed. Attempt=" & attempt.ToString() & "; ErrorType=" & ex.GetType().Name)
                        If attempt < 3 Then Threading.Thread.Sleep(80)
                    End Try
                Next
            End If
            ' A failed JSON read ends the load without trying the compatibility file.
            If jsonLoadFailed Then
                licFlag = False
                _isLocalLicenseInitialized = False
                Return False
            End If
            If jsonData IsNot Nothing Then
                _localMachineProtected = jsonData.IsMachineProtected
                _localDeviceBindingStatus = VelratoDeviceBindingPolicy.Evaluate(jsonData.System_Serial, currentFingerprint, _localMachineProtected)
                CType(DorteNex.StoreDataSet.StoredaTable, DataTable).Rows.Clear()
                ' Rows are cleared before the restore. The restore's flag is set only when this is
                ' not a reset, the binding matched, and no compatibility DLL exists.
                RestoreLocalLicenseFromJson(jsonData, Not forReset AndAlso _localDeviceBindingStatus = SilaDeviceBindingStatus.Matched AndAlso Not IO.File.Exists(IO.Path.Combine(Application.StartupPath, "UserLic.dll")))
                _localLicenseSource = "PROGRAMDATA"
            ElseIf Not IO.File.Exists(IO.Path.Combine(Application.StartupPath, "UserLic.dll")) Then
                VelratoActivationLog.Note("Standalone", "Load", "NO_FILE", Nothing)
                CType(DorteNex.StoreDataSet.StoredaTable, DataTable).Rows.Clear()
                ClearLocalActivationMemory()
            ElseIf CType(DorteNex.StoreDataSet.StoredaTable, DataTable).Rows.Count = 0 Then
                Try
                    DorteNex.StoreDataSet.Check_Activation_File()
                    If CType(DorteNex.StoreDataSet.StoredaTable, DataTable).Rows.Count > 0 Then
                        _localLicenseSource = "COMPATIBILITY"
                    End If
                Catch ex As Exception
                    _lastLocalLicenseLoadFailed = True
                    Trace.WriteLine("Compatibility license load failed: " & ex.GetType().Name)
                End Try
            End If
            ' With no row from either source, the licence is reported as not initialized.
            If CType(DorteNex.StoreDataSet.StoredaTable, DataTable).Rows.Count = 0 Then
                _isLocalLicenseInitialized = False
                Return False
            End If
            ApplyLocalLicenseRow(CType(DorteNex.StoreDataSet.StoredaTable, DataTable).Rows(0))
            ' The binding is evaluated again against the serial from the applied row, replacing
            ' the earlier JSON-based result.
            _localDeviceBindingStatus = VelratoDeviceBindingPolicy.Evaluate(MachineSerial, currentFingerprint, _localMachineProtected)
            If jsonData IsNot Nothing Then
                ApplyExtendedJsonLicenseState(jsonData)
            Else
                IsModernLicense = False
                ResetLocalAuthorityMetadata()
            End If
            ' A reset load or an unmatched device still reports initialized with the row applied,
            ' but licFlag stays False, so the data is loaded without granting a licence.
            If forReset OrElse _localDeviceBindingStatus <> SilaDeviceBindingStatus.Matched Then
                licFlag = False
                _isLocalLicenseInitialized = True
                Return True
            End If
            ' A licence that came only from the compatibility file is always persisted as the
            ' modern primary, and its mirror is repaired only if the local state applied. A
            ' JSON-sourced licence is persisted only if it applied.
            Dim localStateApplied = ApplyEffectiveLocalAuthorityState()
            If jsonData Is Nothing Then
                PersistCompatibilityLicenseAsModernPrimary()
                If localStateApplied Then
                    TryRepairCompatibilityMirror()
                End If
            ElseIf localStateApplied Then
                PersistRecoveredUnprovenLicense()
            End If
            _isLocalLicenseInitialized = True
            Return True
        Catch ex As Exception
            _lastLocalLicenseLoadFailed = True
            _isLocalLicenseInitialized = False
            Trace.WriteLine("Local license initialization failed: " & ex.GetType().Name)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills the table from the compatibility file and tags the source only. It applies no row and
    ''' sets no licence flags.
    ''' </summary>
    Private Function TryLoadEmergencyCompatibilityState() As Boolean
        Try
            CType(DorteNex.StoreDataSet.StoredaTable, DataTable).Rows.Clear()
            DorteNex.StoreDataSet.Check_Activation_File()
            If CType(DorteNex.StoreDataSet.StoredaTable, DataTable).Rows.Count = 0 Then
                Return False
            End If
            _localLicenseSource = "COMPATIBILITY_EMERGENCY"
            Return True
        Catch ex As Exception
            Trace.WriteLine("Emergency compatibility activation load failed. ErrorType=" & ex.GetType().Name)
            Return False
        End Try
    End Function

    Private Function EnsureLocalLicenseInitializedLegacy(Optional forceReload As Boolean = False) As SilaLocalLicenseInitializationResult
        ' Like the load entry point, it runs the initialization core inside the activation store
        ' lock.
        Return JsonActivationHelper.WithActivationStoreLock(Function() EnsureLocalLicenseInitializedCore(forceReload))
    End Function
End Module
