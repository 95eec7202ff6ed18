' Commits a user's role and per-permission override edits, and freezes first-review prior state
' for a role's resources, all inside a transaction the caller supplies. It also reads the current
' native generation for a user. The user commit runs in a fixed order: check the edit stamp,
' reconcile role rows, write prior-state records for changed role edges, apply and audit each
' reviewed override, bump the user head record, set EndSession, then advance the generation. The
' freeze path reads the same prior-state table, works out old view bits per permission, and
' bulk-inserts the new rows in one batch. The seeded metadata is read once, before any writes, so
' each revision lookup sees the state from before this call.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore

    ''' <summary>
    ''' Applies a user's full role set and requested override effects as one transition in the
    ''' caller's connection and transaction. Each prior-state write passes the revision it expects
    ''' to replace, so conflicting edits are caught. The call ends by ending the user's session and
    ''' advancing the generation.
    ''' </summary>
    Private Shared Sub CommitUserAssignmentsCore(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal expected As SilaPermissionUserEditStamp,
        ByVal roleNumbers As IEnumerable(Of Long),
        ByVal requestedEffects As IDictionary(Of String, SilaPermissionEffect),
        ByVal reviewedKeys As IEnumerable(Of String),
        ByVal actorUserNo As Long,
        ByVal validatedProfile As SilaPermissionUserWriteContext)
        ' Precondition: a stamp is required and the actor number must be zero or more.
        If expected Is Nothing OrElse actorUserNo < 0 Then Throw Invalid("EXPECTED_USER_STAMP_REQUIRED")
        ' A null role list becomes an empty set, and duplicate numbers collapse into one.
        Dim roles As New HashSet(Of Long)(If(roleNumbers, Enumerable.Empty(Of Long)()))
        Dim primaryGroup As Long = If(validatedProfile Is Nothing, expected.PrimaryGroupNo, validatedProfile.PrimaryGroupNo)
        ' The primary group always joins the target set when positive. For example, roles {5,9}
        ' with primary 3 give {3,5,9}.
        If primaryGroup > 0 Then roles.Add(primaryGroup)
        If validatedProfile Is Nothing Then
            ' With no pre-validated profile, the stamp is checked here against the final role set.
            AssertUserEditStamp(connection, transaction, expected.UserNo, expected, roles)
        ElseIf Not validatedProfile.Consumed OrElse
               Not ReferenceEquals(validatedProfile.Connection, connection) OrElse
               Not ReferenceEquals(validatedProfile.Transaction, transaction) OrElse
               Not ReferenceEquals(validatedProfile.Expected, expected) OrElse
               Not roles.SetEquals(validatedProfile.Roles) Then
            ' A validated profile is accepted only if it was consumed and bound to this exact
            ' connection, transaction and stamp instance, with an identical role set.
            Throw Invalid("USER_EDIT_CONTEXT")
        End If

        ' One proof table is authoritative for this atomic transition.
        Dim metadata = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        ' The "N" format gives 32 hex digits with no hyphens, which is the form used inside
        ' storage keys and fields.
        Dim userText = expected.UserInstance.ToString("N")
        Dim companyText = expected.CompanyInstance.ToString("N")

        Dim roleTable = ReadTable(connection, transaction, "TblUserSecurityRole")
        ' Deletes this user's existing role rows whose group is not in the target set.
        For Each row In roleTable.AsEnumerable().Where(Function(item) ReadLong(item, "UserNo") = expected.UserNo)
            Dim groupNo = Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture)
            If Not roles.Contains(groupNo) Then
                Using command = New SqlCommand("DELETE dbo.TblUserSecurityRole WHERE UserNo=@user AND GroupNo=@group", connection, transaction)
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = expected.UserNo
                    command.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
                    command.ExecuteNonQuery()
                End Using
            End If
        Next

        ' Upserts in ascending group order. IsPrimary is true only for the primary group and is
        ' updated only when it differs. AssignedBy is set only on insert.
        For Each groupNo In roles.OrderBy(Function(value As Long) value)
            Using command = New SqlCommand(
                "IF EXISTS(SELECT 1 FROM dbo.TblUserSecurityRole WHERE UserNo=@user AND GroupNo=@group) " &
                "UPDATE dbo.TblUserSecurityRole SET IsPrimary=@primary WHERE UserNo=@user AND GroupNo=@group AND IsPrimary<>@primary " &
                "ELSE INSERT dbo.TblUserSecurityRole(UserNo,GroupNo,IsPrimary,AssignedBy) VALUES(@user,@group,@primary,@actor)",
                connection, transaction)
                command.Parameters.Add("@user", SqlDbType.BigInt).Value = expected.UserNo
                command.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
                command.Parameters.Add("@primary", SqlDbType.Bit).Value = (groupNo = primaryGroup)
                command.Parameters.Add("@actor", SqlDbType.BigInt).Value = actorUserNo
                command.ExecuteNonQuery()
            End Using
        Next

        ' Only changed role edges need new prior state.
        Dim affectedRoles = New HashSet(Of Long)(roles)
        ' The union with the stamp's previous roles makes removed groups visible as well as added
        ' ones.
        affectedRoles.UnionWith(expected.RoleInstances.Keys)
        For Each groupNo In affectedRoles.OrderBy(Function(value As Long) value)
            Dim wasMember = expected.RoleInstances.ContainsKey(groupNo)
            Dim isMember = roles.Contains(groupNo)
            ' Only edges whose membership flipped get a record. For example, before {3,5} and
            ' after {3,9} writes records for 5 (active 0) and 9 (active 1), and none for 3.
            If wasMember <> isMember Then
                Dim roleRecord As SilaPermissionPriorMetadata = Nothing
                metadata.TryGetValue(IndexPrefix(2, expected.UserNo) & SilaPermissionPriorPolicy.StorageKey("MN", groupNo.ToString(CultureInfo.InvariantCulture), userText), roleRecord)
                ' A missing record counts as revision 0, so the first write creates revision 1 and
                ' expects 0 as the previous one.
                Dim previousRoleRevision = If(roleRecord Is Nothing, 0, roleRecord.Revision)
                WriteCurrentRecord(connection, transaction, 2, expected.UserNo, SilaPermissionPriorPolicy.CreateRecord(
                    "MN", 2, expected.UserNo, previousRoleRevision + 1,
                    Fields("u", userText, "r", expected.AvailableRoleInstances(groupNo).ToString("N"), "c", companyText,
                        "group", groupNo.ToString(CultureInfo.InvariantCulture), "active", Bit(isMember))), previousRoleRevision)
            End If
        Next

        ' Reviewed keys match without regard to case.
        Dim reviewed = New HashSet(Of String)(If(reviewedKeys, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
        Dim overrideTable = ReadTable(connection, transaction, "TblUserPermissionOverride")

        If requestedEffects IsNot Nothing Then
            ' Keys are processed in case-insensitive order, so writes and audits follow the same
            ' order on every run.
            For Each item In requestedEffects.OrderBy(Function(candidate) candidate.Key, StringComparer.OrdinalIgnoreCase)
                Dim exactKey = item.Key
                Dim permission = SilaPermissionCatalog.Find(exactKey)
                ' The catalog must know the key and return it with the same spelling, ignoring
                ' case. Only Inherit, Allow and Deny are accepted as effects.
                If permission Is Nothing OrElse Not String.Equals(permission.PermissionKey, exactKey, StringComparison.OrdinalIgnoreCase) Then
                    Throw Invalid("UNMANAGED_PERMISSION")
                ElseIf item.Value <> SilaPermissionEffect.Inherit AndAlso
                       item.Value <> SilaPermissionEffect.Allow AndAlso
                       item.Value <> SilaPermissionEffect.Deny Then
                    Throw Invalid("EFFECT")
                End If

                ' Override rows, metadata keys and audits all use the lowercase form of the
                ' catalog key.
                Dim key = permission.PermissionKey.ToLowerInvariant()
                Dim rows = overrideTable.AsEnumerable().
                    Where(Function(row) ReadLong(row, "UserNo") = expected.UserNo AndAlso
                                         String.Equals(ReadText(row, "PermissionKey"), key, StringComparison.OrdinalIgnoreCase)).ToList()
                ' More than one stored override for this user and key stops the commit rather than
                ' guessing which one applies.
                If rows.Count > 1 Then Throw Invalid("DUPLICATE_USER_OVERRIDE")
                ' No stored row means the current effect is Inherit.
                Dim currentEffect = If(rows.Count = 0,
                                       SilaPermissionEffect.Inherit,
                                       CType(Convert.ToInt32(rows(0)("Effect"), CultureInfo.InvariantCulture), SilaPermissionEffect))
                Dim keyReviewed = reviewed.Contains(key)
                ' An unchanged, unreviewed key is skipped. A changed but unreviewed key is
                ' rejected. A reviewed key is always written, even when unchanged. For example,
                ' current Inherit with requested Deny and no review throws
                ' EXACT_KEY_INTENT_REQUIRED.
                If currentEffect = item.Value AndAlso Not keyReviewed Then
                    Continue For
                ElseIf Not keyReviewed Then
                    Throw Invalid("EXACT_KEY_INTENT_REQUIRED")
                ElseIf item.Value = SilaPermissionEffect.Inherit Then
                    ' Inherit is stored as the absence of an override row.
                    Using command = New SqlCommand("DELETE dbo.TblUserPermissionOverride WHERE UserNo=@user AND PermissionKey=@key", connection, transaction)
                        command.Parameters.Add("@user", SqlDbType.BigInt).Value = expected.UserNo
                        command.Parameters.Add("@key", SqlDbType.NVarChar, 180).Value = key
                        command.ExecuteNonQuery()
                    End Using
                Else
                    ' Allow or Deny is upserted. UpdatedAt comes from the server clock on update
                    ' and is left to the table otherwise.
                    Using command = New SqlCommand(
                        "IF EXISTS(SELECT 1 FROM dbo.TblUserPermissionOverride WHERE UserNo=@user AND PermissionKey=@key) " &
                        "UPDATE dbo.TblUserPermissionOverride SET Effect=@effect,UpdatedAt=SYSUTCDATETIME(),UpdatedBy=@actor WHERE UserNo=@user AND PermissionKey=@key " &
                        "ELSE INSERT dbo.TblUserPermissionOverride(UserNo,PermissionKey,Effect,UpdatedBy) VALUES(@user,@key,@effect,@actor)",
                        connection, transaction)
                        command.Parameters.Add("@user", SqlDbType.BigInt).Value = expected.UserNo
                        command.Parameters.Add("@key", SqlDbType.NVarChar, 180).Value = key
                        command.Parameters.Add("@effect", SqlDbType.Int).Value = CInt(item.Value)
                        command.Parameters.Add("@actor", SqlDbType.BigInt).Value = actorUserNo
                        command.ExecuteNonQuery()
                    End Using
                End If

                ' For Inherit no row is left to read, so the local UTC time and the actor serve as
                ' the witness values.
                Dim updatedAt = DateTime.UtcNow
                Dim updatedBy = actorUserNo
                If item.Value <> SilaPermissionEffect.Inherit Then
                    ' Reads the row back to confirm the stored effect and to take the server's
                    ' UpdatedAt and UpdatedBy for the witness.
                    Using command = New SqlCommand("SELECT Effect,UpdatedAt,UpdatedBy FROM dbo.TblUserPermissionOverride WHERE UserNo=@user AND PermissionKey=@key", connection, transaction)
                        command.Parameters.Add("@user", SqlDbType.BigInt).Value = expected.UserNo
                        command.Parameters.Add("@key", SqlDbType.NVarChar, 180).Value = key
                        Using audit = command.ExecuteReader()
                            If Not audit.Read() OrElse CType(Convert.ToInt32(audit(0), CultureInfo.InvariantCulture),
                                                             SilaPermissionEffect) <> item.Value OrElse audit.IsDBNull(1) OrElse audit.IsDBNull(2) Then
                                Throw Invalid("EFFECT_WRITE_NOT_VERIFIED")
                            End If
                            updatedAt = audit.GetDateTime(1)
                            updatedBy = Convert.ToInt64(audit(2), CultureInfo.InvariantCulture)
                        End Using
                    End Using
                End If

                ' A changed/intentionally confirmed user key is durable user-edit write state.
                Dim record As SilaPermissionPriorMetadata = Nothing
                ' The UK record for this key is looked up under the user's prefix (kind 2) to
                ' chain its revision.
                metadata.TryGetValue(IndexPrefix(2, expected.UserNo) & SilaPermissionPriorPolicy.StorageKey("UK", key, userText), record)
                Dim previousRevision = If(record Is Nothing, 0, record.Revision)
                ' Eligible is 1 only for Allow. Deny and Inherit are both recorded with origin
                ' Withdrawn.
                WriteCurrentRecord(connection, transaction, 2, expected.UserNo, SilaPermissionPriorPolicy.CreateRecord(
                    "UK", 2, expected.UserNo, previousRevision + 1,
                    Fields("u", userText, "c", companyText, "key", key,
                        "eligible", Bit(item.Value = SilaPermissionEffect.Allow),
                        "origin", If(item.Value = SilaPermissionEffect.Allow, "Reviewed", "Withdrawn"),
                        "witness", SilaPermissionPriorPolicy.EffectWitness(
                            expected.CompanyInstance, expected.UserInstance, key, item.Value, updatedAt, updatedBy))),
                    previousRevision)
                ' The audit remains inside this commit so operator traceability cannot diverge from the target state.
                Using command = New SqlCommand(
                    "INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,PermissionKey,ActionName,OldValue,NewValue) " &
                    "VALUES(@actor,N'User',@user,@key,N'ReviewExactKey',@old,@new)",
                    connection, transaction)
                    command.Parameters.Add("@actor", SqlDbType.BigInt).Value = actorUserNo
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = expected.UserNo
                    command.Parameters.Add("@key", SqlDbType.NVarChar, 180).Value = key
                    ' Old and new values are the integer values of the effect, written as
                    ' invariant text.
                    command.Parameters.Add("@old", SqlDbType.NVarChar, 1000).Value = CInt(currentEffect).ToString(CultureInfo.InvariantCulture)
                    command.Parameters.Add("@new", SqlDbType.NVarChar, 1000).Value = CInt(item.Value).ToString(CultureInfo.InvariantCulture)
                    command.ExecuteNonQuery()
                End Using
            Next
        End If

        ' This user-profile head is the ordered witness of the committed role set and confirmed overrides.
        Dim headRecord = RequireRecord(metadata, 2, expected.UserNo, SilaPermissionPriorPolicy.StorageKey("UH", String.Empty, userText))
        ' The head must still be at the stamp's revision. This check runs after the row writes
        ' above, and those writes stay in the caller's transaction when it throws.
        If headRecord.Revision <> expected.Revision Then Throw Invalid("STALE_USER_EDIT")
        ' The head moves forward by one and keeps its captured field unchanged.
        WriteCurrentRecord(connection, transaction, 2, expected.UserNo, SilaPermissionPriorPolicy.CreateRecord(
            "UH", 2, expected.UserNo, headRecord.Revision + 1,
            Fields("u", userText, "c", companyText, "captured", headRecord.Fields("captured"))), headRecord.Revision)

        ' Same-transaction EndSession is the serialized invalidation fence for the next user validation.
        Using command = New SqlCommand("UPDATE dbo.TblUser SET EndSession=1 WHERE UserNo=@user AND PermissionInstanceID=@instance", connection, transaction)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = expected.UserNo
            ' The session is ended only while the user row still carries the stamp's permission
            ' instance.
            command.Parameters.Add("@instance", SqlDbType.UniqueIdentifier).Value = expected.UserInstance
            command.ExecuteNonQuery()
        End Using
        ' Advancing the generation is the last step in the transition.
        AdvanceGeneration(connection, transaction)
    End Sub

    ''' <summary>
    ''' Writes revision-1 RF records for each listed resource of a role that is not yet
    ''' profile-ready. The records hold the old view bits for every reviewable permission of the
    ''' resource and are bulk-inserted in the caller's transaction.
    ''' </summary>
    Friend Shared Sub FreezeFirstResourceReview(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal groupNo As Long,
        ByVal resources As IEnumerable(Of String),
        ByVal expected As SilaPermissionRoleEditStamp,
        Optional ByVal semanticVersions As IDictionary(Of String, Integer) = Nothing)
        ' The role stamp is checked before anything is read or written.
        AssertRoleEditStamp(connection, transaction, groupNo, expected)
        Dim metadata = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        ' The seeded table is read a second time as raw rows for scope lookups, separately from
        ' the keyed index above.
        Dim currentScopes = ReadTable(connection, transaction, SeededTable)
        Dim currentPermissions = ReadTable(connection, transaction, "TblSecurityPermission")
        ' When the role has no TblSecurity row this stays Nothing, and the legacy fallback below
        ' is skipped.
        Dim roleRow = ReadTable(connection, transaction, "TblSecurity").AsEnumerable().
            FirstOrDefault(Function(row) ReadLong(row, "GroupNo") = groupNo)

        ' Records added through the capture land in this buffer, which is written in one bulk copy
        ' at the end.
        Dim buffer = NewMetadataBuffer()
        Dim mutations As New SilaPermissionPriorCapture With {.MetadataBuffer = buffer}
        Dim roleText = expected.RoleInstance.ToString("N")
        ' A null list is treated as empty, and names differing only in case count once.
        For Each resource In If(resources, Enumerable.Empty(Of String)()).Distinct(StringComparer.OrdinalIgnoreCase)
            SilaPermissionPriorPolicy.RequireOrdinaryResource(resource)
            Dim version As Integer = 0
            If semanticVersions IsNot Nothing Then semanticVersions.TryGetValue(resource, version)
            Dim definitions = SilaPermissionCatalog.ResourceDefinitions(resource).
                Where(Function(item) item.Actions.HasFlag(VelratoPermissionAction.Review)).ToList()
            ' Only definitions that carry the Review action are frozen. A resource with none is
            ' rejected.
            If definitions.Count = 0 Then Throw Invalid("UNMANAGED_RESOURCE")
            ' SingleOrDefault throws if more than one of the group's scope rows matches the resource,
            ' ignoring case.
            Dim scopeRow = currentScopes.AsEnumerable().
                SingleOrDefault(Function(row) ReadLong(row, "PrincipalType") = 1 AndAlso ReadLong(row, "PrincipalID") = groupNo AndAlso String.Equals(ReadText(row, "ResourceKey"), resource, StringComparison.OrdinalIgnoreCase))
            ' A resource whose scope row is already ProfileReady gets no new RF records.
            If scopeRow IsNot Nothing AndAlso Convert.ToBoolean(scopeRow("ProfileReady"), CultureInfo.InvariantCulture) Then Continue For
            For Each definition In definitions
                Dim permissionKey = definition.PermissionKey.ToLowerInvariant()
                Dim headRecord As SilaPermissionPriorMetadata = Nothing
                Dim capacityRecord As SilaPermissionPriorMetadata = Nothing
                ' Fine replacement beats coarse capacity.
                Dim capacityKey = SilaPermissionCatalog.CapacityBasisKey(definition).ToLowerInvariant()
                ' The RA record is looked up under the role prefix (kind 1), first by the exact
                ' permission key and then by the capacity basis key.
                metadata.TryGetValue(IndexPrefix(1, groupNo) &
                                     SilaPermissionPriorPolicy.StorageKey("RA", permissionKey, roleText),
                                     capacityRecord)
                If capacityRecord Is Nothing AndAlso capacityKey <> permissionKey Then
                    metadata.TryGetValue(IndexPrefix(1, groupNo) &
                                         SilaPermissionPriorPolicy.StorageKey("RA", capacityKey, roleText),
                                         capacityRecord)
                End If
                If capacityRecord IsNot Nothing Then
                    ' An RA record is used only if its head field equals the stamp's replacement
                    ' revision, and it then supplies the view bits.
                    If capacityRecord.Fields("head") <> expected.ReplacementRevision.ToString(CultureInfo.InvariantCulture) Then Throw Invalid("REPLACEMENT_REVISION")
                    headRecord = capacityRecord
                Else
                    ' Without an RA record, the LC record supplies the bits, again trying the
                    ' exact key before the capacity basis key.
                    metadata.TryGetValue(IndexPrefix(1, groupNo) &
                                         SilaPermissionPriorPolicy.StorageKey("LC", permissionKey, roleText),
                                         headRecord)
                    If headRecord Is Nothing AndAlso capacityKey <> permissionKey Then
                        metadata.TryGetValue(IndexPrefix(1, groupNo) &
                                             SilaPermissionPriorPolicy.StorageKey("LC", capacityKey, roleText),
                                             headRecord)
                    End If
                End If
                ' A view counts as allowed only when its field is exactly "1". With no record,
                ' both views are false.
                Dim oldView0 = headRecord IsNot Nothing AndAlso headRecord.Fields("d0") = "1"
                Dim oldView1 = headRecord IsNot Nothing AndAlso headRecord.Fields("d1") = "1"
                ' Pre-prior late columns carry no action witness; the legacy role tree remains historical belief for proofs
                ' that still exist.
                If capacityRecord Is Nothing AndAlso roleRow IsNot Nothing AndAlso
                   SilaPermissionCatalog.IsLateColumnDefinition(definition) AndAlso
                   (headRecord Is Nothing OrElse
                    (headRecord.Kind = "LC" AndAlso headRecord.Fields("d0") = "0" AndAlso headRecord.Fields("d1") = "1")) Then
                    ' The legacy role row replaces both bits when there is no RA record, the
                    ' definition is a late column, and the head is missing or is an LC record with
                    ' d0 "0" and d1 "1".
                    oldView0 = SilaPermissionV2SchemaService.LegacyAllowed(roleRow, definition, False)
                    oldView1 = SilaPermissionV2SchemaService.LegacyAllowed(roleRow, definition, True)
                End If
                ' With an RA record, each old view survives only if one of the group's permission rows
                ' has the capacity basis key (trimmed).
                If capacityRecord IsNot Nothing Then
                    ' Role edges travel in one atomic replacement; stale capacity witnesses must not regrant Apply.
                    Dim replacementEdge = currentPermissions.AsEnumerable().
                        Any(Function(row) ReadLong(row, "GroupNo") = groupNo AndAlso ReadText(row, "PermissionKey").Trim() =
                                SilaPermissionCatalog.CapacityBasisKey(definition))
                    ' For example, an RA record with d0 "1" and d1 "1" but no permission row for
                    ' the basis key freezes both views as 0.
                    oldView0 = oldView0 AndAlso replacementEdge
                    oldView1 = oldView1 AndAlso replacementEdge
                End If
                ' RF records always start at revision 1.
                InsertInitial(mutations, 1, groupNo, SilaPermissionPriorPolicy.CreateRecord(
                    "RF", 1, groupNo, 1, Fields(
                        "r", roleText, "c", expected.CompanyInstance.ToString("N"),
                        "key", permissionKey, "d0", Bit(oldView0), "d1", Bit(oldView1))))
            Next
        Next
        ' The bulk copy is skipped when no resource produced a record.
        If buffer.Rows.Count <> 0 Then
            ' Constraint checks and triggers run for the bulk rows, which join the same
            ' transaction.
            Using bulk = New SqlBulkCopy(connection, SqlBulkCopyOptions.CheckConstraints Or SqlBulkCopyOptions.FireTriggers, transaction)
                bulk.DestinationTableName = "dbo.TblSecurityDataScope"
                bulk.BulkCopyTimeout = 120
                ' Columns are mapped by name, so the buffer's column order does not need to match
                ' the table's.
                For Each column As DataColumn In buffer.Columns
                    bulk.ColumnMappings.Add(column.ColumnName, column.ColumnName)
                Next
                bulk.WriteToServer(buffer)
            End Using
        End If
    End Sub

    Friend Shared Function CurrentNativeGeneration(ByVal connectionString As String,
                                                   ByVal userNo As Long) As String
        ' The caller check runs before any argument is validated.
        SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
        ' A blank connection string or a negative user number is rejected before a connection is
        ' opened.
        If String.IsNullOrWhiteSpace(connectionString) OrElse userNo < 0 Then Throw Invalid("SOURCE_BINDING_UNAVAILABLE")
        Using connection = New SqlConnection(connectionString)
            connection.Open()
            ' The read runs in its own serializable transaction, which commits once the value is
            ' taken.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim value = CurrentNativeGenerationInTransaction(connection, transaction, userNo)
                transaction.Commit()
                Return value
            End Using
        End Using
    End Function

    Friend Shared Function CurrentNativeGenerationWithin(ByVal connection As SqlConnection,
                                                         ByVal transaction As SqlTransaction,
                                                         ByVal userNo As Long) As String
        ' Same read as above, but inside the caller's connection and transaction, so the caller
        ' keeps control of commit and isolation.
        SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
        Return CurrentNativeGenerationInTransaction(connection, transaction, userNo)
    End Function

End Class
