' Loads one user's rights from SQL Server into a SilaPermissionSnapshot, caches it, and answers
' permission, legacy-field and data-scope questions from it. CurrentSnapshot keys the cache on
' connection string plus user number and records a stored generation read just before the load; it
' caches only loads that did not fail. Invalidate clears that cache as a set and raises
' InvalidationStamp. Decisions turn a subject's snapshot and legacy row into evidence in
' BuildEvidence, pass it to SilaPermissionAuthorization, then map the result to
' VelratoPermissionDecision. RevalidateForWrite compares the generation read inside a writer's
' transaction with the cached one and throws on a mismatch.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading

''' <summary>
''' The program's permission checks. A user's rights are read from the permission tables
''' (TblUserSecurityRole, TblSecurityPermission, TblSecurityDataScope, TblUserPermissionOverride,
''' TblGroupAndSheet and the legacy TblSecurity row of each role) into a SilaPermissionSnapshot,
''' and every decision is made by SilaPermissionAuthorization from that evidence. Where the new
''' tables are not in force yet, the legacy rights row of the user (TelvaBexModule.UserDr) answers.
''' A check that cannot be made (store unreachable, load failed) is refused.
''' </summary>
Public NotInheritable Class SilaPermissionEvaluator
    ''' <summary>
    ''' Guards _current, _currentKey and _currentGeneration so they are always read and replaced
    ''' together; _stamp is handled with Interlocked outside this lock.
    ''' </summary>
    Private Shared ReadOnly SyncRoot As New Object()
    ''' <summary>
    ''' Only ever incremented, once per Invalidate call.
    ''' </summary>
    Private Shared _stamp As Long
    ''' <summary>
    ''' The last snapshot that loaded without LoadFailed or StoreUnavailable; Nothing when nothing
    ''' is cached.
    ''' </summary>
    Private Shared _current As SilaPermissionSnapshot
    ''' <summary>
    ''' Built as source &amp; "|" &amp; user number, so user 7 on a given connection string gives
    ''' that string followed by "|7".
    ''' </summary>
    Private Shared _currentKey As String = String.Empty
    ''' <summary>
    ''' The stored generation read just before _current was loaded; empty when nothing is cached or
    ''' it could not be read.
    ''' </summary>
    Private Shared _currentGeneration As String = String.Empty

    ''' <summary>
    ''' Every member is Shared, so the constructor is private and the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Snapshots"

    ''' <summary>Rises whenever cached rights are dropped, so callers can key their own caches on it.</summary>
    Public Shared ReadOnly Property InvalidationStamp As Long
        Get
            ' Interlocked.Read returns an untorn 64-bit value even where a plain Long read is not
            ' atomic.
            Return Interlocked.Read(_stamp)
        End Get
    End Property

    ''' <summary>
    ''' Clears the cache under the lock, then raises the stamp outside it, so a caller that reads
    ''' the stamp after this returns sees the new value.
    ''' </summary>
    Public Shared Sub Invalidate()
        SyncLock SyncRoot
            _current = Nothing
            _currentKey = String.Empty
            _currentGeneration = String.Empty
        End SyncLock
        Interlocked.Increment(_stamp)
    End Sub

    ''' <summary>Drops the cached snapshot of the signed-in user (sign-out, company change).</summary>
    Public Shared Sub ForgetLastKnownGood()
        ' Has no state of its own; it clears the same cache as Invalidate and raises the same
        ' stamp.
        Invalidate()
    End Sub

    ''' <summary>Drops the cached snapshot when the stored rights changed since it was read.</summary>
    Public Shared Sub RevalidateLive()
        ' Only the generation is copied under the lock; the database round trip below runs without
        ' holding it.
        Dim cachedGeneration As String
        SyncLock SyncRoot
            ' With nothing cached there is nothing to compare, and Return inside SyncLock still
            ' releases the lock.
            If _current Is Nothing Then Return
            cachedGeneration = _currentGeneration
        End SyncLock
        ' The cache is dropped when the stored generation differs or the cached one is empty. A
        ' failed read returns "", so a cached "A" against an unreadable store also counts as a
        ' change.
        If GenerationForReader(CurrentSource(), CurrentUser()) <> cachedGeneration OrElse cachedGeneration = String.Empty Then Invalidate()
    End Sub

    ''' <summary>
    ''' This is the cached entry point used by TryLegacyRoleField and ScopeFingerprint. A hit needs
    ''' the same source and user; a miss loads outside the lock, so two threads may load at once and
    ''' the last one to finish is kept.
    ''' </summary>
    Friend Shared Function CurrentSnapshot() As SilaPermissionSnapshot
        Dim source = CurrentSource()
        Dim userNo = CurrentUser()
        ' The user number is formatted with the invariant culture so the key text does not depend
        ' on the thread's culture.
        Dim key = source & "|" & userNo.ToString(CultureInfo.InvariantCulture)
        SyncLock SyncRoot
            If _current IsNot Nothing AndAlso _currentKey = key Then Return _current
        End SyncLock
        ' The generation is read before the data. A change that lands between the two reads leaves
        ' the cached generation older than the data, so the next RevalidateLive reloads rather
        ' than keeping stale rights.
        Dim generation = GenerationForReader(source, userNo)
        Dim snapshot = LoadSnapshotForSource(userNo, source)
        ' A failed read is never cached, so the next check reads again.
        If Not snapshot.LoadFailed AndAlso Not snapshot.StoreUnavailable Then
            SyncLock SyncRoot
                _current = snapshot
                _currentKey = key
                _currentGeneration = generation
            End SyncLock
        End If
        ' A failed snapshot is still returned, so callers see its flags and can refuse the check.
        Return snapshot
    End Function

    ''' <summary>
    ''' Neither reads nor fills the cache; EvaluateForUser uses it to get a fresh read for any user
    ''' on the current connection.
    ''' </summary>
    Friend Shared Function LoadSnapshot(userNo As Long) As SilaPermissionSnapshot
        Return LoadSnapshotForSource(userNo, CurrentSource())
    End Function

    ''' <summary>Loads the snapshot only when the stored rights still have the given generation.</summary>
    Friend Shared Function SnapshotForSource(actor As Long, source As String, generation As String) As SilaPermissionSnapshot
        ' An empty or differing generation does not load at all. It returns a StoreUnavailable
        ' snapshot marked GENERATION_CHANGED, which decisions treat as a transient refusal.
        If String.IsNullOrEmpty(generation) OrElse GenerationForReader(source, actor) <> generation Then
            Return New SilaPermissionSnapshot With {.UserNo = actor, .StoreUnavailable = True, .TransientReason = "GENERATION_CHANGED"}
        End If
        Return LoadSnapshotForSource(actor, source)
    End Function

    ''' <summary>The stored rights generation for a reader, or an empty string when it cannot be read.</summary>
    Public Shared Function GenerationForReader(source As String, actor As Long) As String
        ' Any exception from the store becomes "", which RevalidateLive, SnapshotForSource and
        ' RevalidateForWriteWithGeneration all treat as changed or unknown.
        Try
            Return SilaPermissionPriorPolicyStore.CurrentNativeGeneration(source, actor)
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Opens its own connection and reads everything in one transaction. It never touches the
    ''' cache, and it reports failure through flags instead of throwing.
    ''' </summary>
    Friend Shared Function LoadSnapshotForSource(userNo As Long, connectionString As String) As SilaPermissionSnapshot
        Dim snapshot As New SilaPermissionSnapshot With {.UserNo = userNo}
        ' A blank connection string or a negative user number gets no connection attempt and
        ' yields a transient NO_CONNECTION snapshot.
        If String.IsNullOrWhiteSpace(connectionString) OrElse userNo < 0 Then
            snapshot.StoreUnavailable = True
            snapshot.TransientReason = "NO_CONNECTION"
            Return snapshot
        End If
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                snapshot.SchemaReady = SilaPermissionV2SchemaService.HasRequiredSchema(connection, Nothing)
                ' A missing schema returns with SchemaReady False and no rows. User 0 also gets a
                ' bare snapshot, which the unknown-key and legacy-field paths below treat as
                ' allowed.
                If Not snapshot.SchemaReady OrElse userNo = 0 Then Return snapshot
                ' Serializable makes all reads below see one consistent state; the range locks are
                ' held until the commit.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ReadInto(snapshot, connection, transaction)
                    ' Prior-policy evidence is bound only when VerifyReadOnly returns an empty
                    ' string; otherwise the snapshot carries only the rows read by ReadInto.
                    If SilaPermissionPriorPolicyStore.VerifyReadOnly(connection, transaction) = String.Empty Then
                        SilaPermissionPriorPolicyStore.BindRuntimeSnapshot(snapshot, connection, transaction)
                    End If
                    transaction.Commit()
                End Using
            End Using
        Catch ex As SqlException
            ' SQL errors mark the store unavailable and any other error marks the load failed.
            ' Both keep the message in TransientReason, and CurrentSnapshot caches neither.
            snapshot.StoreUnavailable = True
            snapshot.TransientReason = ex.Message
        Catch ex As Exception
            snapshot.LoadFailed = True
            snapshot.TransientReason = ex.Message
        End Try
        Return snapshot
    End Function

    Private Const MemberGroups As String =
        "SELECT GroupNo FROM dbo.TblUserSecurityRole WHERE UserNo=@user UNION SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user AND ISNULL(GroupNo,0)>0"

    Private Shared Sub ReadInto(snapshot As SilaPermissionSnapshot, connection As SqlConnection, transaction As SqlTransaction)
        ' A migration row for the current schema version sets Migrated. "[LegacyUI]" anywhere in
        ' its notes, in any case, turns enforcement off: notes "done [legacyui]" give Migrated
        ' True and EnforcementEnabled False. No row makes Scalar return Nothing, so both are
        ' False; NULL notes become N'', so enforcement is on.
        Dim notes = Scalar(connection, transaction, "SELECT TOP(1) ISNULL(Notes,N'') FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version",
                           "@version", SilaPermissionV2SchemaService.CurrentSchemaVersion)
        snapshot.Migrated = notes IsNot Nothing
        snapshot.EnforcementEnabled = snapshot.Migrated AndAlso Convert.ToString(notes, CultureInfo.InvariantCulture).IndexOf("[LegacyUI]", StringComparison.OrdinalIgnoreCase) < 0

        Dim roles As New Dictionary(Of Long, SilaRoleSnapshot)
        ' A missing user row or an empty group gives 0, and 0 matches no role because the role
        ' query keeps only GroupNo > 0.
        Dim primary = Convert.ToInt64(If(Scalar(connection, transaction, "SELECT ISNULL(GroupNo,0) FROM dbo.TblUser WHERE UserNo=@user", "@user", snapshot.UserNo), 0L), CultureInfo.InvariantCulture)
        ' Each member group appears once, ordered by number. A group that comes only from TblUser
        ' has no role row, so the LEFT JOIN with ISNULL gives IsPrimary 0.
        For Each row As DataRow In Table(connection, transaction, "SELECT m.GroupNo,CAST(ISNULL(r.IsPrimary,0) AS int) IsPrimary FROM (" & MemberGroups & ") m LEFT JOIN dbo.TblUserSecurityRole r ON r.UserNo=@user AND r.GroupNo=m.GroupNo WHERE m.GroupNo>0 ORDER BY m.GroupNo", snapshot.UserNo).Rows
            Dim groupNo = Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture)
            ' A role is primary when it is the TblUser group or its role row is flagged, so the
            ' TblUser group is primary even without a flag.
            roles(groupNo) = New SilaRoleSnapshot With {.GroupNo = groupNo, .IsPrimary = groupNo = primary OrElse Convert.ToInt32(row("IsPrimary")) <> 0}
        Next
        ' Only IsAllowed=1 grants are read. A grant for a group that has no entry in roles is
        ' skipped; the others go both to that role and to the snapshot-wide RolePermissions.
        For Each row As DataRow In Table(connection, transaction, "SELECT GroupNo,PermissionKey FROM dbo.TblSecurityPermission WHERE IsAllowed=1 AND GroupNo IN(" & MemberGroups & ")", snapshot.UserNo).Rows
            Dim role As SilaRoleSnapshot = Nothing
            If roles.TryGetValue(Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture), role) Then
                role.Grants.Add(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture))
                snapshot.RolePermissions.Add(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture))
            End If
        Next
        ' PrincipalType 1 rows belong to the user's groups and PrincipalType 2 rows to the user
        ' personally; the two are stored apart below.
        For Each row As DataRow In Table(connection, transaction, "SELECT PrincipalType,PrincipalID,ResourceKey,ScopeMode,ProfileReady,ISNULL(ProfileVersion,0) ProfileVersion,LegacyCompat FROM dbo.TblSecurityDataScope WHERE (PrincipalType=1 AND PrincipalID IN(" & MemberGroups & ")) OR (PrincipalType=2 AND PrincipalID=@user)", snapshot.UserNo).Rows
            Dim resourceKey = Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture)
            ' Metadata keys share this table but are never read as scopes or profiles.
            If SilaPermissionPriorPolicy.IsMetadataKey(resourceKey) Then Continue For
            Dim scope = CType(Convert.ToInt32(row("ScopeMode"), CultureInfo.InvariantCulture), SilaPermissionDataScope)
            ' User-level rows go only to UserScopes and never widen snapshot.Scopes; BuildEvidence
            ' passes on only those set to Own.
            If Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 2 Then
                snapshot.UserScopes(resourceKey) = scope
                Continue For
            End If
            Dim role As SilaRoleSnapshot = Nothing
            ' A row for a group not loaded as one of the user's roles is ignored.
            If Not roles.TryGetValue(Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture), role) Then Continue For
            ' A NULL or blank LegacyCompat gives Compat Nothing; anything else is parsed by
            ' ParseLegacyCompat.
            Dim compat = If(IsDBNull(row("LegacyCompat")), String.Empty, Convert.ToString(row("LegacyCompat"), CultureInfo.InvariantCulture))
            role.Profiles(resourceKey) = New SilaRoleResourceProfile With {
                .HasRow = True, .ScopeMode = scope,
                .Ready = Convert.ToInt32(row("ProfileReady"), CultureInfo.InvariantCulture) <> 0,
                .Version = Convert.ToInt32(row("ProfileVersion"), CultureInfo.InvariantCulture),
                .Compat = If(String.IsNullOrWhiteSpace(compat), Nothing, ParseLegacyCompat(compat))}
            ' The widest scope among the roles is the user's scope for the resource.
            Dim known As SilaPermissionDataScope
            ' Example: two roles giving Own (1) and All (3) for "sales.invoice" leave 3, whatever
            ' the row order.
            If Not snapshot.Scopes.TryGetValue(resourceKey, known) OrElse scope > known Then snapshot.Scopes(resourceKey) = scope
        Next
        ' The Effect values -1 and 1 map to Deny and Allow by the enum's numbers; a repeated key
        ' keeps the last row read.
        For Each row As DataRow In Table(connection, transaction, "SELECT PermissionKey,Effect FROM dbo.TblUserPermissionOverride WHERE UserNo=@user", snapshot.UserNo).Rows
            snapshot.UserOverrides(Convert.ToString(row("PermissionKey"), CultureInfo.InvariantCulture)) =
                CType(Convert.ToInt32(row("Effect"), CultureInfo.InvariantCulture), SilaPermissionEffect)
        Next
        ' Holds the roles that have at least one audit row with the screen-actions name; DISTINCT
        ' gives one row per role.
        Dim screenSaved As New HashSet(Of Long)
        For Each row As DataRow In Table(connection, transaction, "SELECT DISTINCT TargetID FROM dbo.TblSecurityAudit WHERE TargetType=N'Role' AND ActionName=@action AND TargetID IN(" & MemberGroups & ")", snapshot.UserNo, SilaPermissionV2Repository.ScreenActionsAuditName).Rows
            screenSaved.Add(Convert.ToInt64(row("TargetID"), CultureInfo.InvariantCulture))
        Next
        For Each role In roles.Values
            ' Each role's legacy row and books are read with further queries inside the same
            ' serializable transaction.
            LoadRoleLegacyInto(role, connection, transaction)
            role.SavedByScreen = screenSaved.Contains(role.GroupNo)
            ' The union makes a legacy field allowed for the snapshot when any one role allows it.
            snapshot.LegacyRoleColumns.UnionWith(role.LegacyColumns)
            snapshot.LegacyRoleAllowedFields.UnionWith(role.LegacyAllowedFields)
            snapshot.Roles.Add(role)
        Next
        ' True when at least one of the user's roles was saved by the screen.
        snapshot.RoleSavedByScreen = screenSaved.Count > 0
        ' A role with only a legacy row does not count. This is one of the four flags that make up
        ' EnforcementReady in BuildEvidence.
        snapshot.RoleConfigured = snapshot.Roles.Any(Function(role) role.Grants.Count > 0 OrElse role.Profiles.Count > 0)
    End Sub

    ''' <summary>
    ''' Reads a role's legacy rights row (TblSecurity) and its assigned books (TblGroupAndSheet).
    ''' A column whose value is non-zero is an allowed legacy field.
    ''' </summary>
    Friend Shared Sub LoadRoleLegacyInto(role As SilaRoleSnapshot, connection As SqlConnection, transaction As SqlTransaction)
        ' A null role, or a group of zero or below, reads nothing and leaves the role's legacy
        ' sets empty.
        If role Is Nothing OrElse role.GroupNo <= 0 Then Return
        ' SELECT * takes every column so each one can be checked as a field; only the first row is
        ' used.
        Using command As New SqlCommand("SELECT * FROM dbo.TblSecurity WHERE GroupNo=@group", connection, transaction)
            command.Parameters.Add("@group", SqlDbType.BigInt).Value = role.GroupNo
            Dim table As New DataTable()
            Using reader = command.ExecuteReader()
                table.Load(reader)
            End Using
            If table.Rows.Count > 0 Then
                Dim row = table.Rows(0)
                For Each column As DataColumn In table.Columns
                    ' GroupNo is the row's key, not a right, so it is neither listed nor allowed.
                    If String.Equals(column.ColumnName, "GroupNo", StringComparison.OrdinalIgnoreCase) Then Continue For
                    role.LegacyColumns.Add(column.ColumnName)
                    Dim value = row(column)
                    If IsDBNull(value) Then Continue For
                    Dim number As Decimal
                    ' Allowed means a Boolean True, or any other value whose invariant text parses
                    ' as a non-zero number. A bit True, an int 2 and "1.5" are allowed; 0, "abc"
                    ' and NULL are not.
                    If (TypeOf value Is Boolean AndAlso CBool(value)) OrElse
                       (Not TypeOf value Is Boolean AndAlso Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Number, CultureInfo.InvariantCulture, number) AndAlso number <> 0D) Then
                        role.LegacyAllowedFields.Add(column.ColumnName)
                    End If
                Next
                ' Set only when a legacy row exists, from whether the ShowAllDocument column
                ' counted as allowed.
                role.LegacyShowAllDocuments = role.LegacyAllowedFields.Contains("ShowAllDocument")
            End If
        End Using
        ' When the table does not exist the batch returns no result set, so Read is False and
        ' Books stays empty instead of raising an error.
        Using command As New SqlCommand("IF OBJECT_ID(N'dbo.TblGroupAndSheet',N'U') IS NOT NULL SELECT SheetID FROM dbo.TblGroupAndSheet WHERE GroupNo=@group", connection, transaction)
            command.Parameters.Add("@group", SqlDbType.BigInt).Value = role.GroupNo
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ' NULL sheet ids are skipped.
                    If Not reader.IsDBNull(0) Then role.Books.Add(Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture))
                End While
            End Using
        End Using
    End Sub

    ''' <summary>The key under which the read-only copy of the seeded scope table is cached.</summary>
    Friend Shared Function ScopeSeedKey(connection As SqlConnection, transaction As SqlTransaction) As String
        ' Joins server, database and the table stamp with "|", so a new stamp or another database
        ' gives a different cache key.
        Return connection.DataSource & "|" & connection.Database & "|" &
               SilaPermissionPriorPolicyStore.ReadSnapshotTableStamp(connection, transaction)
    End Function

    ''' <summary>Refuses a write when the stored rights changed since the current snapshot was read.</summary>
    Friend Shared Sub RevalidateForWrite(connection As SqlConnection, transaction As SqlTransaction)
        ' The generation is read through the writer's own connection and transaction, so the check
        ' sees the same state the write will.
        RevalidateForWriteWithGeneration(connection,
            SilaPermissionPriorPolicyStore.CurrentNativeGenerationWithin(connection, transaction, CurrentUser()))
    End Sub

    ''' <summary>
    ''' Refuses when there is no connection or the generation is empty. With nothing cached, any
    ''' non-empty generation passes: cached "" and stored "B" pass, while cached "A" and stored "B"
    ''' clear the cache and throw.
    ''' </summary>
    Friend Shared Sub RevalidateForWriteWithGeneration(connection As SqlConnection, generation As String)
        Dim cached As String
        SyncLock SyncRoot
            cached = _currentGeneration
        End SyncLock
        If connection Is Nothing OrElse String.IsNullOrEmpty(generation) OrElse
           (cached <> String.Empty AndAlso Not String.Equals(cached, generation, StringComparison.Ordinal)) Then
            ' Clearing first means the next check after this refusal reads the rights again.
            Invalidate()
            Throw New UnauthorizedAccessException(SilaAuthorizationMessages.PermissionCheckUnavailable)
        End If
    End Sub

