' Captures and checks permission state while the security schema is upgraded, working inside one
' caller-supplied connection and transaction. ProtectCurrentGrantRows returns a capture that holds
' grant and override fingerprints and the current role and user instance GUIDs; on one specific
' diagnostic it first binds unassigned legacy users. BindInstancesBeforePackagedSql sets those
' instance maps on a capture that has none yet. PersistInitialMetadata needs the maps set by
' either path, so one of them must run first; it then builds role, user and company metadata
' records and bulk-copies them into TblSecurityDataScope. InitializeModeRows rejects captures from
' ProtectCurrentGrantRows and checks that the stored migration mode matches the capture's mode.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports Newtonsoft.Json.Linq

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore

    #Region "Upgrade History"
    ''' <summary>
    ''' Reads the diagnostic at most twice: once before and once after the legacy-user bind. The
    ''' returned capture has ProtectsCurrentProtocol True, so InitializeModeRows rejects it. Its
    ''' instance maps are already set, so BindInstancesBeforePackagedSql would reject it with
    ''' INSTANCE_BINDING_ORDER.
    ''' </summary>
    Friend Shared Function ProtectCurrentGrantRows(connection As SqlConnection, transaction As SqlTransaction) As SilaPermissionPriorCapture
        SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
        RequireTransaction(connection, transaction)
        Dim diagnostic As String = ReadSafeDiagnostic(connection, transaction)

        ' Only this diagnostic triggers the bind. Any other non-empty diagnostic goes straight to
        ' the throw below.
        If diagnostic = "PERMISSION_PRIOR_METADATA_MISSING_UH" Then
            BindUnassignedLegacyUserIdentities(connection, transaction)
            diagnostic = ReadSafeDiagnostic(connection, transaction)
        End If

        ' The re-read value decides the outcome, so a bind that does not clear the diagnostic
        ' still aborts the call.
        If diagnostic <> String.Empty Then Throw New InvalidOperationException(diagnostic)

        Return New SilaPermissionPriorCapture() With {
            .Connection = connection,
            .Transaction = transaction,
            .ProtectsCurrentProtocol = True,
            .PermissionFingerprint = FingerprintGrantRows(ReadTable(connection, transaction, "TblSecurityPermission")),
            .OverrideFingerprint = FingerprintRows(ReadTable(connection, transaction, "TblUserPermissionOverride")),
            .BoundRoleInstances = NativeIdentities(ReadTable(connection, transaction, "TblSecurity"), "GroupNo"),
            .BoundUserInstances = NativeIdentities(ReadTable(connection, transaction, "TblUser"), "UserNo")}
    End Function
    ''' <summary>
    ''' Writes a UH record and an audit row for each user who has no scope, role, override or audit
    ''' rows. It does this only when the company mode is "S", both migration rows are shadow-only,
    ''' and user metadata already exists. Each unmet condition exits quietly.
    ''' </summary>
    Private Shared Sub BindUnassignedLegacyUserIdentities(connection As SqlConnection, transaction As SqlTransaction)
        LockCompanyForWrite(connection, transaction)
        Dim existing As Dictionary(Of String, SilaPermissionPriorMetadata) = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        ' The company record has principal type 1 and principal 0. Its "mode" field must be "S" to
        ' continue.
        Dim company As SilaPermissionPriorMetadata = RequireRecord(existing, 1, 0, SilaPermissionPriorPolicy.StorageKey("CO", String.Empty, String.Empty))
        If company.Fields("mode") <> "S" Then Exit Sub

        ' In SQL Server LIKE, "[[]" matches a literal "[", so this counts rows whose Notes contain
        ' "[ShadowOnly]". The count must be exactly 2, one row for version 1 and one for version
        ' 2. If only version 1 is marked, the count is 1 and the bind exits.
        Using modeCommand As New SqlCommand("SELECT COUNT(*) FROM dbo.TblSecurityMigrationState WHERE MigrationVersion IN(@prior,@current) AND Notes LIKE N'%[[]ShadowOnly]%'", connection, transaction)
            modeCommand.Parameters.Add("@prior", SqlDbType.Int).Value = 1
            modeCommand.Parameters.Add("@current", SqlDbType.Int).Value = 2
            If Convert.ToInt32(modeCommand.ExecuteScalar(), CultureInfo.InvariantCulture) <> 2 Then Exit Sub
        End Using

        ' DefaultIfEmpty(0) makes Max return 0 instead of throwing when there are no type-2
        ' records. For example, with no user records, or only PrincipalID 0, the method exits.
        If existing.Values.Where(Function(record) record.PrincipalType = 2).Select(Function(record) record.PrincipalID).DefaultIfEmpty(0).Max() <= 0 Then Exit Sub
        ' The indexer inside the loop expects every selected UserNo to be in this map. A UserNo
        ' that is absent raises KeyNotFoundException and the bind fails.
        Dim users As Dictionary(Of Long, Guid) = NativeIdentities(ReadTable(connection, transaction, "TblUser"), "UserNo")
        Dim unassigned As New List(Of Long)()

        ' UPDLOCK with HOLDLOCK keeps the selected TblUser rows locked until the transaction ends.
        ' The four NOT EXISTS clauses keep only users with no footprint anywhere.
        Using selectCommand As New SqlCommand("SELECT u.UserNo FROM dbo.TblUser u WITH(UPDLOCK,HOLDLOCK) WHERE NOT EXISTS(SELECT 1 FROM dbo.TblSecurityDataScope s WHERE s.PrincipalType=2 AND s.PrincipalID=u.UserNo) AND NOT EXISTS(SELECT 1 FROM dbo.TblUserSecurityRole r WHERE r.UserNo=u.UserNo) AND NOT EXISTS(SELECT 1 FROM dbo.TblUserPermissionOverride o WHERE o.UserNo=u.UserNo) AND NOT EXISTS(SELECT 1 FROM dbo.TblSecurityAudit a WHERE a.TargetType=N'User' AND a.TargetID=u.UserNo)", connection, transaction)
            Using reader As SqlDataReader = selectCommand.ExecuteReader()
                While reader.Read()
                    unassigned.Add(Convert.ToInt64(reader(0), CultureInfo.InvariantCulture))
                End While
            End Using
        End Using

        For Each userNo As Long In unassigned
            Dim instance As Guid = users(userNo)
            ' The new UH record copies the company's "c" field and records "captured" as 0,
            ' because these users have no overrides.
            WriteCurrentRecord(
                connection,
                transaction,
                2,
                userNo,
                SilaPermissionPriorPolicy.CreateRecord("UH", 2, userNo, 1, Fields("u", instance.ToString("N"), "c", company.Fields("c"), "captured", "0")),
                0)

            ' The audit row also removes this user from the selection on later runs, since the
            ' query excludes users who have a User audit entry. This makes the bind run at most
            ' once per user.
            Using auditCommand As New SqlCommand("INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,ActionName,NewValue) VALUES(0,N'User',@user,N'BindUnassignedLegacyIdentity',N'NoPermissionsCreated')", connection, transaction)
                auditCommand.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                auditCommand.ExecuteNonQuery()
            End Using
        Next

        ' The generation advances only when at least one user was bound.
        If unassigned.Count > 0 Then AdvanceGeneration(connection, transaction)
    End Sub
    ''' <summary>
    ''' Inserts migration row 1 with shadow-only notes if it is missing. Inserts row 2 copying row
    ''' 1's notes if row 2 is missing. Rows that already exist are left alone, so the stored mode
    ''' can differ from capture.Mode. A negative actor is rejected.
    ''' </summary>
    Friend Shared Sub InitializeModeRows(capture As SilaPermissionPriorCapture, actorUserNo As Long)
        If capture Is Nothing OrElse capture.ProtectsCurrentProtocol OrElse actorUserNo < 0 Then Throw Invalid("CAPTURE_REQUIRED")
        RequireTransaction(capture.Connection, capture.Transaction)

        Using command As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@prior) INSERT dbo.TblSecurityMigrationState(MigrationVersion,AppliedAt,AppliedBy,Notes) VALUES(@prior,SYSUTCDATETIME(),@actor,N'[ShadowOnly] [PriorPolicyNoGrantMirror]'); IF NOT EXISTS(SELECT 1 FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@current) INSERT dbo.TblSecurityMigrationState(MigrationVersion,AppliedAt,AppliedBy,Notes) SELECT @current,SYSUTCDATETIME(),@actor,Notes FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@prior;", capture.Connection, capture.Transaction)
            command.Parameters.Add("@prior", SqlDbType.Int).Value = 1
            command.Parameters.Add("@current", SqlDbType.Int).Value = 2
            command.Parameters.Add("@actor", SqlDbType.BigInt).Value = actorUserNo
            command.ExecuteNonQuery()
        End Using

        Using modeCommand As New SqlCommand("SELECT Notes FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@current", capture.Connection, capture.Transaction)
            modeCommand.Parameters.Add("@current", SqlDbType.Int).Value = 2
            ' Any Notes containing "[ShadowOnly]", compared case-insensitively, map to "S".
            ' Everything else, including empty Notes, maps to "E".
            Dim storedMode As String = If(Convert.ToString(modeCommand.ExecuteScalar(), CultureInfo.InvariantCulture).IndexOf("[ShadowOnly]", StringComparison.OrdinalIgnoreCase) >= 0, "S", "E")
            If storedMode <> capture.Mode Then Throw Invalid("MODE_CHANGED_DURING_UPGRADE")
        End Using
    End Sub

    ''' <summary>
    ''' Validates that nothing changed since the capture, then buffers every metadata record and
    ''' writes them in one bulk copy. Records are added in this order: per role (LC for each
    ''' permission, then RH), per user (MB, UC, then UH), then the company CG and CO records.
    ''' </summary>
    Friend Shared Sub PersistInitialMetadata(capture As SilaPermissionPriorCapture)
        SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
        If capture Is Nothing OrElse capture.Roles Is Nothing OrElse capture.Users Is Nothing Then Throw Invalid("CAPTURE_REQUIRED")
        RequireTransaction(capture.Connection, capture.Transaction)
        If Not NativeSchemaReady(capture.Connection, capture.Transaction) Then Throw Invalid("SCHEMA_PENDING")

        ' Runs again after the bulk copy, which fires triggers. The same grant-row check therefore
        ' covers anything that ran during the write.
        AssertOriginalGrantRows(capture)

        Dim roleInstances As Dictionary(Of Long, Guid) = NativeIdentities(ReadTable(capture.Connection, capture.Transaction, "TblSecurity"), "GroupNo")
        Dim userInstances As Dictionary(Of Long, Guid) = NativeIdentities(ReadTable(capture.Connection, capture.Transaction, "TblUser"), "UserNo")
        ' Fails when neither binding path has run, or when any role or user instance GUID now
        ' differs from the bound one.
        If capture.BoundRoleInstances Is Nothing OrElse capture.BoundUserInstances Is Nothing OrElse Not SameInstances(roleInstances, capture.BoundRoleInstances) OrElse Not SameInstances(userInstances, capture.BoundUserInstances) Then Throw Invalid("INSTANCES_CHANGED_DURING_UPGRADE")
        If Not SamePrincipalNumbers(capture.Roles, "GroupNo", roleInstances.Keys) OrElse Not SamePrincipalNumbers(capture.Users, "UserNo", userInstances.Keys) Then Throw Invalid("PRINCIPALS_CHANGED_DURING_UPGRADE")

        Dim company As String = capture.CompanyInstance.ToString("N")
        ' Ordinal sorting gives a stable record order. The next line rejects keys that differ only
        ' in case, because keys are stored lowercased.
        Dim orderedPermissions As List(Of VelratoPermissionDefinition) = SilaPermissionCatalog.All.OrderBy(Function(item) item.PermissionKey, StringComparer.Ordinal).ToList()
        If orderedPermissions.Select(Function(item) item.PermissionKey).Distinct(StringComparer.OrdinalIgnoreCase).Count() <> orderedPermissions.Count Then Throw Invalid("DUPLICATE_CATALOG_PERMISSION")

        capture.MetadataBuffer = NewMetadataBuffer()
        Dim compatibilityByGroup As Dictionary(Of String, Dictionary(Of String, Boolean)) = IndexExistingCompatibility(capture.Scopes)
        Dim permissionGroups As New HashSet(Of Long)()
        For Each groupPair As KeyValuePair(Of Long, Guid) In roleInstances
            Dim groupNo As Long = groupPair.Key
            Dim group As String = groupPair.Value.ToString("N")
            ' Single requires exactly one captured role row for the group. Zero or several rows
            ' raise InvalidOperationException.
            Dim roleRow As DataRow = capture.Roles.AsEnumerable().Single(Function(item) Convert.ToInt64(item("GroupNo"), CultureInfo.InvariantCulture) = groupNo)
            ' True if the group has any legacy grant row, or any scope row of principal type 1 for
            ' it. Each side checks its columns first, so a missing column counts as no grant.
            Dim hasLegacyGrant As Boolean = (HasColumns(capture.Grants, "GroupNo") AndAlso capture.Grants.AsEnumerable().Any(Function(item) Convert.ToInt64(item("GroupNo"), CultureInfo.InvariantCulture) = groupNo)) OrElse (HasColumns(capture.Scopes, "PrincipalType", "PrincipalID", "ResourceKey") AndAlso capture.Scopes.AsEnumerable().Any(Function(item) Convert.ToInt32(item("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(item("PrincipalID"), CultureInfo.InvariantCulture) = groupNo))
            If hasLegacyGrant Then permissionGroups.Add(groupNo)

            For Each permission As VelratoPermissionDefinition In orderedPermissions
                ' Uses the seed definition when SeedFromKey is set and resolves. If the seed key
                ' is not found, it falls back to the permission itself.
                Dim operational As VelratoPermissionDefinition = If(String.IsNullOrEmpty(permission.SeedFromKey), permission, If(SilaPermissionCatalog.Find(permission.SeedFromKey), permission))
                Dim existingAllow As Boolean? = ExistingCompatibility(compatibilityByGroup, groupNo, operational)
                ' An existing compatibility value sets d0 and d1 to the same value. Otherwise the
                ' two come from LegacyAllowed with False and with True.
                Dim deny As Boolean = If(existingAllow.HasValue, existingAllow.Value, SilaPermissionV2SchemaService.LegacyAllowed(roleRow, operational, False))
                Dim allow As Boolean = If(existingAllow.HasValue, existingAllow.Value, SilaPermissionV2SchemaService.LegacyAllowed(roleRow, operational, True))
                InsertInitial(
                    capture,
                    1,
                    groupNo,
                    SilaPermissionPriorPolicy.CreateRecord("LC", 1, groupNo, 1, Fields("r", group, "c", company, "key", permission.PermissionKey.ToLowerInvariant(), "d0", Bit(deny), "d1", Bit(allow))))
            Next

            ' Each role gets one LC record per catalog permission plus this RH record. With 40
            ' permissions, that is 41 records and "keys" is "40".
            InsertInitial(
                capture,
                1,
                groupNo,
                SilaPermissionPriorPolicy.CreateRecord("RH", 1, groupNo, 1, Fields(
                    "r", group,
                    "c", company,
                    "old", Bit(capture.OldSchemaReady),
                    "pc", Bit(hasLegacyGrant),
                    "ps", Bit(capture.HistoricalAuditGroups.Contains(groupNo)),
                    "all", Bit(SilaPermissionV2SchemaService.ReadLegacyBoolean(roleRow, "ShowAllDocument", True)),
                    "keys", orderedPermissions.Count.ToString(CultureInfo.InvariantCulture))))
        Next

        For Each userPair As KeyValuePair(Of Long, Guid) In userInstances
            Dim userNo As Long = userPair.Key
            Dim userInstance As Guid = userPair.Value
            Dim user As String = userInstance.ToString("N")
            ' One MB record is written for each captured group membership of the user.
            Dim groups As HashSet(Of Long) = CapturedMembership(capture, userNo, roleInstances)
            For Each groupNo As Long In groups
                InsertInitial(capture, 2, userNo, SilaPermissionPriorPolicy.CreateRecord("MB", 2, userNo, 1, Fields("u", user, "r", roleInstances(groupNo).ToString("N"), "c", company, "group", groupNo.ToString(CultureInfo.InvariantCulture))))
            Next

            Dim captured As Integer = 0
            Dim overrideKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            ' If any of the five override columns is missing, the user still gets a UH record with
            ' "captured" set to 0.
            If HasColumns(capture.OverrideRows, "UserNo", "PermissionKey", "Effect", "UpdatedAt", "UpdatedBy") Then
                For Each row As DataRow In capture.OverrideRows.AsEnumerable().Where(Function(item) Convert.ToInt64(item("UserNo"), CultureInfo.InvariantCulture) = userNo)
                    Dim permissionKey As String = Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture)
                    Dim permission As VelratoPermissionDefinition = SilaPermissionCatalog.Find(permissionKey)
                    ' Skips keys the catalog does not know. Also skips keys whose resolved
                    ' definition has a different key, ignoring case.
                    If permission Is Nothing OrElse Not String.Equals(permissionKey, permission.PermissionKey, StringComparison.OrdinalIgnoreCase) Then Continue For
                    ' This check comes before the effect and null filters, so even a row that
                    ' would be skipped can raise the duplicate error. The set ignores case, so
                    ' "Sales.View" and "sales.view" collide.
                    If Not overrideKeys.Add(permissionKey) Then Throw Invalid("DUPLICATE_USER_OVERRIDE")
                    Dim storedEffect As Integer = Convert.ToInt32(row("Effect"), CultureInfo.InvariantCulture)
                    ' Only Deny (-1) and Allow (1) rows that have both UpdatedAt and UpdatedBy
                    ' become UC records. Skipped rows are not counted.
                    If storedEffect <> -1 AndAlso storedEffect <> 1 Then Continue For
                    If IsDBNull(row("UpdatedAt")) OrElse IsDBNull(row("UpdatedBy")) Then Continue For
                    Dim effect As SilaPermissionEffect = CType(storedEffect, SilaPermissionEffect)
                    Dim key As String = permission.PermissionKey.ToLowerInvariant()
                    ' Eligible only for an Allow on an old-schema, "E"-mode capture where the user
                    ' belongs to a group with a legacy grant.
                    Dim compatibilityBacked As Boolean = effect = SilaPermissionEffect.Allow AndAlso capture.OldSchemaReady AndAlso capture.Mode = "E" AndAlso groups.Any(Function(groupNo) permissionGroups.Contains(groupNo))
                    ' Non-container, non-Access permissions additionally need their module and
                    ' department Access container to resolve as allowed for the user. If no such
                    ' container exists, the result is False.
                    If compatibilityBacked AndAlso Not permission.IsContainer AndAlso Not String.Equals(permission.ActionName, "Access", StringComparison.OrdinalIgnoreCase) Then
                        Dim enforcedTarget As VelratoPermissionDefinition = SilaPermissionCatalog.All.FirstOrDefault(Function(item) item.IsContainer AndAlso String.Equals(item.ActionName, "Access", StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(item.ModuleKey, permission.ModuleKey, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(item.DepartmentKey, permission.DepartmentKey, StringComparison.OrdinalIgnoreCase))
                        compatibilityBacked = enforcedTarget IsNot Nothing AndAlso CapturedEnforcedAction(capture, userNo, groups, enforcedTarget.PermissionKey)
                    End If
                    ' The witness combines company, user instance, key, effect, update time and
                    ' updater into one value.
                    Dim witness As String = SilaPermissionPriorPolicy.EffectWitness(capture.CompanyInstance, userInstance, key, effect, Convert.ToDateTime(row("UpdatedAt"), CultureInfo.InvariantCulture), Convert.ToInt64(row("UpdatedBy"), CultureInfo.InvariantCulture))
                    InsertInitial(capture, 2, userNo, SilaPermissionPriorPolicy.CreateRecord("UC", 2, userNo, 1, Fields("u", user, "c", company, "key", key, "eligible", Bit(compatibilityBacked), "witness", witness)))
                    captured += 1
                Next
            End If

            ' "captured" equals the number of UC records written for this user in the loop above.
            InsertInitial(capture, 2, userNo, SilaPermissionPriorPolicy.CreateRecord("UH", 2, userNo, 1, Fields("u", user, "c", company, "captured", captured.ToString(CultureInfo.InvariantCulture))))
        Next

        InsertInitial(capture, 1, 0L, SilaPermissionPriorPolicy.CreateRecord("CG", 1, 0L, 1, Fields("c", company)))
        ' The origin is "N" only for new-company initialization. modeSource records whether the
        ' mode was stored or defaulted.
        InsertInitial(capture, 1, 0L, SilaPermissionPriorPolicy.CreateRecord("CO", 1, 0L, 1, Fields("c", company, "origin", If(capture.Origin = SilaPermissionPriorOrigin.NewCompanyInitialization, "N", "E"), "old", Bit(capture.OldSchemaReady), "mode", capture.Mode, "modeSource", If(capture.ModeWasPresent, "Stored", "LegacyDefault"))))

        ' SqlBulkCopy skips constraints and triggers by default, so both are enabled here. Columns
        ' map by identical names, and the copy shares the capture's transaction.
        Using bulkCopy As New SqlBulkCopy(capture.Connection, SqlBulkCopyOptions.CheckConstraints Or SqlBulkCopyOptions.FireTriggers, capture.Transaction)
            bulkCopy.DestinationTableName = "dbo.TblSecurityDataScope"
            bulkCopy.BatchSize = 512
            bulkCopy.BulkCopyTimeout = 120
            For Each column As DataColumn In capture.MetadataBuffer.Columns
                bulkCopy.ColumnMappings.Add(column.ColumnName, column.ColumnName)
            Next
            bulkCopy.WriteToServer(capture.MetadataBuffer)
        End Using

        AssertOriginalGrantRows(capture)
    End Sub
    ''' <summary>
    ''' Must run once, before any instance maps exist. A second call, or a call on a
    ''' ProtectCurrentGrantRows capture, throws INSTANCE_BINDING_ORDER.
    ''' </summary>
    Friend Shared Sub BindInstancesBeforePackagedSql(capture As SilaPermissionPriorCapture)
        SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
        If capture Is Nothing OrElse capture.Roles Is Nothing OrElse capture.Users Is Nothing OrElse capture.BoundRoleInstances IsNot Nothing OrElse capture.BoundUserInstances IsNot Nothing Then Throw Invalid("INSTANCE_BINDING_ORDER")
        RequireTransaction(capture.Connection, capture.Transaction)
        If Not NativeSchemaReady(capture.Connection, capture.Transaction) Then Throw Invalid("SCHEMA_PENDING")

        Dim roleInstances As Dictionary(Of Long, Guid) = NativeIdentities(ReadTable(capture.Connection, capture.Transaction, "TblSecurity"), "GroupNo")
        Dim userInstances As Dictionary(Of Long, Guid) = NativeIdentities(ReadTable(capture.Connection, capture.Transaction, "TblUser"), "UserNo")
        If Not SamePrincipalNumbers(capture.Roles, "GroupNo", roleInstances.Keys) OrElse Not SamePrincipalNumbers(capture.Users, "UserNo", userInstances.Keys) Then Throw Invalid("PRINCIPALS_CHANGED_DURING_UPGRADE")
        ' The GUID comparison runs only when the captured table has a PermissionInstanceID column.
        ' Captures from tables without it skip the check.
        If capture.Roles.Columns.Contains("PermissionInstanceID") AndAlso Not SameInstances(NativeIdentities(capture.Roles, "GroupNo"), roleInstances) Then Throw Invalid("ROLE_INSTANCE_CHANGED")
        If capture.Users.Columns.Contains("PermissionInstanceID") AndAlso Not SameInstances(NativeIdentities(capture.Users, "UserNo"), userInstances) Then Throw Invalid("USER_INSTANCE_CHANGED")

        capture.BoundRoleInstances = roleInstances
        capture.BoundUserInstances = userInstances
    End Sub
    ''' <summary>
    ''' A single user override for the key decides the result: Effect 1 gives True, and any other
    ''' effect gives False. More than one override throws. Without an override, it returns True if
    ''' any non-null, allowed grant row for one of the user's groups matches the key, ignoring case.
    ''' Missing grant columns give False. The caller checks the override columns before calling.
    ''' </summary>
    Private Shared Function CapturedEnforcedAction(capture As SilaPermissionPriorCapture, userNo As Long, groups As ISet(Of Long), permissionKey As String) As Boolean
        Dim override As List(Of DataRow) = capture.OverrideRows.AsEnumerable().Where(Function(row) Convert.ToInt64(row("UserNo"), CultureInfo.InvariantCulture) = userNo AndAlso String.Equals(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture), permissionKey, StringComparison.OrdinalIgnoreCase)).ToList()
        If override.Count > 1 Then Throw Invalid("DUPLICATE_USER_OVERRIDE")
        If override.Count = 1 Then Return Convert.ToInt32(override(0)("Effect"), CultureInfo.InvariantCulture) = 1
        If Not HasColumns(capture.Grants, "GroupNo", "PermissionKey", "IsAllowed") Then Return False
        Return capture.Grants.AsEnumerable().Any(Function(row) Not IsDBNull(row("IsAllowed")) AndAlso Convert.ToBoolean(row("IsAllowed"), CultureInfo.InvariantCulture) AndAlso groups.Contains(Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture)) AndAlso String.Equals(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture), permissionKey, StringComparison.OrdinalIgnoreCase))
    End Function

    #End Region

End Class
