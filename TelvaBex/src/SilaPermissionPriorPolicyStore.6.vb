' Implements the guarded user lifecycle of a permission store on SQL Server: creating a user's
' first history records, editing the primary group in two phases, deleting a user while keeping
' the history rows, and checking or rereading the user and role edit stamps that make these writes
' optimistic. Every writer first takes an exclusive lock on the company generation row in
' TblSecurityDataScope, so all writes for the company run one after another. Each write then
' compares a stamp the caller read earlier with a fresh read, and rejects the write if anything
' has changed. Finished writes call AdvanceGeneration, and the methods that return a stamp reread
' it. BeginUserProfileEdit must run before CompleteUserProfileEdit, and the caller's own TblUser
' update goes between them.
Option Strict On
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.CompilerServices

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore

    ''' <summary>
    ''' Phase one of a primary-group change, which yields a context that CompleteUserProfileEdit
    ''' consumes once.
    ''' </summary>
    Friend Shared Function BeginUserProfileEdit(ByVal connection As SqlConnection,
                                                ByVal transaction As SqlTransaction,
                                                ByVal expected As SilaPermissionUserEditStamp,
                                                ByVal newPrimaryGroup As Long,
                                                ByVal selectedRole As SilaPermissionRoleEditStamp) As SilaPermissionUserWriteContext
        ' A new primary of 0 is allowed and means no primary group; only negative numbers are
        ' rejected.
        If expected Is Nothing OrElse newPrimaryGroup < 0L Then Throw Invalid("EXPECTED_USER_STAMP_REQUIRED")
        ' Taken before any reads, so the membership rows and stamp checks below see a company that
        ' no other writer can change until this transaction ends.
        LockCompanyForWrite(connection, transaction)
        Dim groups As New HashSet(Of Long)
        Dim rows As DataTable = ReadTable(connection, transaction, "TblUserSecurityRole")
        ' Builds the proposed role set from the user's current memberships.
        For Each row As DataRow In rows.AsEnumerable().Where(Function(candidate) Convert.ToInt64(candidate("UserNo"), CultureInfo.InvariantCulture) = expected.UserNo)
            Dim group As Long = Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture)
            ' When the primary group changes, the row that marked the old group as primary is
            ' dropped and the other rows are kept. For example, with old primary 5 and rows (5,
            ' primary) and (7, not primary), a new primary of 9 gives {7, 9}, keeping 5 gives {5,
            ' 7}, and 0 gives {7}.
            If newPrimaryGroup = expected.PrimaryGroupNo OrElse group <> expected.PrimaryGroupNo OrElse
                Not Convert.ToBoolean(row("IsPrimary"), CultureInfo.InvariantCulture) Then groups.Add(group)
        Next
        ' Zero adds nothing, so clearing the primary group only removes the old one.
        If newPrimaryGroup > 0L Then groups.Add(newPrimaryGroup)
        ' Locks and validates every group in both the stamp and the proposed set before anything
        ' is written.
        AssertUserEditStamp(connection, transaction, expected.UserNo, expected, groups)
        ' A real change to a positive group needs a role stamp for exactly that group, read under
        ' the same company instance and source binding as the user stamp.
        If newPrimaryGroup <> expected.PrimaryGroupNo AndAlso newPrimaryGroup > 0L AndAlso
            (selectedRole Is Nothing OrElse selectedRole.GroupNo <> newPrimaryGroup OrElse
             selectedRole.CompanyInstance <> expected.CompanyInstance OrElse selectedRole.SourceBinding <> expected.SourceBinding) Then
            Throw Invalid("SELECTED_ROLE_STAMP_REQUIRED")
        ElseIf newPrimaryGroup <> expected.PrimaryGroupNo AndAlso newPrimaryGroup > 0L Then
            ' Checked only when the primary group really changes; keeping or clearing it needs no
            ' role stamp.
            AssertRoleEditStamp(connection, transaction, newPrimaryGroup, selectedRole)
        End If
        ' The context carries the connection, transaction, stamp, new primary and computed groups
        ' to the completion phase.
        Return New SilaPermissionUserWriteContext(connection, transaction, expected, newPrimaryGroup, groups)
    End Function

    ''' <summary>
    ''' Phase two: confirms the caller's TblUser update, then commits the computed role assignments
    ''' and returns the new stamp.
    ''' </summary>
    Friend Shared Function CompleteUserProfileEdit(ByVal context As SilaPermissionUserWriteContext,
                                                   ByVal actorUserNo As Long) As SilaPermissionUserEditStamp
        ' A context can be completed once; reuse is rejected.
        If context Is Nothing OrElse context.Consumed Then Throw Invalid("USER_EDIT_CONTEXT")
        RequireTransaction(context.Connection, context.Transaction)
        Using command As New SqlCommand("SELECT PermissionInstanceID,GroupNo FROM dbo.TblUser WHERE UserNo=@user", context.Connection, context.Transaction)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = context.Expected.UserNo
            Using reader = command.ExecuteReader()
                ' The user row must still have the stamped instance, and its GroupNo (NULL counts
                ' as 0) must already equal the new primary, so the caller's own update has to run
                ' between the two phases.
                If Not reader.Read() OrElse reader.IsDBNull(0) OrElse reader.GetGuid(0) <> context.Expected.UserInstance OrElse
                    If(reader.IsDBNull(1), 0L, Convert.ToInt64(reader(1), CultureInfo.InvariantCulture)) <> context.PrimaryGroupNo Then
                    Throw Invalid("USER_EDIT_RESULT_BINDING")
                End If
            End Using
        End Using
        ' Marked before the commit, so a context stays unusable even if the commit throws.
        context.Consumed = True
        CommitUserAssignmentsCore(context.Connection, context.Transaction, context.Expected, context.Roles,
                                  Nothing, Nothing, actorUserNo, context)
        ' Reread after the commit so the caller holds a stamp that matches the new revision and
        ' row witness.
        Return ReadUserEditStamp(context.Connection, context.Transaction, context.Expected.UserNo)
    End Function

    ''' <summary>
    ''' Writes the first history records for a TblUser row and clears any leftover native
    ''' assignments for that number.
    ''' </summary>
    Friend Shared Function InitializeUserBirth(ByVal connection As SqlConnection,
                                               ByVal transaction As SqlTransaction,
                                               ByVal userNo As Long,
                                               ByVal expectedCompany As SilaPermissionCompanyEditStamp,
                                               ByVal primaryRole As SilaPermissionRoleEditStamp,
                                               ByVal actorUserNo As Long) As SilaPermissionUserEditStamp
        ' Runs before argument checks, so the company generation is held even when validation
        ' fails.
        LockCompanyForWrite(connection, transaction)
        If userNo <= 0L OrElse expectedCompany Is Nothing OrElse actorUserNo < 0L Then Throw Invalid("NEW_USER_CONTEXT")
        Dim metadata = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        ' The company record (principal type 1, id 0) must match both the caller's company
        ' instance and the current source binding.
        Dim company = RequireRecord(metadata, 1, 0L, SilaPermissionPriorPolicy.StorageKey("CO", "", ""))
        If company.Fields("c") <> expectedCompany.CompanyInstance.ToString("N") OrElse
            ReadSourceBinding(connection, transaction) <> expectedCompany.SourceBinding Then Throw Invalid("STALE_COMPANY_SOURCE")
        ' Any metadata key under this user's prefix means the number already has history, so a
        ' number is never initialized twice.
        If metadata.Any(Function(entry) entry.Key.StartsWith(IndexPrefix(2, userNo), StringComparison.Ordinal)) Then Throw Invalid("USER_NUMBER_HAS_HISTORY")
        Dim users = ReadTable(connection, transaction, "TblUser")
        Dim userInstances = NativeIdentities(users, "UserNo")
        Dim userId As Guid
        If Not userInstances.TryGetValue(userNo, userId) Then Throw Invalid("USER_NOT_FOUND")
        Dim userRow = users.AsEnumerable().Single(Function(candidate) Convert.ToInt64(candidate("UserNo"), CultureInfo.InvariantCulture) = userNo)
        ' A NULL GroupNo means the user has no primary group, and then no role stamp is needed.
        Dim primaryGroup = If(IsDBNull(userRow("GroupNo")), 0L, Convert.ToInt64(userRow("GroupNo"), CultureInfo.InvariantCulture))
        Dim groupInstances As Dictionary(Of Long, Guid) = Nothing
        If primaryGroup > 0L Then
            groupInstances = NativeIdentities(ReadTable(connection, transaction, "TblSecurity"), "GroupNo")
            Dim groupId As Guid
            ' With a primary group, the role stamp must name that group, match the company and
            ' binding, and carry the same instance that TblSecurity now holds.
            If primaryRole Is Nothing OrElse primaryRole.GroupNo <> primaryGroup OrElse
                primaryRole.CompanyInstance <> expectedCompany.CompanyInstance OrElse primaryRole.SourceBinding <> expectedCompany.SourceBinding OrElse
                Not groupInstances.TryGetValue(primaryGroup, groupId) OrElse groupId <> primaryRole.RoleInstance Then Throw Invalid("SELECTED_ROLE_STAMP_REQUIRED")
        End If
        ' Clears memberships, overrides, branch links (only where that table exists) and this
        ' user's data-scope rows. The bracketed underscores in LIKE match literal underscores, so
        ' rows under the metadata prefix are kept in any letter case.
        Using command As New SqlCommand("DELETE dbo.TblUserSecurityRole" &
            " WHERE UserNo=@user; DELETE dbo.TblUserPermissionOverride" &
            " WHERE UserNo=@user; DELETE dbo.TblSecurityDataScope" &
            " WHERE PrincipalType=2 AND PrincipalID=@user" &
            " AND LOWER(ResourceKey) NOT LIKE N'[_][_]sila[_]perm[_]meta/%'; IF OBJECT_ID(N'dbo.TblUserBranch',N'U') IS NOT NULL" &
            " DELETE dbo.TblUserBranch WHERE UserNo=@user;", connection, transaction)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            command.ExecuteNonQuery()
        End Using
        ' Records are gathered in a buffer first and written in one bulk copy.
        Dim buffer = NewMetadataBuffer()
        Dim capture As New SilaPermissionPriorCapture With {.MetadataBuffer = buffer}
        ' The header record starts at revision 1 with captured "0" and binds the user instance to
        ' the company instance.
        InsertInitial(capture, 2, userNo, SilaPermissionPriorPolicy.CreateRecord(
            "UH", 2, userNo, 1, Fields("u", userId.ToString("N"), "c", company.Fields("c"), "captured", "0")))
        If primaryGroup > 0L Then
            ' The primary group is stored as an active MN record that names the role instance,
            ' which ReadUserEditStamp later checks.
            InsertInitial(capture, 2, userNo, SilaPermissionPriorPolicy.CreateRecord(
                "MN", 2, userNo, 1, Fields("u", userId.ToString("N"), "r",
                                           primaryRole.RoleInstance.ToString("N"), "c", company.Fields("c"),
                                           "group", primaryGroup.ToString(CultureInfo.InvariantCulture), "active", "1")))
        End If
        ' CheckConstraints and FireTriggers make the bulk insert apply the same table rules and
        ' triggers as ordinary inserts.
        Using bulk As New SqlBulkCopy(connection, SqlBulkCopyOptions.CheckConstraints Or SqlBulkCopyOptions.FireTriggers, transaction)
            bulk.DestinationTableName = "dbo.TblSecurityDataScope"
            For Each column As DataColumn In buffer.Columns
                ' Columns are mapped by name, so the buffer's column order does not need to match
                ' the table.
                bulk.ColumnMappings.Add(column.ColumnName, column.ColumnName)
            Next
            bulk.WriteToServer(buffer)
        End Using
        ' Advanced before the final read, so the returned stamp reflects the new generation.
        AdvanceGeneration(connection, transaction)
        Return ReadUserEditStamp(connection, transaction, userNo)
    End Function

    ''' <summary>
    ''' Deletes the native user row while keeping its permission history, and records an audit
    ''' entry.
    ''' </summary>
    Friend Shared Sub DeleteUserNative(ByVal connection As SqlConnection,
                                       ByVal transaction As SqlTransaction,
                                       ByVal expected As SilaPermissionUserEditStamp,
                                       ByVal actorUserNo As Long)
        If expected Is Nothing OrElse actorUserNo < 0L Then Throw Invalid("EXPECTED_USER_STAMP_REQUIRED")
        ' Passing the stamp's own groups as proposed roles locks and checks only the memberships
        ' the caller saw.
        AssertUserEditStamp(connection, transaction, expected.UserNo, expected, expected.RoleInstances.Keys)
        ' The TblUser delete matches the instance too; if the row survives, for example because
        ' the user was recreated with a new instance, THROW stops the batch before any dependent
        ' rows are removed. The same metadata-prefix filter as in InitializeUserBirth keeps the
        ' history rows.
        Using command As New SqlCommand("DELETE dbo.TblUser WHERE UserNo=@user AND PermissionInstanceID=@instance;" &
            " IF EXISTS(SELECT 1 FROM dbo.TblUser WHERE UserNo=@user)" &
            " THROW 50001,'PERMISSION_PRIOR_USER_DELETE_NOT_VERIFIED',1;" &
            " DELETE dbo.TblUserSecurityRole WHERE UserNo=@user;" &
            " DELETE dbo.TblUserPermissionOverride WHERE UserNo=@user; DELETE dbo.TblSecurityDataScope" &
            " WHERE PrincipalType=2 AND PrincipalID=@user" &
            " AND LOWER(ResourceKey) NOT LIKE N'[_][_]sila[_]perm[_]meta/%'; IF OBJECT_ID(N'dbo.TblUserBranch',N'U') IS NOT NULL" &
            " DELETE dbo.TblUserBranch WHERE UserNo=@user;", connection, transaction)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = expected.UserNo
            command.Parameters.Add("@instance", SqlDbType.UniqueIdentifier).Value = expected.UserInstance
            command.ExecuteNonQuery()
        End Using
        ' The fixed NewValue text says that the native instance was closed and its history kept.
        Using audit As New SqlCommand("INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,ActionName,NewValue)" &
                                      " VALUES(@actor,N'User',@user,N'DeleteUser',N'NativeInstanceClosedHistoryRetained')", connection, transaction)
            audit.Parameters.Add("@actor", SqlDbType.BigInt).Value = actorUserNo
            audit.Parameters.Add("@user", SqlDbType.BigInt).Value = expected.UserNo
            audit.ExecuteNonQuery()
        End Using
        ' Bumping the generation makes stamps read before the delete fail later checks.
        AdvanceGeneration(connection, transaction)
    End Sub

    ''' <summary>
    ''' Rejects a role write when the group's current stamp differs in any of its five compared
    ''' fields.
    ''' </summary>
    Friend Shared Sub AssertRoleEditStamp(ByVal connection As SqlConnection,
                                          ByVal transaction As SqlTransaction,
                                          ByVal groupNo As Long,
                                          ByVal expected As SilaPermissionRoleEditStamp)
        If expected Is Nothing Then Throw Invalid("EXPECTED_ROLE_STAMP_REQUIRED")
        ' The group lock is taken before the read, so the compared state cannot change before the
        ' caller writes.
        SilaPermissionV2Repository.LockGroupForRoleWrite(connection, transaction, groupNo)
        Dim current = ReadRoleEditStamp(connection, transaction, groupNo)
        ' A changed ReplacementRevision or RoleInstance means the role was replaced or recreated
        ' after the caller read it.
        If current.GroupNo <> expected.GroupNo OrElse
            current.CompanyInstance <> expected.CompanyInstance OrElse
            current.RoleInstance <> expected.RoleInstance OrElse
            current.ReplacementRevision <> expected.ReplacementRevision OrElse
            current.SourceBinding <> expected.SourceBinding Then Throw Invalid("STALE_ROLE_INSTANCE_OR_REPLACEMENT")
    End Sub

    ''' <summary>
    ''' Builds a user's edit stamp from native rows and history records, and fails on any mismatch
    ''' between the two.
    ''' </summary>
    Friend Shared Function ReadUserEditStamp(ByVal connection As SqlConnection,
                                             ByVal transaction As SqlTransaction,
                                             ByVal userNo As Long) As SilaPermissionUserEditStamp
        RequireTransaction(connection, transaction)
        ' A held shared lock on the generation row keeps writers, which need an exclusive lock,
        ' out until this transaction ends.
        LockCompanyForRead(connection, transaction)
        ' Any issue text that VerifyReadOnly reports aborts the read as an
        ' InvalidOperationException.
        Dim issue = VerifyReadOnly(connection, transaction)
        If issue <> String.Empty Then Throw New InvalidOperationException(issue)
        If userNo <= 0L Then Throw Invalid("TARGET_USER_REQUIRED")
        Dim users = ReadTable(connection, transaction, "TblUser")
        Dim userInstances = NativeIdentities(users, "UserNo")
        Dim userInstance As Guid
        If Not userInstances.TryGetValue(userNo, userInstance) Then Throw Invalid("USER_NOT_FOUND")
        Dim userRow = users.AsEnumerable().Single(Function(candidate) Convert.ToInt64(candidate("UserNo"), CultureInfo.InvariantCulture) = userNo)
        Dim roleInstances = NativeIdentities(ReadTable(connection, transaction, "TblSecurity"), "GroupNo")
        Dim memberships = ReadTable(connection, transaction, "TblUserSecurityRole")
        ' The primary group from TblUser joins the membership groups; the HashSet removes a
        ' duplicate when a membership row repeats it.
        Dim primary = If(IsDBNull(userRow("GroupNo")), 0L, Convert.ToInt64(userRow("GroupNo"), CultureInfo.InvariantCulture))
        Dim groups As New HashSet(Of Long)
        If primary > 0L Then groups.Add(primary)
        For Each row As DataRow In memberships.AsEnumerable().Where(Function(candidate) Convert.ToInt64(candidate("UserNo"), CultureInfo.InvariantCulture) = userNo)
            Dim group = Convert.ToInt64(row("GroupNo"), CultureInfo.InvariantCulture)
            If group <= 0L Then Throw Invalid("MEMBERSHIP_GROUP")
            groups.Add(group)
        Next
        ' The company instance comes from the CO metadata record, not from a native table.
        Dim metadata = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        Dim companyInstance = Guid.ParseExact(RequireRecord(metadata, 1, 0L, SilaPermissionPriorPolicy.StorageKey("CO", "", "")).Fields("c"), "N")
        Dim header = RequireRecord(metadata, 2, userNo, SilaPermissionPriorPolicy.StorageKey("UH", String.Empty, userInstance.ToString("N")))
        Dim active As New Dictionary(Of Long, Guid)
        For Each group In groups
            Dim groupInstance As Guid
            If Not roleInstances.TryGetValue(group, groupInstance) Then Throw Invalid("MEMBERSHIP_ROLE_NOT_FOUND")
            Dim record As SilaPermissionPriorMetadata = Nothing
            ' An MN record, as written by InitializeUserBirth, takes precedence and must be
            ' active.
            metadata.TryGetValue(IndexPrefix(2, userNo) & SilaPermissionPriorPolicy.StorageKey(
                "MN", group.ToString(CultureInfo.InvariantCulture), userInstance.ToString("N")), record)
            If record IsNot Nothing Then
                If record.Fields("active") <> "1" Then Throw Invalid("MEMBERSHIP_WITHDRAWN")
            Else
                ' Without an MN record, an MB record is required for the group.
                record = RequireRecord(metadata, 2, userNo, SilaPermissionPriorPolicy.StorageKey(
                    "MB", group.ToString(CultureInfo.InvariantCulture), userInstance.ToString("N")))
            End If
            ' The history record must name the role instance that TblSecurity holds now, so a
            ' group recreated under the same number fails here.
            If record.Fields("r") <> groupInstance.ToString("N") Then Throw Invalid("MEMBERSHIP_ROLE_INSTANCE")
            active.Add(group, groupInstance)
        Next
        ' Clone copies only the schema, so the fingerprint covers this one user row and not the
        ' whole table.
        Dim fingerprint = users.Clone()
        fingerprint.ImportRow(userRow)
        ' The last argument passes every role identity read from TblSecurity, not only the user's
        ' groups.
        Return New SilaPermissionUserEditStamp(companyInstance, userInstance, userNo, header.Revision,
                                               ReadSourceBinding(connection, transaction), primary, active, FingerprintRows(fingerprint), roleInstances)
    End Function

    ''' <summary>
    ''' Locks everything a user edit depends on and fails unless a fresh stamp matches the caller's
    ''' stamp in every field.
    ''' </summary>
    Friend Shared Sub AssertUserEditStamp(ByVal connection As SqlConnection,
                                          ByVal transaction As SqlTransaction,
                                          ByVal userNo As Long,
                                          ByVal expected As SilaPermissionUserEditStamp,
                                          ByVal proposedRoles As IEnumerable(Of Long))
        RequireTransaction(connection, transaction)
        If expected Is Nothing OrElse expected.UserNo <> userNo OrElse userNo <= 0L Then Throw Invalid("EXPECTED_USER_STAMP_REQUIRED")
        LockCompanyForWrite(connection, transaction)
        ' Both the current and the proposed groups are locked and checked, so added groups are
        ' covered too.
        Dim groups As New HashSet(Of Long)(expected.RoleInstances.Keys)
        If proposedRoles IsNot Nothing Then groups.UnionWith(proposedRoles)
        ' Locking in ascending group order gives concurrent edits the same lock order on shared
        ' groups.
        For Each group In groups.OrderBy(Function(value) value)
            If group <= 0L Then Throw Invalid("MEMBERSHIP_GROUP")
            SilaPermissionV2Repository.LockGroupForRoleWrite(connection, transaction, group)
        Next
        ' Read after the group locks, so the identities checked here stay fixed for the rest of
        ' the transaction.
        Dim roleInstances = NativeIdentities(ReadTable(connection, transaction, "TblSecurity"), "GroupNo")
        For Each group In groups
            Dim expectedInstance, actualInstance As Guid
            ' Each group must exist both in the stamp's known role identities and in TblSecurity,
            ' with the same instance.
            If Not expected.AvailableRoleInstances.TryGetValue(group, expectedInstance) OrElse
                Not roleInstances.TryGetValue(group, actualInstance) OrElse expectedInstance <> actualInstance Then Throw Invalid("STALE_SELECTED_ROLE_INSTANCE")
        Next
        ' UPDLOCK with HOLDLOCK keeps the user row locked against other updaters until the
        ' transaction ends.
        Using command As New SqlCommand("SELECT PermissionInstanceID FROM dbo.TblUser WITH(UPDLOCK,HOLDLOCK) WHERE UserNo=@user", connection, transaction)
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
            Dim value = command.ExecuteScalar()
            If value Is Nothing OrElse IsDBNull(value) OrElse CType(value, Guid) <> expected.UserInstance Then Throw Invalid("STALE_USER_INSTANCE")
        End Using
        ' The full reread also compares the header revision and the row witness, so any change to
        ' the TblUser row fails the edit.
        Dim current = ReadUserEditStamp(connection, transaction, userNo)
        ' The membership maps are copied into dictionaries before SameInstances compares them.
        If current.CompanyInstance <> expected.CompanyInstance OrElse current.SourceBinding <> expected.SourceBinding OrElse
            current.UserInstance <> expected.UserInstance OrElse current.Revision <> expected.Revision OrElse
            current.PrimaryGroupNo <> expected.PrimaryGroupNo OrElse current.RowWitness <> expected.RowWitness OrElse
            Not SameInstances(current.RoleInstances.ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value),
                              expected.RoleInstances.ToDictionary(Function(pair) pair.Key, Function(pair) pair.Value)) Then Throw Invalid("STALE_USER_EDIT")
    End Sub

    ''' <summary>
    ''' Serializes company writers by taking an exclusive lock on the CG generation row, and returns
    ''' that row parsed as a metadata record.
    ''' </summary>
    Friend Shared Function LockCompanyForWrite(ByVal connection As SqlConnection,
                                               ByVal transaction As SqlTransaction) As SilaPermissionPriorMetadata
        SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
        RequireTransaction(connection, transaction)
        ' XLOCK with HOLDLOCK keeps the row exclusively locked until commit or rollback, which
        ' blocks other writers and LockCompanyForRead callers.
        Using command As New SqlCommand("SELECT LegacyCompat,ProfileVersion FROM dbo.TblSecurityDataScope" &
                                        " WITH(XLOCK,HOLDLOCK) WHERE PrincipalType=1 AND PrincipalID=0 AND ResourceKey=@key" &
                                        " AND ProfileReady=0 AND ScopeMode=1", connection, transaction)
            command.Parameters.Add("@key", SqlDbType.NVarChar, 180).Value = SilaPermissionPriorPolicy.StorageKey("CG", "", "")
            Using reader = command.ExecuteReader()
                ' A missing generation row stops every read and write path, because each one
                ' passes through here or through LockCompanyForRead.
                If Not reader.Read() Then Throw Invalid("GENERATION_MISSING")
                ' ProfileVersion becomes the record revision, which AdvanceGeneration increments.
                Return SilaPermissionPriorPolicy.Parse(
                    SilaPermissionPriorPolicy.StorageKey("CG", "", ""),
                    reader.GetString(0), 1, 0L, reader.GetInt32(1))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Takes a shared lock on the same generation row that writers lock exclusively.
    ''' </summary>
    Friend Shared Sub LockCompanyForRead(ByVal connection As SqlConnection,
                                         ByVal transaction As SqlTransaction)
        SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
        RequireTransaction(connection, transaction)
        ' HOLDLOCK keeps the shared lock to the end of the transaction instead of releasing it
        ' after the read.
        Using command As New SqlCommand("SELECT LegacyCompat,ProfileVersion FROM dbo.TblSecurityDataScope" &
                                        " WITH(HOLDLOCK) WHERE PrincipalType=1 AND PrincipalID=0 AND ResourceKey=@key" &
                                        " AND ProfileReady=0 AND ScopeMode=1", connection, transaction)
            command.Parameters.Add("@key", SqlDbType.NVarChar, 180).Value = SilaPermissionPriorPolicy.StorageKey("CG", "", "")
            Using reader = command.ExecuteReader()
                If Not reader.Read() Then Throw Invalid("GENERATION_MISSING")
                SilaPermissionPriorPolicy.Parse(SilaPermissionPriorPolicy.StorageKey("CG", "", ""),
                                                reader.GetString(0), 1, 0L, reader.GetInt32(1))
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Bumps the company generation by one revision under the write lock.
    ''' </summary>
    Friend Shared Sub AdvanceGeneration(ByVal connection As SqlConnection,
                                        ByVal transaction As SqlTransaction)
        Dim current = LockCompanyForWrite(connection, transaction)
        ' Stops at Int32.MaxValue, because adding one would overflow.
        If current.Revision = Integer.MaxValue Then Throw Invalid("GENERATION_EXHAUSTED")
        ' Keeps the "c" field and passes the old revision as the expected value; for example,
        ' revision 41 is written as 42 with 41 as the expected revision.
        WriteCurrentRecord(connection, transaction, 1, 0L, SilaPermissionPriorPolicy.CreateRecord(
            "CG", 1, 0L, current.Revision + 1, Fields("c", current.Fields("c"))), current.Revision)
    End Sub
End Class