#End Region

#Region "Decisions"

    ''' <summary>
    ''' With no context, the decision is about availability only.
    ''' </summary>
    Public Shared Function Evaluate(permissionKey As String, allowByDefaultWhenNotAssigned As Boolean) As VelratoPermissionDecision
        Return EvaluateFor(SilaPermissionSubject.Current(), permissionKey, Nothing, allowByDefaultWhenNotAssigned)
    End Function

    ''' <summary>
    ''' A context makes the decision per record through DecideRecord.
    ''' </summary>
    Public Shared Function Evaluate(permissionKey As String, context As VelratoPermissionContext, Optional allowByDefaultWhenNotAssigned As Boolean = False) As VelratoPermissionDecision
        Return EvaluateFor(SilaPermissionSubject.Current(), permissionKey, context, allowByDefaultWhenNotAssigned)
    End Function

    Friend Shared Function EvaluateFor(subject As SilaPermissionSubject, permissionKey As String, allowByDefaultWhenNotAssigned As Boolean) As VelratoPermissionDecision
        Return EvaluateFor(subject, permissionKey, Nothing, allowByDefaultWhenNotAssigned)
    End Function

    Friend Shared Function EvaluateFor(subject As SilaPermissionSubject, permissionKey As String, context As VelratoPermissionContext, allowByDefaultWhenNotAssigned As Boolean) As VelratoPermissionDecision
        ' The trimmed key is used for lookup, while an unknown key is reported with its untrimmed
        ' text.
        Dim definition = SilaPermissionCatalog.Find(If(permissionKey, String.Empty).Trim())
        ' Evidence is Nothing when the subject or its snapshot is missing.
        Dim evidence = BuildEvidence(subject, allowByDefaultWhenNotAssigned)
        If definition Is Nothing Then
            ' A key the catalog does not know is answered by the default only while the new rights
            ' are not in force; once they are, it is refused.
            Dim allowed = evidence IsNot Nothing AndAlso Not evidence.LoadFailed AndAlso Not evidence.StoreUnavailable AndAlso
                          (evidence.UserNo = 0 OrElse (Not evidence.EnforcementReady AndAlso allowByDefaultWhenNotAssigned))
            ' Examples: user 0 on a good load is allowed; user 5 with EnforcementReady False and a
            ' default of True is allowed. An allowed answer gets scope All and a refused one Own,
            ' and a missing or failing snapshot marks the decision Transient.
            Return New VelratoPermissionDecision With {.PermissionKey = If(permissionKey, String.Empty), .DisplayAllowed = allowed, .ExecuteAllowed = allowed,
                                                       .DataScope = If(allowed, SilaPermissionDataScope.All, SilaPermissionDataScope.Own), .Reason = "UnknownPermission",
                                                       .Transient = evidence Is Nothing OrElse evidence.StoreUnavailable OrElse evidence.LoadFailed}
        End If
        ' The definition is known here, so the authorization rules decide instead of the default.
        Dim decision = If(context Is Nothing,
                          SilaPermissionAuthorization.DecideAvailability(evidence, definition),
                          SilaPermissionAuthorization.DecideRecord(evidence, definition, context))
        Return ToDecision(decision, evidence)
    End Function

    Friend Shared Function EvaluateForUser(userNo As Long, legacyRow As DataRow, permissionKey As String, context As VelratoPermissionContext, allowByDefaultWhenNotAssigned As Boolean) As VelratoPermissionDecision
        ' Loads the named user's snapshot fresh through LoadSnapshot rather than from the cache,
        ' which holds only the current user.
        Return EvaluateFor(SilaPermissionSubject.ForUser(userNo, legacyRow, LoadSnapshot(userNo)), permissionKey, context, allowByDefaultWhenNotAssigned)
    End Function

    ''' <summary>Drops cached rights and decides on a fresh read of the writer's rights.</summary>
    Friend Shared Function EvaluateForRevalidatedWriter(userNo As Long, legacyRow As DataRow, permissionKey As String, context As VelratoPermissionContext, allowByDefaultWhenNotAssigned As Boolean) As VelratoPermissionDecision
        ' EvaluateForUser never reads the cache, so this clear only makes later CurrentSnapshot
        ' callers reread and raises InvalidationStamp.
        Invalidate()
        Return EvaluateForUser(userNo, legacyRow, permissionKey, context, allowByDefaultWhenNotAssigned)
    End Function

    Public Shared Function EvaluateDocumentDecision(documentType As Long, actionName As String, showError As Boolean) As VelratoPermissionDecision
        ' Documents never fall back to allow by default; showError warns only on a transient
        ' refusal.
        Dim decision = Evaluate(SilaPermissionCatalog.DocumentPermissionKey(documentType, actionName), False)
        If showError Then ShowTransient(decision)
        Return decision
    End Function

    Friend Shared Function UserGrantFor(subject As SilaPermissionSubject, definition As VelratoPermissionDefinition, allowByDefault As Boolean, ByRef reason As String) As Boolean
        ' Availability only, with no record context; the caller gets the reason through the ByRef
        ' parameter even on a refusal.
        Dim decision = SilaPermissionAuthorization.DecideAvailability(BuildEvidence(subject, allowByDefault), definition)
        reason = decision.Reason
        Return decision.ExecuteAllowed
    End Function

    ''' <summary>A legacy rights field: granted when any permission it stands for is granted; a field
    ''' that stands for none is read from the user's legacy row.</summary>
    Public Shared Function EvaluateLegacyPermission(fieldName As String, allowByDefaultWhenNotAssigned As Boolean) As VelratoPermissionDecision
        Return EvaluateLegacyPermissionFor(SilaPermissionSubject.Current(), fieldName, allowByDefaultWhenNotAssigned)
    End Function

    Friend Shared Function EvaluateLegacyPermissionFor(subject As SilaPermissionSubject, fieldName As String, allowByDefaultWhenNotAssigned As Boolean) As VelratoPermissionDecision
        ' Starts as a refusal; a mapped field always overwrites Reason in the loop.
        Dim result As New VelratoPermissionDecision With {.PermissionKey = If(fieldName, String.Empty), .Reason = "RoleDeny"}
        Dim definitions = SilaPermissionCatalog.FindByLegacyField(fieldName)
        ' A field the catalog maps to no permission is answered from the subject's legacy row.
        If definitions.Count = 0 Then
            Dim evidence = BuildEvidence(subject, allowByDefaultWhenNotAssigned)
            If evidence.StoreUnavailable OrElse evidence.LoadFailed Then
                result.Reason = If(evidence.StoreUnavailable, "StoreUnavailable", "LoadFailed")
                result.Transient = True
                Return result
            End If
            ' User 0 is always allowed; anyone else gets the legacy row value, with the default
            ' used by ReadLegacyBoolean.
            Dim allowed = evidence.UserNo = 0 OrElse SilaPermissionV2SchemaService.ReadLegacyBoolean(subject.LegacyRow, fieldName, allowByDefaultWhenNotAssigned)
            result.DisplayAllowed = allowed
            result.ExecuteAllowed = allowed
            ' Only user 0 gets All; an allowed legacy field for anyone else gives Own.
            result.DataScope = If(allowed AndAlso evidence.UserNo = 0, SilaPermissionDataScope.All, SilaPermissionDataScope.Own)
            result.Reason = If(allowed, "LegacyField", "LegacyDeny")
            Return result
        End If
        ' Example: A refused and transient, B allowed with Assigned, C allowed with All give
        ' allowed, scope All, C's reason and Transient False. While nothing is allowed, display
        ' and transient are ORed and the last reason is kept.
        For Each definition In definitions
            Dim decision = EvaluateFor(subject, definition.PermissionKey, allowByDefaultWhenNotAssigned)
            If decision.ExecuteAllowed Then
                ' The first allowed definition replaces whatever scope the result held; later ones
                ' replace it only with a wider scope.
                If Not result.ExecuteAllowed OrElse decision.DataScope > result.DataScope Then result.DataScope = decision.DataScope
                result.ExecuteAllowed = True
                result.DisplayAllowed = True
                result.Reason = decision.Reason
                result.Transient = False
            ElseIf Not result.ExecuteAllowed Then
                result.DisplayAllowed = result.DisplayAllowed OrElse decision.DisplayAllowed
                result.Reason = decision.Reason
                result.Transient = result.Transient OrElse decision.Transient
            End If
        Next
        Return result
    End Function

    Public Shared Function EvaluateLegacyField(fieldName As String, allowByDefaultWhenNotAssigned As Boolean) As Boolean
        Return EvaluateLegacyPermission(fieldName, allowByDefaultWhenNotAssigned).ExecuteAllowed
    End Function

    ''' <summary>
    ''' Returns the same result as EvaluateLegacyField, with the default made optional and False.
    ''' </summary>
    Public Shared Function CanExecuteLegacyField(fieldName As String, Optional allowByDefaultWhenNotAssigned As Boolean = False) As Boolean
        Return EvaluateLegacyPermission(fieldName, allowByDefaultWhenNotAssigned).ExecuteAllowed
    End Function

    ''' <summary>
    ''' Answers a legacy role field from the new rights once they are in force for the user;
    ''' False (unresolved) while the user's legacy row still decides.
    ''' </summary>
    Public Shared Function TryLegacyRoleField(fieldName As String, ByRef allowed As Boolean) As Boolean
        ' Cleared first so every return path leaves a defined value.
        allowed = False
        Dim snapshot = CurrentSnapshot()
        ' A failed or unreachable load counts as resolved with allowed False, so the caller
        ' refuses instead of falling back to the legacy row.
        If snapshot Is Nothing OrElse snapshot.LoadFailed OrElse snapshot.StoreUnavailable Then Return True
        ' These four flags are the same ones BuildEvidence combines into EnforcementReady; if any
        ' is missing, the legacy row still decides.
        If Not (snapshot.SchemaReady AndAlso snapshot.Migrated AndAlso snapshot.RoleConfigured AndAlso snapshot.EnforcementEnabled) Then Return False
        allowed = EvaluateLegacyField(fieldName, False)
        Return True
    End Function

    Public Shared Function CanExecute(permissionKey As String, Optional allowByDefaultWhenNotAssigned As Boolean = False) As Boolean
        Return Evaluate(permissionKey, allowByDefaultWhenNotAssigned).ExecuteAllowed
    End Function

    Public Shared Function CanExecuteResource(resourceKey As String, actionName As String, Optional allowByDefaultWhenNotAssigned As Boolean = False) As Boolean
        Dim action = If(actionName, String.Empty).Trim().ToLowerInvariant()
        ' Only the action is lower-cased and a blank action becomes "access": (" Sales.Invoice ",
        ' "") gives "Sales.Invoice.access", and ("x", " Post ") gives "x.post".
        Return CanExecute(If(resourceKey, String.Empty).Trim() & "." & If(action = String.Empty, "access", action), allowByDefaultWhenNotAssigned)
    End Function

    Public Shared Function HasCurrentResourceAccess(resourceKey As String) As Boolean
        Return CanExecuteResource(resourceKey, "access", False)
    End Function

    Public Shared Function CanExecuteDocument(documentType As Long, actionName As String, Optional showError As Boolean = False) As Boolean
        Return EvaluateDocumentDecision(documentType, actionName, showError).ExecuteAllowed
    End Function

    Public Shared Function CanExecuteReceipt(receiptType As Long, actionName As String, Optional showError As Boolean = False) As Boolean
        Dim decision = Evaluate(SilaPermissionCatalog.ReceiptPermissionKey(receiptType, actionName), False)
        If showError Then ShowTransient(decision)
        Return decision.ExecuteAllowed
    End Function

    ''' <summary>Locking and unlocking need the lock permission given; without one, the legacy lock field.</summary>
    Public Shared Function CanLockDocument(permissionKey As String) As Boolean
        ' A blank key falls back to the legacy lock column, with no default allow.
        If String.IsNullOrWhiteSpace(permissionKey) Then Return CanExecuteLegacyField(SilaPermissionCatalog.DocumentLockColumn, False)
        Return CanExecute(permissionKey, False)
    End Function

    Public Shared Function CurrentIsSystemAdministrator(Optional userId As Long = 0) As Boolean
        ' A user id of zero or below means the signed-in user.
        Dim userNo = If(userId > 0, userId, CurrentUser())
        Return SilaOfflineActor.IsSilaAdministrator(userNo)
    End Function

    ''' <summary>A user override of the permission; a deny on a key whose deny covers it counts too.</summary>
    Friend Shared Function ResolveUserOverride([overrides] As IDictionary(Of String, SilaPermissionEffect), definition As VelratoPermissionDefinition) As SilaPermissionEffect?
        ' A direct Allow or Deny on the key wins. Otherwise only a Deny on one of the catalog's
        ' deny-family predecessor keys applies, and an Allow there is ignored; Inherit on the key
        ' falls through to that search.
        If [overrides] Is Nothing OrElse definition Is Nothing Then Return Nothing
        Dim effect As SilaPermissionEffect
        If [overrides].TryGetValue(definition.PermissionKey, effect) AndAlso effect <> SilaPermissionEffect.Inherit Then Return effect
        For Each key In SilaPermissionCatalog.DenyFamilyPredecessorKeys(definition)
            If [overrides].TryGetValue(key, effect) AndAlso effect = SilaPermissionEffect.Deny Then Return SilaPermissionEffect.Deny
        Next
        Return Nothing
    End Function

