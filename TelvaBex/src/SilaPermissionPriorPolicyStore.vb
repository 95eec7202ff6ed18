' Guards writes of a role's current-intent permission data. Command stamps tie a grant request to
' the acting user, the session and the per-resource versions the editor saw, and these are checked
' again before and inside serializable transactions. PrepareRoleCurrentIntentWrite validates
' everything in its own transaction and returns a write context. BindRoleCurrentIntentWrite must
' come afterwards: it attaches that context once to the caller's write transaction under a write
' lock. ValidateRoleCurrentIntents compares recorded intent metadata with scope and grant rows,
' and CurrentIntentUntouchedWitness concatenates table fingerprints into one string.
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore

#Region "Primitive read, locks and seed"

    Private Const SeededTable As String = "TblSecurityDataScope"

    Private Shared _seedKey As String
    Private Shared _seedTable As DataTable
    ''' <summary>
    ''' ConditionalWeakTable keys on the transaction object without keeping it alive, so a
    ''' per-transaction dictionary goes away once its transaction is collected.
    ''' </summary>
    Private Shared ReadOnly ReadOnlyTableCaches As New ConditionalWeakTable(Of SqlTransaction, Dictionary(Of String, DataTable))
    Private Shared ReadOnly SeedSync As New Object
    Private Shared ReadOnly SourceBindingSync As New Object
    ''' <summary>
    ''' Keys compare case-insensitively, so binding keys that differ only in letter case share one
    ''' entry.
    ''' </summary>
    Private Shared ReadOnly SourceBindingMemo As New Dictionary(Of String, KeyValuePair(Of String, Date))(StringComparer.OrdinalIgnoreCase)
    Private Const SourceBindingSeconds As Integer = 30

    ''' <summary>
    ''' Builds a catalogue-wide stamp whose scope is every catalogue permission key, with the wide
    ''' flag set to True. Missing inputs give Nothing rather than an error, and the current user
    ''' must be non-negative and match the session's user.
    ''' </summary>
    Friend Shared Function CaptureNativeFullGrantCommand(expected As SilaPermissionRoleEditStamp, versions As IDictionary(Of String, Integer)) As SilaPermissionFullGrantCommandStamp
        If expected Is Nothing OrElse versions Is Nothing Then Return Nothing
        Dim actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim session = VelratoSessionContext.Current
        If actor < 0 OrElse session.UserNumber <> actor Then Throw Invalid("CURRENT_INTENT_EDITOR_SESSION_REQUIRED")
        Return New SilaPermissionFullGrantCommandStamp(expected, versions, actor, session, SilaPermissionCatalog.All.Select(Function(item) item.PermissionKey), True)
    End Function

    ''' <summary>
    ''' A catalogue-wide prior already covers everything, so it is returned unchanged. Otherwise the
    ''' scope accumulates across calls: a prior of {A,B} plus requested {C} yields {A,B,C}. The
    ''' prior is validated before any of its keys are merged.
    ''' </summary>
    Friend Shared Function CaptureNativeSelectionGrantCommand(expected As SilaPermissionRoleEditStamp, versions As IDictionary(Of String, Integer), requestedKeys As IEnumerable(Of String), prior As SilaPermissionFullGrantCommandStamp) As SilaPermissionFullGrantCommandStamp
        If expected Is Nothing OrElse versions Is Nothing Then Return Nothing
        Dim scope = VelratoPermissionCurrentIntentRules.ScopeKeys(requestedKeys, False)
        If prior IsNot Nothing Then
            AssertFullGrantCommand(prior, expected, versions)
            If prior.CatalogueWide Then Return prior
            scope.UnionWith(prior.RequestedKeys)
        End If
        Dim actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim session = VelratoSessionContext.Current
        ' The key comes from the same session, so here the check reduces to the actor matching the
        ' session user and a fresh read of the current user number.
        AssertCurrentIntentEditorSession(actor, session, session.CacheKey)
        Return New SilaPermissionFullGrantCommandStamp(expected, versions, actor, session, scope, False)
    End Function

    Private Shared Sub AssertCurrentIntentEditorSession(actor As Long, session As VelratoSessionContext, sessionKey As String)
        ' The current user number is read again, so a stamp or context captured earlier fails once
        ' the signed-in user or the session's cache key has changed.
        If actor < 0 OrElse session Is Nothing OrElse actor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse session.UserNumber <> actor OrElse sessionKey <> session.CacheKey Then Throw Invalid("CURRENT_INTENT_EDITOR_SESSION_CHANGED")
    End Sub

    Private Shared Sub AssertFullGrantCommand(command As SilaPermissionFullGrantCommandStamp, expected As SilaPermissionRoleEditStamp, versions As IDictionary(Of String, Integer))
        ' Consumed stamps and stamps with an empty CommandID are rejected outright.
        If command Is Nothing OrElse command.Consumed OrElse command.CommandID = Guid.Empty OrElse expected Is Nothing OrElse versions Is Nothing OrElse command.Expected Is Nothing Then Throw Invalid("FULL_GRANT_NATIVE_COMMAND_REQUIRED")
        AssertCurrentIntentEditorSession(command.ActorUserNo, command.Session, command.SessionKey)
        ' Every identity field of the captured expectation must equal the one now supplied; any
        ' drift in group, role, company, binding, mode or revision marks the command stale.
        If command.Expected.GroupNo <> expected.GroupNo OrElse command.Expected.RoleInstance <> expected.RoleInstance OrElse command.Expected.CompanyInstance <> expected.CompanyInstance OrElse command.Expected.SourceBinding <> expected.SourceBinding OrElse command.Expected.ModeSignature <> expected.ModeSignature OrElse command.Expected.ReplacementRevision <> expected.ReplacementRevision Then Throw Invalid("FULL_GRANT_NATIVE_COMMAND_STALE")
        ' Only V2-stored resources are compared. A key missing from a dictionary reads as 0
        ' through TryGetValue, so absent on both sides passes, while 0 against 3 fails.
        For Each item In SilaPermissionCatalog.All.Where(Function(definition) SilaPermissionV2SchemaService.UsesV2Storage(definition.ResourceKey))
            Dim before, visible As Integer
            command.ExpectedVersions.TryGetValue(item.ResourceKey, before)
            versions.TryGetValue(item.ResourceKey, visible)
            If before <> visible Then Throw Invalid("FULL_GRANT_NATIVE_COMMAND_STALE")
        Next
    End Sub

    Friend Shared Function PrepareRoleCurrentIntentWrite(connection As SqlConnection, expected As SilaPermissionRoleEditStamp, versions As IDictionary(Of String, Integer), command As SilaPermissionFullGrantCommandStamp, fullCommandRequested As Boolean, reviewedResources As ISet(Of String)) As SilaPermissionCurrentIntentWriteContext
        If expected Is Nothing OrElse versions Is Nothing Then Throw Invalid("EXPECTED_ROLE_STAMP_REQUIRED")
        ' A full request always replaces any passed command with a freshly captured catalogue-wide
        ' one. The flag conflict check below can therefore fire only when a non-full request
        ' carries a catalogue-wide command.
        If fullCommandRequested Then command = CaptureNativeFullGrantCommand(expected, versions)
        If command IsNot Nothing Then
            AssertFullGrantCommand(command, expected, versions)
            If fullCommandRequested <> command.CatalogueWide Then Throw Invalid("FULL_GRANT_FLAG_CONFLICT")
        ElseIf fullCommandRequested Then
            Throw Invalid("FULL_GRANT_NATIVE_COMMAND_REQUIRED")
        End If
        ' A non-null review set is required on every path, including the no-command path.
        If reviewedResources Is Nothing Then Throw Invalid("CURRENT_INTENT_REVIEW_SET_REQUIRED")
        ' Without a command, a short serializable preflight checks whether any seeded
        ' role-permission metadata has both r and key filled. If none has, Nothing is returned and
        ' no write context is needed.
        If command Is Nothing Then
            Using readPreflight = connection.BeginTransaction(IsolationLevel.Serializable)
                LockCompanyForRead(connection, readPreflight)
                Dim seeded = ReadTable(connection, readPreflight, SeededTable)
                Dim hasSeeded = IndexMetadata(seeded).Values.Any(Function(item) item.ResourceKey = "TblUserGroupPermission" AndAlso item.Fields("r").Length > 0 AndAlso item.Fields("key").Length > 0)
                readPreflight.Commit()
                If Not hasSeeded Then Return Nothing
            End Using
        End If
        Dim actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim session = VelratoSessionContext.Current
        Dim sessionKey = session.CacheKey
        AssertCurrentIntentEditorSession(actor, session, sessionKey)
        Dim source = SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
        Dim observed = CurrentNativeGeneration(source, actor)
        ' The manager permission check sits between the generation reads, so the value kept is the
        ' one read afterwards.
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarSecurity", False) Then Throw Invalid("CURRENT_INTENT_MANAGER_DENIED")
        observed = CurrentNativeGeneration(source, actor)
        Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
            LockCompanyForRead(connection, transaction)
            ' This in-transaction read overwrites the earlier ones and is the generation stored in
            ' the context.
            observed = CurrentNativeGenerationInTransaction(connection, transaction, actor)
            AssertRoleEditStamp(connection, transaction, expected.GroupNo, expected)
            Dim profile = SilaPermissionV2Repository.ReadRoleProfileNative(connection, transaction, expected.GroupNo)
            ' The editor's visible versions must equal the stored profile versions for each V2
            ' resource. As above, missing entries default to 0.
            For Each item In SilaPermissionCatalog.All.Where(Function(definition) SilaPermissionV2SchemaService.UsesV2Storage(definition.ResourceKey))
                Dim visible, stored As Integer
                versions.TryGetValue(item.ResourceKey, visible)
                profile.ProfileVersions.TryGetValue(item.ResourceKey, stored)
                If visible <> stored Then Throw Invalid("CURRENT_INTENT_STALE_PROFILE")
            Next
            ' Session and command are rechecked inside the transaction just before the context is
            ' built. A throw here leaves the Using block without Commit, and SqlTransaction
            ' disposal then rolls the transaction back.
            AssertCurrentIntentEditorSession(actor, session, sessionKey)
            If command IsNot Nothing Then AssertFullGrantCommand(command, expected, versions)
            Dim context = New SilaPermissionCurrentIntentWriteContext(expected, versions, actor, session, observed, command)
            transaction.Commit()
            Return context
        End Using
    End Function

    ''' <summary>
    ''' A null context is a no-op. The write lock is taken before the generation is re-armed from
    ''' the caller's transaction and the role stamp is rechecked. Setting OwnerTransaction last
    ''' makes a second bind throw CONTEXT_REUSED.
    ''' </summary>
    Friend Shared Sub BindRoleCurrentIntentWrite(connection As SqlConnection, transaction As SqlTransaction, context As SilaPermissionCurrentIntentWriteContext)
        If context Is Nothing Then Return
        RequireTransaction(connection, transaction)
        AssertCurrentIntentEditorSession(context.ActorUserNo, context.Session, context.SessionKey)
        If context.Consumed OrElse context.OwnerTransaction IsNot Nothing Then Throw Invalid("CURRENT_INTENT_CONTEXT_REUSED")
        LockCompanyForWrite(connection, transaction)
        context.ReArmNativeGeneration(CurrentNativeGenerationInTransaction(connection, transaction, context.ActorUserNo))
        AssertRoleEditStamp(connection, transaction, context.Expected.GroupNo, context.Expected)
        context.OwnerTransaction = transaction
    End Sub

    ''' <summary>
    ''' Only TblUserGroupPermission records with r and key filled are checked, and a scopeGroupNo of
    ''' zero or less means every group. A record is skipped when its role GUID, formatted "N" (32
    ''' hex digits, no hyphens), differs from the principal's current role, or when its key is no
    ''' longer in the catalogue.
    ''' </summary>
    Private Shared Sub ValidateRoleCurrentIntents(records As IDictionary(Of String, SilaPermissionPriorMetadata), scopes As DataTable, grants As DataTable, roles As IDictionary(Of Long, Guid), Optional scopeGroupNo As Long = 0)
        For Each item In records.Values.Where(Function(metadata) metadata.ResourceKey = "TblUserGroupPermission" AndAlso (scopeGroupNo <= 0 OrElse metadata.PrincipalID = scopeGroupNo) AndAlso metadata.Fields("r").Length > 0 AndAlso metadata.Fields("key").Length > 0)
            Dim role As Guid
            If Not roles.TryGetValue(item.PrincipalID, role) OrElse role.ToString("N") <> item.Fields("r") Then
                Continue For
            End If
            Dim permission = SilaPermissionCatalog.Find(item.Fields("key"))
            If permission Is Nothing Then
                Continue For
            End If
            Dim scoped = scopes.AsEnumerable().Where(Function(row) row.Field(Of Long)("UserNo") = item.PrincipalID AndAlso row.Field(Of String)("ResourceKey") = permission.ResourceKey AndAlso row.Field(Of String)("ScopeSignature") = permission.ScopeSignature).ToArray()
            ' Exactly one matching scope row must exist and be ready; zero or duplicate rows both
            ' fail.
            If scoped.Length <> 1 OrElse Not Convert.ToBoolean(scoped(0)("ProfileReady"), Globalization.CultureInfo.InvariantCulture) Then Throw Invalid("CURRENT_INTENT_PROFILE_REQUIRED")
            Dim visibleVersion = Convert.ToInt32(scoped(0)("ProfileVersion"), Globalization.CultureInfo.InvariantCulture)
            ' A non-numeric profile field makes Integer.Parse throw. With a recorded version of 5,
            ' a visible version of 4 throws FUTURE_PROFILE, 5 triggers the physical check, and 6
            ' skips it.
            Dim historicalVersion = Integer.Parse(item.Fields("profile"), Globalization.CultureInfo.InvariantCulture)
            If historicalVersion > visibleVersion Then Throw Invalid("CURRENT_INTENT_FUTURE_PROFILE")
            If historicalVersion = visibleVersion Then AssertCurrentIntentPhysicalGrant(grants, item.PrincipalID, item.Fields("key"), item.Fields("d0") = "1")
        Next
    End Sub

    ''' <summary>
    ''' An allowed intent needs exactly one grant row whose IsAllowed is non-null and true. A denied
    ''' intent needs zero rows, so a single leftover row for a denied key throws.
    ''' </summary>
    Private Shared Sub AssertCurrentIntentPhysicalGrant(grants As DataTable, groupNo As Long, key As String, allowed As Boolean)
        Dim physical = grants.AsEnumerable().Where(Function(row) row.Field(Of Long)("GroupNo") = groupNo AndAlso row.Field(Of String)("PermissionKey") = key).ToArray()
        If physical.Length <> If(allowed, 1, 0) OrElse (allowed AndAlso (physical(0).IsNull("IsAllowed") OrElse Not Convert.ToBoolean(physical(0)("IsAllowed"), Globalization.CultureInfo.InvariantCulture))) Then Throw Invalid("CURRENT_INTENT_PHYSICAL_GRANT_CHANGED")
    End Sub

    ''' <summary>
    ''' Appends each of six tables as "name:fingerprint;". The audit table follows without the row
    ''' whose AuditID equals ownAuditID (0 by default), and the seeded table without rows whose
    ''' encoding is in allowedMetadata.
    ''' </summary>
    Private Shared Function CurrentIntentUntouchedWitness(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long, allowedMetadata As ISet(Of String), Optional ownAuditID As Long = 0) As String
        Dim builder As New Text.StringBuilder
        For Each tableName In {"TblSecurity", "TblUser", "TblSecurityPermission", "TblUserSecurityRole", "TblUserPermissionOverride", "TblSecurityMigrationState"}
            builder.Append(tableName).Append(":"c).Append(FingerprintRows(ReadTable(connection, transaction, tableName))).Append(";"c)
        Next
        builder.Append(FingerprintExcept(ReadTable(connection, transaction, "TblSecurityAudit"), Function(row) row.Field(Of Long)("AuditID") = ownAuditID))
        builder.Append(FingerprintExcept(ReadTable(connection, transaction, SeededTable), Function(row) allowedMetadata.Contains(EncodeRow(row))))
        Return builder.ToString()
    End Function

#End Region

End Class
