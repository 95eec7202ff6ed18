' Validates and commits per-resource action-contract reviews for a role group, and supplies the
' identity, schema and edit-stamp checks they rely on, all inside a caller-supplied SQL
' transaction. Metadata records are read from SeededTable and indexed under a "type:id:" prefix
' followed by a storage key, so IndexPrefix, RequireRecord and every lookup here must build keys
' the same way. ValidateActionContractReviewIntents checks a whole batch without writing.
' CommitActionContractReview then writes one intent at a time: it expects the profile row to
' already hold the next version, locks that row, and repeats the revision checks before storing
' the next contract revision. The edit stamps carry company and role instances plus the source
' binding, so stale edits can be detected.
Option Strict On
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Globalization
Imports System.Text

Partial Friend NotInheritable Class SilaPermissionPriorPolicyStore

    ''' <summary>
    ''' Checks a batch of review intents against stored profile and contract state without writing,
    ''' returning accepted intents keyed case-insensitively by resource. Each intent must name a
    ''' distinct resource from reviewedResources. A resource missing from expectedProfiles counts as
    ''' profile 0, which then also requires either no profile row or one at version 0. Any failure
    ''' throws, so no partial result is returned.
    ''' </summary>
    Friend Shared Function ValidateActionContractReviewIntents(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long, reviewedResources As IEnumerable(Of String), expectedProfiles As IDictionary(Of String, Integer), expected As SilaPermissionRoleEditStamp, intents As IEnumerable(Of VelratoActionContractReviewIntent)) As Dictionary(Of String, VelratoActionContractReviewIntent)
        RequireTransaction(connection, transaction)
        If expected Is Nothing Then Throw Invalid("ACTION_CONTRACT_EDIT_STAMP")
        Dim reviewed As New HashSet(Of String)(If(reviewedResources, Enumerable.Empty(Of String)()), StringComparer.OrdinalIgnoreCase)
        Dim accepted As New Dictionary(Of String, VelratoActionContractReviewIntent)(StringComparer.OrdinalIgnoreCase)
        ' The table is read twice: once indexed as metadata records for the contract and ceiling
        ' lookups, and once as raw rows for the profile columns.
        Dim indexed = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        Dim seeded = ReadTable(connection, transaction, SeededTable)
        ' Role instance in "N" form, the same form used when keys are built in
        ' CommitActionContractReview and ReadRoleEditStamp.
        Dim instance = expected.RoleInstance.ToString("N")
        ' ToArray snapshots the intents so the sequence is enumerated once; a null sequence means
        ' no intents.
        For Each intent In If(intents, Enumerable.Empty(Of VelratoActionContractReviewIntent)()).ToArray()
            If intent Is Nothing Then Throw Invalid("ACTION_CONTRACT_REVIEW_REQUIRED")
            Dim resource As String = intent.ResourceKey
            ' The accepted check rejects a second intent for the same resource, including one that
            ' differs only in case.
            If Not reviewed.Contains(resource) OrElse accepted.ContainsKey(resource) Then Throw Invalid("ACTION_CONTRACT_REVIEW_SET")
            Dim definitions = SilaPermissionCatalog.ResourceDefinitions(resource)
            If definitions.Count = 0 Then Throw Invalid("UNMANAGED_RESOURCE")
            Dim expectedProfile As Integer
            If expectedProfiles Is Nothing OrElse Not expectedProfiles.TryGetValue(resource, expectedProfile) Then expectedProfile = 0
            ' Example: expectedProfiles maps the resource to 3, so the intent must carry
            ' ExpectedProfileVersion 3 and the profile row checked below must hold ProfileVersion
            ' 3.
            If expectedProfile <> intent.ExpectedProfileVersion Then Throw Invalid("STALE_ACTION_CONTRACT_PROFILE")
            ' The profile row is this group's data-scope row for the resource, the same row that
            ' CommitActionContractReview locks and reads.
            Dim profileRow = seeded.AsEnumerable().SingleOrDefault(Function(row) Convert.ToInt32(row("PrincipalType"), CultureInfo.InvariantCulture) = 1 AndAlso Convert.ToInt64(row("PrincipalID"), CultureInfo.InvariantCulture) = groupNo AndAlso String.Equals(Convert.ToString(row("ResourceKey"), CultureInfo.InvariantCulture), resource, StringComparison.OrdinalIgnoreCase))
            ' A missing profile row counts as version 0.
            If If(profileRow Is Nothing, 0, Convert.ToInt32(profileRow("ProfileVersion"), CultureInfo.InvariantCulture)) <> expectedProfile Then Throw Invalid("STALE_ACTION_CONTRACT_PROFILE")
            Dim existing As SilaPermissionPriorMetadata = Nothing
            ' A missing contract record leaves existing as Nothing, which the next check treats as
            ' revision 0, so a first review must expect revision 0.
            indexed.TryGetValue(IndexPrefix(1, groupNo) & SilaPermissionPriorPolicy.StorageKey("AC", resource, instance), existing)
            If If(existing Is Nothing, 0, existing.Revision) <> intent.ExpectedContractRevision Then Throw Invalid("STALE_ACTION_CONTRACT_REVISION")
            ' Equal semantic versions pass; only a stored "sem" greater than the intent's counts
            ' as a downgrade.
            If existing IsNot Nothing AndAlso Integer.Parse(existing.Fields("sem"), CultureInfo.InvariantCulture) > intent.SemanticVersion Then Throw Invalid("ACTION_CONTRACT_DOWNGRADE")
            ' Ceiling records are required only once the profile is marked ready; before that,
            ' allowed keys are accepted without them.
            If profileRow IsNot Nothing AndAlso Convert.ToBoolean(profileRow("ProfileReady"), CultureInfo.InvariantCulture) Then
                ' Only definitions whose capacity basis key appears in AllowedKeys need a ceiling,
                ' and each needs an "RF" record stored under the lower-cased basis key for this
                ' role instance.
                For Each definition In definitions.Where(Function(item) intent.AllowedKeys.Contains(SilaPermissionCatalog.CapacityBasisKey(item)))
                    Dim readKey = IndexPrefix(1, groupNo) & SilaPermissionPriorPolicy.StorageKey("RF", SilaPermissionCatalog.CapacityBasisKey(definition).ToLowerInvariant(), instance)
                    If Not indexed.ContainsKey(readKey) Then Throw Invalid("ACTION_CONTRACT_CEILING_UPGRADE_REQUIRED")
                Next
            End If
            accepted.Add(resource, intent)
        Next
        ' Runs only after every intent has passed, with the reviewed resources that received no
        ' intent.
        GuardUnqualifiedActionContractWrite(connection, transaction, groupNo, reviewed.Except(accepted.Keys, StringComparer.OrdinalIgnoreCase), expected)
        Return accepted
    End Function

    ''' <summary>
    ''' Writes one accepted intent's contract after its profile row has moved to
    ''' committedProfileVersion, which must be exactly one above the version the intent was
    ''' validated against. Example: an intent validated at profile 3 commits with 4. The row must
    ''' then read ProfileReady true and ProfileVersion 4, and any stored contract must record
    ''' profile "3".
    ''' </summary>
    Friend Shared Sub CommitActionContractReview(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long, intent As VelratoActionContractReviewIntent, committedProfileVersion As Integer, expected As SilaPermissionRoleEditStamp)
        RequireTransaction(connection, transaction)
        ' A non-positive committed version is rejected before the row is read.
        If intent Is Nothing OrElse expected Is Nothing OrElse committedProfileVersion <= 0 OrElse committedProfileVersion <> intent.ExpectedProfileVersion + 1L Then Throw Invalid("ACTION_CONTRACT_PROFILE")
        ' UPDLOCK with HOLDLOCK keeps an update lock on this row, or on its key range when the row
        ' is absent, until the transaction ends. Another transaction therefore cannot change or
        ' insert this profile row between this check and the contract write.
        Using read = New SqlCommand("SELECT ProfileReady,ProfileVersion FROM dbo.TblSecurityDataScope WITH(UPDLOCK,HOLDLOCK) WHERE PrincipalType=1 AND PrincipalID=@group AND ResourceKey=@resource", connection, transaction)
            read.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
            read.Parameters.Add("@resource", SqlDbType.NVarChar, 180).Value = intent.ResourceKey
            Using reader = read.ExecuteReader()
                ' Fails when the row is missing, not ready, or not yet at the committed version.
                If Not reader.Read() OrElse Not reader.GetBoolean(0) OrElse reader.GetInt32(1) <> committedProfileVersion Then Throw Invalid("ACTION_CONTRACT_PROFILE")
            End Using
        End Using
        Dim instance = expected.RoleInstance.ToString("N")
        ' Metadata is read again under the lock rather than reused from the validation pass, so
        ' the checks below see current state.
        Dim indexed = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        Dim existing As SilaPermissionPriorMetadata = Nothing
        indexed.TryGetValue(IndexPrefix(1, groupNo) & SilaPermissionPriorPolicy.StorageKey("AC", intent.ResourceKey, instance), existing)
        ' These repeat the validation checks because the stored contract may have changed since
        ' ValidateActionContractReviewIntents ran.
        If If(existing Is Nothing, 0, existing.Revision) <> intent.ExpectedContractRevision Then Throw Invalid("STALE_ACTION_CONTRACT_REVISION")
        If existing IsNot Nothing AndAlso Integer.Parse(existing.Fields("sem"), CultureInfo.InvariantCulture) > intent.SemanticVersion Then Throw Invalid("ACTION_CONTRACT_DOWNGRADE")
        ' A stored contract must have been written at the profile version the intent expected,
        ' which keeps the contract and the profile advancing together.
        If existing IsNot Nothing AndAlso existing.Fields("profile") <> intent.ExpectedProfileVersion.ToString(CultureInfo.InvariantCulture) Then Throw Invalid("STALE_ACTION_CONTRACT_PROFILE")
        ' The new record takes revision ExpectedContractRevision+1, so a first contract goes from
        ' 0 to 1. It stores the role and company instances, the resource, the semantic version and
        ' the committed profile, and the revision that was checked is passed to WriteCurrentRecord
        ' as well.
        WriteCurrentRecord(connection, transaction, 1, groupNo, SilaPermissionPriorPolicy.CreateRecord("AC", 1, groupNo, intent.ExpectedContractRevision + 1, Fields("r", instance, "c", expected.CompanyInstance.ToString("N"), "key", intent.ResourceKey, "sem", intent.SemanticVersion.ToString(CultureInfo.InvariantCulture), "profile", committedProfileVersion.ToString(CultureInfo.InvariantCulture))), intent.ExpectedContractRevision)
    End Sub

