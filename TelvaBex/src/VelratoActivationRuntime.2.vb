' Produces the activation status texts and grouped-license messages the desktop shows, and sends
' clock-checkpoint and reset requests either to legacy handlers or to LicenseSession. Most public
' entry points take LicenseSession.Gate and first confirm that the captured SilaLicenseWork is
' still current, so a company switch between capture and use yields a "reopen" caption or a no-op.
' Grouped answers are read from the shared _groupedResult and _groupedWork fields. Status strings
' are mapped separately to messages, captions and a transient classification, so a new status has
' to be added to each of those lists. Cloud entitlement initialization fills the global license
' fields from the selected cloud company.
Partial Public Module SilaActivationRuntime

    ''' <summary>
    ''' Runs a chain of checks under the gate and returns the first caption that applies, so the
    ''' order matters: stale work, no route, uninitialized device, local denial, perpetual, free
    ''' period, then the trial or subscription expiry line.
    ''' </summary>
    Public Function ActivationStatusCaption(work As SilaLicenseWork) As String
        SyncLock LicenseSession.Gate
            If Not LicenseSession.IsCurrent(work) Then
                Return "تغيرت الشركة؛ أعد فتح شاشة التفعيل."
            End If

            If work.Route = SilaLicenseRoute.None Then
                ' With no route chosen, PeekStoredActivation only decides which of two prompts is
                ' shown; nothing is validated here.
                Return If(PeekStoredActivation(), "توجد بيانات تفعيل محفوظة — اختر الشركة للتحقق.", "اختر الشركة أولًا، أو أدخل كود جهاز جديد.")
            End If

            If Not _isLocalLicenseInitialized AndAlso String.IsNullOrWhiteSpace(GlobalVariables.ActivationKeyCode) Then
                Return "هذا الجهاز غير مفعّل. أدخل كود التفعيل للمتابعة."
            End If

            ' A local denial's own message takes priority over every expiry or free-period text
            ' below.
            Dim localDecision = EvaluateLocalLicense(Nothing)
            If Not localDecision.IsAllowed Then
                Return GetLocalLicenseDecisionMessage(localDecision)
            End If

            ' Modern licenses are perpetual by kind; non-modern ones count as perpetual only
            ' through the legacy "Full Version" type.
            If GlobalVariables.ModernLicenseKind = "Perpetual" OrElse
               (Not GlobalVariables.IsModernLicense AndAlso GlobalVariables.ActivateionType = "Full Version") Then
                Return "تفعيل دائم"
            End If

            ' Module-level billing terms are the defaults; on the grouped route the device lease's
            ' own terms replace both values when a lease is present.
            Dim billingStartsAtUtc = _billingStartsAtUtc
            Dim allowEarlyActivation = _allowEarlyActivation
            If work.Route = SilaLicenseRoute.Grouped AndAlso _groupedResult IsNot Nothing AndAlso _
               _groupedResult.DeviceLease IsNot Nothing Then
                billingStartsAtUtc = _groupedResult.DeviceLease.DeviceTerms.BillingStartsAtUtc
                allowEarlyActivation = _groupedResult.DeviceLease.DeviceTerms.AllowEarlyActivation
            End If

            Dim licenseUtc = EffectiveLicenseUtc()

            ' The free-period text needs all three conditions. For example, with billing at 10:00
            ' UTC and licenseUtc at 08:00, it shows a billing start of 12:00, because every
            ' displayed time is shifted by two hours.
            If allowEarlyActivation AndAlso
               billingStartsAtUtc.HasValue AndAlso
               licenseUtc < billingStartsAtUtc.Value Then
                Return "فترة مجانية — بداية الاحتساب: " & billingStartsAtUtc.Value.AddHours(2).ToString("yyyy/MM/dd HH:mm") & vbCrLf &
                       "الانتهاء: " & GlobalVariables.ActivationExpireDate.ToUniversalTime().AddHours(2).ToString("yyyy/MM/dd HH:mm")
            End If

            ' Any kind other than "Trial" gets the active-subscription prefix, including an empty
            ' kind.
            Dim prefix = If(GlobalVariables.ModernLicenseKind = "Trial", "نسخة تجريبية", "اشتراك ساري")
            Return prefix & " — الانتهاء: " &
                   GlobalVariables.ActivationExpireDate.ToUniversalTime().AddHours(2).ToString("yyyy/MM/dd HH:mm")
        End SyncLock
    End Function

    ''' <summary>
    ''' Does nothing when managed entitlement is in use. Otherwise it records the checkpoint through
    ''' the legacy handler or LicenseSession, but only for work that is still current.
    ''' </summary>
    Public Sub RecordLicenseClockCheckpoint(Optional work As SilaLicenseWork = Nothing)
        If SilaCloudRuntime.UsesManagedEntitlement Then
            Return
        End If

        SyncLock LicenseSession.Gate
            ' When no work is passed, it is captured inside the gate, so it is current by
            ' construction. Work passed in from earlier can still be rejected as stale.
            work = If(work, CaptureLicenseWork())
            If Not LicenseSession.IsCurrent(work) Then
                Return
            End If

            If CanUseLegacy() Then
                ' The lambda returns True only so the Sub fits LegacyEntry's function shape; the
                ' result is discarded.
                LegacyEntry(Function()
                                RecordLicenseClockCheckpointLegacy()
                                Return True
                            End Function)
            Else
                LicenseSession.Checkpoint(work)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns False without touching anything when the session runs on a remembered identity or
    ''' the work is stale. The legacy path runs inside the gate, while the modern Reset runs after
    ''' the gate is released.
    ''' </summary>
    Public Function SuspendCodeAndClearLocalActivation(Optional work As SilaLicenseWork = Nothing) _
        As Boolean

        work = If(work, CaptureLicenseWork())
        SyncLock LicenseSession.Gate
            If LicenseSession.UsingRememberedIdentity OrElse Not LicenseSession.IsCurrent(work) Then
                Return False
            End If
            If CanUseLegacy() Then
                Return LegacyEntry(Function() SuspendCodeAndClearLocalActivationLegacy())
            End If
        End SyncLock

        ' Reached only when the legacy path is unavailable; Reset's own result is passed through.
        Return LicenseSession.Reset(work)
    End Function

    ''' <summary>
    ''' Only the legacy path can report a pending reset; the modern path always answers False.
    ''' </summary>
    Public ReadOnly Property IsActivationResetPending As Boolean
        Get
            SyncLock LicenseSession.Gate
                If Not CanUseLegacy() Then
                    Return False
                End If
                Return IsActivationResetPendingLegacy
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Statuses arrive in more than one spelling, so each variant must be listed. Lease denials
    ''' defer to LeaseDeniedMessage, and unknown statuses fall to a generic retry text.
    ''' </summary>
    Private Function GroupedMessage(result As VelratoGroupedStateResult) As String
        If result.Allowed Then Return "اشتراك هذه الشركة نشط."
        Select Case result.Status
            Case "CLOCK_ROLLBACK", "DEVICE_CLOCK_OR_ATTEMPT_DENIED"
                Return "تاريخ الجهاز أقدم من آخر تشغيل. اضبط التاريخ والوقت أو اتصل بالإنترنت ثم أعد تشغيل البرنامج؛ التفعيل محفوظ."
            Case "STATE_UNAVAILABLE", "StateUnavailable", "CHECKPOINT_UNAVAILABLE", "PERSISTENCE_OR_PROTOCOL_FAILURE"
                Return "تعذر قراءة بيانات التفعيل على هذا الجهاز. أعد تشغيل البرنامج، وإن تكرر فتواصل مع كونتوسو؛ لا تحذف التفعيل."
            Case "TransportUnavailable"
                Return "لم يصل تحديث التفعيل من المركز. التفعيل المحفوظ باقٍ ضمن مدة صلاحيته؛ سيعيد البرنامج المحاولة تلقائيًا. تحقق من الاتصال إذا استمرت المشكلة."
            Case "ServerRejected", "InvalidResponse", "CURRENT_ATTEMPT_DENIED"
                Return "لم تكتمل مراجعة التفعيل. لم يؤكد المركز إيقافه؛ سيعيد البرنامج التحقق تلقائيًا. إذا تعذر الدخول، أدخل الكود في «التفعيل» واضغط «أصلح هذا الجهاز» لعرض السبب والحل."
            Case "SERVER_BINDING_MISSING"
                Return "كود التفعيل المحفوظ لم يعد مرتبطًا بهذا الجهاز. أدخل كودًا من الاشتراك الحالي؛ بيانات الشركة محفوظة."
            Case "DENIED_Agreement"
                Return "هذا الاشتراك موقوف أو منتهٍ. تواصل مع كونتوسو؛ بيانات الشركة محفوظة."
            Case "DENIED_Device"
                Return "تم إيقاف هذا الجهاز في الاشتراك. تواصل مع كونتوسو لإعادة تفعيله؛ بيانات الشركة محفوظة."
            Case "DENIED_Business"
                Return "هذه الشركة لم تعد مضافة إلى الاشتراك. تواصل مع كونتوسو؛ بيانات الشركة محفوظة."
            Case "DEVICE_CLONE_UNVERIFIED"
                Return "يلزم الاتصال بالإنترنت للتحقق من هوية هذا الجهاز. التفعيل محفوظ."
            Case "AUTHORITY_OR_LEASE_DENIED"
                Return LeaseDeniedMessage(result)
            Case Else
                Return "يلزم التحقق من اشتراك هذه الشركة. أعد المحاولة بنفس الكود، وإن تكرر أرسل الرمز إلى كونتوسو."
        End Select
    End Function

    ''' <summary>
    ''' Picks the most specific explanation in order: expired terms, too long offline, a saved
    ''' denial, and otherwise a plain reconnect prompt.
    ''' </summary>
    Private Function LeaseDeniedMessage(result As VelratoGroupedStateResult) As String
        Dim response = result.DeviceLease

        ' The expiry and offline checks run only when a trusted time was actually supplied,
        ' meaning one later than Date.MinValue.
        If response IsNot Nothing AndAlso response.DeviceTerms IsNot Nothing AndAlso
           result.TrustedNowUtc > Date.MinValue Then
            Dim terms = response.DeviceTerms
            If result.TrustedNowUtc >= terms.ValidUntilUtc Then
                Return "انتهى الاشتراك بتاريخ " &
                       terms.ValidUntilUtc.AddHours(2).ToString("yyyy/MM/dd") &
                       ". بعد التجديد اتصل بالإنترنت ليصل التجديد بنفس الكود."
            End If

            ' The offline limit counts from the server's time. With ServerUtc on day 0 and
            ' OfflineBlockDays of 14, a trusted time on day 14 or later selects this message.
            If response.ServerUtc.HasValue AndAlso
               result.TrustedNowUtc >= response.ServerUtc.Value.AddDays(terms.OfflineBlockDays) Then
                Return "مضت مدة طويلة دون اتصال بالإنترنت. اتصل بالإنترنت ليتجدد التحقق تلقائيًا؛ التفعيل محفوظ."
            End If
        End If

        If HasSavedGroupedDenial(result) Then
            Return "تم إيقاف هذا الجهاز أو اشتراكه. تواصل مع كونتوسو؛ بيانات الشركة محفوظة."
        End If

        Return "يلزم الاتصال بالإنترنت لتجديد التحقق من الاشتراك؛ التفعيل محفوظ."
    End Function

    ''' <summary>
    ''' Rebuilds a DeviceLease request from the stored grouped context and returns whatever
    ''' IsDeviceLeaseUsable reports for the lease at the trusted time; any exception gives False.
    ''' </summary>
    Private Function HasSavedGroupedDenial(result As VelratoGroupedStateResult) As Boolean
        Try
            Dim response = result.DeviceLease
            ' A positive AgreementId and a set trusted time are both required before a request can
            ' be built.
            If response Is Nothing OrElse _groupedWork Is Nothing OrElse _
               _groupedWork.Context Is Nothing OrElse _groupedWork.Context.AgreementId <= 0 OrElse _
               result.TrustedNowUtc = Date.MinValue Then
                Return False
            End If

            Dim request = _groupedWork.Context.CreateRequest(
                SilaGroupedOperation.DeviceLease, Nothing, Nothing, 0L)
            Return VelratoGroupedPolicy.IsDeviceLeaseUsable(
                response, request, result.TrustedNowUtc, New List(Of VelratoGroupedResponse))
        Catch ex As Exception
            ' Only the exception type name is logged, never its message.
            Trace.WriteLine("Saved denial lookup skipped. ErrorType=" & ex.GetType().Name)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' These are the statuses that GroupedMessage answers with "retry or keep the saved activation"
    ''' texts, so both lists need to stay aligned.
    ''' </summary>
    Friend Function IsTransientGroupedStatus(status As String) As Boolean
        Select Case status
            Case "CLOCK_ROLLBACK", "DEVICE_CLOCK_OR_ATTEMPT_DENIED",
                 "STATE_UNAVAILABLE", "StateUnavailable",
                 "CHECKPOINT_UNAVAILABLE", "PERSISTENCE_OR_PROTOCOL_FAILURE",
                 "ServerRejected", "InvalidResponse", "TransportUnavailable",
                 "CURRENT_ATTEMPT_DENIED"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Evaluation also treats a device revision change and a stale context as passing conditions.
    ''' </summary>
    Private Function IsTransientEvaluationStatus(status As String) As Boolean
        Return IsTransientGroupedStatus(status) OrElse
               status = "DEVICE_REVISION_CHANGED" OrElse
               status = "STALE_CONTEXT"
    End Function

    Private Function IsPublishedGroupedLeaseUsable(currentWork As SilaLicenseWork) As Boolean
        Try
            ' Architectural rule: this helper validates the last activation that
            ' was already adopted for the current license work. It must prevent
            ' transient evaluation denial from causing false desktop denial, but
            ' must never authenticate a new activation attempt by itself.
            If _groupedResult Is Nothing OrElse Not _groupedResult.Allowed OrElse
               _groupedResult.DeviceLease Is Nothing OrElse _groupedWork Is Nothing OrElse
               _groupedWork.Context Is Nothing OrElse currentWork Is Nothing OrElse
               currentWork.Context Is Nothing Then
                Return False
            End If
            ' Both the business and the activation code must match the adopted work. The ordinal
            ' comparison means codes that differ only in letter case count as different.
            If currentWork.Context.BusinessId <> _groupedWork.Context.BusinessId OrElse
               Not String.Equals(currentWork.Context.ActivationCode,
                                 _groupedWork.Context.ActivationCode,
                                 StringComparison.Ordinal) Then
                Return False
            End If

            Dim response = _groupedResult.DeviceLease
            Dim utcNow As Date
            If response.DeviceTerms Is Nothing OrElse Not response.ServerUtc.HasValue OrElse
               Not response.LeaseUntilUtc.HasValue Then
                Return False
            End If
            ' Uses the local system clock, not a trusted time. For example, with ServerUtc at day
            ' 0, lease until day 4 and OfflineBlockDays of 7, the lease counts from day 0 until
            ' just before day 4, provided the terms have started and not expired.
            utcNow = Date.UtcNow
            Return utcNow >= response.ServerUtc.Value AndAlso
                   utcNow >= response.DeviceTerms.StartsAtUtc AndAlso
                   utcNow < response.LeaseUntilUtc.Value AndAlso
                   utcNow < response.DeviceTerms.ValidUntilUtc AndAlso
                   utcNow < response.ServerUtc.Value.AddDays(response.DeviceTerms.OfflineBlockDays)
        Catch ex As Exception
            Trace.WriteLine("Published grouped lease fallback check skipped. ErrorType=" & ex.GetType().Name)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Throttles diagnostics so each status is logged and captured at most once per 60 seconds. The
    ''' dictionary lock covers only the check and the update, not the logging.
    ''' </summary>
    Private Sub NoteScopedPermissionTransient(status As String)
        Try
            SyncLock ScopedPermissionTransientTimes
                Dim lastUtc As Date
                If ScopedPermissionTransientTimes.TryGetValue(status, lastUtc) AndAlso
                   Date.UtcNow - lastUtc < TimeSpan.FromSeconds(60) Then
                    Return
                End If
                ' The timestamp is stored before logging, so a failure while logging still
                ' suppresses repeats for the next minute.
                ScopedPermissionTransientTimes(status) = Date.UtcNow
            End SyncLock
            VelratoActivationLog.Note("Grouped", "ScopedPermissionTransient", status, Nothing)
            CaptureActivationDiagnostic(status)
        Catch
            ' Diagnostic only; never fail the grouped request.
        End Try
    End Sub

    ''' <summary>
    ''' Gives a short heading per status group; lease denials and unknown statuses share the
    ''' subscription heading.
    ''' </summary>
    Private Function GroupedCaption(status As String) As String
        Select Case status
            Case "CLOCK_ROLLBACK", "DEVICE_CLOCK_OR_ATTEMPT_DENIED"
                Return "وقت الجهاز"
            Case "ServerRejected", "InvalidResponse", "TransportUnavailable",
                 "CURRENT_ATTEMPT_DENIED"
                Return "الاتصال"
            Case "SERVER_BINDING_MISSING"
                Return "الاشتراك"
            Case "STATE_UNAVAILABLE", "StateUnavailable",
                 "CHECKPOINT_UNAVAILABLE", "PERSISTENCE_OR_PROTOCOL_FAILURE"
                Return "بيانات التفعيل"
            Case Else
                Return "الاشتراك"
        End Select
    End Function

    ''' <summary>
    ''' STALE_CONTEXT is treated as transient by IsTransientEvaluationStatus, so this result counts
    ''' as inconclusive rather than as a denial.
    ''' </summary>
    Private Function StaleGroupedRefresh() As SilaLicenseRefreshResult
        Return SilaLicenseRefreshResult.FromStatus(
            SilaLicenseRefreshStatus.Inconclusive,
            "STALE_CONTEXT", False, Nothing)
    End Function

    Private Function InitializeCloudEntitlement() As SilaLocalLicenseInitializationResult
        ' Clearing first means a denied company leaves no activation values from a previous one in
        ' memory.
        ClearLocalActivationMemory()
        Dim selected = SilaCloudRuntime.SelectedCloudCompany
        Dim allowed = SilaCloudRuntime.CloudEntitlementAllowed

        If allowed Then
            ' The key is derived from the company id, so it stays the same for the same cloud
            ' company.
            ActivationKeyCode = "CLOUD-" & selected.CompanyId.ToString("N")
            ActivationKeyOwner = selected.CompanyName
            MachineSerial = GetCurrentDeviceFingerprint()
            ' Only paid companies take their LicenseKind, with an empty string when it is missing;
            ' every other lifecycle is treated as Trial.
            ModernLicenseKind = If(selected.Lifecycle = "Paid", If(selected.LicenseKind, String.Empty), "Trial")
            ActivateionType = If(ModernLicenseKind = "Perpetual", "Full Version",
                If(ModernLicenseKind = "Subscription", "Subscription", "Trail Version"))
            ModernLicenseStatus = "Active"
            IsModernLicense = True
            ActivationModule = String.Join("|", SilaCloudRuntime.EffectiveCloudFeatures)
            PermissionList = ActivationModule
            ActivationDateTime = SilaCloudRuntime.TrustedCloudUtc.ToLocalTime()
            ' Trial companies use the trial expiry and all others use the license expiry. A
            ' missing date becomes Date.MaxValue, so the license never expires.
            ActivationExpireDate = If(selected.Lifecycle = "TrialActive", selected.TrialExpiresUtc, selected.LicenseExpiresUtc).GetValueOrDefault(Date.MaxValue).ToLocalTime()
            LastLicenseVerifiedUtc = SilaCloudRuntime.TrustedCloudUtc
            LastLicenseServerUtc = LastLicenseVerifiedUtc
            MaximumLicensedDevices = 1
            ' Subscriptions get a 7-day expiry warning; every other kind gets 3 days.
            LicenseExpiryWarningDays = If(ModernLicenseKind = "Subscription", 7, 3)
            _localDeviceBindingStatus = SilaDeviceBindingStatus.Matched
            _isLocalLicenseInitialized = True
            licFlag = True
            activeflg = True
            ResetActivationPermissionCache()
        End If

        ' The work is captured after the fields are set, so it reflects the new entitlement.
        ' Denied results start with an empty message, which DescribeCloudDenial then fills in.
        Dim result As New SilaLocalLicenseInitializationResult With {
            .LicenseWork = CaptureLicenseWork(),
            .Status = If(allowed, SilaLocalLicenseInitializationStatus.Activated, SilaLocalLicenseInitializationStatus.Denied),
            .Message = If(allowed, SilaCloudRuntime.TrialCaption(Nothing), "")}

        If Not allowed Then
            DescribeCloudDenial(selected, result)
        End If
        Return result
    End Function

End Module