#End Region

#Region "Scopes"

    Public Shared Function ResourceScopePredicate(resourceKey As String, actionName As String) As SilaResourceScopePredicate
        Return ResourceScopePredicateFor(SilaPermissionSubject.Current(), resourceKey, actionName)
    End Function

    Friend Shared Function ResourceScopePredicateFor(subject As SilaPermissionSubject, resourceKey As String, actionName As String) As SilaResourceScopePredicate
        ' Scope predicates never use the allow-by-default fallback.
        Return SilaPermissionAuthorization.QueryPredicate(BuildEvidence(subject, False), resourceKey, actionName)
    End Function

    Public Shared Function DataScope(resourceKey As String) As SilaPermissionDataScope
        ' "sales" is checked as "sales.access"; a refusal reports Own, so no access and own-only
        ' access look the same here.
        Dim decision = Evaluate(If(resourceKey, String.Empty).Trim() & ".access", False)
        Return If(decision.ExecuteAllowed, decision.DataScope, SilaPermissionDataScope.Own)
    End Function

    Public Shared Function ShowsOtherUsersDocuments(resourceKey As String) As Boolean
        Return DataScope(resourceKey) = SilaPermissionDataScope.All
    End Function

    Public Shared Function ShowsOtherUsersDocumentsForDocument(documentType As Long) As Boolean
        ' The resource comes from the document's View key, through the catalog or the text before
        ' its last dot.
        Return ShowsOtherUsersDocuments(ResourceOf(SilaPermissionCatalog.DocumentPermissionKey(documentType, "View")))
    End Function

    Public Shared Function ShowsOtherUsersReceipts(receiptType As Long) As Boolean
        Return ShowsOtherUsersDocuments(ResourceOf(SilaPermissionCatalog.ReceiptPermissionKey(receiptType, "View")))
    End Function

    Public Shared Function AllResourcesHaveScope(scope As SilaPermissionDataScope, ParamArray resourceKeys As String()) As Boolean
        ' An empty list gives False rather than a vacuous True.
        If resourceKeys Is Nothing OrElse resourceKeys.Length = 0 Then Return False
        ' Each key is evaluated separately, so every key can make its own permission check.
        Return resourceKeys.All(Function(key) DataScope(key) >= scope)
    End Function

    ''' <summary>Names the user, the cached rights and the scope of each resource the user holds.</summary>
    Public Shared Function ScopeFingerprint() As String
        ' A failed load still returns a snapshot, which yields only the user and the stamp.
        Dim snapshot = CurrentSnapshot()
        Dim text As New Text.StringBuilder()
        text.Append(snapshot.UserNo.ToString(CultureInfo.InvariantCulture)).Append("|"c).Append(InvalidationStamp.ToString(CultureInfo.InvariantCulture))
        ' Role scopes and user scopes are both written and sorted case-insensitively by a stable
        ' sort, so a key in both appears twice with the role entry first. User 7, stamp 3, role
        ' sales=3 and user sales=1 give "7|3|sales=3|sales=1".
        For Each scope In snapshot.Scopes.Concat(snapshot.UserScopes).OrderBy(Function(item) item.Key, StringComparer.OrdinalIgnoreCase)
            text.Append("|"c).Append(scope.Key).Append("="c).Append(CInt(scope.Value).ToString(CultureInfo.InvariantCulture))
        Next
        Return text.ToString()
    End Function

#End Region

#Region "Legacy compatibility payload"

    ''' <summary>"Action=1;Action=0" in ordinal order of the action names.</summary>
    Friend Shared Function FormatLegacyCompat(compatibility As IDictionary(Of String, Boolean)) As String
        ' {"Post": True, "Edit": False} gives "Edit=0;Post=1"; Nothing gives an empty string.
        If compatibility Is Nothing Then Return String.Empty
        Return String.Join(";", compatibility.OrderBy(Function(item) item.Key, StringComparer.Ordinal).
                                Select(Function(item) item.Key & "=" & If(item.Value, "1", "0")))
    End Function

    ''' <summary>
    ''' Keys ignore case and only "1" counts as True. "Edit=0;Post=1;bad;=1" gives Edit False and
    ''' Post True, and a repeated name keeps its last value.
    ''' </summary>
    Friend Shared Function ParseLegacyCompat(payload As String) As Dictionary(Of String, Boolean)
        Dim result As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        For Each part In If(payload, String.Empty).Split(";"c)
            Dim pair = part.Split("="c)
            If pair.Length = 2 AndAlso pair(0).Trim() <> String.Empty Then result(pair(0).Trim()) = pair(1).Trim() = "1"
        Next
        Return result
    End Function

