' Writes a role's current permission decisions as versioned metadata records in the seeded scope
' table, and captures and re-checks the legacy security tables before a schema upgrade, all on a
' caller-supplied connection and transaction. CommitRoleCurrentIntent consumes a one-shot write
' context and an optional full-grant command to build a set of decisions. It writes each decision
' and reads it back, then cross-checks the native role profile and writes and re-reads one audit
' row. CaptureBeforeSchema snapshots the legacy tables and their fingerprints into a capture
' object, which AssertOriginalGrantRows later compares against the live tables through the same
' connection and transaction. HasStoredProtocol reports whether metadata records already exist,
' which is the same test that makes the capture refuse to run.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore

    ''' <summary>
    ''' Every failed check throws through Invalid, leaving rollback to the owner of the transaction.
    ''' Note the key spaces: desired and managed hold permission keys, while reviewed,
    ''' loadedVersions and committedVersions hold resource keys. Decisions come from two sources:
    ''' retargeting of stored records, and a full-grant command carried by the context.
    ''' </summary>
    Friend Shared Sub CommitRoleCurrentIntent(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal groupNo As Long,
        ByVal expected As SilaPermissionRoleEditStamp,
        ByVal desired As ISet(Of String),
        ByVal managed As ISet(Of String),
        ByVal reviewed As ISet(Of String),
        ByVal loadedVersions As IDictionary(Of String, Integer),
        ByVal committedVersions As IDictionary(Of String, Integer),
        ByVal context As SilaPermissionCurrentIntentWriteContext,
        ByVal fullCommandRequested As Boolean)
        RequireTransaction(connection, transaction)
        ' The role's edit stamp is checked before anything is read, so a role changed since the
        ' editor loaded it is rejected outright.
        AssertRoleEditStamp(connection, transaction, groupNo, expected)
        If context IsNot Nothing Then
            AssertCurrentIntentEditorSession(context.ActorUserNo, context.Session, context.SessionKey)
            ' A context is single-use and is bound to this exact transaction, that transaction's
            ' connection, and the same group, role instance and company instance as the stamp.
            If context.Consumed _
                    OrElse Not Object.ReferenceEquals(context.OwnerTransaction, transaction) _
                    OrElse Not Object.ReferenceEquals(transaction.Connection, connection) _
                    OrElse context.Expected.GroupNo <> groupNo _
                    OrElse context.Expected.RoleInstance <> expected.RoleInstance _
                    OrElse context.Expected.CompanyInstance <> expected.CompanyInstance Then
                Throw Invalid("CURRENT_INTENT_TRANSACTION_OWNER_REQUIRED")
            End If
            ' TryGetValue leaves 0 on a miss, so a resource missing from both maps passes. If the
            ' context expects 3 and loadedVersions has no entry, 3 <> 0 and the profile is stale.
            For Each definition As VelratoPermissionDefinition In SilaPermissionCatalog.All _
                    .Where(Function(row As VelratoPermissionDefinition) row.RequiresReadPermission)
                Dim expectedVersion As Integer = 0
                Dim loadedVersion As Integer = 0
                context.ExpectedVersions.TryGetValue(definition.ResourceKey, expectedVersion)
                loadedVersions.TryGetValue(definition.ResourceKey, loadedVersion)
                If expectedVersion <> loadedVersion Then Throw Invalid("CURRENT_INTENT_STALE_PROFILE")
            Next
        End If
        ' A full-grant command can only arrive through the context; with no context there is never
        ' a full grant.
        Dim permissionRequest As SilaPermissionFullGrantCommandStamp =
            If(context Is Nothing, Nothing, context.FullCommand)
        ' Prior records are read once, before any write; recordsByPermission later supplies each
        ' key's prior revision.
        Dim priorRecords = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        ' The role instance GUID in "N" form (32 hex digits, no hyphens) filters decision records
        ' and becomes both the "r" field and part of the storage key.
        Dim roleGroupToken As String = expected.RoleInstance.ToString("N")
        ' These three dictionaries are filled together and compare keys case-insensitively, so
        ' every key in allowed also has a command and an origin.
        Dim allowed As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        Dim commands As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim origins As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim recordsByPermission As New Dictionary(Of String, SilaPermissionPriorMetadata)(
            StringComparer.OrdinalIgnoreCase)
        For Each record In priorRecords.Values.Where(Function(row) IsDecisionRecord(row, roleGroupToken))
            ' Add throws when two decision records for this role share a key, ignoring case, so
            ' duplicate stored records stop the commit. Records are indexed before the catalogue
            ' lookup, so even uncatalogued keys are indexed.
            recordsByPermission.Add(record.Fields("key"), record)
            Dim definition As VelratoPermissionDefinition =
                SilaPermissionCatalog.Find(record.Fields("key"))
            If definition Is Nothing Then Continue For
            Dim loadedVersion, committedVersion As Integer
            loadedVersions.TryGetValue(definition.ResourceKey, loadedVersion)
            ' A stored decision is retargeted only when its resource was committed in this save
            ' and was reviewed, and the rules accept the loaded and committed versions. It keeps
            ' its stored command and origin.
            If committedVersions.TryGetValue(definition.ResourceKey, committedVersion) _
                    AndAlso reviewed.Contains(definition.ResourceKey) _
                    AndAlso VelratoPermissionCurrentIntentRules.MayRetarget(
                        record, loadedVersion, committedVersion) Then
                allowed(definition.PermissionKey) =
                    VelratoPermissionCurrentIntentRules.RetargetAllowed(
                        record, managed.Contains(definition.PermissionKey),
                        desired.Contains(definition.PermissionKey))
                commands(definition.PermissionKey) = record.Fields("cmd")
                origins(definition.PermissionKey) = record.Fields("origin")
            End If
        Next
        ' Segmental authority may edit one retained role or one complete
        ' role profile.  It may not hide complete authority by issuing
        ' segmental retarget/grant operations.
        If permissionRequest IsNot Nothing Then
            ' The caller's flag must agree with the command: a catalogue-wide command with the
            ' flag off, or the flag on with a selection command, is rejected.
            If context Is Nothing OrElse fullCommandRequested <> permissionRequest.CatalogueWide Then _
                Throw Invalid("FULL_GRANT_TRANSACTION_OWNER_REQUIRED")
            AssertFullGrantCommand(permissionRequest, expected, loadedVersions)
            ' A full grant needs every read-permission resource to be complete: versions must
            ' match, the resource must be managed and reviewed, and a committed version must
            ' exist. No resource can be left out.
            For Each definition In SilaPermissionCatalog.All _
                    .Where(Function(row) row.RequiresReadPermission)
                Dim loaded = 0
                Dim expectedVersion = 0
                loadedVersions.TryGetValue(definition.ResourceKey, loaded)
                permissionRequest.ExpectedVersions.TryGetValue(definition.ResourceKey, expectedVersion)
                If (expectedVersion <> loaded _
                        OrElse Not managed.Contains(definition.PermissionKey) _
                        OrElse Not reviewed.Contains(definition.ResourceKey) _
                        OrElse Not committedVersions.ContainsKey(definition.ResourceKey)) Then Throw Invalid("FULL_GRANT_REVIEW_INCOMPLETE")
            Next
            ' This in-memory flag is set once all checks pass, and an exception later in the
            ' method does not clear it.
            permissionRequest.Consumed = True
            Dim currentProfile = SilaPermissionV2Repository.
                ReadRoleProfileNative(connection, transaction, groupNo)
            ' A key is granted only if the command requested it, it is not a key-only role
            ' definition, it is desired, and the native profile does not already allow it. Such an
            ' entry overwrites any retarget decision for the same key, with the command ID and a
            ' FullGrant or FullSelection origin.
            For Each definition In SilaPermissionCatalog.All
                If permissionRequest.RequestedKeys.Contains(definition.PermissionKey) _
                        AndAlso Not SilaPermissionCatalog.IsKeyOnlyRoleDefinition(definition) _
                        AndAlso desired.Contains(definition.PermissionKey) _
                        AndAlso Not currentProfile.EditorAllowedKeys.Contains(definition.PermissionKey) Then
                    allowed(definition.PermissionKey) = True
                    commands(definition.PermissionKey) =
                        permissionRequest.CommandID.ToString("N")
                    origins(definition.PermissionKey) =
                        If(permissionRequest.CatalogueWide, "FullGrant", "FullSelection")
                End If
            Next
        End If
        ' The retarget loop runs without a context, so this is what rejects retarget decisions
        ' when no manager context was given.
        If allowed.Count > 0 AndAlso context Is Nothing Then _
            Throw Invalid("CURRENT_INTENT_MANAGER_CONTEXT_REQUIRED")
        If fullCommandRequested AndAlso context IsNot Nothing _
                AndAlso permissionRequest Is Nothing Then _
            Throw Invalid("FULL_GRANT_NATIVE_COMMAND_REQUIRED")
        ' The context is consumed after all decisions are made and before any record is written.
        If context IsNot Nothing Then context.Consumed = True
        ' The keys are normalised to catalogue spelling and compared ordinally. Find cannot return
        ' Nothing here, because every key came from a catalogue definition.
        Dim eligible = New HashSet(Of String)(
            allowed.Keys.Select(Function(key) SilaPermissionCatalog.Find(key).PermissionKey),
            StringComparer.Ordinal)
        ' This witness is taken before any write and compared twice: after the record writes, and
        ' after the audit insert.
        Dim untouchedBefore = CurrentIntentUntouchedWitness(
            connection, transaction, groupNo, eligible, 0L)
        ' Read once and shared by every loop iteration's physical-grant check.
        Dim permissions = ReadTable(connection, transaction, "TblSecurityPermission")
        For Each entry In allowed
            Dim definition = SilaPermissionCatalog.Find(entry.Key)
            Dim loadedVersion, committedVersion As Integer
            loadedVersions.TryGetValue(definition.ResourceKey, loadedVersion)
            ' The committed version must be exactly one above the loaded version; for example,
            ' loaded 4 requires committed 5, which is stored as "profile" = "5". The MaxValue test
            ' keeps the +1 from overflowing.
            If Not committedVersions.TryGetValue(definition.ResourceKey, committedVersion) _
                    OrElse loadedVersion = Integer.MaxValue _
                    OrElse committedVersion <> loadedVersion + 1 Then _
                Throw Invalid("CURRENT_INTENT_COMMITTED_VERSION_REQUIRED")
            AssertCurrentIntentPhysicalGrant(
                permissions, groupNo, entry.Key, entry.Value)
            Dim oldRecord As SilaPermissionPriorMetadata = Nothing
            recordsByPermission.TryGetValue(entry.Key, oldRecord)
            ' With no prior record the new revision is 1; a prior revision of 2 becomes 3.
            Dim priorRevision As Integer = If(oldRecord Is Nothing, 0, oldRecord.Revision)
            If priorRevision = Integer.MaxValue Then _
                Throw Invalid("CURRENT_INTENT_REVISION_EXHAUSTED")
            ' The key is lower-cased with invariant culture, and both d0 and d1 carry the same
            ' decision bit.
            Dim record = SilaPermissionPriorPolicy.CreateRecord(
                "FK", 1, groupNo, priorRevision + 1, Fields(
                    "r", roleGroupToken, "c", expected.CompanyInstance.ToString("N"),
                    "key", entry.Key.ToLowerInvariant(),
                    "profile", committedVersion.ToString(CultureInfo.InvariantCulture),
                    "d0", Bit(entry.Value), "d1", Bit(entry.Value),
                    "origin", origins(entry.Key), "cmd", commands(entry.Key)))
            ' The prior revision is passed along with the new record.
            WriteCurrentRecord(
                connection, transaction, 1, groupNo, record, priorRevision)
            ' The whole seeded table is read again for each key. The record must exist under its
            ' "FK" storage key and match the written one in both revision and formatted text.
            Dim readBack = RequireRecord(
                IndexMetadata(ReadTable(connection, transaction, SeededTable)),
                1, groupNo, SilaPermissionPriorPolicy.StorageKey(
                    "FK", entry.Key, roleGroupToken))
            If readBack.Revision <> record.Revision _
                    OrElse SilaPermissionPriorPolicy.Format(readBack, 1, groupNo) <>
                        SilaPermissionPriorPolicy.Format(record, 1, groupNo) Then _
                Throw Invalid("CURRENT_INTENT_RESULT_CHANGED")
        Next
        ' Writing the eligible keys must not alter anything the witness covers.
        If untouchedBefore <> CurrentIntentUntouchedWitness(
                connection, transaction, groupNo, eligible, 0L) Then
            Throw Invalid("CURRENT_INTENT_UNTOUCHED_STATE_CHANGED")
        End If
        ' This check runs only when something was decided or a full grant was asked for. Every
        ' read-permission item in scope (all of them for a full request, otherwise only reviewed
        ' ones) must have a native editor-allowed state equal to its desired state.
        If permissionRequest IsNot Nothing OrElse allowed.Count > 0 _
                OrElse fullCommandRequested Then
            Dim nativeResult = SilaPermissionV2Repository.
                ReadRoleProfileNative(connection, transaction, groupNo)
            For Each item In SilaPermissionCatalog.All.
                Where(Function(row) row.RequiresReadPermission)
                If fullCommandRequested OrElse reviewed.Contains(item.ResourceKey) Then
                    If (nativeResult.EditorAllowedKeys.Contains(item.PermissionKey) _
                            <> desired.Contains(item.PermissionKey)) Then _
                        Throw Invalid("CURRENT_INTENT_NATIVE_DECISION_MISMATCH")
                End If
            Next
        End If
        ' auditId stays 0 when no decision was written, so the final witness then runs with the
        ' same arguments as the first.
        Dim auditId As Long = 0
        If allowed.Count > 0 Then
            ' OUTPUT INTO a table variable followed by SELECT returns the new AuditID through
            ' ExecuteScalar. NewValue stores the number of decisions written.
            Using auditCommand = New SqlCommand(
                "DECLARE @inserted TABLE(AuditID bigint NOT NULL); " &
                "INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,ActionName,NewValue) " &
                "OUTPUT inserted.AuditID INTO @inserted(AuditID) " &
                "VALUES(@actor,N'Role',@group,N'ReviewRoleCurrentIntent',@count); " &
                "SELECT AuditID FROM @inserted;",
                connection, transaction)
                auditCommand.Parameters.Add("@actor", SqlDbType.BigInt).Value =
                    VelratoWorkspaceAuthorizationService.CurrentUserNumber()
                auditCommand.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
                auditCommand.Parameters.Add("@count", SqlDbType.NVarChar, 100).Value =
                    allowed.Count.ToString(CultureInfo.InvariantCulture)
                Dim auditScalar = auditCommand.ExecuteScalar()
                ' A missing, NULL or non-positive identity is treated as a changed audit.
                If auditScalar Is Nothing OrElse IsDBNull(auditScalar) Then _
                    Throw Invalid("CURRENT_INTENT_AUDIT_CHANGED")
                auditId = Convert.ToInt64(auditScalar, CultureInfo.InvariantCulture)
                If auditId <= 0 Then Throw Invalid("CURRENT_INTENT_AUDIT_CHANGED")
            End Using
            ' The audit table is re-read and must hold exactly one row with the new ID, with
            ' matching action, target, actor and count. For example, three decisions must show
            ' NewValue "3".
            Dim observedAudits = ReadTable(connection, transaction, "TblSecurityAudit") _
                .AsEnumerable().Where(Function(row) auditId > 0 AndAlso
                    Convert.ToInt64(row("AuditID"), CultureInfo.InvariantCulture) = auditId).ToArray()
            If observedAudits.Length <> 1 _
                    OrElse Convert.ToString(observedAudits(0)(
                        "ActionName"), CultureInfo.InvariantCulture) <> "ReviewRoleCurrentIntent" _
                    OrElse Convert.ToString(observedAudits(0)(
                        "TargetType"), CultureInfo.InvariantCulture) <> "Role" _
                    OrElse Convert.ToInt64(observedAudits(0)(
                        "TargetID"), CultureInfo.InvariantCulture) <> groupNo _
                    OrElse Convert.ToInt64(observedAudits(0)(
                        "ActorUserNo"), CultureInfo.InvariantCulture) <>
                        VelratoWorkspaceAuthorizationService.CurrentUserNumber() _
                    OrElse Convert.ToString(observedAudits(0)(
                        "NewValue"), CultureInfo.InvariantCulture) <>
                        allowed.Count.ToString(CultureInfo.InvariantCulture) Then
                Throw Invalid("CURRENT_INTENT_AUDIT_CHANGED")
            End If
        End If
        ' The second comparison passes the new audit ID, where the earlier one passed 0.
        If untouchedBefore <> CurrentIntentUntouchedWitness(
                connection, transaction, groupNo, eligible, auditId) Then
            Throw Invalid("CURRENT_INTENT_UNTOUCHED_STATE_CHANGED")
        End If
    End Sub

    ''' <summary>
    ''' Private constructor: the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reads and validates the legacy security tables for one of two upgrade origins and returns
    ''' them in a capture. Each call gets a fresh company instance GUID.
    ''' </summary>
    Friend Shared Function CaptureBeforeSchema(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal origin As SilaPermissionPriorOrigin) As SilaPermissionPriorCapture
        SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
        RequireTransaction(connection, transaction)
        If origin <> SilaPermissionPriorOrigin.ExistingCompanyTransition _
                AndAlso origin <> SilaPermissionPriorOrigin.NewCompanyInitialization Then
            Throw Invalid("ORIGIN")
        End If
        Dim scopes As DataTable = ReadTable(connection, transaction, SeededTable)
        ' Existing metadata keys mean the protocol is already stored, which is the same test
        ' HasStoredProtocol performs, so capturing again is refused.
        If scopes.Columns.Contains("ResourceKey") Then
            If scopes.AsEnumerable().Any(Function(row) SilaPermissionPriorPolicy.IsMetadataKey(
                    Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture))) Then
                Throw Invalid("EXISTING_PROTOCOL_REQUIRES_VERIFY")
            End If
        End If
        Dim roles As DataTable = ReadTable(connection, transaction, "TblSecurity")
        Dim users As DataTable = ReadTable(connection, transaction, "TblUser")
        ' Roles without GroupNo, or users without UserNo, cannot be captured for either origin.
        If Not roles.Columns.Contains("GroupNo") OrElse Not users.Columns.Contains("UserNo") Then
            Throw Invalid("LEGACY_PRINCIPALS_MISSING")
        End If
        If origin = SilaPermissionPriorOrigin.ExistingCompanyTransition Then
            ' For an existing company, native instance columns, a version-2 migration row, or any
            ' ProfileReady scope all mean later upgrade state is already present, so each of these
            ' throws.
            If roles.Columns.Contains("PermissionInstanceID") _
                    OrElse users.Columns.Contains("PermissionInstanceID") Then
                Throw Invalid("UNCAPTURED_NATIVE_INSTANCES")
            End If
        End If
        Dim grants As DataTable = ReadTable(connection, transaction, "TblSecurityPermission")
        Dim memberships As DataTable = ReadTable(connection, transaction, "TblUserSecurityRole")
        Dim [overrides] As DataTable = ReadTable(connection, transaction, "TblUserPermissionOverride")
        Dim audits As DataTable = ReadTable(connection, transaction, "TblSecurityAudit")
        Dim migrationState As DataTable = ReadTable(connection, transaction, "TblSecurityMigrationState")
        If origin = SilaPermissionPriorOrigin.ExistingCompanyTransition _
                AndAlso migrationState.Columns.Contains("MigrationVersion") Then
            If migrationState.AsEnumerable().Any(Function(row) Convert.ToInt32(
                    row("MigrationVersion"), CultureInfo.InvariantCulture) = 2) Then
                Throw Invalid("UNCAPTURED_PROFILE_V2")
            End If
        End If
        If origin = SilaPermissionPriorOrigin.ExistingCompanyTransition _
                AndAlso scopes.Columns.Contains("ProfileReady") Then
            If scopes.AsEnumerable().Any(Function(row) Not IsDBNull(row("ProfileReady")) _
                    AndAlso Convert.ToBoolean(row("ProfileReady"), CultureInfo.InvariantCulture)) Then
                Throw Invalid("UNCAPTURED_PROFILE_REVIEW")
            End If
        End If
        Dim modeRow As DataRow = Nothing
        ' Only a version-1 migration row sets the mode. If there is no such row, or its Notes
        ' contain "[ShadowOnly]" in any case, the mode is "S"; otherwise it is "E".
        If migrationState.Columns.Contains("MigrationVersion") _
                AndAlso migrationState.Columns.Contains("Notes") Then
            modeRow = migrationState.AsEnumerable().FirstOrDefault(Function(row) Convert.ToInt32(
                row("MigrationVersion"), CultureInfo.InvariantCulture) = 1)
        End If
        Dim notes As String = If(modeRow Is Nothing, String.Empty,
            Convert.ToString(modeRow("Notes"), CultureInfo.InvariantCulture))
        Dim mode As String = If(modeRow Is Nothing _
            OrElse notes.IndexOf("[ShadowOnly]", StringComparison.OrdinalIgnoreCase) >= 0, "S", "E")
        ' The old schema counts as ready only when the mode row exists and every listed column is
        ' present in its table.
        Dim oldSchemaReady As Boolean = modeRow IsNot Nothing _
            AndAlso HasColumns(grants, New String() {"GroupNo", "PermissionKey", "IsAllowed"}) _
            AndAlso HasColumns(memberships, New String() {"UserNo", "GroupNo"}) _
            AndAlso HasColumns([overrides], New String() {"UserNo", "PermissionKey", "Effect", "UpdatedAt", "UpdatedBy"}) _
            AndAlso HasColumns(scopes, New String() {"PrincipalType", "PrincipalID", "ResourceKey", "ScopeMode"}) _
            AndAlso HasColumns(audits, New String() {"TargetType", "TargetID", "ActionName"})
        Dim historicalGroups As New HashSet(Of Long)()
        If HasColumns(audits, New String() {"TargetType", "TargetID", "ActionName"}) Then
            ' HOLDLOCK keeps the range lock on matching audit rows until the transaction ends. The
            ' result collects the distinct role IDs that ever had a SaveRoleActions audit.
            Using historyCommand As New SqlCommand(
                "SELECT DISTINCT TargetID FROM dbo.TblSecurityAudit WITH (HOLDLOCK) " &
                "WHERE TargetType=N'Role' AND ActionName=@action",
                connection, transaction)
                historyCommand.Parameters.Add("@action", SqlDbType.NVarChar, 50).Value = "SaveRoleActions"
                Using reader As SqlDataReader = historyCommand.ExecuteReader()
                    While reader.Read()
                        historicalGroups.Add(Convert.ToInt64(reader(0), CultureInfo.InvariantCulture))
                    End While
                End Using
            End Using
        End If
        Return New SilaPermissionPriorCapture() With {
            .Connection = connection,
            .Transaction = transaction,
            .Origin = origin,
            .CompanyInstance = Guid.NewGuid(),
            .OldSchemaReady = oldSchemaReady,
            .Mode = mode,
            .ModeWasPresent = modeRow IsNot Nothing,
            .Roles = roles,
            .Users = users,
            .Memberships = memberships,
            .Grants = grants,
            .Scopes = scopes,
            .OverrideRows = [overrides],
            .Audits = audits,
            .HistoricalAuditGroups = historicalGroups,
            .PermissionFingerprint = FingerprintGrantRows(grants),
            .OverrideFingerprint = FingerprintRows([overrides])}
    End Function

    ''' <summary>
    ''' Throws if grant or override rows differ from their captured fingerprints. When bound
    ''' instance sets were recorded, it also throws if the role or user native identities have
    ''' changed.
    ''' </summary>
    Friend Shared Sub AssertOriginalGrantRows(ByVal capture As SilaPermissionPriorCapture)
        If capture Is Nothing Then
            Throw Invalid("CAPTURE_REQUIRED")
        End If
        RequireTransaction(capture.Connection, capture.Transaction)
        ' Both tables are re-read through the capture's own connection and transaction, and
        ' fingerprinted again with the same functions used at capture.
        If FingerprintGrantRows(ReadTable(capture.Connection, capture.Transaction, "TblSecurityPermission")) <>
                capture.PermissionFingerprint _
                OrElse FingerprintRows(ReadTable(capture.Connection, capture.Transaction, "TblUserPermissionOverride")) <>
                capture.OverrideFingerprint Then
            Throw Invalid("GRANT_OR_OVERRIDE_CHANGED_DURING_UPGRADE")
        End If
        ' A Nothing bound set skips its identity comparison.
        If capture.BoundRoleInstances IsNot Nothing _
                AndAlso Not SameInstances(capture.BoundRoleInstances,
                    NativeIdentities(ReadTable(capture.Connection, capture.Transaction, "TblSecurity"), "GroupNo")) Then
            Throw Invalid("ROLE_INSTANCE_CHANGED")
        End If
        If capture.BoundUserInstances IsNot Nothing _
                AndAlso Not SameInstances(capture.BoundUserInstances,
                    NativeIdentities(ReadTable(capture.Connection, capture.Transaction, "TblUser"), "UserNo")) Then
            Throw Invalid("USER_INSTANCE_CHANGED")
        End If
    End Sub

    ''' <summary>
    ''' Returns False when the seeded table has no ResourceKey column; otherwise returns True if any
    ''' row's key is a metadata key.
    ''' </summary>
    Friend Shared Function HasStoredProtocol(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As Boolean
        Dim scopes As DataTable = ReadTable(connection, transaction, SeededTable)
        If scopes.Columns.Contains("ResourceKey") Then
            Return scopes.AsEnumerable().Any(Function(row) SilaPermissionPriorPolicy.IsMetadataKey(
                Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture)))
        End If
        Return False
    End Function

End Class
