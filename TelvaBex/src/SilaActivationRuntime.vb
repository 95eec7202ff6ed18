' Turns activation-server answers and legacy SQL rows into local licence state. Every result is
' checked first, then written to the JSON activation store, then mirrored into the legacy
' StoreDataSet as a best-effort step, and only then copied into GlobalVariables and this module's
' fields. The shared state is GlobalVariables, LastRefreshResult and the private fields below.
' That state is changed under RefreshLock by the modern save, and under the activation store lock
' by legacy recovery. Legacy rows are read from dbo.ActivationCodes only when no modern licence
' claims the code, and a single unlinked row must match. Permission-update flags on that table
' trigger an online refresh and are then marked as handled.
Imports System.Data.SqlClient

Partial Public Module SilaActivationRuntime



    ''' <summary>
    ''' Set True once a successful active save or an authoritative stop has updated the in-memory
    ''' licence. Neither path resets it to False.
    ''' </summary>
    Private _isLocalLicenseInitialized As Boolean




    ''' <summary>
    ''' Time of the last authoritative decision. It takes the server's DecisionUtc, or LastServerUtc
    ''' when the server sent none.
    ''' </summary>
    Private _localAuthorityDecisionUtc As Date?


    ''' <summary>
    ''' True once an active snapshot has been saved in this process. It feeds
    ''' hadProtectedCurrentMachine, which compares the previous identity with the new one.
    ''' </summary>
    Private _localMachineProtected As Boolean

    ''' <summary>
    ''' Accepts a successful active server result only when it is authoritative, complete and bound
    ''' to this device. It then persists the result and publishes it in memory. Any failed check
    ''' throws before anything is written, so a rejected response leaves every stored and in-memory
    ''' value as it was.
    ''' </summary>
    Private Sub SaveModernLicenseStateCore(
        state As VelratoClientLicenseState,
        activationCode As String,
        ownerName As String,
        deviceFingerprint As String,
        allowActivationIdentityReplacement As Boolean,
        Optional allowPendingResetReplacement As Boolean = False)

        ' The whole save runs under RefreshLock, so other code holding the same lock never sees
        ' the JSON store, globals and module fields half updated.
        SyncLock RefreshLock

            If state Is Nothing Then
                Throw New ArgumentNullException(NameOf(state))
            End If

            ' Read only after the null check above. It is tested for Authoritative once success
            ' and snapshot completeness have passed.
            Dim authority = state.AuthorityDecision

            ' The exception text comes from the state's result code through
            ' GetArabicResultMessage, so the user sees the server's reason.
            If Not state.IsSuccessful Then
                Throw New InvalidOperationException(
                VelratoClientLicenseState.GetArabicResultMessage(state.ResultCode))
            End If

            If Not state.IsTrustworthyActiveSnapshot Then
                Throw New InvalidOperationException(
                "Activation server returned an incomplete active snapshot.")
            End If

            If authority.Kind <> SilaLicenseAuthorityKind.Authoritative Then
                Throw New InvalidOperationException(
                "Activation response was not an authoritative active decision.")
            End If

            ' Code and fingerprint must both be non-blank. A blank owner name is allowed because
            ' ResolveLocalOwnerName chooses the stored owner from the state, the name and the
            ' code.
            If String.IsNullOrWhiteSpace(activationCode) OrElse
           String.IsNullOrWhiteSpace(deviceFingerprint) Then
                Throw New InvalidOperationException(
                "Activation identity is incomplete.")
            End If

            ' A blank current fingerprint fails before the policy is asked. Any binding status
            ' other than Matched also rejects the response.
            Dim currentDeviceFingerprint = GetCurrentDeviceFingerprint()

            If String.IsNullOrWhiteSpace(currentDeviceFingerprint) OrElse
           VelratoDeviceBindingPolicy.Evaluate(
               deviceFingerprint,
               currentDeviceFingerprint,
               True) <> SilaDeviceBindingStatus.Matched Then
                Throw New InvalidOperationException(
                "Activation response belongs to a different or unavailable device.")
            End If

            If VelratoClientLicenseState.ParseLicenseKind(state.LicenseKindText) =
           LicenseKind.Unknown Then
                Throw New InvalidOperationException(
                "Activation server returned an unsupported license kind.")
            End If

            ' Date.MinValue marks an unset time. Both the server time and the verified time must
            ' be real before they can drive the clock and the stored snapshot.
            If state.LastServerUtc = Date.MinValue OrElse
           state.LastVerifiedUtc = Date.MinValue Then
                Throw New InvalidOperationException(
                "Activation server did not return a trustworthy verification time.")
            End If

            Dim activationType = state.LegacyActivationType
            Dim safeOwnerName = state.ResolveLocalOwnerName(ownerName, activationCode)
            ' The expiry is converted to local time for the legacy fields. Date.MinValue is
            ' written when the server sent no ValidUntilUtc.
            Dim expiration = If(
            state.ValidUntilUtc.HasValue,
            state.ValidUntilUtc.Value.ToLocalTime(),
            Date.MinValue)

            Dim moduleText = NormalizeActivationModule(
            state.EntitlementsPipe)

            ' An activation date already in memory is kept, so a re-save does not move the
            ' original activation date. Now is used only when none is set yet.
            Dim originalDate = If(GlobalVariables.ActivationDateTime = Date.MinValue,
                                  Now,
                                  GlobalVariables.ActivationDateTime)

            ' The JSON store is the primary record and is written before everything else. If this
            ' call throws, no mirror, global or field below changes. The decision time falls back
            ' to LastServerUtc here as well, and both replacement flags pass straight through.
            JsonActivationHelper.Save_Json_Activation_Info(
            activationCode,
            deviceFingerprint,
            safeOwnerName,
            activationType,
            originalDate,
            0,
            expiration,
            True,
            state.LastVerifiedUtc.ToLocalTime(),
            state.LastVerifiedUtc.ToLocalTime(),
            moduleText,
            True,
            state.LicenseKindText,
            state.LicenseStatus,
            state.ValidUntilUtc,
            state.LastVerifiedUtc,
            state.LastServerUtc,
            state.MaximumDevices,
            state.EntitlementsVersion,
            state.ExpiryWarningDays,
            state.OfflineWarningDays,
            state.OfflineBlockDays,
            "ACTIVE",
            state.ResultCode,
            "NONE",
            If(state.DecisionUtc.HasValue,
               state.DecisionUtc.Value,
               state.LastServerUtc),
            allowActivationIdentityReplacement,
            True,
            state.BillingStartsAtUtc,
            state.AllowEarlyActivation,
            state.DurationMonths,
            state.HasBillingMetadata,
            allowPendingResetReplacement)

            ' Keep only a compatibility mirror in the legacy StoreDataSet.
            Try
                ' The mirror table is cleared before saving, so the save starts from an empty
                ' table. Any failure here, or in the save, is only traced because the JSON store
                ' already holds the activation.
                DorteNex.StoreDataSet.StoredaTable.Rows.Clear()

                DorteNex.StoreDataSet.Save_Activation_Info(
                activationCode,
                deviceFingerprint,
                safeOwnerName,
                activationType,
                originalDate,
                0,
                expiration,
                True,
                state.LastVerifiedUtc.ToLocalTime(),
                state.LastVerifiedUtc.ToLocalTime(),
                moduleText)
            Catch compatibilityErr As Exception
                Trace.WriteLine($"Compatibility activation file save was skipped. ErrorType={compatibilityErr.GetType().Name}")
            End Try

            ' This must be computed before the globals are overwritten just below; afterwards the
            ' identity would always match. It is True only when the machine was already protected
            ' with the same code and the same trimmed fingerprint, ignoring case. For example, a
            ' stored code "abc" with serial " X1 " matches a new "ABC" with "x1".
            Dim hadProtectedCurrentMachine =
            _localMachineProtected AndAlso
            String.Equals(
                GlobalVariables.ActivationKeyCode,
                activationCode,
                StringComparison.OrdinalIgnoreCase) AndAlso
            String.Equals(
                If(GlobalVariables.MachineSerial, "").Trim(),
                If(deviceFingerprint, "").Trim(),
                StringComparison.OrdinalIgnoreCase)

            GlobalVariables.ActivationKeyCode = activationCode
            GlobalVariables.ActivationKeyOwner = safeOwnerName
            GlobalVariables.MachineSerial = deviceFingerprint
            _localMachineProtected = True
            ' The verified server time is recorded before the device status and licence globals
            ' are set.
            SetVerifiedServerClock(state.LastServerUtc)
            _localDeviceBindingStatus = SilaDeviceBindingStatus.Matched

            GlobalVariables.ActivateionType = activationType
            GlobalVariables.ActivationExpireDate = expiration
            GlobalVariables.licFlag = True
            GlobalVariables.ActivationModule = moduleText

            ' The modern globals are applied after the legacy ones. The previous-identity flag
            ' tells that step whether this device was already protected under the same identity.
            ApplyModernGlobals(state, hadProtectedCurrentMachine)
            _localAuthorityDecision = "ACTIVE"
            ' A null result code is recorded as "OK".
            _localAuthorityResultCode = If(state.ResultCode, "OK")
            _localAuthorityStopScope = "NONE"
            _localAuthorityDecisionUtc = If(
            state.DecisionUtc.HasValue,
            New Date?(state.DecisionUtc.Value),
            New Date?(state.LastServerUtc))
            _localLicenseSource = "PROGRAMDATA"
            _isLocalLicenseInitialized = True

            ' The stored result has status Unchanged, the active message and the authority
            ' decision checked at the top.
            LastRefreshResult = SilaLicenseRefreshResult.FromStatus(
            SilaLicenseRefreshStatus.Unchanged,
            "License is active.",
            False,
            authority)

            ' Called last, once every licence global has its new value.
            GlobalVariables.ResetActivationPermissionCache()

        End SyncLock

    End Sub
    ''' <summary>
    ''' Stores the result as LastRefreshResult and hands it back, so callers can record and return
    ''' in one expression.
    ''' </summary>
    Private Function SetLastResult(
    result As SilaLicenseRefreshResult) _
    As SilaLicenseRefreshResult

        LastRefreshResult = result

        Return result

    End Function


    ''' <summary>
    ''' Any exception from the connectivity check counts as no internet.
    ''' </summary>
    Private Function HasInternet() As Boolean

        Try
            Return DorteNex.Sec_Ref.CheckInternet()
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Opening and disposing a connection is the whole probe. Any failure gives False, including
    ''' the throw from GetActivationConnectionString when a remembered identity is in use.
    ''' </summary>
    Private Function CanOpenActivationServer(
    timeoutSeconds As Integer) As Boolean

        Try
            Using connection As New SqlConnection(
            GetActivationConnectionString(timeoutSeconds))

                connection.Open()

                Return True

            End Using
        Catch
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Refuses to build a connection while the session runs on a remembered identity, and shows a
    ''' user-facing message instead.
    ''' </summary>
    Private Function GetActivationConnectionString(
    timeoutSeconds As Integer) As String

        If LicenseSession.UsingRememberedIdentity Then
            Throw New InvalidOperationException(
            "التفعيل يحتاج الاتصال بالشركة. انتظر عودة الاتصال.")
        End If

        ' The base connection string always gets encryption with a validated server certificate
        ' and no persisted credentials. The timeout is at least 1 second, so 0 or -5 becomes 1.
        Return New SqlConnectionStringBuilder(CStr(ServerConnectionString)) With {
        .Encrypt = True,
        .TrustServerCertificate = False,
        .PersistSecurityInfo = False,
        .ConnectTimeout = Math.Max(1, timeoutSeconds)
    }.ConnectionString

    End Function

    ''' <summary>
    ''' True only when captured work exists, its route is Legacy, a modern licence is loaded, its
    ''' kind is "Perpetual" after trimming and ignoring case, and an activation code is present. A
    ''' null capture gives False.
    ''' </summary>
    Public Function HasPerpetualSeatLicense() As Boolean
        Dim work = CaptureLicenseWork()
        Return work IsNot Nothing AndAlso
               work.Route = SilaLicenseRoute.Legacy AndAlso
               GlobalVariables.IsModernLicense AndAlso
               String.Equals(If(GlobalVariables.ModernLicenseKind, "").Trim(),
                             "Perpetual",
                             StringComparison.OrdinalIgnoreCase) AndAlso
               Not String.IsNullOrWhiteSpace(GlobalVariables.ActivationKeyCode)
    End Function

    ''' <summary>
    ''' Returns False for a pending reset or any blank argument. Otherwise it returns True only when
    ''' exactly one dbo.ActivationCodes row matches the code and app without a linked modern licence
    ''' id. The device is not required to match. Server errors propagate to the caller.
    ''' </summary>
    Public Function IsLegacyCodeUnlinkedOnline(
    code As String,
    device As String,
    app As String) As Boolean
        If IsActivationResetPending OrElse
           String.IsNullOrWhiteSpace(code) OrElse
           String.IsNullOrWhiteSpace(device) OrElse
           String.IsNullOrWhiteSpace(app) Then Return False
        Return LoadServerLicenseRow(code, device, app, False) IsNot Nothing
    End Function

    ''' <summary>
    ''' All work runs inside the activation store lock. Because AndAlso binds tighter than OrElse,
    ''' the identity-current check applies only when explicitReplacement is False. Blank input or a
    ''' changed identity returns False before the server is queried.
    ''' </summary>
    Public Function TryRecoverLegacyActivation(
    queriedActivationCode As String,
    queriedDeviceFingerprint As String,
    queriedApplicationCode As String,
    explicitReplacement As Boolean) As Boolean
        Return JsonActivationHelper.WithActivationStoreLock(Function()
            If String.IsNullOrWhiteSpace(queriedActivationCode) OrElse
               String.IsNullOrWhiteSpace(queriedDeviceFingerprint) OrElse
               String.IsNullOrWhiteSpace(queriedApplicationCode) OrElse
               Not explicitReplacement AndAlso
               Not IsRefreshIdentityCurrent(queriedApplicationCode,
                                            queriedActivationCode,
                                            queriedDeviceFingerprint) Then Return False
            ' The SQL read does not filter by device here. ReadRecoverableLegacyTerms still
            ' requires User_Serial to equal the queried device.
            Dim row = LoadServerLicenseRow(
                queriedActivationCode, queriedDeviceFingerprint,
                queriedApplicationCode, False)
            Dim terms = ReadRecoverableLegacyTerms(
                row,
                queriedActivationCode,
                queriedDeviceFingerprint,
                queriedApplicationCode)
            If terms Is Nothing Then Return False

            ' Failures in the save throw out of the lock rather than returning False, so the
            ' caller sees why a valid row could not be applied.
            SaveRecoveredLegacyActivation(
                row, terms, queriedActivationCode,
                queriedDeviceFingerprint, queriedApplicationCode,
                explicitReplacement)
            Return True
        End Function)
    End Function

    ''' <summary>
    ''' Builds recoverable terms from a legacy row, or returns Nothing as soon as any check fails.
    ''' That covers a missing row, missing or null columns, an identity mismatch, an inactive or
    ''' unlicensed row, and a bad decision time or type.
    ''' </summary>
    Private Function ReadRecoverableLegacyTerms(
    row As DataRow,
    code As String,
    device As String,
    app As String) As VelratoLegacyLicenseTerms
        If row Is Nothing Then Return Nothing
        ' All nine columns must exist and be non-null, or no terms are built.
        For Each col In {"ActivationCode", "User_Serial", "app_name",
                         "Activation_Status", "LIC_FLG", "DecisionUtc",
                         "Activation_type", "username", "ActivationModule"}
            If Not row.Table.Columns.Contains(col) OrElse row.IsNull(col) Then Return Nothing
        Next
        ' The row's trimmed code, device and app must equal the queried values, ignoring case.
        Dim revokedCode = Convert.ToString(row("ActivationCode")).Trim()
        Dim boundDevice = Convert.ToString(row("User_Serial")).Trim()
        Dim boundApp = Convert.ToString(row("app_name")).Trim()
        If Not String.Equals(revokedCode, code, StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(boundDevice, device, StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(boundApp, app, StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Dim wasActive As Boolean
        Dim wasLicensed As Boolean
        ' Both flags must be readable as booleans and both must be True.
        If Not TryReadBoolean(row("Activation_Status"), wasActive) OrElse Not wasActive OrElse
           Not TryReadBoolean(row("LIC_FLG"), wasLicensed) OrElse Not wasLicensed Then Return Nothing
        ' DecisionUtc is the server's SYSUTCDATETIME from the query. It must arrive typed as a
        ' Date and not normalize to Date.MinValue.
        If Not TypeOf row("DecisionUtc") Is Date Then Return Nothing
        Dim decisionUtc = NormalizeUtc(CDate(row("DecisionUtc")))
        If decisionUtc = Date.MinValue Then Return Nothing
        ' Only these three exact type strings are accepted after trimming, and the comparison is
        ' case-sensitive.
        Dim activationType = Convert.ToString(row("Activation_type")).Trim()
        If activationType <> "Full Version" AndAlso
           activationType <> "Trail Version" AndAlso
           activationType <> "Subscription" Then Return Nothing

        Dim terms As New VelratoLegacyLicenseTerms With {
            .ActivationType = activationType,
            .Owner = Convert.ToString(row("username"))
        }
        ' Trial and subscription rows need all three term columns. They must also satisfy
        ' TrialDays >= 0, StartsAt <= decision time < ExpiresAt, and StartsAt <= ExpiresAt. A
        ' trial whose expiry lies one day before the server time therefore fails.
        If activationType <> "Full Version" Then
            If Not row.Table.Columns.Contains("ActivationExpire") OrElse
               Not VelratoActivationFallbackPolicy.TryReadOriginalDate(row("ActivationExpire"), terms.ExpiresAt) OrElse
               Not row.Table.Columns.Contains("ActivationTrailStart") OrElse
               Not VelratoActivationFallbackPolicy.TryReadOriginalDate(row("ActivationTrailStart"), terms.StartsAt) OrElse
               Not row.Table.Columns.Contains("ActivationTrailPeriod") OrElse
               Not Integer.TryParse(Convert.ToString(row("ActivationTrailPeriod")), terms.TrialDays) OrElse
               terms.TrialDays < 0 OrElse terms.ExpiresAt.ToUniversalTime() <= decisionUtc OrElse
               terms.StartsAt.ToUniversalTime() > decisionUtc OrElse
               terms.StartsAt > terms.ExpiresAt Then Return Nothing
        Else
            ' For a full version the dates are optional, and a failed read is ignored here.
            If row.Table.Columns.Contains("ActivationTrailStart") Then
                VelratoActivationFallbackPolicy.TryReadOriginalDate(row("ActivationTrailStart"), terms.StartsAt)
            End If
            If row.Table.Columns.Contains("ActivationExpire") Then
                VelratoActivationFallbackPolicy.TryReadOriginalDate(row("ActivationExpire"), terms.ExpiresAt)
            End If
            ' With no usable start date, activeDate plus an optional activetime is parsed instead,
            ' joined with a space.
            If terms.StartsAt = Date.MinValue AndAlso
               row.Table.Columns.Contains("activeDate") AndAlso Not row.IsNull("activeDate") Then
                Dim activeStamp = Convert.ToString(row("activeDate"))
                If row.Table.Columns.Contains("activetime") AndAlso Not row.IsNull("activetime") Then
                    activeStamp &= " " & Convert.ToString(row("activetime"))
                End If
                ' StartsAt is reset after a failed parse, so a partial value from the failed read
                ' is not kept.
                If Not VelratoActivationFallbackPolicy.TryReadOriginalDate(activeStamp, terms.StartsAt) Then
                    terms.StartsAt = Date.MinValue
                End If
            End If
            ' Integer.TryParse writes 0 into TrialDays when parsing fails.
            If row.Table.Columns.Contains("ActivationTrailPeriod") Then
                Integer.TryParse(Convert.ToString(row("ActivationTrailPeriod")), terms.TrialDays)
            End If
        End If
        Return terms
    End Function

    ''' <summary>
    ''' Rechecks the identity after the server round trip, then writes the recovered legacy terms to
    ''' the JSON store and reloads the licence from it. Any mismatch or reload failure throws.
    ''' </summary>
    Private Sub SaveRecoveredLegacyActivation(
    row As DataRow, terms As VelratoLegacyLicenseTerms,
    code As String, device As String, app As String, explicitReplacement As Boolean)
        If IsActivationResetPending Then Throw New InvalidOperationException("Activation reset is pending.")
        ' The device must be the current machine and the app the configured application name. The
        ' identity must still be current unless this is an explicit replacement.
        If Not String.Equals(GetCurrentDeviceFingerprint(), device, StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(Convert.ToString(My.Settings.ApplicationName_).Trim(), app, StringComparison.OrdinalIgnoreCase) OrElse
           Not explicitReplacement AndAlso Not IsRefreshIdentityCurrent(app, code, device) Then
            Throw New InvalidOperationException("Activation identity changed during legacy verification.")
        End If
        ' The server's decision time serves as the verified time, server time and decision time
        ' for the recovered record.
        Dim decisionUtc = NormalizeUtc(CDate(row("DecisionUtc")))
        JsonActivationHelper.Save_Json_Activation_Info(
            code, device, terms.Owner, terms.ActivationType,
            terms.StartsAt, terms.TrialDays, terms.ExpiresAt,
            True, decisionUtc.ToLocalTime(), decisionUtc.ToLocalTime(),
            NormalizeActivationModule(row("ActivationModule")), False, "", "",
            Nothing, decisionUtc, decisionUtc, 1, 0, 7, 30, 40, "ACTIVE",
            "LEGACY_OK", "NONE", decisionUtc, explicitReplacement, True,
            Nothing, False, Nothing, False, False)
        ' The store is reloaded at once, and anything other than Success aborts the recovery with
        ' an exception.
        If EnsureLocalLicenseInitialized(True, Nothing, False).Status <> SilaLicenseRefreshStatus.Success Then
            Throw New InvalidOperationException("The recovered activation could not be loaded safely.")
        End If
        LastRefreshResult = SilaLicenseRefreshResult.FromStatus(
            SilaLicenseRefreshStatus.Success,
            "Legacy activation was recovered on its original device.",
            False,
            SilaLicenseAuthorityPolicy.Classify(
                "OK", "ACTIVE", "NONE", decisionUtc))
    End Sub

    ''' <summary>
    ''' Returns the single legacy dbo.ActivationCodes row for the code and app. It returns Nothing
    ''' when a modern licence claims the code, when the row count is not exactly one, or when the
    ''' identity does not match.
    ''' </summary>
    Private Function LoadServerLicenseRow(
    queriedActivationCode As String,
    queriedDeviceFingerprint As String,
    queriedApplicationCode As String,
    Optional requireDeviceMatch As Boolean = True) As DataRow

        Using connection As New SqlConnection(
    GetActivationConnectionString(8))

            ' The batch first looks for a lic.Licenses entry matching the code with spaces removed
            ' and case ignored, or one linked to the legacy row. A match ends the batch with no
            ' rows. Error 208 (missing object) alone is swallowed; other errors are thrown. On
            ' error 207 (missing LicenseId column) the select is retried with a NULL
            ' ModernLicenseId.
            Using command As New SqlCommand(
        "
-- Probe using SELECT permissions; do not require database-wide metadata grants.
-- Only an absent object permits fallback. Permission/schema errors fail closed.
DECLARE @KnownModern bit = 0;
BEGIN TRY
    EXEC sys.sp_executesql N'
        SELECT @Found = CASE WHEN EXISTS (
            SELECT 1 FROM lic.Licenses AS l
            WHERE UPPER(REPLACE(LTRIM(RTRIM(l.ActivationCode)), N'' '', N'''')) =
                  UPPER(REPLACE(LTRIM(RTRIM(@Code)), N'' '', N''''))
               OR EXISTS (SELECT 1 FROM dbo.ActivationCodes AS c
                          WHERE c.id = l.LegacyActivationCodeId
                            AND c.ActivationCode = @Code AND c.app_name = @App)
        ) THEN 1 ELSE 0 END',
        N'@Code nvarchar(75), @App nvarchar(50), @Found bit OUTPUT',
        @Code=@ActivationCode, @App=@AppName, @Found=@KnownModern OUTPUT;
END TRY
BEGIN CATCH
    IF ERROR_NUMBER() <> 208 THROW;
END CATCH;
IF @KnownModern = 1 RETURN;
DECLARE @sql nvarchar(max) = N'
SELECT TOP(2) ActivationCode, User_Serial, app_name, Activation_Status,
       LIC_FLG, ActivationModule, PermissionUpdated,
       Activation_type, ActivationExpire, ActivationTrailStart, ActivationTrailPeriod,
       username, activeDate, activetime, SYSUTCDATETIME() AS DecisionUtc, ';
DECLARE @tail nvarchar(max) = N' AS ModernLicenseId FROM dbo.ActivationCodes
                                WHERE ActivationCode=@Code AND app_name=@App';
DECLARE @query nvarchar(max) = @sql + N'LicenseId' + @tail;
BEGIN TRY
    EXEC sys.sp_executesql @query, N'@Code nvarchar(75), @App nvarchar(50)',
        @Code=@ActivationCode, @App=@AppName;
END TRY
BEGIN CATCH
    IF ERROR_NUMBER() <> 207 THROW;
    SET @query = @sql + N'CAST(NULL AS bigint)' + @tail;
    EXEC sys.sp_executesql @query, N'@Code nvarchar(75), @App nvarchar(50)',
        @Code=@ActivationCode, @App=@AppName;
END CATCH;",
            connection)

                ' The batch compares only code and app. The device is compared in code after the
                ' fill.
                command.Parameters.Add(
                    "@UserSerial",
                    SqlDbType.NVarChar).Value =
                queriedDeviceFingerprint

                command.Parameters.Add(
                    "@ActivationCode",
                    SqlDbType.NVarChar).Value =
                queriedActivationCode

                command.Parameters.Add(
                    "@AppName",
                    SqlDbType.NVarChar).Value =
                queriedApplicationCode

                command.CommandTimeout = 8

                Using adapter As New SqlDataAdapter(command)

                    Dim table As New DataTable()

                    adapter.Fill(table)

                    ' TOP(2) lets the count expose duplicates. Zero rows, meaning a known modern
                    ' licence or no row, and two rows, meaning an ambiguous row, both give
                    ' Nothing.
                    If table.Rows.Count <> 1 Then Return Nothing
                    Dim row = table.Rows(0)
                    ' A non-null ModernLicenseId means the row is linked to a modern licence and
                    ' is rejected. The device comparison applies only when requireDeviceMatch is
                    ' True.
                    If Not row.IsNull("ModernLicenseId") OrElse
                       Not String.Equals(Convert.ToString(row("ActivationCode")).Trim(),
                                         queriedActivationCode,
                                         StringComparison.OrdinalIgnoreCase) OrElse
                       Not String.Equals(Convert.ToString(row("app_name")).Trim(),
                                         queriedApplicationCode,
                                         StringComparison.OrdinalIgnoreCase) OrElse
                       (requireDeviceMatch AndAlso
                        Not String.Equals(Convert.ToString(row("User_Serial")).Trim(),
                                          queriedDeviceFingerprint,
                                          StringComparison.OrdinalIgnoreCase)) Then Return Nothing

                    Return row

                End Using

            End Using

        End Using

    End Function

    ''' <summary>
    ''' On the legacy route, reads this code's PermissionUpdated on the activation server: 0 means
    ''' the server changed its permissions since this device last took them, so the licence is
    ''' refreshed online and, when that succeeded, the update is marked handled. Nothing when no
    ''' update waits or the server can't be read; otherwise the refresh result (ModuleChanged says
    ''' whether the modules changed).
    ''' </summary>
    Public Function CheckPermissionUpdate() As SilaLicenseRefreshResult
        Dim code = If(GlobalVariables.ActivationKeyCode, String.Empty).Trim()
        If Not CanUseLegacy() OrElse code = "" OrElse IsActivationResetPending Then Return Nothing
        Dim device = GetCurrentDeviceFingerprint()
        Dim app = Convert.ToString(My.Settings.ApplicationName_).Trim()
        Dim handled As Boolean
        Try
            Dim row = LoadServerLicenseRow(code, device, app)
            ' A PermissionUpdated value that cannot be read, or reads True, means no update is
            ' waiting. Any server error also gives Nothing.
            If row Is Nothing OrElse Not TryReadBoolean(row("PermissionUpdated"), handled) OrElse handled Then Return Nothing
        Catch
            Return Nothing
        End Try
        Dim result = TryRefreshLicenseOnline(SilaLicenseRefreshMode.Manual)
        ' The flag is marked only after Success or Unchanged. A failed refresh leaves it at 0, so
        ' the next check tries again.
        If result.Status = SilaLicenseRefreshStatus.Success OrElse result.Status = SilaLicenseRefreshStatus.Unchanged Then
            MarkPermissionUpdateHandled(code, device, app)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Sets PermissionUpdated to 1 on the row matching device, code and app. Errors are swallowed,
    ''' which leaves the flag at 0 and leads to another refresh later.
    ''' </summary>
    Private Sub MarkPermissionUpdateHandled(
    queriedActivationCode As String,
    queriedDeviceFingerprint As String,
    queriedApplicationCode As String)
        Try
            Using connection As New SqlConnection(
    GetActivationConnectionString(8))

                Using command As New SqlCommand(
"
UPDATE ActivationCodes
SET PermissionUpdated=1
WHERE User_Serial=@UserSerial
  AND ActivationCode=@ActivationCode
  AND app_name=@AppName",
    connection)

                    command.Parameters.Add(
                        "@UserSerial",
                        SqlDbType.NVarChar).Value =
                    queriedDeviceFingerprint

                    command.Parameters.Add(
                        "@ActivationCode",
                        SqlDbType.NVarChar).Value =
                    queriedActivationCode

                    command.Parameters.Add(
                        "@AppName",
                        SqlDbType.NVarChar).Value =
                    queriedApplicationCode

                    command.CommandTimeout = 8

                    connection.Open()

                    command.ExecuteNonQuery()

                End Using

            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Applies an authoritative server stop by turning licFlag off. The status, kind, modules,
    ''' expiry and times are updated from the state where it has them; absent values keep the
    ''' existing globals.
    ''' </summary>
    Private Sub SaveAuthoritativeStopState(
    state As VelratoClientLicenseState,
    authority As VelratoLicenseAuthorityDecision)

        If state Is Nothing Then
            Throw New ArgumentNullException(NameOf(state))
        End If

        If authority Is Nothing OrElse
       authority.Kind <> SilaLicenseAuthorityKind.AuthoritativeStop Then

            Throw New InvalidOperationException(
            "Only an authoritative server stop can disable a trusted license.")

        End If

        GlobalVariables.licFlag = False

        GlobalVariables.IsModernLicense = True

        ' A blank licence status falls back to the authority's result code.
        GlobalVariables.ModernLicenseStatus =
        If(String.IsNullOrWhiteSpace(state.LicenseStatus),
           authority.ResultCode,
           state.LicenseStatus)

        If Not String.IsNullOrWhiteSpace(state.LicenseKindText) Then
            GlobalVariables.ModernLicenseKind = state.LicenseKindText
        End If

        If Not String.IsNullOrWhiteSpace(state.EntitlementsPipe) Then
            GlobalVariables.ActivationModule =
            NormalizeActivationModule(state.EntitlementsPipe)
        End If

        If state.ValidUntilUtc.HasValue Then
            GlobalVariables.ActivationExpireDate =
            state.ValidUntilUtc.Value.ToLocalTime()
        End If

        If state.LastServerUtc <> Date.MinValue Then
            GlobalVariables.LastLicenseServerUtc =
            NormalizeUtc(state.LastServerUtc)
        End If

        If authority.ConfirmedAtUtc.HasValue Then
            GlobalVariables.LastLicenseVerifiedUtc =
            NormalizeUtc(authority.ConfirmedAtUtc.Value)
        End If

        ' The in-memory authority is applied before the durable save, so memory reflects the stop
        ' even when the snapshot cannot be persisted. The legacy mirror is touched only after a
        ' successful snapshot.
        ApplyInMemoryAuthority(authority)
        If TrySaveCurrentLicenseSnapshot(
            False,
            GlobalVariables.ActivationModule,
            authority) Then

            Try
                DorteNex.StoreDataSet.Update_LicenseStatus(False)
                DorteNex.StoreDataSet.Update_ActivationModule(
                    GlobalVariables.ActivationModule)
            Catch compatibilityErr As Exception
                Trace.WriteLine($"Compatibility stop mirror update was skipped. ErrorType={compatibilityErr.GetType().Name}")
            End Try

        End If

        ' Set even when the snapshot was not saved, because the stop is already in effect in
        ' memory.
        _isLocalLicenseInitialized = True

        GlobalVariables.ResetActivationPermissionCache()

    End Sub
    ''' <summary>
    ''' Records a confirmed licence flag and module set. Disabling is allowed only under an
    ''' AuthoritativeStop. Returns whether the durable snapshot was saved.
    ''' </summary>
    Private Function SaveConfirmedLicenseState(
    confirmedLicFlag As Boolean,
    moduleText As String,
    authority As VelratoLicenseAuthorityDecision) As Boolean

        If authority Is Nothing Then
            Throw New ArgumentNullException(NameOf(authority))
        End If

        If Not confirmedLicFlag AndAlso
       authority.Kind <> SilaLicenseAuthorityKind.AuthoritativeStop Then

            Throw New InvalidOperationException(
            "A non-authoritative result cannot disable the local license.")

        End If

        GlobalVariables.licFlag = confirmedLicFlag

        GlobalVariables.ActivationModule =
        NormalizeActivationModule(moduleText)

        ' A confirmation time sets both the verified time and the server time to the same
        ' normalized value.
        If authority.ConfirmedAtUtc.HasValue Then

            GlobalVariables.LastLicenseVerifiedUtc =
            NormalizeUtc(authority.ConfirmedAtUtc.Value)

            GlobalVariables.LastLicenseServerUtc =
            GlobalVariables.LastLicenseVerifiedUtc

        End If

        ApplyInMemoryAuthority(authority)

        Dim snapshotSaved = TrySaveCurrentLicenseSnapshot(
        confirmedLicFlag,
        GlobalVariables.ActivationModule,
        authority)

        ' The legacy mirror follows only a saved snapshot, and its failures are traced without
        ' changing the return value.
        If snapshotSaved Then

            Try
                DorteNex.StoreDataSet.Update_LicenseStatus(
                    GlobalVariables.licFlag)

                DorteNex.StoreDataSet.Update_ActivationModule(
                    GlobalVariables.ActivationModule)
            Catch compatibilityErr As Exception
                Trace.WriteLine($"Compatibility license mirror update was skipped. ErrorType={compatibilityErr.GetType().Name}")
            End Try

        End If

        GlobalVariables.ResetActivationPermissionCache()

        Return snapshotSaved

    End Function
    ''' <summary>
    ''' Wraps SaveCurrentLicenseSnapshot. A stale-authority exception is rethrown to the caller,
    ''' while any other failure is traced with the authority kind and result code and returns False.
    ''' </summary>
    Private Function TrySaveCurrentLicenseSnapshot(
    confirmedLicFlag As Boolean,
    moduleText As String,
    authority As VelratoLicenseAuthorityDecision) As Boolean

        Try
            SaveCurrentLicenseSnapshot(
            confirmedLicFlag,
            moduleText,
            authority)

            Return True

        Catch stale As SilaActivationStaleAuthoritySnapshotException

            Throw

        Catch snapshotErr As Exception

            Trace.WriteLine(
            "Durable authority decision could not be persisted. " &
            $"Kind={authority.Kind}; Result={authority.ResultCode}; " &
            $"ErrorType={snapshotErr.GetType().Name}")

            Return False

        End Try

    End Function

End Module
