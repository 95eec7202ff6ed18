' Reads and writes role and user permission data in SQL Server: per-role grants in
' TblSecurityPermission, per-resource scope profiles in TblSecurityDataScope, audit rows in
' TblSecurityAudit, and derived flag columns on TblSecurity. The public entry points resolve a
' connection string and check the schema. They then open a connection with a serializable
' transaction, call the transactional overloads, and commit. After a successful write they
' invalidate the evaluator cache. The transactional overloads receive the caller's connection and
' transaction and assert a role edit stamp before writing. The managed save also takes witnesses
' before its writes and compares them afterwards, so a concurrent change aborts the whole
' transaction. The load paths run their reads between BeginReadOnlyTableCache and
' EndReadOnlyTableCache, and fill the nested result classes that callers keep and send back with
' their next save.
Imports System.Data.SqlClient

''' <summary>
''' Holds only Shared members plus nested result types. The private constructor below stops callers
''' from creating instances.
''' </summary>
Public NotInheritable Class SilaPermissionV2Repository

    ''' <summary>
    ''' The same text is written as a literal ActionName by SaveRoleManagedCore and is queried here
    ''' by IsRoleSavedByScreen, so the constant and that literal must be changed together.
    ''' </summary>
    Public Const ScreenActionsAuditName As String = "SaveRoleActions"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reports whether a role has at least one audit row named by ScreenActionsAuditName.
    ''' SaveRoleManagedCore inserts such a row on each managed save it completes, so a true result
    ''' means that path has run for this group. A schema error or any exception also yields False,
    ''' so callers cannot tell "never saved that way" apart from a failed lookup.
    ''' </summary>
    Public Shared Function IsRoleSavedByScreen(groupNo As Long) As Boolean
        ' Group numbers of zero or below are never stored roles, so the method answers False
        ' without opening a connection.
        If groupNo <= 0 Then Return False

        Dim connectionString = SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
        ' EnsureSchemaForSession reports problems as a non-empty message rather than by throwing;
        ' any message ends the check as False.
        If SilaPermissionV2SchemaService.EnsureSchemaForSession(connectionString) <> String.Empty Then
            Return False
        End If

        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                Using command As New SqlClient.SqlCommand(
                    "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblSecurityAudit WHERE TargetType=N'Role' AND TargetID=@group AND ActionName=@action) THEN 1 ELSE 0 END",
                    connection)
                    command.Parameters.AddWithValue("@group", groupNo)
                    command.Parameters.AddWithValue("@action", ScreenActionsAuditName)
                    connection.Open()
                    ' The CASE expression returns exactly 1 or 0, so any non-zero value means the
                    ' audit row exists.
                    Return Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) <> 0
                End Using
            End Using
        Catch
            ' Every failure, including a connection or SQL error, is turned into False.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Standalone wrapper for a full role replacement. It opens its own connection and serializable
    ''' transaction, calls the transactional SaveRole, and commits. It returns String.Empty on
    ''' success or an error message, and never throws.
    ''' </summary>
    Public Shared Function SaveRole(groupNo As Long,
                                    allowedPermissionKeys As IEnumerable(Of String),
                                    scopes As IDictionary(Of String, SilaPermissionDataScope),
                                    actorUserNo As Long,
                                    Optional expectedRoleStamp As SilaPermissionRoleEditStamp = Nothing) As String
        ' Returns the message that the transactional overload would throw as an
        ' InvalidOperationException.
        If groupNo <= 0 Then Return "يجب حفظ مجموعة الصلاحيات أولاً."

        Dim connectionString = SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
        ' Unlike the read paths, this calls EnsureSchema with 0 rather than
        ' EnsureSchemaForSession. A non-empty result is returned as the error before any
        ' connection is opened.
        Dim schemaError = SilaPermissionV2SchemaService.EnsureSchema(connectionString, 0)
        If schemaError <> String.Empty Then Return schemaError

        ' S-C143 one-shot compatibility adapter: storage policy lives in SaveRole(connection, transaction, ...).
        Dim allowed As New HashSet(Of String)(If(allowedPermissionKeys, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
        ' The set built on the previous line removes case-insensitive duplicates and turns Nothing
        ' into an empty list. The transactional overload copies it again and also filters it.
        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                ' Serializable isolation keeps range locks on the rows read and deleted until
                ' commit, so the delete-then-insert pairs cannot interleave with another writer on
                ' the same group.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    SaveRole(connection, transaction, groupNo, allowed, scopes, actorUserNo, expectedRoleStamp)
                    ' Commit is reached only if every write returned normally. An exception skips
                    ' it, and disposing the uncommitted transaction rolls all writes back.
                    transaction.Commit()
                End Using
            End Using
            ' The cache is dropped only after the commit, so evaluations that reload afterwards
            ' see the new rows.
            SilaPermissionEvaluator.Invalidate()
            Return String.Empty
        Catch ex As Exception
            ' The exception text becomes the return value, for example a stamp mismatch or the
            ' reviewed-profile lock raised inside the transaction.
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Replaces a role's grants for the whole permission catalog inside the caller's transaction.
    ''' Keys not in the catalog are dropped. Then every catalog key's row for the group is deleted
    ''' and the remaining keys are inserted as allowed. Scopes are upserted, legacy columns
    ''' projected and an audit row written. For example, input {"A","a","X"}, with X absent from the
    ''' catalog, becomes {"A"}: one trace line reports one ignored key and the audit NewValue is
    ''' "1".
    ''' </summary>
    Public Shared Sub SaveRole(connection As SqlConnection,
                               transaction As SqlTransaction,
                               groupNo As Long,
                               allowedPermissionKeys As IEnumerable(Of String),
                               scopes As IDictionary(Of String, SilaPermissionDataScope),
                               actorUserNo As Long,
                               Optional expectedRoleStamp As SilaPermissionRoleEditStamp = Nothing)
        ' Throws when either argument is missing, and the exception names the connection parameter
        ' in both cases.
        If connection Is Nothing OrElse transaction Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If groupNo <= 0 Then Throw New InvalidOperationException("يجب حفظ مجموعة الصلاحيات أولاً.")
        ' The stamp is asserted before any write, so a mismatch throws while the transaction holds
        ' no changes from this method.
        SilaPermissionPriorPolicyStore.AssertRoleEditStamp(connection, transaction, groupNo, expectedRoleStamp)

        ' Refuses the replacement when the group has any ready reviewed profile outside the
        ' metadata prefix. Such roles must go through SaveRoleManagedCore with expected profile
        ' versions.
        GuardSaveRoleAgainstReviewedProfiles(connection, transaction, groupNo)
        ' S-C143 keeps legacy exports non-semantic; raw grants stay grant storage only.
        Dim allowed As New HashSet(Of String)(If(allowedPermissionKeys, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
        ' RemoveWhere returns how many keys it dropped. A positive count produces only a trace
        ' line, not an error.
        Dim removedUnmanaged = allowed.RemoveWhere(Function(key) SilaPermissionCatalog.Find(key) Is Nothing)
        If removedUnmanaged > 0 Then
            Trace.WriteLine($"S-C1558: ignored {removedUnmanaged.ToString(Globalization.CultureInfo.InvariantCulture)} unmanaged permission grant input(s).")
        End If

        ' Deletes iterate the full catalog rather than the new set, so a catalog key missing from
        ' the input ends with no row for the group. Rows whose keys are not in the catalog are
        ' left in place. One DELETE is issued per catalog definition.
        For Each definition In SilaPermissionCatalog.All
            Using command As New SqlClient.SqlCommand(
                "DELETE FROM dbo.TblSecurityPermission WHERE GroupNo=@group AND PermissionKey=@key",
                connection, transaction)
                command.Parameters.AddWithValue("@group", groupNo)
                command.Parameters.AddWithValue("@key", definition.PermissionKey)
                command.ExecuteNonQuery()
            End Using
        Next

        ' Only allowed keys are inserted, always with IsAllowed=1. A denied key is represented by
        ' the absence of its row.
        For Each key In allowed
            Using command As New SqlClient.SqlCommand(
                "INSERT dbo.TblSecurityPermission(GroupNo,PermissionKey,IsAllowed,UpdatedBy) VALUES(@group,@key,1,@actor)",
                connection, transaction)
                command.Parameters.AddWithValue("@group", groupNo)
                command.Parameters.AddWithValue("@key", key)
                command.Parameters.AddWithValue("@actor", actorUserNo)
                command.ExecuteNonQuery()
            End Using
        Next

        ' A Nothing dictionary leaves existing scope rows untouched. Each supplied entry goes
        ' through UpsertScopePreservingProfile, which rejects non-ordinary resource keys.
        If scopes IsNot Nothing Then
            For Each item In scopes
                UpsertScopePreservingProfile(connection, transaction, groupNo, item.Key, item.Value, actorUserNo)
            Next
        End If

        ' Passing Nothing as managedKeys lets every legacy column group take part in the
        ' projection.
        ProjectUnambiguousLegacyFields(connection, transaction, groupNo, allowed, Nothing)
        ' Receives the filtered allowed set and the same expected stamp that was asserted at the
        ' start.
        SilaPermissionPriorPolicyStore.CommitRoleReplacement(connection, transaction, groupNo, expectedRoleStamp, allowed)
        ' NewValue records the count of catalog keys actually granted, after filtering, not the
        ' count the caller passed.
        Using command As New SqlClient.SqlCommand(
            "INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,ActionName,NewValue) VALUES(@actor,N'Role',@group,N'SaveRole',@count)",
            connection, transaction)
            command.Parameters.AddWithValue("@actor", actorUserNo)
            command.Parameters.AddWithValue("@group", groupNo)
            command.Parameters.AddWithValue("@count", allowed.Count.ToString(Globalization.CultureInfo.InvariantCulture))
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Writes a resource's scope mode without touching its profile state. An existing row keeps its
    ''' ProfileReady and ProfileVersion. A new row is created with ProfileReady=0 and
    ''' ProfileVersion=0, so it does not count as a reviewed profile for
    ''' GuardSaveRoleAgainstReviewedProfiles.
    ''' </summary>
    Private Shared Sub UpsertScopePreservingProfile(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long, resourceKey As String, scope As SilaPermissionDataScope, actorUserNo As Long)
        ' S-C143 preserves existing resource profile metadata; product resources never trust caller-supplied hints.
        SilaPermissionPriorPolicy.RequireOrdinaryResource(resourceKey)
        ' A single IF EXISTS batch decides between UPDATE and INSERT. The caller's transaction
        ' isolation keeps another writer from inserting the same key in between.
        Using command As New SqlClient.SqlCommand(
            "IF EXISTS(SELECT 1 FROM dbo.TblSecurityDataScope WHERE PrincipalType=1 AND PrincipalID=@group AND ResourceKey=@key) UPDATE dbo.TblSecurityDataScope SET ScopeMode=@scope,UpdatedAt=SYSUTCDATETIME(),UpdatedBy=@actor WHERE PrincipalType=1 AND PrincipalID=@group AND ResourceKey=@key ELSE INSERT dbo.TblSecurityDataScope(PrincipalType,PrincipalID,ResourceKey,ScopeMode,ProfileReady,ProfileVersion,UpdatedBy) VALUES(1,@group,@key,@scope,0,0,@actor)",
            connection, transaction)
            command.Parameters.AddWithValue("@group", groupNo)
            command.Parameters.AddWithValue("@key", resourceKey)
            ' The scope is stored as its underlying integer value.
            command.Parameters.AddWithValue("@scope", CInt(scope))
            command.Parameters.AddWithValue("@actor", actorUserNo)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Managed save with no action-contract review intents and no key-only changes. Returns the
    ''' profile versions written for reviewed resources, keyed case-insensitively.
    ''' </summary>
    Public Shared Function SaveRoleManaged(connection As SqlConnection,
                                           transaction As SqlTransaction,
                                           groupNo As Long,
                                           allowedPermissionKeys As IEnumerable(Of String),
                                           managedPermissionKeys As IEnumerable(Of String),
                                           scopes As IDictionary(Of String, SilaPermissionDataScope),
                                           managedResourceKeys As IEnumerable(Of String),
                                           actorUserNo As Long,
                                           Optional reviewedResourceKeys As IEnumerable(Of String) = Nothing,
                                           Optional expectedProfileVersions As IDictionary(Of String, Integer) = Nothing,
                                           Optional expectedRoleStamp As SilaPermissionRoleEditStamp = Nothing) As Dictionary(Of String, Integer)
        ' Nothing for the intents means the action-contract checks and commits in the core have no
        ' reviews to process.
        Return SaveRoleManagedCore(connection, transaction, groupNo, allowedPermissionKeys, managedPermissionKeys, scopes, managedResourceKeys, actorUserNo, reviewedResourceKeys, expectedProfileVersions, expectedRoleStamp, Nothing)
    End Function

    ' Screen-only compatibility path: caller-owned unchanged-key intent stays inside S-C143 policy bookkeeping.
    Public Shared Function SaveRoleManagedWithKeyOnlyChanges(connection As SqlConnection,
                                                             transaction As SqlTransaction,
                                                             groupNo As Long,
                                                             allowedPermissionKeys As IEnumerable(Of String),
                                                             managedPermissionKeys As IEnumerable(Of String),
                                                             scopes As IDictionary(Of String, SilaPermissionDataScope),
                                                             managedResourceKeys As IEnumerable(Of String),
                                                             actorUserNo As Long,
                                                             reviewedResourceKeys As IEnumerable(Of String),
                                                             expectedProfileVersions As IDictionary(Of String, Integer),
                                                             expectedRoleStamp As SilaPermissionRoleEditStamp,
                                                             keyOnlyChanges As IDictionary(Of String, Boolean),
                                                             expectedKeyOnlyStates As IDictionary(Of String, SilaPermissionRoleKeyEditState)) As Dictionary(Of String, Integer)
        ' Passes Nothing for action intents but forwards the key-only change map and its expected
        ' per-key states to the core.
        Return SaveRoleManagedCore(connection, transaction, groupNo, allowedPermissionKeys, managedPermissionKeys, scopes, managedResourceKeys, actorUserNo, reviewedResourceKeys, expectedProfileVersions, expectedRoleStamp, Nothing, keyOnlyChanges, expectedKeyOnlyStates)
    End Function

    ' Screen-owned action-contract save envelope; S-C143 validates and commits every included review atomically.
    Public Shared Function SaveRoleManagedWithActionContracts(connection As SqlConnection,
                                                              transaction As SqlTransaction,
                                                              groupNo As Long,
                                                              allowedPermissionKeys As IEnumerable(Of String),
                                                              managedPermissionKeys As IEnumerable(Of String),
                                                              scopes As IDictionary(Of String, SilaPermissionDataScope),
                                                              managedResourceKeys As IEnumerable(Of String),
                                                              actorUserNo As Long,
                                                              reviewedResourceKeys As IEnumerable(Of String),
                                                              expectedProfileVersions As IDictionary(Of String, Integer),
                                                              expectedRoleStamp As SilaPermissionRoleEditStamp,
                                                              actionReviewIntents As IEnumerable(Of VelratoActionContractReviewIntent)) As Dictionary(Of String, Integer)
        ' S-C129 requires an explicit action-contract envelope; legacy screen saves must not imply action approval.
        Dim envelope = If(actionReviewIntents, Enumerable.Empty(Of VelratoActionContractReviewIntent)()).ToArray()
        ' An empty or missing intent list is rejected before any database work, so this entry
        ' point never reaches the core without at least one intent.
        If envelope.Length = 0 Then Throw New InvalidOperationException("PERMISSION_PRIOR_ACTION_CONTRACT_REVIEW_REQUIRED")
        ' The materialized array is passed on, so the intents are enumerated once here and the
        ' core receives a stable sequence.
        Return SaveRoleManagedCore(connection, transaction, groupNo, allowedPermissionKeys, managedPermissionKeys, scopes, managedResourceKeys, actorUserNo, reviewedResourceKeys, expectedProfileVersions, expectedRoleStamp, envelope)
    End Function

    ''' <summary>
    ''' Performs a managed role save inside the caller's transaction. It filters inputs to catalog
    ''' keys and groups managed keys by resource. It validates key-only changes and action
    ''' contracts, and takes witnesses of the state it must not disturb. It then rewrites grants for
    ''' reviewed resources, bumps or creates their profiles, records contract adoptions, and
    ''' projects ShowAllDocument and the legacy columns. After writing audit rows it recompares the
    ''' witnesses and advances the generation. Any check failure throws, and the caller's
    ''' transaction then carries partial writes that it must roll back.
    ''' </summary>
    Private Shared Function SaveRoleManagedCore(connection As SqlConnection,
                                                transaction As SqlTransaction,
                                                groupNo As Long,
                                                allowedPermissionKeys As IEnumerable(Of String),
                                                managedPermissionKeys As IEnumerable(Of String),
                                                scopes As IDictionary(Of String, SilaPermissionDataScope),
                                                managedResourceKeys As IEnumerable(Of String),
                                                actorUserNo As Long,
                                                reviewedResourceKeys As IEnumerable(Of String),
                                                expectedProfileVersions As IDictionary(Of String, Integer),
                                                expectedRoleStamp As SilaPermissionRoleEditStamp,
                                                actionReviewIntents As IEnumerable(Of VelratoActionContractReviewIntent),
                                                Optional keyOnlyChanges As IDictionary(Of String, Boolean) = Nothing,
                                                Optional expectedKeyOnlyStates As IDictionary(Of String, SilaPermissionRoleKeyEditState) = Nothing) As Dictionary(Of String, Integer)
        ' Keep hidden legacy screens from deleting their own permissions during a managed save.
        If connection Is Nothing OrElse transaction Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        ' Uses the same message as SaveRole for an unsaved group, but always throws it, because
        ' the caller owns the transaction.
        If groupNo <= 0 Then Throw New InvalidOperationException("يجب حفظ مجموعة الصلاحيات أولاً.")
        ' The stamp check precedes all reads and writes that depend on the role's state.
        SilaPermissionPriorPolicyStore.AssertRoleEditStamp(connection, transaction, groupNo, expectedRoleStamp)
        ' All four sets compare keys case-insensitively, matching the catalog lookups and the
        ' dictionaries used below.
        Dim allowed As New HashSet(Of String)(If(allowedPermissionKeys, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
        Dim managed As New HashSet(Of String)(If(managedPermissionKeys, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
        Dim managedResources As New HashSet(Of String)(If(managedResourceKeys, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
        Dim reviewedResources As New HashSet(Of String)(If(reviewedResourceKeys, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
        ' S-C1558 is a defensive intake guard; only catalog rows reach permission storage or compatibility projection.
        Dim removedInvalidAllowed = allowed.RemoveWhere(Function(key) SilaPermissionCatalog.Find(key) Is Nothing)
        ' Managed keys are filtered the same way as allowed keys. Later code relies on this,
        ' calling SilaPermissionCatalog.Find on managed keys and using the result without a null
        ' check.
        Dim removedInvalidManaged = managed.RemoveWhere(Function(key) SilaPermissionCatalog.Find(key) Is Nothing)
        ' One combined trace line reports both filters, without counts.
        If removedInvalidAllowed + removedInvalidManaged > 0 Then
            Trace.WriteLine("S-C1558: ignored unmanaged managed-save permission input(s).")
        End If
        ' With no expected versions supplied, every lookup below yields 0, which
        ' UpsertReviewedProfile treats as "no profile row should exist yet".
        Dim expectedVersions = If(expectedProfileVersions, New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase))
        ' Filled only for reviewed resources and returned to the caller, which can use the values
        ' as the next expected versions.
        Dim writtenVersions As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        ' Maps each resource key to its managed catalog permission keys. For example, catalog
        ' entries (Orders, Orders.View), (Orders, Orders.Edit) and (Items, Items.View) with
        ' managed {Orders.View, Items.View} give Orders→{Orders.View} and Items→{Items.View}.
        ' Orders.Edit is not managed and is left out.
        Dim resourcePermissions As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)
        For Each permissionDefinition In SilaPermissionCatalog.All
            ' Definitions with a blank key are skipped so they cannot create an empty-string
            ' entry.
            If Not String.IsNullOrWhiteSpace(permissionDefinition.PermissionKey) AndAlso managed.Contains(permissionDefinition.PermissionKey) Then
                Dim resourcePermissionSet As HashSet(Of String) = Nothing
                If Not resourcePermissions.TryGetValue(permissionDefinition.ResourceKey, resourcePermissionSet) Then
                    resourcePermissionSet = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    resourcePermissions(permissionDefinition.ResourceKey) = resourcePermissionSet
                End If
                resourcePermissionSet.Add(permissionDefinition.PermissionKey)
            End If
        Next

        ' A reviewed resource survives only if it is also managed and has at least one managed
        ' permission. For example, reviewed {Orders, Stock} with managed resources {Orders} leaves
        ' {Orders} and traces a count of 1. This filtering also guarantees that the
        ' resourcePermissions lookups indexed by reviewed keys below find an entry.
        Dim removedUnavailableResources = reviewedResources.RemoveWhere(
            Function(resourceKey) Not managedResources.Contains(resourceKey) OrElse Not resourcePermissions.ContainsKey(resourceKey))
        If removedUnavailableResources > 0 Then
            Trace.WriteLine($"S-C1557: preserved {removedUnavailableResources.ToString(Globalization.CultureInfo.InvariantCulture)} unavailable reviewed resource(s).")
        End If

        ' A key-only change may not target a key whose resource is being reviewed in the same
        ' save. Changed keys that the catalog does not know are not rejected by this check.
        If keyOnlyChanges IsNot Nothing Then
            For Each changedKey In keyOnlyChanges.Keys
                Dim changedDefinition = SilaPermissionCatalog.Find(changedKey)
                ' The check uses the reviewed set after filtering, so a resource dropped above no
                ' longer blocks key-only changes on its keys.
                If changedDefinition IsNot Nothing AndAlso reviewedResources.Contains(changedDefinition.ResourceKey) Then
                    Throw New InvalidOperationException("PERMISSION_PRIOR_KEY_ONLY_REVIEWED_RESOURCE")
                End If
            Next
        End If

        ' S-C129 validates every requested mixed-envelope resource before any commit; S-C1557 omits unavailable rows first.
        Dim actionContracts = SilaPermissionPriorPolicyStore.ValidateActionContractReviewIntents(
            connection, transaction, groupNo, reviewedResources, expectedVersions, expectedRoleStamp, actionReviewIntents)
        ' The reviewed set may drop stale resources, while cleanup must still cover every requested action-contract module.
        For Each review In actionContracts.Values
            ' Each validated contract must have its full semantic definition set, for its semantic
            ' version, present among the managed keys. Otherwise the save stops before any grant
            ' is rewritten.
            If Not VelratoPermissionActionContract.IncludesSemanticDefinitionSet(
                    SilaPermissionCatalog.ResourceDefinitions(review.ResourceKey), review.SemanticVersion, managed) Then
                ' Thrown before the witness is prepared and before any grant row changes in this
                ' method.
                Throw New InvalidOperationException("PERMISSION_PRIOR_ACTION_CONTRACT_KEYS_INCOMPLETE")
            End If
        Next
        ' Semantic resources must also collapse their stale pre-S-C143 action permissions; scopes stay legacy-only policy.
        Dim removalPermissions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Collects the keys this save may remove: every managed key of every reviewed resource,
        ' plus each key named in the key-only changes. This set is the scope of both
        ' untouched-state witnesses.
        For Each resourceKey In reviewedResources
            removalPermissions.UnionWith(resourcePermissions(resourceKey))
        Next
        ' Key-only keys join the removal set without catalog filtering, which matches what is
        ' passed to the witness functions later.
        If keyOnlyChanges IsNot Nothing Then
            removalPermissions.UnionWith(keyOnlyChanges.Keys)
        End If
        ' Taken before any write. Item1 is handed back to ManagedUntouchedWitness at the end, and
        ' Item2 is the value the later result must equal for the save to proceed.
        Dim expectedUntouchedStamp = SilaPermissionPriorPolicyStore.PrepareManagedUntouchedWitness(
            connection, transaction, groupNo, removalPermissions, managedResources, reviewedResources,
            actionContracts.Keys, expectedRoleStamp)
        ' Key-only grant application and its sealed verification remain one atomic role-write envelope.
        SilaPermissionPriorPolicyStore.CommitRoleKeyOnlyChanges(
            connection, transaction, groupNo, keyOnlyChanges, expectedKeyOnlyStates, managed, actorUserNo, expectedRoleStamp)
        ' Captured right after the key-only commit and recomputed after all later writes. A
        ' difference means something in this save or elsewhere altered the key-only result, and
        ' the save is aborted.
        Dim allowedAfterKeyOnlyWitness = SilaPermissionPriorPolicyStore.KeyOnlyResultWitness(
            connection, transaction, groupNo, keyOnlyChanges, expectedRoleStamp)
        ' Reduces each validated contract to its semantic version, keyed by resource, for the
        ' first-review freeze.
        Dim contractVersions = actionContracts.ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value.SemanticVersion, StringComparer.OrdinalIgnoreCase)
        ' Read-existence permission changes must not retire a matched scope review; S-C143 validates scope preservation itself.
        SilaPermissionPriorPolicyStore.FreezeFirstResourceReview(connection, transaction, groupNo, reviewedResources, expectedRoleStamp, contractVersions)
        ' Delete reviewed resources completely; view scope effects from the same semantic action contract.
        For Each resourceKey In reviewedResources
            ' The Continue is a guard. After the filtering above, every reviewed key has an entry
            ' in resourcePermissions.
            Dim resourcePermissionSet As HashSet(Of String) = Nothing
            If Not resourcePermissions.TryGetValue(resourceKey, resourcePermissionSet) Then Continue For
            ' Each managed key of a reviewed resource is deleted and then re-inserted only if
            ' allowed. For example, Orders→{Orders.View, Orders.Edit} with allowed {Orders.View}
            ' deletes both rows and re-inserts Orders.View alone. Keys of non-reviewed resources
            ' are not touched by this loop.
            For Each permissionKey In resourcePermissionSet
                Using command As New SqlClient.SqlCommand(
                    "DELETE FROM dbo.TblSecurityPermission WHERE GroupNo=@group AND PermissionKey=@key",
                    connection, transaction)
                    command.Parameters.AddWithValue("@group", groupNo)
                    command.Parameters.AddWithValue("@key", permissionKey)
                    command.ExecuteNonQuery()
                End Using

                ' An allowed key outside the reviewed resources is never written by this method.
                ' Besides this check, the allowed set only feeds the audit count.
                If allowed.Contains(permissionKey) Then
                    Using command As New SqlClient.SqlCommand(
                        "INSERT dbo.TblSecurityPermission(GroupNo,PermissionKey,IsAllowed,UpdatedBy) VALUES(@group,@key,1,@actor)",
                        connection, transaction)
                        command.Parameters.AddWithValue("@group", groupNo)
                        command.Parameters.AddWithValue("@key", permissionKey)
                        command.Parameters.AddWithValue("@actor", actorUserNo)
                        command.ExecuteNonQuery()
                    End Using
                End If
            Next
        Next

        ' Records the effective scope of each managed resource, either written now or already
        ' stored. This is the input for the ShowAllDocument projection below.
        Dim managedScopes As New Dictionary(Of String, SilaPermissionDataScope)(StringComparer.OrdinalIgnoreCase)
        For Each resourceKey In managedResources
            ' Reviewed resources get a versioned profile write. Non-reviewed ones keep any stored
            ' scope and receive a caller scope only when no row exists.
            If reviewedResources.Contains(resourceKey) Then
                ' S-C1556 lets the resource-level scope control obscure legacy projection retirement.
                Dim scope = SilaPermissionDataScope.Own
                ' TryGetValue resets the ByRef variable to the enum default on a miss, so Own is
                ' assigned again explicitly whenever the caller gave no scope for this resource.
                If scopes Is Nothing OrElse Not scopes.TryGetValue(resourceKey, scope) Then
                    scope = SilaPermissionDataScope.Own
                End If
                ' A resource missing from the expected versions keeps 0, which requires that no
                ' profile row exists.
                Dim expectedVersion As Integer = 0
                expectedVersions.TryGetValue(resourceKey, expectedVersion)
                ' Throws on a version mismatch. On success the new version is stored for the
                ' return value and for the contract audit below.
                writtenVersions(resourceKey) = UpsertReviewedProfile(connection, transaction, groupNo, resourceKey, scope, expectedVersion, actorUserNo)
                managedScopes(resourceKey) = scope
            Else
                ' Unchanged legacy rows stay unable to create an S-C143 meaning without first reviewing this resource.
                Dim storedScope = ReadStoredScope(connection, transaction, groupNo, resourceKey)
                ' A stored row wins over the caller's value. For example, stored Own and requested
                ' All leaves Own in place and writes nothing.
                If storedScope.HasValue Then
                    managedScopes(resourceKey) = storedScope.Value
                ElseIf scopes IsNot Nothing AndAlso scopes.ContainsKey(resourceKey) Then
                    ' A new row written here gets ProfileReady=0, so a resource that has not been
                    ' reviewed never gains a reviewed profile through this path.
                    UpsertScopePreservingProfile(connection, transaction, groupNo, resourceKey, scopes(resourceKey), actorUserNo)
                    managedScopes(resourceKey) = scopes(resourceKey)
                End If
            End If
        Next

        ' Every committed action contract freezes the authorization meaning under its checked revision.
        For Each review In actionContracts
            ' Looks up writtenVersions by the review's resource key. Indexing the dictionary
            ' throws KeyNotFoundException if that resource was not written in the reviewed loop
            ' above.
            SilaPermissionPriorPolicyStore.CommitActionContractReview(
                connection, transaction, groupNo, review.Value, writtenVersions(review.Key), expectedRoleStamp)
            ' One adoption audit row per contract. OldValue is the expected revision and NewValue
            ' encodes the written profile version and the next revision. For example, revision 4
            ' and written version 3 give OldValue "4" and NewValue "sem=1;profile=3;revision=5".
            Using command As New SqlClient.SqlCommand(
                "INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,PermissionKey,OldValue,NewValue,ActionName) VALUES(@actor,N'Role',@group,@resource,@old,@new,N'AdoptActionContract')",
                connection, transaction)
                ' Typed parameters with explicit sizes are used here, unlike the AddWithValue
                ' calls elsewhere, so the column types are fixed regardless of the values passed.
                command.Parameters.Add("@actor", SqlDbType.BigInt).Value = actorUserNo
                command.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
                command.Parameters.Add("@resource", SqlDbType.NVarChar, 180).Value = review.Key
                command.Parameters.Add("@old", SqlDbType.NVarChar, 100).Value = review.Value.ExpectedContractRevision.ToString(Globalization.CultureInfo.InvariantCulture)
                command.Parameters.Add("@new", SqlDbType.NVarChar, 100).Value = "sem=1;profile=" & writtenVersions(review.Key).ToString(Globalization.CultureInfo.InvariantCulture) & ";revision=" & (review.Value.ExpectedContractRevision + 1L).ToString(Globalization.CultureInfo.InvariantCulture)
                command.ExecuteNonQuery()
            End Using
        Next
        ' The read-only policy check runs only when at least one contract was adopted. A non-empty
        ' issue is thrown, and the exception reaches the caller, which owns the transaction.
        If actionContracts.Count > 0 Then
            Dim policyIssue = SilaPermissionPriorPolicyStore.VerifyReadOnly(connection, transaction, groupNo)
            If policyIssue <> String.Empty Then Throw New InvalidOperationException(policyIssue)
        End If

        If managedScopes.Count > 0 Then
            ' Only resources whose catalog definitions include an action named "View"
            ' (case-insensitive) count toward ShowAllDocument. Other managed resources do not
            ' affect it.
            Dim scopesEnabled = managedScopes.
                Where(Function(pair) SilaPermissionCatalog.ResourceDefinitions(pair.Key).Any(Function(item) String.Equals(item.ActionName, "View", StringComparison.OrdinalIgnoreCase))).
                Select(Function(pair) pair.Value).
                ToList()
            ' When no counted resource remains, ShowAllDocument is left unchanged.
            If scopesEnabled.Count > 0 Then
                ' COL_LENGTH skips the update where the column does not exist. Running the UPDATE
                ' through sp_executesql keeps the batch compilable in that case.
                Using command As New SqlClient.SqlCommand(
                    "IF COL_LENGTH(N'dbo.TblSecurity',N'ShowAllDocument') IS NOT NULL " &
                    "EXEC sp_executesql N'UPDATE dbo.TblSecurity SET ShowAllDocument=@value WHERE GroupNo=@group', N'@value int,@group bigint', @value, @group",
                    connection, transaction)
                    ' The flag is 1 only when every counted scope's integer value is at least 2.
                    ' For example, scopes with values 2 and 3 give 1, while 2 and 1 give 0.
                    command.Parameters.AddWithValue("@value", If(scopesEnabled.All(Function(scope) CInt(scope) >= 2), 1, 0))
                    command.Parameters.AddWithValue("@group", groupNo)
                    command.ExecuteNonQuery()
                End Using
            End If
        End If

        ' Re-reads allowed grants after all writes, so the legacy projection sees every stored
        ' grant for the group, including keys this save did not touch.
        Dim savedRolePermissionKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using command As New SqlClient.SqlCommand(
            "SELECT PermissionKey FROM dbo.TblSecurityPermission WHERE GroupNo=@group AND IsAllowed=1",
            connection, transaction)
            command.Parameters.AddWithValue("@group", groupNo)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    savedRolePermissionKeys.Add(Convert.ToString(reader("PermissionKey")))
                End While
            End Using
        End Using

        ' Key-only grants belong to the card stamp, but they must not create reviewed resource profiles.
        Dim compatibilityPermissions = New HashSet(Of String)(
            managed.Where(Function(key) Not SilaPermissionCatalog.IsKeyOnlyRoleDefinition(SilaPermissionCatalog.Find(key)) OrElse
                          (keyOnlyChanges IsNot Nothing AndAlso keyOnlyChanges.ContainsKey(key)) OrElse
                          reviewedResources.Contains(SilaPermissionCatalog.Find(key).ResourceKey)),
            StringComparer.OrdinalIgnoreCase)
        ' The compatibility set keeps managed keys unless they are key-only definitions. A
        ' key-only definition stays when the key was changed key-only in this save or its resource
        ' is reviewed. SilaPermissionCatalog.Find cannot return Nothing here because managed was
        ' filtered to catalog keys earlier.
        ProjectUnambiguousLegacyFields(connection, transaction, groupNo, savedRolePermissionKeys, compatibilityPermissions)
        ' This is the row that IsRoleSavedByScreen looks for, so each completed managed save marks
        ' the role as screen-saved.
        Using command As New SqlClient.SqlCommand(
            "INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,ActionName,NewValue) VALUES(@actor,N'Role',@group,N'SaveRoleActions',N'S-C142')",
            connection, transaction)
            command.Parameters.AddWithValue("@actor", actorUserNo)
            command.Parameters.AddWithValue("@group", groupNo)
            command.ExecuteNonQuery()
        End Using

        ' NewValue is the count of filtered allowed keys passed in, not the number of rows
        ' actually written.
        Using command As New SqlClient.SqlCommand(
            "INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,ActionName,NewValue) VALUES(@actor,N'Role',@group,N'SaveRoleManaged',@count)",
            connection, transaction)
            command.Parameters.AddWithValue("@actor", actorUserNo)
            command.Parameters.AddWithValue("@group", groupNo)
            command.Parameters.AddWithValue("@count", allowed.Count.ToString(Globalization.CultureInfo.InvariantCulture))
            command.ExecuteNonQuery()
        End Using
        ' Key-only verification comes after every write and before the final witness comparison.
        SilaPermissionPriorPolicyStore.VerifyRoleKeyOnlyChanges(connection, transaction, groupNo, keyOnlyChanges, expectedRoleStamp)
        ' Both witnesses are recomputed after every write and compared with the values taken
        ' before the writes. Either difference throws, so changes outside the intended keys, or to
        ' the key-only result, abort the save.
        If expectedUntouchedStamp.Item2 <> SilaPermissionPriorPolicyStore.ManagedUntouchedWitness(
                connection, transaction, groupNo, removalPermissions, expectedUntouchedStamp.Item1) OrElse
                allowedAfterKeyOnlyWitness <> SilaPermissionPriorPolicyStore.KeyOnlyResultWitness(
                connection, transaction, groupNo, keyOnlyChanges, expectedRoleStamp) Then
            ' Thrown after all writes, so the caller must roll back its transaction to discard
            ' them.
            Throw New InvalidOperationException("PERMISSION_PRIOR_MANAGED_UNTOUCHED_STATE_CHANGED")
        End If
        ' The generation advance rewrites the company's generation row, which both witnesses read,
        ' so it comes after their comparison.
        SilaPermissionPriorPolicyStore.AdvanceGeneration(connection, transaction)
        ' Holds only the reviewed resources that were written. The dictionary is empty when none
        ' survived the filtering.
        Return writtenVersions
    End Function

    ' Serializes role mutations and compatibility-only removals on the company card.
    Friend Shared Sub LockGroupForRoleWrite(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long)
        ' Both arguments are checked separately, so each exception names the missing parameter.
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If transaction Is Nothing Then Throw New ArgumentNullException(NameOf(transaction))
        ' The company lock is taken before the group row lock. Role writers that use this method
        ' therefore acquire the two locks in the same order.
        SilaPermissionPriorPolicyStore.LockCompanyForWrite(connection, transaction)
        ' UPDLOCK with HOLDLOCK keeps an update lock on the group's row, or on its key range when
        ' the row is missing, until the transaction ends. The selected value itself is discarded.
        Using command As New SqlClient.SqlCommand(
            "SELECT TOP(1) GroupNo FROM dbo.TblSecurity WITH (UPDLOCK, HOLDLOCK) WHERE GroupNo=@group",
            connection, transaction)
            command.Parameters.AddWithValue("@group", groupNo)
            ' ExecuteNonQuery runs the SELECT only to acquire the lock; no rows are read.
            command.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub GuardSaveRoleAgainstReviewedProfiles(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long)
        ' Ordinary role anchors stay immutable when the full-group replacement would erase key-once review evidence.
        Dim reviewedProfileCount As Integer
        ' LOWER together with the bracketed underscores matches the metadata prefix
        ' case-insensitively and treats each underscore as a literal character instead of a LIKE
        ' wildcard. Metadata rows are therefore excluded from the ready-profile test.
        Using command As New SqlClient.SqlCommand(
            "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblSecurityDataScope " &
            "WHERE PrincipalType=1 AND PrincipalID=@group AND ProfileReady=1 AND LOWER(ResourceKey) NOT LIKE N'[_][_]sila[_]perm[_]meta/%') " &
            "THEN 1 ELSE 0 END",
            connection, transaction)
            command.Parameters.AddWithValue("@group", groupNo)
            reviewedProfileCount = Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
        ' A single ready ordinary resource is enough to block the full replacement. The message
        ' carries the [REVIEWED-PROFILES-LOCKED] tag.
        If reviewedProfileCount <> 0 Then
            Throw New InvalidOperationException(
                "[REVIEWED-PROFILES-LOCKED] تحوي هذه المجموعة موارد مُراجعة (ProfileReady=1)؛ الاستبدال العام بلا دليل إصدارات ممنوع. استخدم حفظ الشاشة المُدار بإصداراته المتوقعة.")
        End If
    End Sub

    ''' <summary>
    ''' Optimistic versioned write of a reviewed profile. If the row's ProfileVersion equals the
    ''' expected value, it is bumped and the new version returned; for example, expected 2 gives 3.
    ''' If no row exists and the expected version is 0, a row is inserted with version 1. A row at
    ''' another version, or a missing row while a positive version was expected, throws a
    ''' [STALE-PROFILE] error.
    ''' </summary>
    Private Shared Function UpsertReviewedProfile(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long, resourceKey As String, scope As SilaPermissionDataScope, expectedVersion As Integer, actorUserNo As Long) As Integer
        ' S-C143 rejects hidden/stale metadata resources before compatibility code reaches reviewed-profile storage.
        SilaPermissionPriorPolicy.RequireOrdinaryResource(resourceKey)
        Dim updated As Object = Nothing
        ' The OUTPUT clause captures the new version into a table variable, so the same batch can
        ' return it. An update that matches nothing leaves the table empty and ExecuteScalar
        ' yields Nothing.
        Using command As New SqlClient.SqlCommand(
            "DECLARE @changed TABLE(Version int NOT NULL); UPDATE dbo.TblSecurityDataScope SET ScopeMode=@scope,ProfileReady=1,ProfileVersion=ProfileVersion+1,LegacyCompat=NULL,UpdatedAt=SYSUTCDATETIME(),UpdatedBy=@actor OUTPUT inserted.ProfileVersion INTO @changed(Version) WHERE PrincipalType=1 AND PrincipalID=@group AND ResourceKey=@key AND ProfileVersion=@expected; SELECT Version FROM @changed;",
            connection, transaction)
            command.Parameters.AddWithValue("@group", groupNo)
            command.Parameters.AddWithValue("@key", resourceKey)
            command.Parameters.AddWithValue("@scope", CInt(scope))
            command.Parameters.AddWithValue("@expected", expectedVersion)
            command.Parameters.AddWithValue("@actor", actorUserNo)
            updated = command.ExecuteScalar()
        End Using
        ' A returned value means the version check matched and the row is now ready, with
        ' LegacyCompat cleared to NULL.
        If updated IsNot Nothing AndAlso Not IsDBNull(updated) Then Return Convert.ToInt32(updated, Globalization.CultureInfo.InvariantCulture)

        ' Missing profile content is ordinary legacy only when the card expected no versioned content.
        Dim profileExists As Integer
        ' Reached only when the versioned update changed nothing, to tell a version mismatch apart
        ' from a missing row.
        Using command As New SqlClient.SqlCommand(
            "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblSecurityDataScope WHERE PrincipalType=1 AND PrincipalID=@group AND ResourceKey=@key) THEN 1 ELSE 0 END",
            connection, transaction)
            command.Parameters.AddWithValue("@group", groupNo)
            command.Parameters.AddWithValue("@key", resourceKey)
            profileExists = Convert.ToInt32(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
        ' A row exists but at a different version than the caller loaded, so another save got
        ' there first.
        If profileExists = 1 Then Throw New InvalidOperationException("[STALE-PROFILE] غيّر حفظ آخر صلاحيات هذا المورد («" & resourceKey & "») بعد فتح الشاشة. أعد تحميل المجموعة ثم أعد التغيير؛ لم يُحفظ شيء.")
        ' No row exists, yet the caller had loaded a positive version, so the row vanished after
        ' loading.
        If expectedVersion > 0 Then Throw New InvalidOperationException("[STALE-PROFILE] المورد («" & resourceKey & "») كان محفوظًا بالإصدار " & expectedVersion.ToString(Globalization.CultureInfo.InvariantCulture) & " واختفت صلاحياته بعد فتح الشاشة. أعد تحميل المجموعة؛ لم يُحفظ شيء.")

        ' First review of a resource with no row: it is created ready at version 1.
        Using command As New SqlClient.SqlCommand(
            "INSERT dbo.TblSecurityDataScope(PrincipalType,PrincipalID,ResourceKey,ScopeMode,ProfileReady,ProfileVersion,UpdatedBy) VALUES(1,@group,@key,@scope,1,1,@actor)",
            connection, transaction)
            command.Parameters.AddWithValue("@group", groupNo)
            command.Parameters.AddWithValue("@key", resourceKey)
            command.Parameters.AddWithValue("@scope", CInt(scope))
            command.Parameters.AddWithValue("@actor", actorUserNo)
            command.ExecuteNonQuery()
        End Using
        Return 1
    End Function

    ''' <summary>
    ''' Returns the stored scope mode for an ordinary resource, or Nothing when there is no row or
    ''' the column is NULL. RequireOrdinaryResource is checked before the query runs.
    ''' </summary>
    Private Shared Function ReadStoredScope(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long, resourceKey As String) As SilaPermissionDataScope?
        ' S-C143 gives ordinary legacy scopes a reviewed meaning only through the current save envelope.
        SilaPermissionPriorPolicy.RequireOrdinaryResource(resourceKey)
        Using command As New SqlClient.SqlCommand(
            "SELECT ScopeMode FROM dbo.TblSecurityDataScope WHERE PrincipalType=1 AND PrincipalID=@group AND ResourceKey=@key",
            connection, transaction)
            command.Parameters.AddWithValue("@group", groupNo)
            command.Parameters.AddWithValue("@key", resourceKey)
            Dim stored = command.ExecuteScalar()
            If stored Is Nothing OrElse IsDBNull(stored) Then Return Nothing
            ' The integer column is cast directly to the enum.
            Return CType(Convert.ToInt32(stored, Globalization.CultureInfo.InvariantCulture), SilaPermissionDataScope)
        End Using
    End Function

    ''' <summary>
    ''' Performs only the role edit stamp assertion and writes nothing.
    ''' </summary>
    Public Shared Sub CaptureLegacyCompatibility(connection As SqlConnection,
                                                 transaction As SqlTransaction,
                                                 groupNo As Long,
                                                 managedResourceKeys As IEnumerable(Of String),
                                                 reviewedResourceKeys As IEnumerable(Of String),
                                                 Optional expectedRoleStamp As SilaPermissionRoleEditStamp = Nothing)
        SilaPermissionPriorPolicyStore.AssertRoleEditStamp(connection, transaction, groupNo, expectedRoleStamp)
    End Sub

    ''' <summary>
    ''' Creates a new role's birth record, saves its initial grants and scopes with the birth stamp
    ''' as the expected stamp, and returns the stamp read afterwards. The order matters: SaveRole
    ''' asserts the stamp, so the birth must exist first. The returned stamp reflects the state
    ''' after the save.
    ''' </summary>
    Friend Shared Function InitializeNewRoleIntent(connection As SqlConnection, transaction As SqlTransaction,
                                                   groupNo As Long,
                                                   grants As IEnumerable(Of String),
                                                   scopes As IDictionary(Of String, SilaPermissionDataScope),
                                                   actorUserNo As Long) As SilaPermissionRoleEditStamp
        Dim generationStamp = SilaPermissionPriorPolicyStore.InitializeRoleBirth(connection, transaction, groupNo)
        SaveRole(connection, transaction, groupNo, grants, scopes, actorUserNo, generationStamp)
        Return SilaPermissionPriorPolicyStore.ReadRoleEditStamp(connection, transaction, groupNo)
    End Function

    ''' <summary>
    ''' Builds a per-action flag map from one TblSecurity row. An action is true if any definition
    ''' carrying that action name is legacy-allowed by the row. For example, two "View" definitions
    ''' with only one allowed give View=true. Definitions with a blank action name are skipped.
    ''' </summary>
    Private Shared Function BuildLegacyCompatPayload(securityRow As DataRow,
                                                     definitions As List(Of VelratoPermissionDefinition)) As String
        Dim compatibility As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        For Each definition In definitions
            If String.IsNullOrWhiteSpace(definition.ActionName) Then Continue For
            Dim action = definition.ActionName
            ' Every non-blank action appears in the payload, defaulting to False, so absent and
            ' denied actions are recorded the same way.
            If Not compatibility.ContainsKey(action) Then compatibility(action) = False
            ' Achievable derived fields do not make sibling resource actions compatible.
            If SilaPermissionV2SchemaService.LegacyAllowed(securityRow, definition, False) Then
                compatibility(action) = True
            End If
        Next
        Return SilaPermissionEvaluator.FormatLegacyCompat(compatibility)
    End Function

    ''' <summary>
    ''' Loads a role's profile on the caller's transaction. Unlike LoadRoleProfile, it takes no
    ''' company read lock and opens no read-only table cache.
    ''' </summary>
    Friend Shared Function ReadRoleProfileNative(connection As SqlConnection,
                                                 transaction As SqlTransaction,
                                                 groupNo As Long) As SilaRoleProfileLoadResult
        Dim result As New SilaRoleProfileLoadResult()
        LoadRoleProfileInto(result, connection, groupNo, transaction)
        SilaPermissionPriorPolicyStore.PopulateRoleEditor(result, connection, transaction, groupNo)
        Return result
    End Function

    ''' <summary>
    ''' Runs the full profile load and editor population just to return the key-only edit states.
    ''' </summary>
    Friend Shared Function ReadRoleKeyOnlyEditStates(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long) As Dictionary(Of String, SilaPermissionRoleKeyEditState)
        Dim result As New SilaRoleProfileLoadResult()
        LoadRoleProfileInto(result, connection, groupNo, transaction)
        SilaPermissionPriorPolicyStore.PopulateRoleEditor(result, connection, transaction, groupNo)
        Return result.KeyOnlyEditStates
    End Function

    ''' <summary>
    ''' Returns only grants and scopes. A failed load gives empty collections, because
    ''' LoadRoleProfile clears them, and the caller cannot see the failure state.
    ''' </summary>
    Public Shared Function LoadRole(groupNo As Long) As Tuple(Of HashSet(Of String), Dictionary(Of String, SilaPermissionDataScope))
        Dim profile = LoadRoleProfile(groupNo)
        Return Tuple.Create(profile.Grants, profile.Scopes)
    End Function

    Public Shared Function LoadRoleProfile(groupNo As Long) As SilaRoleProfileLoadResult
        Dim result As New SilaRoleProfileLoadResult()
        ' A non-positive group returns a fresh result in the Legacy state with no error.
        If groupNo <= 0 Then Return result

        Dim connectionString = SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
        ' A blank connection string is reported as LoadFailed rather than raised as an exception.
        If String.IsNullOrWhiteSpace(connectionString) Then
            result.State = SilaRoleResourceProfileState.LoadFailed
            result.Error = "تعذر تحديد اتصال قاعدة بيانات الصلاحيات."
            Return result
        End If

        Dim schemaError = SilaPermissionV2SchemaService.EnsureSchemaForSession(connectionString)
        If schemaError <> String.Empty Then
            result.State = SilaRoleResourceProfileState.LoadFailed
            result.Error = schemaError
            Return result
        End If

        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                ' Serializable isolation keeps the grant and scope reads consistent with each
                ' other and with the editor data read in the same transaction.
                Using transaction As SqlClient.SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Dim seed = SilaPermissionEvaluator.ScopeSeedKey(connection, transaction)
                    ' The table cache is keyed by the transaction and a seed read in that
                    ' transaction. The Finally below ends it even when a read throws.
                    SilaPermissionPriorPolicyStore.BeginReadOnlyTableCache(transaction, seed)
                    Try
                        ' The company read lock is taken before any role data is read, so the
                        ' snapshot cannot interleave with a locked company write.
                        SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                        LoadRoleProfileInto(result, connection, groupNo, transaction)
                        SilaPermissionPriorPolicyStore.PopulateRoleEditor(result, connection, transaction, groupNo)
                    Finally
                        SilaPermissionPriorPolicyStore.EndReadOnlyTableCache(transaction, seed)
                    End Try
                    ' Commit ends a transaction that only read, releasing its locks.
                    transaction.Commit()
                End Using
            End Using
        Catch ex As Exception
            ' On failure the collections are cleared, so a caller sees LoadFailed with the message
            ' rather than partly filled grants and scopes.
            result.State = SilaRoleResourceProfileState.LoadFailed
            result.Grants.Clear()
            result.Scopes.Clear()
            result.ReadyResources.Clear()
            result.ProfileVersions.Clear()
            result.ActionContractVersions.Clear()
            result.ActionContractRevisions.Clear()
            result.FrozenCompat.Clear()
            result.EditorAllowedKeys.Clear()
            result.NativeStamp = Nothing
            result.LegacyShowAllForEditor = False
            result.Error = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Fills grants from allowed rows, then scopes, ready flags, versions and frozen compatibility
    ''' payloads from the scope rows, skipping metadata keys. The state becomes Reviewed if any
    ''' grant or non-metadata scope was read. For example, one grant and no scope rows gives
    ''' Reviewed even when no profile is ready.
    ''' </summary>
    Private Shared Sub LoadRoleProfileInto(result As SilaRoleProfileLoadResult, connection As SqlConnection, groupNo As Long, transaction As SqlTransaction)
        Using command As New SqlClient.SqlCommand(
            "SELECT PermissionKey FROM dbo.TblSecurityPermission WHERE GroupNo=@group AND IsAllowed=1",
            connection, transaction)
            command.Parameters.AddWithValue("@group", groupNo)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    ' Keys are added to a case-insensitive set, so rows that differ only in case
                    ' collapse into one grant.
                    result.Grants.Add(Convert.ToString(reader("PermissionKey")))
                End While
            End Using
        End Using

        Using command As New SqlClient.SqlCommand(
            "SELECT ResourceKey,ScopeMode,ProfileReady,ISNULL(ProfileVersion,0) ProfileVersion,LegacyCompat FROM dbo.TblSecurityDataScope WHERE PrincipalType=1 AND PrincipalID=@group",
            connection, transaction)
            command.Parameters.AddWithValue("@group", groupNo)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim resourceKey = Convert.ToString(reader("ResourceKey"))
                    ' Metadata rows are excluded from every result collection, and so they do not
                    ' affect the state decision below.
                    If Not SilaPermissionPriorPolicy.IsMetadataKey(resourceKey) Then
                        result.Scopes(resourceKey) = CType(Convert.ToInt32(reader("ScopeMode"), Globalization.CultureInfo.InvariantCulture), SilaPermissionDataScope)
                        ' ProfileReady is read as an integer, and any non-zero value marks the
                        ' resource ready.
                        If Convert.ToInt32(reader("ProfileReady"), Globalization.CultureInfo.InvariantCulture) <> 0 Then result.ReadyResources.Add(resourceKey)
                        result.ProfileVersions(resourceKey) = Convert.ToInt32(reader("ProfileVersion"), Globalization.CultureInfo.InvariantCulture)
                        Dim frozenPayload = Convert.ToString(reader("LegacyCompat"))
                        ' A blank or NULL LegacyCompat stores nothing. Only non-blank payloads are
                        ' parsed into FrozenCompat.
                        If Not String.IsNullOrWhiteSpace(frozenPayload) Then result.FrozenCompat(resourceKey) = SilaPermissionEvaluator.ParseLegacyCompat(frozenPayload)
                    End If
                End While
            End Using
        End Using
        ' State depends only on whether anything was read, not on readiness. An existing result
        ' state is overwritten.
        If result.Scopes.Count = 0 AndAlso result.Grants.Count = 0 Then
            result.State = SilaRoleResourceProfileState.Legacy
        Else
            result.State = SilaRoleResourceProfileState.Reviewed
        End If
    End Sub

    ''' <summary>
    ''' Returns the union of a user's extra role assignments and the primary GroupNo on TblUser.
    ''' UNION removes duplicates, and a primary group of NULL or 0 is excluded. Errors are
    ''' swallowed, so the set may be empty or hold only the rows read before the failure.
    ''' </summary>
    Public Shared Function LoadUserRoles(userNo As Long) As HashSet(Of Long)
        Dim result As New HashSet(Of Long)()
        If userNo <= 0 Then Return result

        Dim connectionString = SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
        ' A schema error returns the empty set rather than an error.
        If SilaPermissionV2SchemaService.EnsureSchema(connectionString, 0) <> String.Empty Then Return result

        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlClient.SqlCommand(
                    "SELECT GroupNo FROM dbo.TblUserSecurityRole WHERE UserNo=@user UNION SELECT GroupNo FROM dbo.TblUser WHERE UserNo=@user AND ISNULL(GroupNo,0)>0",
                    connection)
                    command.Parameters.AddWithValue("@user", userNo)
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            result.Add(Convert.ToInt64(reader("GroupNo"), Globalization.CultureInfo.InvariantCulture))
                        End While
                    End Using
                End Using
            End Using
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns a user's per-key effects. A later row whose key matches an earlier one
    ''' case-insensitively overwrites it. A schema error returns an empty dictionary, while database
    ''' exceptions propagate to the caller.
    ''' </summary>
    Public Shared Function LoadUserOverrides(userNo As Long) As Dictionary(Of String, SilaPermissionEffect)
        Dim result As New Dictionary(Of String, SilaPermissionEffect)(StringComparer.OrdinalIgnoreCase)
        If userNo <= 0 Then Return result

        Dim connectionString = SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
        If SilaPermissionV2SchemaService.EnsureSchema(connectionString, 0) <> String.Empty Then Return result

        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlClient.SqlCommand(
                    "SELECT PermissionKey,Effect FROM dbo.TblUserPermissionOverride WHERE UserNo=@user",
                    connection)
                    command.Parameters.AddWithValue("@user", userNo)
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            result(Convert.ToString(reader("PermissionKey"))) =
                                CType(Convert.ToInt32(reader("Effect"), Globalization.CultureInfo.InvariantCulture), SilaPermissionEffect)
                        End While
                    End Using
                End Using
            End Using
        Catch
            ' Rethrows with the original stack, so this Catch adds no handling.
            Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Reads the company edit stamp in a serializable, read-cached transaction. It returns Nothing
    ''' and sets errorMessage on a schema error or any exception. On success errorMessage is
    ''' String.Empty.
    ''' </summary>
    Public Shared Function TryLoadCompanyEditStampNative(ByRef errorMessage As String) As SilaPermissionCompanyEditStamp
        errorMessage = String.Empty
        Dim connectionString = SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
        ' The schema check's message is also the out parameter, so a schema problem is returned as
        ' is.
        errorMessage = SilaPermissionV2SchemaService.EnsureSchemaForSession(connectionString)
        If errorMessage <> String.Empty Then Return Nothing
        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                Using transaction As SqlClient.SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Dim seed = SilaPermissionEvaluator.ScopeSeedKey(connection, transaction)
                    SilaPermissionPriorPolicyStore.BeginReadOnlyTableCache(transaction, seed)
                    Dim result As SilaPermissionCompanyEditStamp
                    Try
                        ' The read-only cache bracket wraps only this read. The Finally ends it
                        ' before the commit.
                        result = SilaPermissionPriorPolicyStore.ReadCompanyEditStamp(connection, transaction)
                    Finally
                        SilaPermissionPriorPolicyStore.EndReadOnlyTableCache(transaction, seed)
                    End Try
                    transaction.Commit()
                    Return result
                End Using
            End Using
        Catch
            ' The exception is discarded and replaced by a fixed message.
            errorMessage = "تعذر التحقق من هوية قاعدة الشركة. أعد فتح البطاقة؛ لم يتغير شيء."
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Compares two user stamps field by field, then role instances by key and Guid. Nothing on
    ''' either side gives False, even when both are Nothing. A count check first means the loop only
    ''' needs to look up the first map's keys in the second.
    ''' </summary>
    Friend Shared Function SameUserEditStamp(first As SilaPermissionUserEditStamp, second As SilaPermissionUserEditStamp) As Boolean
        If first Is Nothing OrElse second Is Nothing OrElse
            first.UserNo <> second.UserNo OrElse first.UserInstance <> second.UserInstance OrElse
            first.CompanyInstance <> second.CompanyInstance OrElse first.SourceBinding <> second.SourceBinding OrElse
            first.Revision <> second.Revision OrElse first.RowWitness <> second.RowWitness OrElse
            first.PrimaryGroupNo <> second.PrimaryGroupNo OrElse first.RoleInstances.Count <> second.RoleInstances.Count Then
            Return False
        End If
        For Each item In first.RoleInstances
            Dim instance As Guid
            ' A missing key or a different instance Guid for the same group makes the stamps
            ' unequal.
            If Not second.RoleInstances.TryGetValue(item.Key, instance) OrElse instance <> item.Value Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Loads a user's stamp, assigned roles, the full role list and override effects in one
    ''' serializable, company-locked, read-cached transaction. Loaded is set only after a successful
    ''' commit. Any failure clears the collections and sets a fixed message.
    ''' </summary>
    Public Shared Function LoadUserAssignmentsNative(userNo As Long) As SilaUserAssignmentsLoadResult
        Dim result As New SilaUserAssignmentsLoadResult()
        If userNo <= 0 Then
            result.ErrorMessage = "يجب حفظ المستخدم أولاً."
            Return result
        End If

        Dim connectionString = SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
        Dim schemaError = SilaPermissionV2SchemaService.EnsureSchemaForSession(connectionString)
        If schemaError <> String.Empty Then
            result.ErrorMessage = schemaError
            Return result
        End If

        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                Using transaction As SqlClient.SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Dim seed = SilaPermissionEvaluator.ScopeSeedKey(connection, transaction)
                    SilaPermissionPriorPolicyStore.BeginReadOnlyTableCache(transaction, seed)
                    Try
                        SilaPermissionPriorPolicyStore.LockCompanyForRead(connection, transaction)
                        result.NativeStamp = SilaPermissionPriorPolicyStore.ReadUserEditStamp(connection, transaction, userNo)
                        ' Roles come from the stamp's role instances, so the role set always
                        ' matches the stamp that a later save will check.
                        result.Roles = New HashSet(Of Long)(result.NativeStamp.RoleInstances.Keys)
                        Using command As New SqlClient.SqlCommand(
                            "SELECT GroupNo,GroupName,PermissionInstanceID FROM dbo.TblSecurity ORDER BY GroupName,GroupNo",
                            connection, transaction)
                            Using adapter As New SqlClient.SqlDataAdapter(command)
                                ' AvailableRoles is filled with every role ordered by name and
                                ' then number, independent of this user.
                                adapter.Fill(result.AvailableRoles)
                            End Using
                        End Using
                        Using command As New SqlClient.SqlCommand(
                            "SELECT PermissionKey,Effect FROM dbo.TblUserPermissionOverride WHERE UserNo=@user",
                            connection, transaction)
                            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
                            Using reader = command.ExecuteReader()
                                While reader.Read()
                                    Dim key = Convert.ToString(reader(0), Globalization.CultureInfo.InvariantCulture)
                                    Dim effect = CType(Convert.ToInt32(reader(1), Globalization.CultureInfo.InvariantCulture), SilaPermissionEffect)
                                    ' Only Allow and Deny are accepted. Any other stored effect
                                    ' fails the whole load.
                                    If effect <> SilaPermissionEffect.Allow AndAlso effect <> SilaPermissionEffect.Deny Then Throw New InvalidOperationException("PERMISSION_PRIOR_EFFECT")
                                    ' A second row for the same key, compared case-insensitively,
                                    ' fails the load instead of overwriting the first, unlike
                                    ' LoadUserOverrides.
                                    If result.Effects.ContainsKey(key) Then Throw New InvalidOperationException("PERMISSION_PRIOR_DUPLICATE_USER_OVERRIDE")
                                    result.Effects.Add(key, effect)
                                End While
                            End Using
                        End Using
                    Finally
                        SilaPermissionPriorPolicyStore.EndReadOnlyTableCache(transaction, seed)
                    End Try
                    transaction.Commit()
                End Using
            End Using
            ' Set after the Using blocks exit, so an exception from commit or disposal leaves
            ' Loaded False.
            result.Loaded = True
        Catch
            ' The stamp and every collection are reset, so no part of a failed load reaches the
            ' editor.
            result.NativeStamp = Nothing
            result.Roles.Clear()
            result.Effects.Clear()
            result.AvailableRoles.Clear()
            result.ErrorMessage = "تعذر تحميل أدوار واستثناءات المستخدم بأدلتها الأصلية. أعد فتح المستخدم؛ لم يتغير شيء."
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Always returns this code without touching the database. Saves that need an expected user
    ''' stamp go through SaveUserAssignmentsNative.
    ''' </summary>
    Public Shared Function SaveUserAssignments(userNo As Long,
                                               primaryGroupNo As Long,
                                               roleGroupNumbers As IEnumerable(Of Long),
                                               userOverrides As IDictionary(Of String, SilaPermissionEffect),
                                               actorUserNo As Long) As String
        Return "PERMISSION_PRIOR_EXPECTED_USER_STAMP_REQUIRED"
    End Function

    ''' <summary>
    ''' Commits user roles and overrides against an expected stamp, writes an audit row, and reads
    ''' the new stamp inside the same transaction. It then invalidates the caches. Failures are
    ''' sorted into three outcomes: committed but with a later failure, commit outcome unknown, or
    ''' not saved. Only the last returns before the cache invalidation.
    ''' </summary>
    Public Shared Function SaveUserAssignmentsNative(expected As SilaPermissionUserEditStamp,
                                                     roleGroupNumbers As IEnumerable(Of Long),
                                                     requestedEffects As IDictionary(Of String, SilaPermissionEffect),
                                                     reviewedKeys As IEnumerable(Of String),
                                                     actorUserNo As Long) As SilaUserAssignmentsSaveResult
        Dim result As New SilaUserAssignmentsSaveResult()
        ' Distinguishes an exception thrown during Commit from one thrown before it.
        Dim commitStarted = False
        If expected Is Nothing Then
            result.ErrorMessage = "تعذر التحقق من هوية المستخدم وإصدار المحرر. أعد فتح المستخدم."
            Return result
        End If
        Dim connectionString = SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
        Dim schemaError = SilaPermissionV2SchemaService.EnsureSchema(connectionString, 0)
        If schemaError <> String.Empty Then
            result.ErrorMessage = schemaError
            Return result
        End If
        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                Using transaction As SqlClient.SqlTransaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' The stamp check and all assignment writes happen in this call. Any mismatch
                    ' throws before the audit row is written.
                    SilaPermissionPriorPolicyStore.CommitUserAssignments(connection, transaction, expected, roleGroupNumbers, requestedEffects, reviewedKeys, actorUserNo)
                    Using command As New SqlClient.SqlCommand(
                        "INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,ActionName,NewValue) VALUES(@actor,N'User',@user,N'SaveAssignments',N'NativeIdentityAndExactIntent')",
                        connection, transaction)
                        command.Parameters.Add("@actor", SqlDbType.BigInt).Value = actorUserNo
                        command.Parameters.Add("@user", SqlDbType.BigInt).Value = expected.UserNo
                        command.ExecuteNonQuery()
                    End Using
                    ' The new stamp is read before the commit, inside the same transaction, so it
                    ' reflects exactly what is committed.
                    result.NativeStamp = SilaPermissionPriorPolicyStore.ReadUserEditStamp(connection, transaction, expected.UserNo)
                    ' Set just before Commit. An exception after this point, with Committed still
                    ' False, means the commit may or may not have reached the server.
                    commitStarted = True
                    transaction.Commit()
                    ' Set as soon as Commit returns. An exception later, during disposal, is
                    ' treated as committed-but-needs-refresh.
                    result.Committed = True
                End Using
            End Using
        Catch
            ' The stamp read earlier is kept in this branch, because the commit is known to have
            ' happened.
            If result.Committed Then
                result.NeedsRefresh = True
                result.ErrorMessage = "التُزم حفظ أدوار المستخدم واستثناءاته، لكن تعذر إنهاء تحديث المحرر. أعد فتح المستخدم ولا تكرر الحفظ."
            ElseIf commitStarted Then
                result.NativeStamp = Nothing
                result.CommitOutcomeUnknown = True
                result.ErrorMessage = "تعذر تحديد نتيجة الالتزام. أعد فتح المستخدم لقراءة حالته؛ لا تكرر حفظ الأدوار والاستثناءات عمياء."
            Else
                result.NativeStamp = Nothing
                result.ErrorMessage = "لم يُحفظ التعديل. تغيّرت هوية المستخدم أو أدواره أو إصدار المحرر، أو تعذرت المعاملة؛ أعد فتح المستخدم قبل المحاولة."
                Return result
            End If
        End Try

        ' The two caches are invalidated independently, so a failure in one still lets the other
        ' run, and each failure is recorded.
        Dim permissionCacheInvalidated = False
        Dim scopeCacheInvalidated = False
        Try
            SilaPermissionEvaluator.Invalidate()
            permissionCacheInvalidated = True
        Catch
        End Try
        Try
            VelratoWorkspaceAuthorizationService.InvalidateDataScopeCache()
            scopeCacheInvalidated = True
        Catch
        End Try
        ' A refresh is needed if any earlier flag asked for one, if the commit outcome is unknown,
        ' or if either invalidation failed.
        result.NeedsRefresh = result.NeedsRefresh OrElse result.CommitOutcomeUnknown OrElse Not permissionCacheInvalidated OrElse Not scopeCacheInvalidated
        ' For a committed save needing refresh, this overwrites any earlier message with the
        ' cache-refresh message.
        If result.Committed AndAlso result.NeedsRefresh Then
            result.ErrorMessage = "التُزم حفظ أدوار المستخدم واستثناءاته، لكن تعذر تحديث الذاكرة المؤقتة. أعد فتح المستخدم؛ لا تكرر الحفظ."
        End If
        Return result
    End Function

    ''' <summary>
    ''' Keeps TblSecurity flag columns in step with grants. Catalog definitions are grouped by
    ''' legacy field name, and only columns present on the table are considered. A derived column
    ''' gets 1 if any visible key of its group is granted, otherwise 0. Any other column is written
    ''' only when its keys are all granted (1) or all not granted (0). For example, field F mapped
    ''' to keys A and B with grants {A} is left unchanged, {A, B} gives 1, and {} gives 0. A
    ''' non-Nothing managedKeys limits which keys are considered.
    ''' </summary>
    Private Shared Sub ProjectUnambiguousLegacyFields(connection As SqlConnection,
                                                      transaction As SqlTransaction,
                                                      groupNo As Long,
                                                      grants As HashSet(Of String),
                                                      managedKeys As HashSet(Of String))
        ' Flattens each definition's legacy fields into field-definition pairs and groups them
        ' case-insensitively by field, so several permissions can share one column.
        Dim projectableGroups = SilaPermissionCatalog.All.
            SelectMany(Function(definition) definition.LegacyFields.Select(Function([field]) New With {.Field = [field], .Definition = definition})).
            GroupBy(Function(item) item.Field, StringComparer.OrdinalIgnoreCase)
        ' Reads the live column list once, so a field with no matching column is skipped instead
        ' of causing a failed UPDATE.
        Dim existingColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using command As New SqlClient.SqlCommand(
            "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA='dbo' AND TABLE_NAME='TblSecurity'",
            connection, transaction)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    existingColumns.Add(Convert.ToString(reader(0)))
                End While
            End Using
        End Using

        For Each group In projectableGroups
            If Not existingColumns.Contains(group.Key) Then Continue For
            ' Derived columns take the any-granted rule and ignore hidden definitions. Other
            ' columns take the all-or-none rule below.
            If SilaPermissionCatalog.IsDerivedLegacyColumn(group.Key) Then
                Dim semanticPermissionKeys = group.
                    Where(Function(item) Not item.Definition.Hidden).
                    Select(Function(item) item.Definition.PermissionKey).
                    Distinct(StringComparer.OrdinalIgnoreCase).
                    ToArray()
                ' Removal parity sees the revision/version boundary and every visible sibling action.
                If managedKeys IsNot Nothing Then
                    ' With managedKeys supplied, only the keys this save manages decide the
                    ' column, so unmanaged siblings cannot change it.
                    semanticPermissionKeys = semanticPermissionKeys.
                        Where(Function(key) managedKeys.Contains(key)).
                        ToArray()
                End If
                ' With no deciding keys left, the column keeps its current value.
                If semanticPermissionKeys.Length = 0 Then Continue For
                Using command As New SqlClient.SqlCommand(
                    "UPDATE dbo.TblSecurity SET " & QuoteName(group.Key) & "=@value WHERE GroupNo=@group",
                    connection, transaction)
                    ' Any one granted visible key sets the column to 1.
                    command.Parameters.AddWithValue("@value", If(semanticPermissionKeys.Any(
                        Function(key) grants.Contains(key)), 1, 0))
                    command.Parameters.AddWithValue("@group", groupNo)
                    command.ExecuteNonQuery()
                End Using
                Continue For
            End If

            ' Non-derived columns include hidden definitions' keys in the all-or-none test.
            Dim permissionKeys = group.
                Select(Function(item) item.Definition.PermissionKey).
                Distinct(StringComparer.OrdinalIgnoreCase).
                ToArray()
            If managedKeys IsNot Nothing Then
                permissionKeys = permissionKeys.
                    Where(Function(key) managedKeys.Contains(key)).
                    ToArray()
            End If
            ' With no keys left after the managed filter, the column is not written.
            If permissionKeys.Length = 0 Then Continue For
            Dim allGranted = permissionKeys.All(Function(key) grants.Contains(key))
            Dim noneGranted = permissionKeys.All(Function(key) Not grants.Contains(key))
            ' A mixed grant state cannot be expressed by a single flag, so the column is left as
            ' stored.
            If allGranted OrElse noneGranted Then
                ' The column name is bracket-quoted by QuoteName because it cannot be passed as a
                ' parameter.
                Dim update = "UPDATE dbo.TblSecurity SET " & QuoteName(group.Key) & "=@value WHERE GroupNo=@group"
                Using command As New SqlClient.SqlCommand(update, connection, transaction)
                    command.Parameters.AddWithValue("@value", If(allGranted, 1, 0))
                    command.Parameters.AddWithValue("@group", groupNo)
                    command.ExecuteNonQuery()
                End Using
            End If
        Next
    End Sub

    ''' <summary>
    ''' Wraps a name in brackets and doubles any closing bracket, for example "a]b" becomes
    ''' "[a]]b]". Nothing becomes "[]".
    ''' </summary>
    Private Shared Function QuoteName(value As String) As String
        Return "[" & If(value, String.Empty).Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Carries a role's loaded grants, scopes and profile metadata to the editor. LoadRoleProfile
    ''' clears its collections on failure. A newly constructed result starts in the Legacy state
    ''' with empty collections.
    ''' </summary>
    Public NotInheritable Class SilaRoleProfileLoadResult
        ''' <summary>
        ''' This default is what callers see for a non-positive group, because LoadRoleProfile
        ''' returns the result without loading anything.
        ''' </summary>
        Public Property State As SilaRoleResourceProfileState = SilaRoleResourceProfileState.Legacy
        Public Property Grants As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public Property Scopes As New Dictionary(Of String, SilaPermissionDataScope)(StringComparer.OrdinalIgnoreCase)
        ' S-C143 native round-trip metadata stays with the card; legacy accessors remain adapters only.
        Public Property ReadyResources As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ''' <summary>
        ''' Holds the version read per resource. These are the values a managed save expects as its
        ''' profile versions.
        ''' </summary>
        Public Property ProfileVersions As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Public Property ActionContractVersions As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Public Property ActionContractRevisions As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Public Property FrozenCompat As New Dictionary(Of String, Dictionary(Of String, Boolean))(StringComparer.OrdinalIgnoreCase)
        Public Property [Error] As String = String.Empty
        ' S-C143 editor identity travels with native accessors and unlimited review snapshots.
        Public Property NativeStamp As SilaPermissionRoleEditStamp
        Public Property EditorAllowedKeys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Public Property KeyOnlyEditStates As New Dictionary(Of String, SilaPermissionRoleKeyEditState)(StringComparer.OrdinalIgnoreCase)
        ' Mixed save carries complete semantic browsing beside the native editor map.
        Public Property LegacyShowAllForEditor As Boolean
    End Class

    ''' <summary>
    ''' Carries one user's load outcome. Loaded is True only after the whole transaction committed,
    ''' and ErrorMessage is set otherwise.
    ''' </summary>
    Public NotInheritable Class SilaUserAssignmentsLoadResult
        Public Property Loaded As Boolean
        Public Property NativeStamp As SilaPermissionUserEditStamp
        Public Property AvailableRoles As New DataTable()
        Public Property Roles As New HashSet(Of Long)()
        Public Property Effects As New Dictionary(Of String, SilaPermissionEffect)(StringComparer.OrdinalIgnoreCase)
        Public Property ErrorMessage As String = String.Empty
    End Class

    ''' <summary>
    ''' Carries one user save outcome. Committed and CommitOutcomeUnknown separate a known commit
    ''' from an unknown one. NeedsRefresh also covers failed cache invalidation.
    ''' </summary>
    Public NotInheritable Class SilaUserAssignmentsSaveResult
        Public Property Committed As Boolean
        Public Property CommitOutcomeUnknown As Boolean
        Public Property NeedsRefresh As Boolean
        Public Property NativeStamp As SilaPermissionUserEditStamp
        Public Property ErrorMessage As String = String.Empty
    End Class
End Class
