''' <summary>
''' Keeps, per company, a snapshot of the startup identity read from the online registry, so that a
''' branch machine can later rebuild that identity and decide on an offline licence grant without
''' reaching the registry. CaptureCurrent builds the snapshot, and RememberCurrent stores it only
''' for companies that already have a branch profile. Resolve and Decode turn the snapshot back into
''' a startup identity after checking tenant binding, digest format and registry scope.
''' GrantDecision adds the cloud company state on top of that check before delegating to
''' VelratoBranchLicence.Evaluate, and ObserveCloudDenial pushes cloud denials into stored grants.
''' The RegistryScope hash is the key that ties a snapshot to one server and database.
''' </summary>
Friend NotInheritable Class SilaBranchStartupIdentity

    ''' <summary>
    ''' Arabic user-facing text exposed to the rest of the assembly; nothing in this class reads it.
    ''' </summary>
    Friend Const MissingLine As String = "هذا الجهاز لم يفتح الشركة والاتصال متاح بعد آخر تحديث. " &
                                         "انتظر عودة الاتصال وافتح الشركة مرة واحدة، وبعدها يكمل العمل على الفرع عند أي انقطاع."

    ''' <summary>
    ''' Every member is Shared, so the private constructor blocks instantiation.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Under online binding the cloud profile's registry database is used, and Nothing is returned
    ''' while the cloud runtime is not ready. Otherwise the connection string is built from the
    ''' saved settings on the branch fallback's online-access port.
    ''' </summary>
    Friend Shared Function OnlineRegistryConnection() As String
        If SilaCloudRuntime.IsOnlineBinding Then
            If Not SilaCloudRuntime.IsReady Then Return Nothing
            Return SilaCloudRuntime.ConnectionString(SilaCloudRuntime.Profile.RegistryDatabase)
        End If
        Dim candidate As New SilaStartupConnectionProfile(My.Settings.server_name,
            My.Settings.name_sa, My.Settings.pas_sa, My.Settings.Company_db, False)
        Return SilaStartupConnectionDefaults.BuildCompanyConnectionString(
            candidate, candidate.CompanyDatabase, SilaBranchFallback.OnlineAccessPort)
    End Function

    Friend Shared Function CaptureCurrent(company As String) As SilaBranchRememberedIdentity
        Dim connection As String = Nothing
        ' The connection is handed to the call, and its catalog and scope hash become part of the
        ' snapshot below.
        Dim identity = SilaActivationRuntime.OnlineStartupIdentity(company, connection)
        If identity Is Nothing Then Return Nothing
        Dim captured As New SilaBranchRememberedIdentity With {
            .IdentityStatus = CInt(identity.Status),
            .IdentityCapturedTicks = Date.UtcNow.Ticks,
            .RegistryDatabase = New SqlClient.SqlConnectionStringBuilder(connection).InitialCatalog,
            .RegistryServerKey = RegistryScope(connection)
        }
        ' The NUL separator keeps the connection string and the registry key from running
        ' together. Resolve later requires this digest to be 32 uppercase hex characters.
        captured.SelectionDigest = VelratoGroupedPaths.Hash(connection & ChrW(0) & identity.RegistryKey)
        If SilaCloudRuntime.IsOnlineBinding AndAlso SilaCloudRuntime.IsReady Then
            Dim mapped = SilaCloudRuntime.Profile.Companies.FirstOrDefault(
                Function(c) String.Equals(c.DatabaseName, company, StringComparison.OrdinalIgnoreCase))
            ' A cloud business id is recorded only when the company maps to a cloud entry under
            ' managed entitlement. That id is what RequiresCloudGrant and GrantDecision key on.
            ' The tenant id is recorded whenever online binding is ready.
            If mapped IsNot Nothing AndAlso SilaCloudRuntime.UsesManagedEntitlement Then
                captured.CloudBusinessId = mapped.BusinessId
            End If
            captured.CloudTenantId = SilaCloudRuntime.BoundTenantId
        End If
        Dim business = identity.Identity
        ' Without a business identity these fields keep their default values, which is exactly
        ' what Decode demands for LegacyBinding and NoBusinessWrites.
        If business IsNot Nothing Then
            captured.BusinessId = business.BusinessId
            captured.AssociationId = business.AssociationId
            captured.GroupedRequired = business.GroupedRequired
            captured.AssociatedFromBusinessId = business.AssociatedFromBusinessId
        End If
        Return captured
    End Function

    ''' <summary>
    ''' Only companies that already have a stored profile are refreshed. Failures are traced by type
    ''' name and swallowed so startup continues, but OutOfMemoryException still propagates.
    ''' </summary>
    Friend Shared Sub RememberCurrent(company As String)
        Try
            If Not VelratoBranchProfileStore.HasAny Then Return
            If VelratoBranchProfileStore.TryLoad(company) Is Nothing Then Return
            Dim captured = CaptureCurrent(company)
            If captured IsNot Nothing Then
                VelratoBranchProfileStore.RememberIdentity(company, captured)
            End If
        Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
            Trace.WriteLine("Branch identity could not be recorded: " & ex.GetType.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Under online binding, a non-service call requires the snapshot's tenant to equal the bound
    ''' tenant. Offline, a non-service call rejects any snapshot that carries a cloud tenant.
    ''' Service calls skip both tenant checks.
    ''' </summary>
    Friend Shared Function Resolve(profile As SilaBranchLocalProfile,
                                   configuration As String, key As String,
                                   Optional service As Boolean = False) As VelratoCompanyStartupIdentity
        If profile Is Nothing OrElse profile.RememberedIdentity Is Nothing Then Return Nothing
        Dim captured = profile.RememberedIdentity
        If SilaCloudRuntime.IsOnlineBinding AndAlso Not service Then
            If captured.CloudTenantId = Guid.Empty OrElse captured.CloudTenantId <> SilaCloudRuntime.BoundTenantId Then Return Nothing
            If String.IsNullOrEmpty(configuration) Then
                ' With no configuration, the stored RegistryServerKey is passed as the verified
                ' scope, so Decode's scope test reduces to requiring a non-empty stored key.
                If Not Text.RegularExpressions.Regex.IsMatch(If(captured.SelectionDigest, ""), "^[A-F0-9]{32}$") Then Return Nothing
                Return Decode(profile, Nothing, key, captured.RegistryServerKey)
            End If
        Else
            If Not service AndAlso captured.CloudTenantId <> Guid.Empty Then Return Nothing
        End If
        Return Decode(profile, configuration, key)
    End Function

    Friend Shared Function GrantDecision(company As String, configuration As String, machine As String,
                                         Optional service As Boolean = False) As SilaOfflineLicenceDecision
        Dim source = "legacy"
        Dim businessId As Guid? = Guid.Empty
        ' Defaults for the legacy path: an empty business id and a scope taken from the given
        ' configuration, if any.
        Dim registryServerKey = If(String.IsNullOrEmpty(configuration), Nothing, RegistryScope(configuration))
        Dim captured = VelratoBranchProfileStore.TryLoad(company)
        Dim remembered = If(captured Is Nothing, Nothing, captured.RememberedIdentity)
        ' The cloud path is taken only when the snapshot has a cloud business id, and only under
        ' online binding or for a service call.
        If (SilaCloudRuntime.IsOnlineBinding OrElse (service AndAlso remembered IsNot Nothing)) AndAlso
           remembered IsNot Nothing AndAlso remembered.CloudBusinessId <> Guid.Empty Then
            ' The snapshot must still resolve, and the last refresh failure must not be a
            ' confirmed denial.
            If Resolve(captured, configuration, company, service) Is Nothing OrElse
               SilaCloudRuntime.IsConfirmedDenial(SilaCloudRuntime.LastRefreshFailure) Then Return Nothing
            businessId = remembered.CloudBusinessId
            source = "cloud"
            ' The stored scope replaces the configuration's scope, so Evaluate sees the scope the
            ' snapshot was captured under even when the configuration is empty.
            registryServerKey = remembered.RegistryServerKey
            If SilaCloudRuntime.IsReady Then
                Dim mapped = SilaCloudRuntime.Profile.Companies.FirstOrDefault(
                    Function(c) String.Equals(company, c.DatabaseName, StringComparison.OrdinalIgnoreCase))
                ' When the cloud profile is loaded, the company must map to the same business,
                ' must not be blocked, and must be Paid or TrialActive.
                If mapped Is Nothing OrElse mapped.LicenseBlocked OrElse mapped.BusinessId <> businessId.Value OrElse
                   (mapped.Lifecycle <> "Paid" AndAlso mapped.Lifecycle <> "TrialActive") Then Return Nothing
                ' For a trial the deadline is the trial expiry. For a Paid subscription it is the
                ' licence expiry. Other kinds have no deadline. The comparison uses >=, so a
                ' TrialActive company whose expiry equals the trusted cloud time is already
                ' denied.
                Dim deadline = If(mapped.Lifecycle = "TrialActive", mapped.TrialExpiresUtc,
                    If(mapped.LicenseKind = "Subscription", mapped.LicenseExpiresUtc, CType(Nothing, Date?)))
                If deadline IsNot Nothing AndAlso SilaCloudRuntime.TrustedCloudUtc >= deadline.Value.ToUniversalTime Then
                    Return Nothing
                End If
            End If
        ElseIf SilaCloudRuntime.IsOnlineBinding Then
            Return Nothing
        ElseIf SilaActivationRuntime.CaptureLicenseWork().Route <> SilaLicenseRoute.Legacy Then
            Return Nothing
        End If
        ' The lambda lets Evaluate ask whether a saved state predates the clone-detection mark.
        Return VelratoBranchLicence.Evaluate(Nothing, company, machine, Date.UtcNow,
                                          Function(savedUtc) SilaDeviceIdentity.SavedStatePrecedesCloneMark(
                                              SilaDeviceIdentity.CloneDetectedAtUtc, savedUtc),
                                          source, Convert.ToString(SystemTypeName), businessId, registryServerKey)
    End Function

    ''' <summary>
    ''' An empty tenant is ignored. An empty database applies the denial to every stored profile of
    ''' that tenant that has a cloud business id. Otherwise the denial is limited to that database,
    ''' and only when the business matches.
    ''' </summary>
    Friend Shared Sub ObserveCloudDenial(tenant As Guid, database As String, business As Guid, observedUtc As Date)
        If tenant = Guid.Empty Then Return
        Try
            If Not VelratoBranchProfileStore.HasAny Then Return
            For Each profile In VelratoBranchProfileStore.ListAll
                Dim captured = profile.RememberedIdentity
                If captured Is Nothing OrElse captured.CloudTenantId <> tenant OrElse captured.CloudBusinessId = Guid.Empty Then Continue For
                If Not String.IsNullOrEmpty(database) AndAlso (Not String.Equals(database, profile.CompanyDatabase,
                    StringComparison.OrdinalIgnoreCase) OrElse captured.CloudBusinessId <> business) Then Continue For
                Try
                    ' If recording fails, the grant is invalidated instead. Each failure is traced
                    ' and the loop moves on to the next profile.
                    VelratoBranchLicence.RecordCloudDenial(Nothing, profile.CompanyDatabase, captured.CloudBusinessId, observedUtc)
                Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
                    Trace.WriteLine("Branch cloud denial write failed: " & ex.GetType.Name)
                    Try
                        VelratoBranchLicence.InvalidateGrant(Nothing, profile.CompanyDatabase)
                    Catch secondary As Exception When TypeOf secondary IsNot OutOfMemoryException
                        Trace.WriteLine("Branch grant invalidation failed: " & secondary.GetType.Name)
                    End Try
                End Try
            Next
        Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
            Trace.WriteLine("Branch cloud denial persistence failed: " & ex.GetType.Name)
        End Try
    End Sub

    ''' <summary>
    ''' This mirrors the cloud-business condition GrantDecision uses to choose its cloud path.
    ''' </summary>
    Friend Shared Function RequiresCloudGrant(profile As SilaBranchLocalProfile) As Boolean
        Return profile IsNot Nothing AndAlso profile.RememberedIdentity IsNot Nothing AndAlso profile.RememberedIdentity.CloudBusinessId <> Guid.Empty
    End Function

    Friend Shared Function MayUseGrant(result As SilaLocalLicenseInitializationResult) As Boolean
        ' Any reason code blocks the grant. A transient InvalidOrExpired result qualifies only
        ' under managed entitlement. Statuses not listed return False.
        If result Is Nothing OrElse Not String.IsNullOrEmpty(result.ReasonCode) Then Return False
        Select Case result.Status
            Case SilaLocalLicenseInitializationStatus.ActivationRequired
                Return True
            Case SilaLocalLicenseInitializationStatus.InvalidOrExpired
                Return result.IsTransient AndAlso SilaCloudRuntime.UsesManagedEntitlement
            Case SilaLocalLicenseInitializationStatus.LoadFailed
                Return result.IsTransient
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Trimming and invariant upper-casing make " srv " with "db" hash the same as "SRV" with "DB".
    ''' A missing server or catalog yields an empty string, which Decode treats as no match. A
    ''' malformed connection string makes the builder throw.
    ''' </summary>
    Friend Shared Function RegistryScope(configuration As String) As String
        Dim builder As New SqlClient.SqlConnectionStringBuilder(configuration)
        If String.IsNullOrWhiteSpace(builder.DataSource) OrElse String.IsNullOrWhiteSpace(builder.InitialCatalog) Then Return String.Empty
        Return VelratoGroupedPaths.Hash(builder.DataSource.Trim.ToUpperInvariant & ChrW(0) & builder.InitialCatalog.Trim.ToUpperInvariant)
    End Function

    Friend Shared Function Decode(profile As SilaBranchLocalProfile, configuration As String, registryKey As String, Optional verifiedScope As String = Nothing) As VelratoCompanyStartupIdentity
        ' The registry key must name the profile's own database, compared without case.
        If profile Is Nothing OrElse Not String.Equals(profile.CompanyDatabase, registryKey, StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Dim captured = profile.RememberedIdentity
        If captured Is Nothing OrElse captured.IdentityCapturedTicks <= 0 Then Return Nothing
        ' A supplied verified scope takes precedence over one computed from the configuration.
        ' Scopes are compared ordinally.
        Dim scope = If(verifiedScope, If(String.IsNullOrEmpty(configuration), String.Empty, RegistryScope(configuration)))
        If String.IsNullOrEmpty(scope) OrElse Not String.Equals(captured.RegistryServerKey, scope, StringComparison.Ordinal) Then Return Nothing
        Dim status = CType(captured.IdentityStatus, SilaCompanyStartupIdentityStatus)
        Dim identity As VelratoCompanyBusinessIdentity = Nothing
        Select Case status
            Case SilaCompanyStartupIdentityStatus.LegacyBinding,
                 SilaCompanyStartupIdentityStatus.NoBusinessWrites
                ' Legacy and no-write snapshots must carry no business fields at all.
                If captured.BusinessId <> Guid.Empty OrElse captured.AssociationId <> Guid.Empty OrElse
                   captured.GroupedRequired OrElse captured.AssociatedFromBusinessId IsNot Nothing Then Return Nothing
            Case SilaCompanyStartupIdentityStatus.EstablishedIdentity
                ' An established identity needs business and association ids. Grouped-required
                ' implies an associated-from id, and an associated-from id that is present must
                ' not be empty.
                If captured.BusinessId = Guid.Empty OrElse captured.AssociationId = Guid.Empty OrElse
                   (captured.GroupedRequired AndAlso captured.AssociatedFromBusinessId Is Nothing) OrElse
                   (captured.AssociatedFromBusinessId IsNot Nothing AndAlso captured.AssociatedFromBusinessId.Value = Guid.Empty) Then Return Nothing
                identity = New VelratoCompanyBusinessIdentity(registryKey, captured.BusinessId,
                    captured.AssociationId, captured.GroupedRequired, captured.AssociatedFromBusinessId)
            Case Else
                ' Stored status numbers outside the three known values are rejected.
                Return Nothing
        End Select
        Return New VelratoCompanyStartupIdentity(registryKey, status, identity)
    End Function

    Friend Shared Async Function ReadOnlineAsync(configuration As String, company As String) As Task(Of VelratoCompanyStartupIdentity)
        ' The 8-second connect timeout sits inside the 12-second overall wait below.
        Dim connection As New SqlClient.SqlConnectionStringBuilder(configuration) With {.ConnectTimeout = 8}
        Dim pending = Task.Run(Function() VelratoCompanyBusinessRegistry.CaptureForStartup(connection.ConnectionString, company))
        If Await Task.WhenAny(pending, Task.Delay(TimeSpan.FromSeconds(12))) IsNot pending Then
            ' On timeout the capture keeps running. This continuation observes and traces its
            ' eventual fault so the exception does not go unobserved.
            pending.ContinueWith(Sub(failed As Task) Trace.WriteLine(failed.Exception.GetBaseException.GetType.Name),
                                 TaskContinuationOptions.OnlyOnFaulted)
            Throw New TimeoutException("تعذر التحقق من هوية الشركة في الوقت المتاح.")
        End If
        ' Awaiting rethrows any exception raised by the capture.
        Return Await pending
    End Function

End Class

''' <summary>
''' Carries a fixed Arabic notice. Because it derives from InvalidOperationException, handlers for
''' that type also catch it.
''' </summary>
Friend NotInheritable Class SilaCompanyLinkLostException
    Inherits InvalidOperationException

    Public Const Notice As String = "انقطع الاتصال بالشركة. اضغط على سطر الحالة للعمل على الفرع."

    Public Sub New()
        MyBase.New(Notice)
    End Sub

End Class
