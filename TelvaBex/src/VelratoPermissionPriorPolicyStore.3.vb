' Loads a role's permission-editor state from a metadata table of versioned records, commits
' key-only permission changes, and builds string witnesses that detect concurrent changes.
' PopulateRoleEditor reads the role stamp and the indexed records and builds a SilaRoleSnapshot
' from the load result. BindRoleCapacities then picks, for each permission, a pair of capacities
' from RF, RA, LC, FK and RK records, and PopulateRoleEditor fills the editor-allowed keys and the
' key-only edit states. CommitRoleKeyOnlyChanges recaptures those edit states and refuses the
' batch if any witness moved. It then rewrites grants and RK records with a revision bump and
' checks that no other row changed. The witness functions fingerprint tables through
' FingerprintExcept after dropping the rows an edit may touch, reading through the caller's
' connection and transaction.
Option Strict On
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.Data
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore

    ''' <summary>
    ''' Resolves the action-contract versions of a role's profiles and a per-permission capacity
    ''' pair, then sets NativeLegacyCapacity to answer from that table. Each lookup key is
    ''' IndexPrefix(1, GroupNo) plus a storage key built from a kind code, a key and the role
    ''' instance. A missing RH record fails through RequireRecord.
    ''' </summary>
    Private Shared Sub BindRoleCapacities(role As SilaRoleSnapshot,
                                          instance As String,
                                          records As IDictionary(Of String, SilaPermissionPriorMetadata))
        Dim rolePeople =
            RequireRecord(records, 1, role.GroupNo, SilaPermissionPriorPolicy.StorageKey("RH", String.Empty, instance))
        ' The RH field "all" turns the show-all flag on only when it is exactly "1". A reviewed
        ' replacement record found below may override it.
        role.LegacyShowAllDocuments = rolePeople.Fields("all") = "1"
        role.SavedByScreen = False
        For Each saved In role.Profiles
            ' Only the first resource definition for the profile's key is used. A profile with no
            ' catalog definition keeps its action contract unchanged.
            Dim definition = SilaPermissionCatalog.ResourceDefinitions(saved.Key).FirstOrDefault()
            If definition Is Nothing Then Continue For
            Dim action As SilaPermissionPriorMetadata = Nothing
            If records.TryGetValue(
                   IndexPrefix(1, role.GroupNo) &
                   SilaPermissionPriorPolicy.StorageKey("AC", definition.ResourceKey, instance),
                   action) Then
                ' The "sem" field is parsed with the invariant culture, so a non-integer value
                ' throws and stops the whole bind.
                saved.Value.ActionContractVersion = Integer.Parse(action.Fields("sem"), CultureInfo.InvariantCulture)
                saved.Value.ActionContractRevision = action.Revision
            End If
        Next

        ' Maps each lower-cased permission key to (capacity without del, capacity with del),
        ' matching how the lambda at the end reads Item1 and Item2.
        Dim lateColumns As New Dictionary(Of String, Tuple(Of Boolean, Boolean))(StringComparer.OrdinalIgnoreCase)
        ' When a replacement record is returned, unready profiles consult RA records, whose "head"
        ' field must equal that record's revision.
        Dim reviewedRoleResources =
            ValidateReplacement(records, role.GroupNo, instance)
        If reviewedRoleResources IsNot Nothing Then _
            role.LegacyShowAllDocuments = reviewedRoleResources.Fields("all") = "1"
        For Each definition In SilaPermissionCatalog.All
            Dim key = definition.PermissionKey.ToLowerInvariant()
            Dim basis = SilaPermissionCatalog.CapacityBasisKey(definition).ToLowerInvariant()
            Dim current As SilaPermissionPriorMetadata = Nothing
            Dim profile As SilaRoleResourceProfile = Nothing
            ' Tries the permission key first and falls back to the capacity-basis key only when
            ' the two differ. A key equal to its basis gets a single attempt.
            For Each priorKey In If(StringComparer.Ordinal.Equals(basis, key),
                                    {key},
                                    {key, basis})
                ' The first prior key that yields a record wins. A failed lookup leaves current
                ' Nothing, so the loop moves on to the basis key.
                If current IsNot Nothing Then Exit For
                ' A ready profile reads only RF records. A missing or unready profile tries
                ' reviewed RA records first, then LC records. The profile found here is reused by
                ' the FK, RK and late-column checks below.
                If role.Profiles.TryGetValue(definition.ResourceKey, profile) AndAlso
                   profile.Ready Then
                    records.TryGetValue(
                        IndexPrefix(1, role.GroupNo) &
                        SilaPermissionPriorPolicy.StorageKey("RF", priorKey, instance),
                        current)
                Else
                    If reviewedRoleResources IsNot Nothing Then
                        Dim reviewed As SilaPermissionPriorMetadata = Nothing
                        records.TryGetValue(
                            IndexPrefix(1, role.GroupNo) &
                            SilaPermissionPriorPolicy.StorageKey("RA", priorKey, instance),
                            reviewed)
                        If reviewed IsNot Nothing Then
                            ' An RA record tied to another revision of the replacement record
                            ' aborts the whole bind with REPLACEMENT_REVISION instead of falling
                            ' back to LC.
                            If Not StringComparer.Ordinal.Equals(
                                   reviewed.Fields("head"),
                                   reviewedRoleResources.Revision.ToString(CultureInfo.InvariantCulture)) Then _
                                Throw Invalid("REPLACEMENT_REVISION")
                            ' A matching RA record marks the permission as replaced and ends the
                            ' search, so neither LC nor the basis key is tried for it.
                            role.ReplacementKeys.Add(definition.PermissionKey)
                            current = reviewed
                            Exit For
                        End If
                    End If
                    ' For unready profiles this LC lookup runs when there is no replacement record
                    ' or no RA record for this prior key.
                    records.TryGetValue(
                        IndexPrefix(1, role.GroupNo) &
                        SilaPermissionPriorPolicy.StorageKey("LC", priorKey, instance),
                        current)
                End If
            Next
            ' An FK record under the plain key replaces whatever the search found, but only when
            ' the current-intent rules count it as active for this profile.
            Dim keyOnly As SilaPermissionPriorMetadata = Nothing
            If records.TryGetValue(
                   IndexPrefix(1, role.GroupNo) &
                   SilaPermissionPriorPolicy.StorageKey("FK", key, instance),
                   keyOnly) AndAlso VelratoPermissionCurrentIntentRules.IsActive(keyOnly, profile) Then _
                current = keyOnly
            Dim historyKey As SilaPermissionPriorMetadata = Nothing
            ' RK is checked after FK, so an accepted RK record overrides both the search result
            ' and FK.
            If records.TryGetValue(
                   IndexPrefix(1, role.GroupNo) &
                   SilaPermissionPriorPolicy.StorageKey("RK", key, instance),
                   historyKey) Then
                ' For mixed resource/key-only definitions a ready profile takes precedence: the RK
                ' record is dropped and current keeps the earlier result.
                If profile IsNot Nothing AndAlso profile.Ready AndAlso
                   SilaPermissionCatalog.IsMixedResourceKeyOnlyDefinition(definition) Then
                    historyKey = Nothing
                ElseIf SilaPermissionCatalog.IsKeyOnlyRoleDefinition(definition) AndAlso
                       (profile Is Nothing OrElse Not profile.Ready) Then
                    ' A key-only definition without a ready profile takes its capacities from the
                    ' RK record and is marked replaced.
                    current = historyKey
                    role.ReplacementKeys.Add(definition.PermissionKey)
                Else
                    ' Any other RK case throws. One example is a key-only definition whose profile
                    ' is ready, when it is not a mixed definition.
                    Throw Invalid("KEY_ONLY_PROFILE_CONFLICT")
                End If
            End If
            ' Late-column definitions with no RK record and no ready profile use the live legacy
            ' capacity. This applies when nothing was found or when the LC record holds exactly d0
            ' "0" and d1 "1". Any other record is used as stored.
            If historyKey Is Nothing AndAlso
               SilaPermissionCatalog.IsLateColumnDefinition(definition) AndAlso
               (profile Is Nothing OrElse Not profile.Ready) AndAlso
               (current Is Nothing OrElse
                (StringComparer.Ordinal.Equals(current.Kind, "LC") AndAlso
                 StringComparer.Ordinal.Equals(current.Fields("d0"), "0") AndAlso
                 StringComparer.Ordinal.Equals(current.Fields("d1"), "1"))) Then
                lateColumns(key) = Tuple.Create(
                    role.LiveLegacyCapacity(definition, False),
                    role.LiveLegacyCapacity(definition, True))
            ElseIf current IsNot Nothing Then
                ' d0 feeds the capacity without del and d1 the capacity with del. Any value other
                ' than "1" counts as False.
                lateColumns(key) = Tuple.Create(current.Fields("d0") = "1",
                                                current.Fields("d1") = "1")
            End If
        Next
        ' The lambda captures a read-only wrapper over lateColumns, which nothing here modifies
        ' afterwards.
        Dim capacities As New ReadOnlyDictionary(Of String, Tuple(Of Boolean, Boolean))(lateColumns)
        role.NativeLegacyCapacity =
            Function(item, del)
                Dim capacity As Tuple(Of Boolean, Boolean) = Nothing
                ' The lookup lowercases the key to match how entries were stored. Permissions with
                ' no entry return Nothing.
                If Not capacities.TryGetValue(item.PermissionKey.ToLowerInvariant(), capacity) Then Return Nothing
                Return If(del, capacity.Item2, capacity.Item1)
            End Function
    End Sub

    ''' <summary>
    ''' Fills the role-profile load result with the editor's view of one role. All reads go through
    ''' the given connection and transaction.
    ''' </summary>
    Friend Shared Sub PopulateRoleEditor(result As SilaPermissionV2Repository.SilaRoleProfileLoadResult,
                                         connection As SqlConnection,
                                         transaction As SqlTransaction,
                                         groupNo As Long)
        Dim stamp = ReadRoleEditStamp(connection, transaction, groupNo)
        Dim records = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        ' Both the company-level CO record (principal 1, id 0, empty key and instance) and the
        ' role's RH record are required. If either is missing, the load fails.
        Dim editor = RequireRecord(records, 1, 0, SilaPermissionPriorPolicy.StorageKey("CO", "", ""))
        Dim rolePeople = RequireRecord(records, 1, groupNo,
            SilaPermissionPriorPolicy.StorageKey("RH", String.Empty, stamp.RoleInstance.ToString("N")))
        ' Grants are copied into a case-insensitive set, so grant checks ignore key case.
        Dim role As New SilaRoleSnapshot With {
            .GroupNo = groupNo,
            .Grants = New HashSet(Of String)(result.Grants, StringComparer.OrdinalIgnoreCase)
        }
        For Each scope In result.Scopes
            Dim version As Integer
            result.ProfileVersions.TryGetValue(scope.Key, version)
            role.Profiles(scope.Key) =
                New SilaRoleResourceProfile With {.HasRow = True,
                                                  .Ready = result.ReadyResources.Contains(scope.Key),
                                                  .Version = version,
                                                  .ScopeMode = scope.Value}
        Next
        ' Legacy role data must be loaded before BindRoleCapacities, because its late-column
        ' fallback calls LiveLegacyCapacity on the role.
        SilaPermissionEvaluator.LoadRoleLegacyInto(role, connection, transaction)
        BindRoleCapacities(role, stamp.RoleInstance.ToString("N"), records)
        ' Only non-zero action contract versions are copied, so profiles without an AC record add
        ' nothing to the result.
        For Each saved In role.Profiles
            If saved.Value.ActionContractVersion <> 0 Then
                result.ActionContractVersions(saved.Key) = saved.Value.ActionContractVersion
                result.ActionContractRevisions(saved.Key) = saved.Value.ActionContractRevision
            End If
        Next
        Dim shadowOnly As Boolean
        Using command As New SqlCommand(
            "SELECT Notes FROM dbo.TblSecurityMigrationState WHERE MigrationVersion=@version",
            connection,
            transaction)
            command.Parameters.Add("@version", SqlDbType.Int).Value = 2
            ' The flag is True when the notes for migration version 2 lack "[ShadowOnly]"
            ' (ignoring case). It is also True when there is no row, because Convert.ToString
            ' turns Nothing or DBNull into an empty string.
            shadowOnly = Convert.ToString(command.ExecuteScalar(), CultureInfo.InvariantCulture).IndexOf("[ShadowOnly]", StringComparison.OrdinalIgnoreCase) < 0
        End Using
        Dim roleInput = role.ToInput()
        For Each definition In SilaPermissionCatalog.All
            ' Editor permission depends on the role input, that flag, the CO field "old" and the
            ' RH fields "pc" and "ps". Each field counts as set only when it equals "1".
            If SilaRoleResourceAuthorization.RoleActionForEditor(
                   roleInput,
                   definition,
                   shadowOnly,
                   editor.Fields("old") = "1",
                   rolePeople.Fields("pc") = "1",
                   rolePeople.Fields("ps") = "1") Then _
                result.EditorAllowedKeys.Add(definition.PermissionKey)
        Next
        result.LegacyShowAllForEditor = role.LegacyShowAllDocuments
        result.NativeStamp = stamp
        ' Edit states are captured last, in the same transaction, so their witnesses reflect the
        ' rows this load read.
        result.KeyOnlyEditStates =
            CaptureRoleKeyEditStates(connection, transaction, groupNo, result.EditorAllowedKeys)
    End Sub

    ''' <summary>
    ''' Builds one edit state per key-only permission. Each holds a witness string, the grants
    ''' fingerprint and the scopes fingerprint joined by ":", over only the rows an edit of that key
    ''' could touch. It also records whether the editor may change the key.
    ''' </summary>
    Friend Shared Function CaptureRoleKeyEditStates(connection As SqlConnection,
                                                    transaction As SqlTransaction,
                                                    groupNo As Long,
                                                    editorAllowed As ISet(Of String)) _
                                                    As Dictionary(Of String, SilaPermissionRoleKeyEditState)
        RequireTransaction(connection, transaction)
        Dim grants = ReadTable(connection, transaction, "TblSecurityPermission")
        Dim dataScopes = ReadTable(connection, transaction, SeededTable)
        Dim records = IndexMetadata(dataScopes)
        ' The role instance used in storage keys comes from TblSecurity's identity for this group,
        ' not from a stamp.
        Dim instance = NativeIdentities(
            ReadTable(connection, transaction, "TblSecurity"), "GroupNo")(groupNo).ToString("N")
        Dim result _
            As New Dictionary(Of String, SilaPermissionRoleKeyEditState)(StringComparer.OrdinalIgnoreCase)
        For Each definition In
            SilaPermissionCatalog.All.Where(Function(item) SilaPermissionCatalog.IsKeyOnlyRoleDefinition(item))
            Dim editKey = definition.PermissionKey
            ' Clone copies only the schema, so each key starts from an empty table that receives
            ' just its own rows.
            Dim editedGrants = grants.Clone()
            ' Rows with a null GroupNo are skipped before the cast, and the key comparison ignores
            ' case.
            For Each row In grants.AsEnumerable().Where(
                Function(item) TypeOf item("GroupNo") IsNot DBNull AndAlso
                               CLng(item("GroupNo")) = groupNo AndAlso
                               String.Equals(CStr(item("PermissionKey")), editKey, StringComparison.OrdinalIgnoreCase))
                editedGrants.ImportRow(row)
            Next
            Dim editedScopes = dataScopes.Clone()
            ' Storage keys an edit of this key may affect: its LC, RA and RK records plus the
            ' role-wide LH record.
            Dim managedScope As New HashSet(Of String)(StringComparer.Ordinal) From {
                SilaPermissionPriorPolicy.StorageKey("LC", editKey, instance),
                SilaPermissionPriorPolicy.StorageKey("RA", editKey, instance),
                SilaPermissionPriorPolicy.StorageKey("RK", editKey, instance),
                SilaPermissionPriorPolicy.StorageKey("LH", String.Empty, instance)
            }
            ' Only FK-kind rows are kept, and only when their storage key for principal (1,
            ' groupNo) is in that set.
            For Each row In
                dataScopes.AsEnumerable().Where(
                    Function(item As DataRow) _
                        StringComparer.Ordinal.Equals(SilaPermissionPriorPolicy.Kind(item), "FK") AndAlso
                        managedScope.Contains(SilaPermissionPriorPolicy.StorageKey(item, 1, groupNo)))
                editedScopes.ImportRow(row)
            Next
            ' The witness changes whenever any of the selected grant or scope rows is added,
            ' removed or altered.
            result.Add(editKey,
                       New SilaPermissionRoleKeyEditState(
                           editKey,
                           editorAllowed.Contains(editKey),
                           FingerprintRows(editedGrants) & ":" & FingerprintRows(editedScopes)))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Applies requested allow/deny values to one role's key-only permissions. Before that, it
    ''' checks that the role stamp and each affected key's witness still match what the editor saw.
    ''' Every change is validated before the first write.
    ''' </summary>
    Friend Shared Sub CommitRoleKeyOnlyChanges(connection As SqlConnection,
                                               transaction As SqlTransaction,
                                               groupNo As Long,
                                               changes As IDictionary(Of String, Boolean),
                                               expectedStates As IDictionary(Of String, SilaPermissionRoleKeyEditState),
                                               managedKeys As ISet(Of String),
                                               actorUserNo As Long,
                                               expected As SilaPermissionRoleEditStamp)
        ' Null or empty changes return before any stamp check or read.
        If changes Is Nothing OrElse changes.Count = 0 Then Exit Sub
        AssertRoleEditStamp(connection, transaction, groupNo, expected)
        ' An empty editor set is passed because only Witness is compared here; Allowed comes from
        ' the expected states.
        Dim current =
            CaptureRoleKeyEditStates(connection, transaction, groupNo, New HashSet(Of String)(StringComparer.OrdinalIgnoreCase))
        For Each item In changes
            Dim expectedState As SilaPermissionRoleKeyEditState = Nothing
            Dim actual As SilaPermissionRoleKeyEditState = Nothing
            ' A change is stale unless all of these hold: the key is managed and key-only, a
            ' matching expected state was supplied, the current witness equals it, and the
            ' requested value differs from the expected Allowed. For example, expected Allowed
            ' True with a request of True throws.
            If Not managedKeys.Contains(item.Key) OrElse
               Not SilaPermissionCatalog.IsKeyOnlyRoleDefinition(SilaPermissionCatalog.Find(item.Key)) OrElse
               expectedStates Is Nothing OrElse
               Not expectedStates.TryGetValue(item.Key, expectedState) OrElse
               expectedState Is Nothing OrElse
               Not String.Equals(expectedState.PermissionKey, item.Key, StringComparison.OrdinalIgnoreCase) OrElse
               Not current.TryGetValue(item.Key, actual) OrElse
               actual.Witness <> expectedState.Witness OrElse
               item.Value = expectedState.Allowed Then _
                Throw Invalid("STALE_KEY_ONLY_EDIT")
        Next
        ' Whole-table snapshots taken before any write are compared after the loop to prove that
        ' only the changed rows moved.
        Dim grantsBefore = ReadTable(connection, transaction, "TblSecurityPermission")
        Dim scopesBefore = ReadTable(connection, transaction, SeededTable)
        Dim scopesByKeyBefore = IndexMetadata(scopesBefore)
        Dim instance = expected.RoleInstance.ToString("N")
        ' The RK storage keys of the changed permissions, lowercased like the records written
        ' below, form the exclusion set for that comparison.
        Dim changedStorageKeys As New HashSet(Of String)(
            changes.Keys.Select(
                Function(key) SilaPermissionPriorPolicy.StorageKey("RK", key.ToLowerInvariant(), instance)),
            StringComparer.Ordinal)
        For Each item In changes
            Dim key = item.Key.ToLowerInvariant()
            Dim prior As SilaPermissionPriorMetadata = Nothing
            scopesByKeyBefore.TryGetValue(
                IndexPrefix(1, groupNo) & SilaPermissionPriorPolicy.StorageKey("RK", key, instance), prior)
            ' A missing RK record counts as revision 0, so the first write gets revision 1. A
            ' prior revision 4 gives 5.
            Dim previousRevision = If(prior Is Nothing, 0, prior.Revision)
            ' Integer.MaxValue plus 1 would overflow, so that revision is rejected before this
            ' key's grant row is touched.
            If previousRevision = Integer.MaxValue Then Throw Invalid("REVISION_EXHAUSTED")
            ' Delete followed by a conditional insert leaves a grant row only when the new value
            ' is allowed. A deny leaves no row.
            Using command As New SqlCommand(
                "DELETE dbo.TblSecurityPermission WHERE GroupNo=@group AND PermissionKey=@key; " &
                "IF @allowed=1 INSERT dbo.TblSecurityPermission(GroupNo,PermissionKey,IsAllowed,UpdatedBy) " &
                "VALUES(@group,@key,1,@actor)",
                connection, transaction)
                command.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
                ' The key is stored lowercased, matching the lowercased RK storage keys.
                command.Parameters.Add("@key", SqlDbType.NVarChar, 180).Value = key
                command.Parameters.Add("@allowed", SqlDbType.Bit).Value = item.Value
                command.Parameters.Add("@actor", SqlDbType.BigInt).Value = actorUserNo
                command.ExecuteNonQuery()
            End Using
            ' The RK record stores the same bit in d0 and d1, so BindRoleCapacities later gives
            ' this key equal capacities with and without del.
            Dim record =
                SilaPermissionPriorPolicy.CreateRecord(
                    "RK", 1, groupNo, previousRevision + 1,
                    Fields("r", instance, "c", expected.CompanyInstance.ToString("N"),
                           "key", key, "d0", Bit(item.Value), "d1", Bit(item.Value)))
            ' previousRevision is passed as the revision the write expects to find.
            WriteCurrentRecord(connection, transaction, 1, groupNo, record, previousRevision)
            ' Re-reading the table confirms the stored record has the new revision and formats the
            ' same as the record written. Otherwise the commit throws KEY_ONLY_RESULT_CHANGED.
            Dim actual = RequireRecord(
                IndexMetadata(ReadTable(connection, transaction, SeededTable)),
                1, groupNo, SilaPermissionPriorPolicy.StorageKey("RK", key, instance))
            If actual.Revision <> record.Revision OrElse
               SilaPermissionPriorPolicy.Format(actual, 1, groupNo) <>
               SilaPermissionPriorPolicy.Format(record, 1, groupNo) Then _
                Throw Invalid("KEY_ONLY_RESULT_CHANGED")
        Next
        Dim grantsAfter = ReadTable(connection, transaction, "TblSecurityPermission")
        Dim scopesAfter = ReadTable(connection, transaction, SeededTable)
        ' This group's grant rows for changed keys and the RK rows with changed storage keys are
        ' excluded. Every other row in both tables must fingerprint the same before and after, or
        ' the commit throws.
        If FingerprintExcept(grantsBefore,
                             Function(row) TypeOf row("GroupNo") IsNot DBNull AndAlso
                                           CLng(row("GroupNo")) = groupNo AndAlso
                                           changes.Keys.Contains(CStr(row("PermissionKey")), StringComparer.OrdinalIgnoreCase)) <>
           FingerprintExcept(grantsAfter,
                             Function(row) TypeOf row("GroupNo") IsNot DBNull AndAlso
                                           CLng(row("GroupNo")) = groupNo AndAlso
                                           changes.Keys.Contains(CStr(row("PermissionKey")), StringComparer.OrdinalIgnoreCase)) OrElse
           FingerprintExcept(scopesBefore,
                             Function(row) SilaPermissionPriorPolicy.Kind(row) = "RK" AndAlso
                                           changedStorageKeys.Contains(SilaPermissionPriorPolicy.StorageKey(row, 1, groupNo))) <>
           FingerprintExcept(scopesAfter,
                             Function(row) SilaPermissionPriorPolicy.Kind(row) = "RK" AndAlso
                                           changedStorageKeys.Contains(SilaPermissionPriorPolicy.StorageKey(row, 1, groupNo))) Then
            Throw Invalid("KEY_ONLY_UNTOUCHED_STATE_CHANGED")
        End If
    End Sub

    ''' <summary>
    ''' Fingerprints grant rows except those whose trimmed, lowercased key is a seeded action key or
    ''' a late bridge key. Nothing, or a table without a PermissionKey column, is fingerprinted
    ''' whole.
    ''' </summary>
    Private Shared Function FingerprintGrantRows(table As DataTable) As String
        If table Is Nothing OrElse Not table.Columns.Contains("PermissionKey") Then Return FingerprintRows(table)
        Dim managedGrants =
            SilaPermissionCatalog.SeededActionKeys()
        managedGrants.UnionWith(SilaPermissionCatalog.LateBridgeKeys())
        Return FingerprintExcept(
            table, Function(row) managedGrants.Contains(CStr(row("PermissionKey")).Trim().ToLowerInvariant()))
    End Function

    ''' <summary>
    ''' Copies the rows that are not excluded into a schema clone and fingerprints that copy, so two
    ''' tables compare equal only on the rows kept.
    ''' </summary>
    Private Shared Function FingerprintExcept(table As DataTable,
                                              excluded As Func(Of DataRow, Boolean)) As String
        Dim core = table.Clone()
        For Each row As DataRow In table.Rows
            If Not excluded(row) Then core.ImportRow(row)
        Next
        Return FingerprintRows(core)
    End Function

    ''' <summary>
    ''' Builds the set of scope storage keys a role edit may change, and returns it with the witness
    ''' over all other rows.
    ''' </summary>
    Friend Shared Function PrepareManagedUntouchedWitness(connection As SqlConnection,
                                                          transaction As SqlTransaction,
                                                          groupNo As Long,
                                                          touchedKeys As ISet(Of String),
                                                          managedResources As ISet(Of String),
                                                          reviewedResources As ISet(Of String),
                                                          actionResources As IEnumerable(Of String),
                                                          expected As SilaPermissionRoleEditStamp) _
                                                          As Tuple(Of HashSet(Of String), String)
        Dim scopes = ReadTable(connection, transaction, SeededTable)
        ' Collects ResourceKey values of rows for principal type 1 and this group. New resources
        ' and RF keys are both tested against this set.
        Dim existingResources =
            New HashSet(Of String)(
                scopes.AsEnumerable().Where(
                    Function(row) CInt(row("PrincipalType")) = 1 AndAlso CLng(row("PrincipalID")) = groupNo).
                    Select(Function(row) Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture)),
                StringComparer.Ordinal)
        Dim allowedScopes As New HashSet(Of String)(StringComparer.Ordinal)
        Dim instance = expected.RoleInstance.ToString("N")
        ' A managed resource is allowed when it is reviewed or not yet present, so an existing
        ' unreviewed resource's row stays in the witness.
        For Each resource In managedResources
            If reviewedResources.Contains(resource) OrElse
               Not existingResources.Contains(resource) Then _
                allowedScopes.Add(resource)
        Next
        For Each definition In SilaPermissionCatalog.All
            If reviewedResources.Contains(definition.ResourceKey) Then
                ' Each reviewed resource also allows the RF record of each of its permissions,
                ' unless that key already exists.
                Dim reviewedKey =
                    SilaPermissionPriorPolicy.StorageKey("RF", definition.PermissionKey, instance)
                If Not existingResources.Contains(reviewedKey) Then allowedScopes.Add(reviewedKey)
            End If
            ' Each touched key-only permission allows its RK record.
            If touchedKeys.Contains(definition.PermissionKey) AndAlso
               SilaPermissionCatalog.IsKeyOnlyRoleDefinition(definition) Then
                allowedScopes.Add(
                    SilaPermissionPriorPolicy.StorageKey("RK", definition.PermissionKey, instance))
            End If
        Next
        ' Every action resource allows its AC record, whether or not it was touched.
        For Each resource In actionResources
            allowedScopes.Add(SilaPermissionPriorPolicy.StorageKey("AC", resource, instance))
        Next
        ' The allowed set is returned with the witness computed from it, so the same exclusions
        ' can be applied to a later read.
        Return Tuple.Create(
            allowedScopes,
            ManagedUntouchedWitness(connection, transaction, groupNo, touchedKeys, allowedScopes))
    End Function

    ''' <summary>
    ''' The result is the grants fingerprint and the scopes fingerprint joined by ":", both read
    ''' fresh in the transaction.
    ''' </summary>
    Friend Shared Function ManagedUntouchedWitness(connection As SqlConnection,
                                                   transaction As SqlTransaction,
                                                   groupNo As Long,
                                                   touchedKeys As ISet(Of String),
                                                   allowedMetadata As ISet(Of String)) As String
        ' Leaves out this group's grant rows for touched keys and its scope rows whose storage key
        ' is allowed (reviewed resources and their RF, RK and AC records). Any other difference in
        ' either table changes the witness. Touched keys match with the caller's set comparer.
        Return FingerprintExcept(
            ReadTable(connection, transaction, "TblSecurityPermission"),
            Function(row) _
                TypeOf row("GroupNo") IsNot DBNull AndAlso
                CLng(row("GroupNo")) = groupNo AndAlso
                touchedKeys.Contains(CStr(row("PermissionKey")))) & ":" &
               FingerprintExcept(
            ReadTable(connection, transaction, SeededTable),
            Function(row) _
                allowedMetadata.Contains(
                    SilaPermissionPriorPolicy.StorageKey(row, 1, groupNo)))
    End Function

    ''' <summary>
    ''' Fingerprints all grant and scope rows except this group's grant rows for changed keys and
    ''' the RK rows whose storage key matches a changed key. Returns an empty string when there are
    ''' no changes.
    ''' </summary>
    Friend Shared Function KeyOnlyResultWitness(connection As SqlConnection,
                                                transaction As SqlTransaction,
                                                groupNo As Long,
                                                changes As IDictionary(Of String, Boolean),
                                                expected As SilaPermissionRoleEditStamp) As String
        If changes Is Nothing OrElse changes.Count = 0 Then Return String.Empty
        ' Keys are lowercased and compared ordinally, matching the lowercased keys and RK storage
        ' keys that CommitRoleKeyOnlyChanges writes.
        Dim changedKeys As New HashSet(Of String)(
            changes.Keys.Select(Function(key As String) key.ToLowerInvariant()),
            StringComparer.Ordinal)
        Return FingerprintExcept(
            ReadTable(connection, transaction, "TblSecurityPermission"),
            Function(row) _
                TypeOf row("GroupNo") IsNot DBNull AndAlso
                CLng(row("GroupNo")) = groupNo AndAlso
                changedKeys.Contains(CStr(row("PermissionKey")).ToLowerInvariant())) & ":" &
               FingerprintExcept(
            ReadTable(connection, transaction, SeededTable),
            Function(row) _
                SilaPermissionPriorPolicy.Kind(row) = "RK" AndAlso
                changedKeys.Any(
                    Function(key) StringComparer.Ordinal.Equals(
                        SilaPermissionPriorPolicy.StorageKey(row, 1, groupNo),
                        SilaPermissionPriorPolicy.StorageKey("RK", key, expected.RoleInstance.ToString("N")))))
    End Function

    ''' <summary>
    ''' Fingerprints TblSecurity, TblSecurityPermission and the seeded table with every row of this
    ''' group (principal type 1) left out. The result therefore changes only when rows of other
    ''' groups or principals change.
    ''' </summary>
    Friend Shared Function RoleManagedWriteWitness(connection As SqlConnection,
                                                   transaction As SqlTransaction,
                                                   groupNo As Long) As String
        RequireTransaction(connection, transaction)
        Return FingerprintExcept(ReadTable(connection, transaction, "TblSecurity"),
                                 Function(row) CLng(row("GroupNo")) = groupNo) & ":" &
               FingerprintExcept(ReadTable(connection, transaction, "TblSecurityPermission"),
                                 Function(row) CLng(row("GroupNo")) = groupNo) & ":" &
               FingerprintExcept(ReadTable(connection, transaction, SeededTable),
                                 Function(row) CInt(row("PrincipalType")) = 1 AndAlso CLng(row("PrincipalID")) = groupNo)
    End Function

End Class
