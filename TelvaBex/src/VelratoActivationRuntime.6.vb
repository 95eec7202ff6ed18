' Builds license stop messages and client license state, and drives the activation-replacement
' flow for a business. Small helpers normalize codes, dates and database values so they can be
' logged or copied into a VelratoClientLicenseState built from GlobalVariables and the module's
' local authority fields. Replacement runs in order: PrepareActivationReplacement reads the
' journal and asks the server for a preflight, then ExecuteActivationReplacement applies the plan
' under the journal lock. ResumePendingActivationReplacement reruns that sequence later for a
' journal entry that is still open. Work captured from LicenseSession is checked against the
' session so stale contexts are refused.
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography
Imports DevExpress.Xpo.DB

Partial Public Module SilaActivationRuntime

    ''' <summary>
    ''' Maps a result code to a user-facing stop message. The code is trimmed and upper-cased first,
    ''' so " suspended " matches SUSPENDED, and null becomes empty. The normalized code, not the raw
    ''' input, is what WithSupportCode receives.
    ''' </summary>
    Private Function BuildAuthoritativeStopMessage(
        ByVal resultCode As String,
        ByVal stopScope As String,
        ByVal decisionUtc As Date?) As String

        Dim normalizedCode = If(resultCode, String.Empty).Trim().ToUpperInvariant()
        Dim message As String

        Select Case normalizedCode
            Case "SUSPENDED"
                message = "تم إيقاف هذا الكود مؤقتًا. تواصل مع سيلا؛ بيانات الشركة محفوظة."
            Case "REVOKED"
                message = "تم إلغاء هذا الكود. تواصل مع سيلا؛ بيانات الشركة محفوظة."
            Case "EXPIRED"
                message = "انتهى الاشتراك. بعد التجديد مع سيلا اتصل بالإنترنت ليصل التجديد بنفس الكود."
            Case "DEVICE_BLOCKED"
                message = "تم إيقاف هذا الجهاز. تواصل مع سيلا؛ بيانات الشركة محفوظة."
            Case "DEVICE_DEACTIVATED"
                message = "تم إلغاء تفعيل هذا الجهاز. أدخل كود التفعيل من جديد أو تواصل مع سيلا؛ بيانات الشركة محفوظة."
            Case "LEGACY_DISABLED"
                message = "تم إيقاف هذا الكود. تواصل مع سيلا؛ بيانات الشركة محفوظة."
            ' Unknown codes, including an empty one, get the generic device stop message instead
            ' of failing.
            Case Else
                message = "تم إيقاف التفعيل على هذا الجهاز. تواصل مع سيلا؛ بيانات الشركة محفوظة."
        End Select

        ' Scope and decision time are only traced, never shown to the user. A missing decision
        ' time is logged as "none", and a present one in round-trip "o" format.
        Trace.WriteLine(
            "Authoritative stop message. Code=" & normalizedCode &
            "; Scope=" & If(stopScope, String.Empty) &
            "; ConfirmedUtc=" & If(decisionUtc.HasValue,
                decisionUtc.Value.ToString("o"),
                "none"))

        Return WithSupportCode(message, normalizedCode)

    End Function

    Private Sub TraceAuthorityDecision(
        ByVal source As String,
        ByVal decision As VelratoLicenseAuthorityDecision)

        ' A null decision is ignored silently, so callers can pass the result of a lookup that
        ' found nothing.
        If decision Is Nothing Then Return

        ' LastLicenseVerifiedUtc goes through NormalizeUtc, so an Unspecified value is logged as
        ' UTC without shifting its clock time.
        Trace.WriteLine(
            "License authority decision. Source=" & source &
            "; Kind=" & decision.Kind.ToString() &
            "; Result=" & decision.ResultCode &
            "; Scope=" & decision.StopScope.ToString() &
            "; StoredSource=" & _localLicenseSource &
            "; LastVerifiedUtc=" & NormalizeUtc(GlobalVariables.LastLicenseVerifiedUtc).ToString("o"))

    End Sub

    ''' <summary>
    ''' Null or unparsable text gives 0 and negatives are clamped to 0: "-5" gives 0, "abc" gives 0,
    ''' "14" gives 14.
    ''' </summary>
    Private Function ParseTrailDays(ByVal value As String) As Integer
        Dim parsed As Integer
        If Integer.TryParse(If(value, String.Empty), parsed) Then
            Return Math.Max(0, parsed)
        End If
        Return 0
    End Function

    Private Function CreateModernStateFromGlobals() As VelratoClientLicenseState
        Dim validUntil As Date? = Nothing
        ' Perpetual licenses, and expiry dates at or before MinValue plus one day, leave
        ' ValidUntilUtc null, meaning no expiry. Other dates go through ToUniversalTime, which
        ' treats an Unspecified kind as local time.
        If Not String.Equals(GlobalVariables.ModernLicenseKind, "Perpetual", StringComparison.OrdinalIgnoreCase) AndAlso
               GlobalVariables.ActivationExpireDate > Date.MinValue.AddDays(1) Then
            validUntil = GlobalVariables.ActivationExpireDate.ToUniversalTime()
        End If

        ' ResultCode is "OK" whenever licFlag is set, otherwise the stored modern status text. The
        ' three decision fields come from the module's local authority state rather than from
        ' GlobalVariables.
        Return New VelratoClientLicenseState() With {
            .IsModernLicense = True,
            .ResultCode = If(GlobalVariables.licFlag, "OK", GlobalVariables.ModernLicenseStatus),
            .LicenseKindText = GlobalVariables.ModernLicenseKind,
            .LicenseStatus = GlobalVariables.ModernLicenseStatus,
            .ValidUntilUtc = validUntil,
            .LastVerifiedUtc = GlobalVariables.LastLicenseVerifiedUtc,
            .LastServerUtc = GlobalVariables.LastLicenseServerUtc,
            .MaximumDevices = GlobalVariables.MaximumLicensedDevices,
            .ExpiryWarningDays = GlobalVariables.LicenseExpiryWarningDays,
            .OfflineWarningDays = GlobalVariables.LicenseOfflineWarningDays,
            .OfflineBlockDays = GlobalVariables.LicenseOfflineBlockDays,
            .EntitlementsVersion = GlobalVariables.LicenseEntitlementsVersion,
            .EntitlementsPipe = GlobalVariables.ActivationModule,
            .DecisionClass = _localAuthorityDecision,
            .StopScope = _localAuthorityStopScope,
            .DecisionUtc = _localAuthorityDecisionUtc
        }

    End Function

    ''' <summary>
    ''' MinValue is returned unchanged as a "never" marker, so it is not shifted by a time-zone
    ''' conversion. Local values are converted, while Unspecified values are only relabeled as UTC
    ''' with the same clock time.
    ''' </summary>
    Private Function NormalizeUtc(ByVal value As Date) As Date
        If value = Date.MinValue Then Return value
        If value.Kind = DateTimeKind.Utc Then Return value
        If value.Kind = DateTimeKind.Local Then Return value.ToUniversalTime()

        Return DateTime.SpecifyKind(value, DateTimeKind.Utc)

    End Function

    ''' <summary>
    ''' Null, DBNull and blank values all become "None", the same token that
    ''' CountActivationPermissions skips.
    ''' </summary>
    Private Function NormalizeActivationModule(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return "None"

        Dim normalized = Convert.ToString(value).Trim()
        If normalized = String.Empty Then Return "None"

        Return normalized

    End Function

    Private Function CountActivationPermissions(ByVal value As String) As Integer
        If String.IsNullOrWhiteSpace(value) Then Return 0

        ' Only the exact " | " sequence with spaces is a separator. For "A | None |  B" the items
        ' are A, None and B, giving 2. "A|B" has no separator and counts as 1.
        Return value.Split({" | "}, StringSplitOptions.None).
            Select(Function(item) item.Trim()).
            Count(Function(item) item <> String.Empty AndAlso
                  Not String.Equals(item, "None", StringComparison.OrdinalIgnoreCase))

    End Function

    Private Function SafeText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return String.Empty

        Return Convert.ToString(value)

    End Function

    ''' <summary>
    ''' Convert.ToBoolean accepts "True"/"False" text and numbers, where nonzero is true. Anything
    ''' else that throws, such as the text "yes", returns defaultValue.
    ''' </summary>
    Private Function SafeBoolean(ByVal value As Object, ByVal defaultValue As Boolean) As Boolean
        Try
            If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue

            Return Convert.ToBoolean(value)

        Catch
            Return defaultValue
        End Try

    End Function

    ''' <summary>
    ''' Unlike SafeBoolean, this also accepts "1" and "0" text and reports failure through its
    ''' return value. parsedValue is left untouched for null or DBNull, and Boolean.TryParse sets it
    ''' to False when parsing fails.
    ''' </summary>
    Private Function TryReadBoolean(
        ByVal value As Object,
        ByRef parsedValue As Boolean) As Boolean

        If value Is Nothing OrElse IsDBNull(value) Then Return False

        If TypeOf value Is Boolean Then
            parsedValue = CBool(value)
            Return True
        End If

        Dim text = Convert.ToString(value).Trim()
        If String.Equals(text, "1", StringComparison.Ordinal) Then
            parsedValue = True
            Return True
        End If

        If String.Equals(text, "0", StringComparison.Ordinal) Then
            parsedValue = False
            Return True
        End If

        Return Boolean.TryParse(text, parsedValue)

    End Function

    Private Function SafeDate(ByVal value As Object, ByVal defaultValue As Date) As Date
        Try
            If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue

            ' String values are parsed with the current culture by Convert.ToDateTime.
            Return Convert.ToDateTime(value)

        Catch
            Return defaultValue
        End Try

    End Function

    ''' <summary>
    ''' Lookup order: stale work gives empty, then the work context's code, then the replacement
    ''' binding for the locked business, then the stored JSON code for Legacy or Unknown routes
    ''' only. All of it runs under LicenseSession.Gate, so session state cannot change part-way.
    ''' </summary>
    Public Function SavedCodeForRepair(ByVal work As SilaLicenseWork) As String

        SyncLock LicenseSession.Gate
            If Not LicenseSession.IsCurrent(work) Then Return String.Empty
            If work.Context IsNot Nothing Then Return work.Context.ActivationCode

            Dim business = LicenseSession.LockedBusinessId()
            If business <> Guid.Empty Then
                Dim replacement = LicenseSession.ReplacementBindings().
                    FirstOrDefault(Function(item) item.Item1 = business)
                ' A locked business with no binding returns empty and does not fall back to the
                ' stored file.
                Return If(replacement Is Nothing, String.Empty, replacement.Item2)
            End If
            If work.Route <> SilaLicenseRoute.Legacy AndAlso
               work.Route <> SilaLicenseRoute.Unknown Then Return String.Empty
            ' Read failures are logged by exception type and yield empty, so callers treat the
            ' repair code as absent.
            Try
                Return JsonActivationHelper.ReadCodeForReplacement()
            Catch ex As Exception
                VelratoActivationLog.Note("Local", "ReadRepairCode", "StateUnavailable", "error=" & ex.GetType().Name)
                Return String.Empty
            End Try
        End SyncLock

    End Function

    Public Function PrepareActivationReplacement(
        ByVal discovery As SilaLicenseDiscovery,
        ByVal business As Guid) As SilaActivationReplacementPlan

        If LicenseSession.UsingRememberedIdentity Then
            Throw New InvalidOperationException("التفعيل يحتاج الاتصال بالشركة. انتظر عودة الاتصال.")
        End If
        ' Unlike ExecuteActivationReplacement, this throws instead of returning a status;
        ' STALE_CONTEXT means the discovery's work is no longer the session's current work.
        If discovery Is Nothing OrElse Not LicenseSession.IsCurrent(discovery.Work) Then
            Throw New InvalidOperationException("STALE_CONTEXT")
        End If

        Dim paths = LicenseSession.ReplacementPaths
        Dim plan As New SilaActivationReplacementPlan() With {
            .Discovery = discovery,
            .BusinessId = business,
            .Journal = New VelratoActivationReplacementJournal(paths, LicenseSession.ReplacementSelectionKey),
            .PreviousBusiness = LicenseSession.LockedBusinessId(),
            .PreviousCode = SavedCodeForRepair(discovery.Work)
        }
        plan.Existing = plan.Journal.Read()
        Dim currentCode = discovery.Response.Request.ActivationCode
        ' A journal entry is reused only while it is open and matches both the current code and
        ' the target business; otherwise the plan starts fresh.
        If plan.Existing IsNot Nothing AndAlso
           (plan.Existing.Completed OrElse
            plan.Existing.Code <> currentCode OrElse
            plan.Existing.BusinessId <> business) Then
            plan.Existing = Nothing
        End If
        Dim coveredBindings = LicenseSession.ReplacementBindings().
            Where(Function(item) item.Item1 = business OrElse
                                 item.Item1 = plan.PreviousBusiness OrElse
                                 (plan.Existing IsNot Nothing AndAlso item.Item1 = plan.Existing.BusinessId)).
            ToList()
        ' Covered bindings touch the target, previous or journal business. If the response is
        ' Standalone and none of them already holds the current code, those businesses become
        ' Related; otherwise PreviousCode is cleared. Example: binding (B, "X") with current code
        ' "Y" gives Related = [B].
        If coveredBindings.Count > 0 Then
            If discovery.Response.Outcome = SilaGroupedOutcome.Standalone AndAlso
                   coveredBindings.All(Function(item) item.Item2 <> currentCode) Then
                plan.Related.AddRange(coveredBindings.Select(Function(item) item.Item1).Distinct())
            Else
                plan.PreviousCode = Nothing
            End If
        End If
        ' When resuming an open entry, its values override those computed above, so a retry uses
        ' the same previous code, previous business and related list as the first attempt.
        If plan.Existing IsNot Nothing Then
            plan.PreviousCode = plan.Existing.PreviousCode
            plan.PreviousBusiness = plan.Existing.PreviousBusinessId
            plan.Related = plan.Existing.RelatedBusinesses.ToList()
        End If
        ' Preflight is a server call over the connection string from
        ' GetActivationConnectionString(8); exceptions from it reach the caller.
        plan.Preflight = New VelratoActivationReplacementService(
            GetActivationConnectionString(8)).Preflight(
            paths.AppCode,
            currentCode,
            GetCurrentDeviceFingerprint(),
            business,
            plan.PreviousCode)
        ' Confirmation is requested only for a fresh attempt that the server allows and that will
        ' actually change something.
        plan.NeedsConfirmation = plan.Existing Is Nothing AndAlso
            plan.Preflight.Allowed AndAlso
            (plan.Preflight.NeedsReplacement OrElse
             discovery.Work.Route = SilaLicenseRoute.Grouped OrElse
             PeekStoredActivation() OrElse
             IsActivationResetPending)
        Return plan

    End Function

    Public Function ExecuteActivationReplacement(
        ByVal plan As SilaActivationReplacementPlan,
        ByVal ownerName As String) As SilaActivationReplacementResult

        If LicenseSession.UsingRememberedIdentity Then
            Return New SilaActivationReplacementResult() With {
                .Status = "BRANCH_ONLINE_REQUIRED"}
        End If
        Dim result As New SilaActivationReplacementResult() With {
            .Status = "REPLACEMENT_NOT_STARTED"}
        If plan Is Nothing OrElse plan.Preflight Is Nothing OrElse
           Not plan.Preflight.Allowed Then
            ' A null plan or preflight reports INVALID_RESPONSE; otherwise the server's own
            ' refusal code is passed back.
            result.Status = If(plan Is Nothing OrElse plan.Preflight Is Nothing,
                "INVALID_RESPONSE",
                plan.Preflight.ResultCode)
            Return result
        End If
        Try
            Return plan.Journal.WithLock(
                Function()
                    ' The journal is re-read inside the lock because another writer may have
                    ' changed it between prepare and execute.
                    Dim existing = plan.Journal.Read()
                    ' An existing intent is reused as is; a new one gets a fresh id and starts not
                    ' completed.
                    Dim intent = If(existing,
                        New VelratoActivationReplacementIntent(Guid.NewGuid(),
                            plan.Discovery.Response.Request.ActivationCode,
                            plan.PreviousCode,
                            plan.BusinessId,
                            plan.PreviousBusiness,
                            Date.UtcNow, False, False,
                            plan.Related))

                    Dim current = plan.Discovery.Response
                    If existing Is Nothing Then
                        ' With no journal entry, work is done only when the response is Ungrouped,
                        ' the route is Grouped, a stored activation exists or a reset is pending.
                        If current.Outcome = SilaGroupedOutcome.Ungrouped OrElse
                           plan.Discovery.Work.Route = SilaLicenseRoute.Grouped OrElse
                           PeekStoredActivation() OrElse IsActivationResetPending Then
                            ' The server exchange, the journal mark and the local save run as one
                            ' operation. The intent is written once the server accepted and before
                            ' local state is changed, so if the local save then fails,
                            ' ResumePendingActivationReplacement can find it still open.
                            intent = CompleteStandaloneReplacement(plan, intent, ownerName, result)
                        Else
                            result.Status = "NO_REPLACEMENT_REQUIRED"
                        End If
                    ElseIf current.Outcome = SilaGroupedOutcome.Ungrouped AndAlso
                           existing.Code = intent.Code AndAlso
                           existing.BusinessId = intent.BusinessId AndAlso
                           CompleteRelatedReplacement(existing, intent.BusinessId) Then
                        ' An open entry is finished here only for an Ungrouped response whose code
                        ' and business match, through CompleteRelatedReplacement.
                        result.Status = "REPLACEMENT_ALLOWED"
                    Else
                        ' Every other case, such as a Standalone response with an open entry, is
                        ' reported as stale and the entry stays open.
                        result.Status = "STALE_REPLACEMENT_JOURNAL"
                    End If

                    ' The journal is marked complete only for an allowed result; otherwise the
                    ' entry stays for ResumePendingActivationReplacement.
                    If result.Allowed AndAlso intent IsNot Nothing Then plan.Journal.Complete(intent)
                    Return result
                End Function)
        Catch ex As Exception
            result.Failure = ex
            ' ServerAccepted separates a server-side change that was not saved locally from a
            ' failure before the server changed anything. CleanupPending follows Allowed.
            result.Status = If(result.ServerAccepted,
                "REPLACEMENT_LOCAL_SAVE_PENDING",
                "REPLACEMENT_ATTEMPT_FAILED")
            result.CleanupPending = result.Allowed
            Return result
        Finally
            ' Runs on every path leaving the Try block, so Work reflects the session after the
            ' attempt; the early returns above it leave Work unset.
            result.Work = CaptureLicenseWork()
        End Try

    End Function

    Private Function CompleteStandaloneReplacement(
        ByVal plan As SilaActivationReplacementPlan,
        ByVal intent As VelratoActivationReplacementIntent,
        ByVal ownerName As String,
        ByVal result As SilaActivationReplacementResult) As VelratoActivationReplacementIntent

        ' The server replacement, the journal mark, the local save and the grouped release are
        ' the runtime's replacement operation (dte), run in the session's replacement transaction.
        Return LicenseSession.WithReplacementTransaction(
            Function() (New dte With {.plan = plan, .intent = intent, .result = result, .previousCode = ownerName}).Run())

    End Function

    ''' <summary>
    ''' Returns False when the run fails. On success, the open FrmChoseCombany reloads its company
    ''' list, through the grid's Invoke when called off the UI thread.
    ''' </summary>
    Private Function CompleteRelatedReplacement(
        ByVal intent As VelratoActivationReplacementIntent,
        ByVal business As Guid) As Boolean

        Dim paths = LicenseSession.ReplacementPaths
        Dim coordinator As New SilaGroupedCoordinator(paths, Nothing, Nothing)
        Return coordinator.WithExplicitReplacement(
            Function()
                If Not (New dtf With {.groupedCoordinator = coordinator, .businessId = business, .intent = intent, .paths = paths}).Run() Then Return False

                Dim main = Application.OpenForms.OfType(Of FrmChoseCombany)().FirstOrDefault()
                ' No open company form still counts as success.
                If main Is Nothing Then Return True
                If main.GridControl1.InvokeRequired Then
                    main.GridControl1.Invoke(Sub() main.show_company())
                Else
                    main.show_company()
                End If
                Return True
            End Function)

    End Function

    Public Function ResumePendingActivationReplacement() As Boolean

        If LicenseSession.UsingRememberedIdentity Then Return False
        ' Resuming only applies to the TelvaBex application without managed entitlement and without
        ' a remembered identity.
        If SilaCloudRuntime.UsesManagedEntitlement OrElse
               Convert.ToString(My.Settings.ApplicationName_).Trim() <> "TelvaBex" Then
            Return False
        End If

        Try
            Dim work = CaptureLicenseWork()
            Dim paths = LicenseSession.ReplacementPaths
            Dim journal As New VelratoActivationReplacementJournal(
                paths,
                LicenseSession.ReplacementSelectionKey)
            Dim intent = journal.Read()
            Dim business = If(work.Context Is Nothing,
                LicenseSession.LockedBusinessId(),
                work.Context.BusinessId)

            ' If the selection-key journal has no open intent, a pending one for the current
            ' business is searched. If none exists, leftover cleanup is retried under the
            ' activation store lock and nothing is reported as resumed.
            If intent Is Nothing OrElse intent.Completed Then
                journal = VelratoActivationReplacementJournal.FindPendingForBusiness(
                    paths,
                    business)
                If journal Is Nothing Then
                    JsonActivationHelper.WithActivationStoreLock(
                        Function()
                            Return JsonActivationHelper.CreateResetStore().RetryReplacementCleanup()
                        End Function)
                    Return False
                End If
                intent = journal.Read()
            End If
            If intent Is Nothing OrElse intent.Completed Then Return False

            ' When the current business is only a related one, just the related part is completed
            ' and the selected company is reloaded.
            If business <> Guid.Empty AndAlso intent.BusinessId <> business AndAlso
                   intent.RelatedBusinesses.Contains(business) Then
                If CompleteRelatedReplacement(intent, business) Then
                    LicenseSession.ReloadSelectedCompany()
                    Return True
                End If
                Return False
            End If

            ' The stored code is rediscovered; only Standalone or Ungrouped responses go on to a
            ' new plan.
            Dim discovery = DiscoverActivation(work, intent.Code, Nothing)
            If discovery.Response.Outcome <> SilaGroupedOutcome.Standalone AndAlso
                   discovery.Response.Outcome <> SilaGroupedOutcome.Ungrouped Then
                Return False
            End If
            Dim plan = PrepareActivationReplacement(discovery, intent.BusinessId)
            ' The plan uses the journal that was found, which may be the business-specific one
            ' rather than the selection-key journal.
            plan.Journal = journal
            If Not plan.Preflight.Allowed Then Return False

            ' An empty owner name is passed on a resumed attempt.
            Dim replacement = ExecuteActivationReplacement(plan, String.Empty)
            Return replacement.Allowed

        Catch ex As Exception
            VelratoActivationLog.Note(
                "Local", "ResumeReplacement", "REPLACEMENT_RETRY_PENDING",
                "error=" & ex.GetType().Name)
            Return False
        End Try

    End Function

End Module