#End Region

#Region "Helpers"

    Private Shared Function BuildEvidence(subject As SilaPermissionSubject, allowByDefault As Boolean) As SilaPermissionSubjectEvidence
        ' A missing subject or snapshot gives Nothing; for an unknown key EvaluateFor turns that
        ' into a transient refusal.
        If subject Is Nothing Then Return Nothing
        Dim snapshot = subject.Snapshot
        If snapshot Is Nothing Then Return Nothing
        Dim evidence As New SilaPermissionSubjectEvidence With {
            .UserNo = snapshot.UserNo,
            .CompanyValid = snapshot.UserNo = subject.UserNo,
            .LoadFailed = snapshot.LoadFailed,
            .StoreUnavailable = snapshot.StoreUnavailable,
            .EnforcementEnabled = snapshot.EnforcementEnabled,
            .EnforcementReady = snapshot.SchemaReady AndAlso snapshot.Migrated AndAlso snapshot.RoleConfigured AndAlso snapshot.EnforcementEnabled,
            .PriorPolicyEvidence = snapshot.PriorPolicyEvidence}
        For Each role In snapshot.Roles
            evidence.Roles.Add(role.ToInput())
        Next
        For Each item In snapshot.UserOverrides
            evidence.UserOverrides(item.Key) = item.Value
        Next
        For Each item In snapshot.UserScopes
            ' Only user-level rows set to Own reach the evidence; Assigned and All user rows are
            ' not carried here.
            If item.Value = SilaPermissionDataScope.Own Then evidence.UserOwnOnlyResources.Add(item.Key)
        Next
        Dim legacyRow = subject.LegacyRow
        ' The closure captures the row and the default. With no legacy row every definition falls
        ' back to allowByDefault.
        evidence.LegacySubjectFallback = Function(definition) If(legacyRow Is Nothing, allowByDefault,
                                                                 SilaPermissionV2SchemaService.LegacyAllowed(legacyRow, definition, allowByDefault))
        Return evidence
    End Function

    Private Shared Function ToDecision(decision As SilaRoleResourceDecision, evidence As SilaPermissionSubjectEvidence) As VelratoPermissionDecision
        ' Transient is taken from the reason text alone, matching the two failure reasons set by
        ' the authorization rules.
        Return New VelratoPermissionDecision With {
            .PermissionKey = decision.PermissionKey,
            .DisplayAllowed = decision.Allowed,
            .ExecuteAllowed = decision.ExecuteAllowed,
            .DataScope = decision.DataScope,
            .Reason = decision.Reason,
            .Transient = decision.Reason = "StoreUnavailable" OrElse decision.Reason = "LoadFailed"}
    End Function

    Private Shared Sub ShowTransient(decision As VelratoPermissionDecision)
        ' Warns only for a refusal caused by an unreachable or failed check, never for an ordinary
        ' deny.
        If decision IsNot Nothing AndAlso Not decision.ExecuteAllowed AndAlso decision.Transient Then
            DevExpress.XtraEditors.XtraMessageBox.Show(SilaAuthorizationMessages.PermissionCheckUnavailable, "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' "sales.invoice.view" gives "sales.invoice" when the catalog does not know it; a key with no
    ''' dot, or only a leading dot, gives "".
    ''' </summary>
    Private Shared Function ResourceOf(permissionKey As String) As String
        Dim definition = SilaPermissionCatalog.Find(permissionKey)
        If definition IsNot Nothing Then Return definition.ResourceKey
        Dim dot = If(permissionKey, String.Empty).LastIndexOf("."c)
        Return If(dot > 0, permissionKey.Substring(0, dot), String.Empty)
    End Function

    Private Shared Function CurrentSource() As String
        Return SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
    End Function

    Private Shared Function CurrentUser() As Long
        Return VelratoWorkspaceAuthorizationService.CurrentUserNumber()
    End Function

    ''' <summary>
    ''' Both a DBNull value and a query that returns no rows come back as Nothing; AddWithValue
    ''' infers the parameter type from the value.
    ''' </summary>
    Private Shared Function Scalar(connection As SqlConnection, transaction As SqlTransaction, sql As String, name As String, value As Object) As Object
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.AddWithValue(name, value)
            Dim result = command.ExecuteScalar()
            Return If(IsDBNull(result), Nothing, result)
        End Using
    End Function

    Private Shared Function Table(connection As SqlConnection, transaction As SqlTransaction, sql As String, userNo As Long, Optional action As String = Nothing) As DataTable
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            If action IsNot Nothing Then command.Parameters.Add("@action", SqlDbType.NVarChar, 50).Value = action
            Dim result As New DataTable()
            Using reader = command.ExecuteReader()
                result.Load(reader)
            End Using
            Return result
        End Using
    End Function

#End Region

End Class