#Region "Principal instance projection"
    ''' <summary>
    ''' Looks up a record by principal and storage key, and throws METADATA_MISSING when it is
    ''' absent.
    ''' </summary>
    Private Shared Function RequireRecord(records As IDictionary(Of String, SilaPermissionPriorMetadata), principalType As Integer, principalID As Long, storageKey As String) As SilaPermissionPriorMetadata
        Dim value As SilaPermissionPriorMetadata = Nothing
        If Not records.TryGetValue(IndexPrefix(principalType, principalID) & storageKey, value) Then
            Dim missing = Invalid("METADATA_MISSING")
            Dim parts = storageKey.Split("/"c)
            ' When the storage key has at least three "/"-separated parts, the third, upper-cased,
            ' is attached to the exception's Data so callers can tell which record kind was
            ' missing.
            If parts.Length >= 3 Then missing.Data("SilaMissingMetadataKind") = parts(2).ToUpperInvariant()
            Throw missing
        End If
        Return value
    End Function

    ''' <summary>
    ''' Checks a group role instance's replacement state: its "LH" head record and the current
    ''' active "RA" records whose "r" field is the instance. With no head there must be no such
    ''' records, and Nothing is returned. Otherwise the head is returned only after the count and
    ''' revision checks pass.
    ''' </summary>
    Private Shared Function ValidateReplacement(records As IDictionary(Of String, SilaPermissionPriorMetadata), groupNo As Long, instance As String) As SilaPermissionPriorMetadata
        Dim head As SilaPermissionPriorMetadata = Nothing
        records.TryGetValue(IndexPrefix(1, groupNo) & SilaPermissionPriorPolicy.StorageKey("LH", String.Empty, instance), head)
        Dim actions = records.Values.Where(Function(item) item.IsCurrent AndAlso item.PrincipalType = 1 AndAlso item.PrincipalID = groupNo AndAlso item.Kind = "RA" AndAlso item.State = SilaPermissionPriorPolicy.ActiveState AndAlso item.Fields("r") = instance).ToList()
        If head Is Nothing Then
            If actions.Count <> 0 Then Throw Invalid("ORPHAN_REPLACEMENT_AUTHORITY")
            Return Nothing
        End If
        ' A head also requires the role's "RH" record; RequireRecord throws if it is missing.
        Dim roleHead = RequireRecord(records, 1, groupNo, SilaPermissionPriorPolicy.StorageKey("RH", String.Empty, instance))
        Dim expectedKeys = Integer.Parse(head.Fields("keys"), CultureInfo.InvariantCulture)
        ' Example: head keys 3 and RH keys 2 with three active records passes. Head keys 2 against
        ' RH keys 3 fails as incomplete, and so does any record carrying "cmp" or "page".
        If actions.Count <> expectedKeys OrElse expectedKeys < Integer.Parse(roleHead.Fields("keys"), CultureInfo.InvariantCulture) OrElse actions.Any(Function(item) item.Fields.ContainsKey("cmp") OrElse item.Fields.ContainsKey("page")) Then Throw Invalid("REPLACEMENT_INCOMPLETE")
        ' Each record is resolved again through its own "RA" storage key. Its "head" field must
        ' equal the head's revision as an invariant string, which ties every record to this head.
        For Each action In records.Values.Where(Function(item) item.IsCurrent AndAlso item.PrincipalType = 1 AndAlso item.PrincipalID = groupNo AndAlso item.Kind = "RA" AndAlso item.State = SilaPermissionPriorPolicy.ActiveState AndAlso item.Fields("r") = instance)
            If RequireRecord(records, 1, groupNo, SilaPermissionPriorPolicy.StorageKey("RA", action.Fields("key"), instance)).Fields("head") <> head.Revision.ToString(CultureInfo.InvariantCulture) Then Throw Invalid("REPLACEMENT_REVISION")
        Next
        Return head
    End Function

    ''' <summary>
    ''' Example: type 1 and id 42 give "1:42:". Invariant formatting keeps keys identical under any
    ''' culture, and the trailing colon separates the id from the storage key.
    ''' </summary>
    Private Shared Function IndexPrefix(principalType As Integer, principalID As Long) As String
        Return principalType.ToString(CultureInfo.InvariantCulture) & ":" & principalID.ToString(CultureInfo.InvariantCulture) & ":"
    End Function

    ''' <summary>
    ''' Maps positive principal numbers to their instance GUIDs, throwing on missing columns, bad
    ''' instance values or repeated numbers.
    ''' </summary>
    Private Shared Function NativeIdentities(rows As DataTable, numberColumn As String) As Dictionary(Of Long, Guid)
        If Not HasColumns(rows, numberColumn, "PermissionInstanceID") Then Throw Invalid("INSTANCE_SCHEMA")
        Dim result As New Dictionary(Of Long, Guid)()
        Dim used As New HashSet(Of Guid)()
        For Each row As DataRow In rows.Rows
            Dim value As Object = row("PermissionInstanceID")
            ' Every row, including one with a non-positive number, must hold a non-null Guid-typed
            ' instance value.
            If IsDBNull(value) OrElse Not TypeOf value Is Guid Then Throw Invalid("INSTANCE")
            Dim instance = DirectCast(value, Guid)
            ' Instance values must be unique across the whole table, not only among the rows that
            ' get mapped.
            If instance = Guid.Empty OrElse Not used.Add(instance) Then Throw Invalid("INSTANCE")
            Dim number = Convert.ToInt64(row(numberColumn), CultureInfo.InvariantCulture)
            ' Rows with zero or negative numbers are validated but left out of the map.
            If number > 0 Then
                If result.ContainsKey(number) Then Throw Invalid("DUPLICATE_PRINCIPAL")
                result.Add(number, instance)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Hashes a table into an order-independent SHA-256 hex string. Each row is encoded over
    ''' columns sorted by ordinal name, writing each column's name, type name, a presence flag and
    ''' its value, then Base64-encoded. Rows are sorted, joined with newlines and hashed, so row
    ''' order does not matter but duplicate rows and column types do. A null table hashes an empty
    ''' string.
    ''' </summary>
    Private Shared Function FingerprintRows(table As DataTable) As String
        Dim rows As New List(Of String)()
        If table IsNot Nothing Then
            Dim columns = table.Columns.Cast(Of DataColumn)().OrderBy(Function(column) column.ColumnName, StringComparer.Ordinal).ToArray()
            For Each row As DataRow In table.Rows
                Using canonical = New MemoryStream()
                    ' BinaryWriter length-prefixes every string, so adjacent names and values
                    ' cannot run together.
                    Using writer = New BinaryWriter(canonical, Encoding.UTF8, True)
                        For Each column In columns
                            writer.Write(column.ColumnName)
                            writer.Write(column.DataType.FullName)
                            Dim value = row(column)
                            Dim present = Not IsDBNull(value)
                            writer.Write(present)
                            If present Then
                                ' Byte arrays get an explicit length prefix, dates use ToBinary so
                                ' their Kind is kept, and Guids use "N" form; all other values
                                ' fall back to invariant text.
                                If TypeOf value Is Byte() Then
                                    Dim bytes = DirectCast(value, Byte())
                                    writer.Write(bytes.Length)
                                    writer.Write(bytes)
                                ElseIf TypeOf value Is Date Then
                                    writer.Write(DirectCast(value, Date).ToBinary())
                                ElseIf TypeOf value Is Guid Then
                                    writer.Write(DirectCast(value, Guid).ToString("N"))
                                Else
                                    writer.Write(Convert.ToString(value, CultureInfo.InvariantCulture))
                                End If
                            End If
                        Next
                        ' Flushing before ToArray puts any buffered bytes into the stream.
                        writer.Flush()
                        rows.Add(Convert.ToBase64String(canonical.ToArray()))
                    End Using
                End Using
            Next
        End If
        ' Base64 contains no newline characters, so sorted rows joined by newlines stay
        ' unambiguous.
        rows.Sort(StringComparer.Ordinal)
        Using sha = Security.Cryptography.SHA256.Create()
            ' Upper-case hex without dashes, 64 characters for the 32-byte hash.
            Return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(String.Join(Environment.NewLine, rows)))).Replace("-", String.Empty)
        End Using
    End Function

    ''' <summary>
    ''' Returns a SQL Server script that can be re-run because every step first checks catalog
    ''' state. It adds a non-null, NEWID-defaulted instance column to the role and user tables, with
    ''' WITH VALUES filling existing rows. It throws 50001 on a wrong column shape, duplicate values
    ''' or the all-zero GUID, then adds the unique index. LegacyCompat is added at nvarchar(1024),
    ''' widened from 512 bytes, or rejected at any other byte length. Dynamic EXEC defers compiling
    ''' statements that reference a column added in the same batch.
    ''' </summary>
    Friend Shared Function NativeSchemaSql() As String
        Return String.Join(Environment.NewLine, {
            "-- [PermissionPriorPolicyV1] BEGIN",
            "-- Native identity/history metadata only. No permission grants or override Effects.",
            "IF OBJECT_ID(N'dbo.TblSecurity',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity',N'PermissionInstanceID') IS NULL",
            "    EXEC(N'ALTER TABLE dbo.TblSecurity ADD PermissionInstanceID uniqueidentifier NOT NULL CONSTRAINT DF_TblSecurity_PermissionInstanceID DEFAULT(NEWID()) WITH VALUES');",
            "IF OBJECT_ID(N'dbo.TblUser',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblUser',N'PermissionInstanceID') IS NULL",
            "    EXEC(N'ALTER TABLE dbo.TblUser ADD PermissionInstanceID uniqueidentifier NOT NULL CONSTRAINT DF_TblUser_PermissionInstanceID DEFAULT(NEWID()) WITH VALUES');",
            "IF OBJECT_ID(N'dbo.TblSecurity',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSecurity',N'PermissionInstanceID') IS NOT NULL",
            "BEGIN",
            "    IF EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblSecurity') AND name=N'PermissionInstanceID' AND (system_type_id<>36 OR is_nullable<>0))",
            "        THROW 50001, 'PERMISSION_PRIOR_ROLE_INSTANCE_SHAPE', 1;",
            "    EXEC(N'IF EXISTS(SELECT PermissionInstanceID FROM dbo.TblSecurity GROUP BY PermissionInstanceID HAVING COUNT_BIG(*)>1) OR EXISTS(SELECT 1 FROM dbo.TblSecurity WHERE PermissionInstanceID=''00000000-0000-0000-0000-000000000000'') THROW 50001, ''PERMISSION_PRIOR_ROLE_INSTANCE_INVALID'', 1;');",
            "    IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblSecurity') AND name=N'UX_TblSecurity_PermissionInstanceID')",
            "        EXEC(N'CREATE UNIQUE INDEX UX_TblSecurity_PermissionInstanceID ON dbo.TblSecurity(PermissionInstanceID)');",
            "END;",
            "IF OBJECT_ID(N'dbo.TblUser',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblUser',N'PermissionInstanceID') IS NOT NULL",
            "BEGIN",
            "    IF EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblUser') AND name=N'PermissionInstanceID' AND (system_type_id<>36 OR is_nullable<>0))",
            "        THROW 50001, 'PERMISSION_PRIOR_USER_INSTANCE_SHAPE', 1;",
            "    EXEC(N'IF EXISTS(SELECT PermissionInstanceID FROM dbo.TblUser GROUP BY PermissionInstanceID HAVING COUNT_BIG(*)>1) OR EXISTS(SELECT 1 FROM dbo.TblUser WHERE PermissionInstanceID=''00000000-0000-0000-0000-000000000000'') THROW 50001, ''PERMISSION_PRIOR_USER_INSTANCE_INVALID'', 1;');",
            "    IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblUser') AND name=N'UX_TblUser_PermissionInstanceID')",
            "        EXEC(N'CREATE UNIQUE INDEX UX_TblUser_PermissionInstanceID ON dbo.TblUser(PermissionInstanceID)');",
            "END;",
            "IF OBJECT_ID(N'dbo.TblSecurityDataScope',N'U') IS NOT NULL",
            "BEGIN",
            "    IF COL_LENGTH(N'dbo.TblSecurityDataScope',N'LegacyCompat') IS NULL",
            "        EXEC(N'ALTER TABLE dbo.TblSecurityDataScope ADD LegacyCompat nvarchar(1024) NULL');",
            "    ELSE IF COL_LENGTH(N'dbo.TblSecurityDataScope',N'LegacyCompat')=512",
            "        EXEC(N'ALTER TABLE dbo.TblSecurityDataScope ALTER COLUMN LegacyCompat nvarchar(1024) NULL');",
            "    ELSE IF COL_LENGTH(N'dbo.TblSecurityDataScope',N'LegacyCompat')<>2048",
            "        THROW 50001, 'PERMISSION_PRIOR_PAYLOAD_SHAPE', 1;",
            "END;",
            "-- [PermissionPriorPolicyV1] END"})
    End Function

    ''' <summary>
    ''' Returns true only when a single catalog query confirms the whole shape. LegacyCompat must be
    ''' nullable at 2048 bytes, and ProfileReady and ProfileVersion must be non-null, though
    ''' NativeSchemaSql does not add these two. Both tables need a non-null instance column whose
    ''' default, stripped of parentheses and whitespace and lower-cased, reads "newid", so
    ''' "(newid())" matches. That column must be backed by an enabled, unfiltered unique index on it
    ''' alone.
    ''' </summary>
    Friend Shared Function NativeSchemaReady(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        Using command = New SqlCommand("SELECT CASE WHEN EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblSecurityDataScope') AND name=N'LegacyCompat' AND system_type_id=231 AND max_length=2048 AND is_nullable=1) AND EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblSecurityDataScope') AND name=N'ProfileReady' AND system_type_id=104 AND is_nullable=0) AND EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblSecurityDataScope') AND name=N'ProfileVersion' AND system_type_id=56 AND is_nullable=0) AND EXISTS(SELECT 1 FROM sys.columns c JOIN sys.default_constraints d ON d.object_id=c.default_object_id WHERE c.object_id=OBJECT_ID(N'dbo.TblSecurity') AND c.name=N'PermissionInstanceID' AND c.system_type_id=36 AND c.is_nullable=0 AND LOWER(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(d.definition,N'(',N''),N')',N''),N' ',N''),NCHAR(9),N''),NCHAR(10),N''),NCHAR(13),N''))=N'newid') AND EXISTS(SELECT 1 FROM sys.columns c JOIN sys.default_constraints d ON d.object_id=c.default_object_id WHERE c.object_id=OBJECT_ID(N'dbo.TblUser') AND c.name=N'PermissionInstanceID' AND c.system_type_id=36 AND c.is_nullable=0 AND LOWER(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(d.definition,N'(',N''),N')',N''),N' ',N''),NCHAR(9),N''),NCHAR(10),N''),NCHAR(13),N''))=N'newid') AND EXISTS(SELECT 1 FROM sys.indexes i JOIN sys.index_columns k ON k.object_id=i.object_id AND k.index_id=i.index_id JOIN sys.columns c ON c.object_id=k.object_id AND c.column_id=k.column_id WHERE i.object_id=OBJECT_ID(N'dbo.TblSecurity') AND i.name=N'UX_TblSecurity_PermissionInstanceID' AND i.is_unique=1 AND i.is_disabled=0 AND i.is_hypothetical=0 AND i.has_filter=0 AND k.key_ordinal=1 AND c.name=N'PermissionInstanceID' AND NOT EXISTS(SELECT 1 FROM sys.index_columns x WHERE x.object_id=i.object_id AND x.index_id=i.index_id AND x.key_ordinal>1)) AND EXISTS(SELECT 1 FROM sys.indexes i JOIN sys.index_columns k ON k.object_id=i.object_id AND k.index_id=i.index_id JOIN sys.columns c ON c.object_id=k.object_id AND c.column_id=k.column_id WHERE i.object_id=OBJECT_ID(N'dbo.TblUser') AND i.name=N'UX_TblUser_PermissionInstanceID' AND i.is_unique=1 AND i.is_disabled=0 AND i.is_hypothetical=0 AND i.has_filter=0 AND k.key_ordinal=1 AND c.name=N'PermissionInstanceID' AND NOT EXISTS(SELECT 1 FROM sys.index_columns x WHERE x.object_id=i.object_id AND x.index_id=i.index_id AND x.key_ordinal>1)) THEN 1 ELSE 0 END;", connection, transaction)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Builds a role edit stamp under the company read lock. It combines the company instance from
    ''' the "CO" record at principal id 0, the role instance from the group's row, the "LH" head
    ''' revision or 0, and the current source binding and mode signature.
    ''' </summary>
    Friend Shared Function ReadRoleEditStamp(connection As SqlConnection, transaction As SqlTransaction, groupNo As Long) As SilaPermissionRoleEditStamp
        RequireTransaction(connection, transaction)
        LockCompanyForRead(connection, transaction)
        Dim source = VerifyReadOnly(connection, transaction, groupNo)
        ' A non-empty message from VerifyReadOnly is thrown as the exception message.
        If source <> String.Empty Then Throw New InvalidOperationException(source)
        Dim indexed = IndexMetadata(ReadTable(connection, transaction, SeededTable))
        Dim company = Guid.ParseExact(RequireRecord(indexed, 1, 0, SilaPermissionPriorPolicy.StorageKey("CO", String.Empty, String.Empty)).Fields("c"), "N")
        Dim identities = NativeIdentities(ReadTable(connection, transaction, "TblSecurity"), "GroupNo")
        Dim roleType As Guid
        ' NativeIdentities leaves out non-positive group numbers, and they are rejected here as
        ' ROLE_NOT_FOUND before the lookup.
        If groupNo <= 0 OrElse Not identities.TryGetValue(groupNo, roleType) Then Throw Invalid("ROLE_NOT_FOUND")
        Dim head As SilaPermissionPriorMetadata = Nothing
        indexed.TryGetValue(IndexPrefix(1, groupNo) & SilaPermissionPriorPolicy.StorageKey("LH", String.Empty, roleType.ToString("N")), head)
        Return New SilaPermissionRoleEditStamp(company, roleType, groupNo, If(head Is Nothing, 0, head.Revision), ReadSourceBinding(connection, transaction), ReadModeSignature(connection, transaction), Nothing)
    End Function

    ''' <summary>
    ''' Performs the same company lookup as ReadRoleEditStamp without a role, pairing the company
    ''' instance with the current source binding.
    ''' </summary>
    Friend Shared Function ReadCompanyEditStamp(connection As SqlConnection, transaction As SqlTransaction) As SilaPermissionCompanyEditStamp
        RequireTransaction(connection, transaction)
        LockCompanyForRead(connection, transaction)
        Dim source = VerifyReadOnly(connection, transaction)
        If source <> String.Empty Then Throw New InvalidOperationException(source)
        Dim company = RequireRecord(IndexMetadata(ReadTable(connection, transaction, SeededTable)), 1, 0, SilaPermissionPriorPolicy.StorageKey("CO", String.Empty, String.Empty))
        Return New SilaPermissionCompanyEditStamp(Guid.ParseExact(company.Fields("c"), "N"), ReadSourceBinding(connection, transaction))
    End Function

    ''' <summary>
    ''' Takes the company write lock before reading the current stamp; ReadCompanyEditStamp then
    ''' requires the transaction itself. A changed company instance or source binding means the
    ''' caller's stamp is stale.
    ''' </summary>
    Friend Shared Sub AssertCompanyEditStamp(connection As SqlConnection, transaction As SqlTransaction, expected As SilaPermissionCompanyEditStamp)
        If expected Is Nothing Then Throw Invalid("EXPECTED_COMPANY_STAMP_REQUIRED")
        LockCompanyForWrite(connection, transaction)
        Dim current = ReadCompanyEditStamp(connection, transaction)
        If current.CompanyInstance <> expected.CompanyInstance OrElse current.SourceBinding <> expected.SourceBinding Then Throw Invalid("STALE_COMPANY_SOURCE")
    End Sub
#End Region
End Class
