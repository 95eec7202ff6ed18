' Writes and seeds per-role permission metadata rows in dbo.TblSecurityDataScope, always inside
' the caller's SQL transaction. InitializeRoleBirth deletes a user-free role's grant and scope
' rows, then bulk-copies one LC record per catalog permission and an RH head record, and returns
' an edit stamp at revision 0. CommitRoleReplacement validates such a stamp and writes one RA
' record per permission plus an LH head at the next revision. It then deletes rows that belong to
' other role instances and advances the generation. LegacyRoleIntent reads legacy grants as a key
' set, and CommitUserAssignments forwards to a shared core routine.
Imports System.Data.SqlClient

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore

    Friend Shared Sub CommitRoleReplacement(ByVal connection As SqlConnection,
                                            ByVal transaction As SqlTransaction,
                                            ByVal groupNo As Long,
                                            ByVal expected As SilaPermissionRoleEditStamp,
                                            Optional ByVal explicitCreationGrants As ISet(Of String) = Nothing)
        ' The stamp is checked before any read or write below, so a stale stamp fails without
        ' changing anything.
        Call AssertRoleEditStamp(connection, transaction, groupNo, expected)
        Dim birthOwner As Boolean = expected.IsCurrentBirthOwner(connection, transaction)
        If birthOwner Then
            ' A birth owner must supply an explicit grant set, and a single key unknown to the
            ' catalog rejects the whole call. An empty set passes and grants nothing.
            If explicitCreationGrants Is Nothing OrElse explicitCreationGrants.Any(Function(key) SilaPermissionCatalog.Find(key) Is Nothing) Then Throw Invalid("BIRTH_INTENT_REQUIRED")
        End If

        ' Single throws when no row, or more than one row, matches groupNo.
        Dim row As DataRow = ReadTable(connection, transaction, "TblSecurity").AsEnumerable().Single(
            Function(item) Convert.ToInt64(item("GroupNo"), Globalization.CultureInfo.InvariantCulture) = groupNo)
        ' Ordinal sorting fixes the order in which the per-permission records are written.
        Dim definitions As List(Of VelratoPermissionDefinition) = SilaPermissionCatalog.All.OrderBy(Function(item) item.PermissionKey, StringComparer.Ordinal).ToList()
        ' Rejecting Integer.MaxValue keeps the +1 below from overflowing.
        If expected.ReplacementRevision = Integer.MaxValue Then Throw Invalid("REVISION_EXHAUSTED")
        Dim nextHead As Integer = expected.ReplacementRevision + 1
        Dim roleInstance As String = expected.RoleInstance.ToString("N")
        Dim companyInstance As String = expected.CompanyInstance.ToString("N")
        Dim metadata As Dictionary(Of String, SilaPermissionPriorMetadata) =
            IndexMetadata(ReadTable(connection, transaction, SeededTable))

        For Each definition As VelratoPermissionDefinition In definitions
            Dim permissionKey As String = definition.PermissionKey.ToLowerInvariant()
            Dim predecessor As SilaPermissionPriorMetadata = Nothing
            ' Records are indexed by principal prefix plus storage key, built from the lower-cased
            ' permission key and this role instance. A miss leaves predecessor as Nothing.
            metadata.TryGetValue(IndexPrefix(1, groupNo) &
                SilaPermissionPriorPolicy.StorageKey("RA", permissionKey, roleInstance), predecessor)
            Dim record As SilaPermissionPriorMetadata =
                SilaPermissionPriorPolicy.CreateRecord(
                    "RA", 1, groupNo, If(predecessor Is Nothing, 1, predecessor.Revision + 1),
                    Fields("r", roleInstance, "c", companyInstance, "key", permissionKey,
                           "head", nextHead.ToString(System.Globalization.CultureInfo.InvariantCulture),
                           "d0", Bit(If(birthOwner, explicitCreationGrants.Contains(definition.PermissionKey), SilaPermissionV2SchemaService.LegacyAllowed(row, definition, False))),
                           "d1", Bit(If(birthOwner, explicitCreationGrants.Contains(definition.PermissionKey), SilaPermissionV2SchemaService.LegacyAllowed(row, definition, True)))))
            ' The last argument is the revision the stored record must still have: 0 when none
            ' exists. A predecessor at revision 3 yields a new record at 4, written expecting 3.
            WriteCurrentRecord(connection, transaction, 1, groupNo, record,
                               If(predecessor Is Nothing, 0, predecessor.Revision))
        Next

        ' The LH head moves from the stamp's revision to nextHead; a stamp at 5 writes a head at
        ' 6, expecting 5. "keys" records how many permission records were written.
        WriteCurrentRecord(connection, transaction, 1, groupNo,
                           SilaPermissionPriorPolicy.CreateRecord("LH", 1, groupNo, nextHead,
                                                                  Fields("r", roleInstance, "c", companyInstance,
                                                                         "keys", definitions.Count.ToString(
                                                                             System.Globalization.CultureInfo.InvariantCulture),
                                                                         "all", Bit(SilaPermissionV2SchemaService.ReadLegacyBoolean(
                                                                                    row, "ShowAllDocument", True)))),
                                                                            expected.ReplacementRevision)
        ' The birth intent is consumed only after every record and the head have been written.
        If birthOwner Then expected.ConsumeBirthIntent()
        ' Any record for this group whose "g" field names a different role instance is stale, and
        ' its RK row is removed.
        For Each old As SilaPermissionPriorMetadata In metadata.Values.Where(
            Function(item)
                Return item.PrincipalType = 1 AndAlso item.Fields.ContainsKey("g") AndAlso
                       item.PrincipalID = groupNo AndAlso item.Fields("g") <> roleInstance
            End Function)
            Using command As New SqlCommand(
                "DELETE dbo.TblSecurityDataScope WHERE PrincipalType=1 AND PrincipalID=@group AND ResourceKey=@key",
                 connection, transaction)
                command.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
                command.Parameters.Add("@key", SqlDbType.NVarChar, 180).Value =
                    SilaPermissionPriorPolicy.StorageKey("RK", old.Fields("key"), old.Fields("g"))
                command.ExecuteNonQuery()
            End Using
        Next
        ' The generation advances only after all writes and deletes have completed.
        AdvanceGeneration(connection, transaction)
    End Sub

    Friend Shared Function InitializeRoleBirth(ByVal connection As SqlConnection,
                                               ByVal transaction As SqlTransaction,
                                               ByVal groupNo As Long) As SilaPermissionRoleEditStamp
        LockCompanyForWrite(connection, transaction)
        ' Non-positive group numbers are rejected without reading any table.
        If groupNo <= 0 Then Throw Invalid("ROLE_NOT_FOUND")
        Dim roleTable As DataTable = ReadTable(connection, transaction, "TblSecurity")
        Dim roleInstance As Guid = Nothing
        If Not NativeIdentities(roleTable, "GroupNo").TryGetValue(groupNo, roleInstance) Then
            Throw Invalid("ROLE_NOT_FOUND")
        End If
        Dim metadata As Dictionary(Of String, SilaPermissionPriorMetadata) =
            IndexMetadata(ReadTable(connection, transaction, SeededTable))
        Dim companyRecord As SilaPermissionPriorMetadata = RequireRecord(
            metadata, 1, 0, SilaPermissionPriorPolicy.StorageKey("CO", "", ""))
        ' An existing RH head for this role instance means birth already ran, so it is not
        ' repeated.
        If metadata.ContainsKey(IndexPrefix(1, groupNo) &
            SilaPermissionPriorPolicy.StorageKey("RH", String.Empty, roleInstance.ToString("N"))) Then
            Throw Invalid("ROLE_ALREADY_INITIALIZED")
        End If

        ' The batch throws if any user still belongs to the group, holding locks on the rows it
        ' checks. Otherwise it deletes role links, permissions and data scopes. The LIKE pattern
        ' uses [_] so underscores match literally and the metadata rows survive. TblGroupAndSheet
        ' is cleared only when that table exists.
        Using deleteCommand As New SqlCommand(
            "IF EXISTS(SELECT 1 FROM dbo.TblUser WITH(UPDLOCK,HOLDLOCK) WHERE GroupNo=@group) " &
            "THROW 50001,'PERMISSION_PRIOR_REUSED_ROLE_HAS_USERS',1; " &
            "DELETE dbo.TblUserSecurityRole WHERE GroupNo=@group; " &
            "DELETE dbo.TblSecurityPermission WHERE GroupNo=@group; " &
            "DELETE dbo.TblSecurityDataScope WHERE PrincipalType=1 AND PrincipalID=@group " &
            "AND LOWER(ResourceKey) NOT LIKE N'[_][_]sila[_]perm[_]meta/%'; " &
            "IF OBJECT_ID(N'dbo.TblGroupAndSheet',N'U') IS NOT NULL DELETE dbo.TblGroupAndSheet WHERE GroupNo=@group;",
             connection, transaction)
            deleteCommand.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
            deleteCommand.ExecuteNonQuery()
        End Using
        Dim roleRow As DataRow = roleTable.AsEnumerable().Single(
            Function(item) Convert.ToInt64(item("GroupNo"), Globalization.CultureInfo.InvariantCulture) = groupNo)
        Dim definitions As List(Of VelratoPermissionDefinition) = SilaPermissionCatalog.All.ToList()
        ' Records are collected in an in-memory table and sent in one bulk copy, not inserted row
        ' by row.
        Dim metadataTable As DataTable = NewMetadataBuffer()
        Dim capture As New SilaPermissionPriorCapture() With {.MetadataBuffer = metadataTable}
        For Each definition As VelratoPermissionDefinition In definitions
            ' Each LC record starts at revision 1 and takes its d0 and d1 bits from the legacy
            ' role row.
            InsertInitial(capture, 1, groupNo,
                SilaPermissionPriorPolicy.CreateRecord("LC", 1, groupNo, 1,
                    Fields("r", roleInstance.ToString("N"), "c", companyRecord.Fields("c"),
                           "key", definition.PermissionKey.ToLowerInvariant(),
                           "d0", Bit(SilaPermissionV2SchemaService.LegacyAllowed(roleRow, definition, False)),
                           "d1", Bit(SilaPermissionV2SchemaService.LegacyAllowed(roleRow, definition, True)))))
        Next
        ' The RH head starts at revision 1 with counters "pc" and "ps" at 0 and carries the
        ' company's "old" value.
        InsertInitial(capture, 1, groupNo,
            SilaPermissionPriorPolicy.CreateRecord("RH", 1, groupNo, 1,
                Fields("r", roleInstance.ToString("N"), "c", companyRecord.Fields("c"),
                       "old", companyRecord.Fields("old"), "pc", "0", "ps", "0",
                       "all", Bit(SilaPermissionV2SchemaService.ReadLegacyBoolean(roleRow, "ShowAllDocument", True)),
                       "keys", definitions.Count.ToString(System.Globalization.CultureInfo.InvariantCulture))))
        ' The bulk copy runs in the caller's transaction, checks constraints and fires triggers.
        ' Its columns are mapped by name from the buffer table.
        Using bulk As New SqlBulkCopy(connection,
                                      SqlBulkCopyOptions.CheckConstraints Or SqlBulkCopyOptions.FireTriggers,
                                      transaction)
            bulk.DestinationTableName = "dbo.TblSecurityDataScope"
            bulk.BulkCopyTimeout = 120
            For Each column As DataColumn In metadataTable.Columns
                bulk.ColumnMappings.Add(column.ColumnName, column.ColumnName)
            Next
            bulk.WriteToServer(metadataTable)
        End Using
        ' The stamp starts at replacement revision 0. The company id is parsed from the CO
        ' record's "c" field in the 32-digit "N" format.
        Return New SilaPermissionRoleEditStamp(Guid.ParseExact(companyRecord.Fields("c"), "N"), roleInstance, groupNo,
                                               0, ReadSourceBinding(connection, transaction),
                                               ReadModeSignature(connection, transaction), transaction)
    End Function

    Friend Shared Function LegacyRoleIntent(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal groupNo As Long) As HashSet(Of String)
        ' A transaction is required before anything is read.
        Call RequireTransaction(connection, transaction)
        Dim row As DataRow = ReadTable(connection, transaction, "TblSecurity").AsEnumerable().Single(
            Function(item) Convert.ToInt64(item("GroupNo"), Globalization.CultureInfo.InvariantCulture) = groupNo)
        ' A key is included when either legacy mode allows it. The set compares keys without
        ' regard to case.
        Return New HashSet(Of String)(SilaPermissionCatalog.All.Where(
            Function(definition) SilaPermissionV2SchemaService.LegacyAllowed(
                row, definition, True) OrElse SilaPermissionV2SchemaService.LegacyAllowed(row, definition, False)).Select(Function(definition) definition.PermissionKey), StringComparer.OrdinalIgnoreCase)
    End Function

    Friend Shared Sub CommitUserAssignments(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
                                             ByVal expected As SilaPermissionUserEditStamp,
                                             ByVal roleNumbers As IEnumerable(Of Long),
                                             ByVal requestedEffects As IDictionary(Of String, SilaPermissionEffect),
                                             ByVal reviewedKeys As IEnumerable(Of String), ByVal actorUserNo As Long)
        ' The final argument of the core routine is passed as Nothing.
        CommitUserAssignmentsCore(connection, transaction, expected, roleNumbers, requestedEffects, reviewedKeys, actorUserNo, Nothing)
    End Sub

End Class
