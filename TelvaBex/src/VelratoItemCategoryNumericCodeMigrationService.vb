' Converts item-category codes in a SQL Server inventory schema into canonical positive integers
' stored as text. It then enforces that rule with a named, trusted check constraint and records a
' migration marker row. MigrateWithinTransaction drives the run inside a caller-owned transaction:
' it takes an application lock, skips when HasFinalState already holds, checks the prerequisite V2
' schema, and snapshots every category identity and assignment. It renumbers codes only when the
' current data breaks the rule, then re-validates everything before writing the marker. All
' helpers share one connection and transaction, and nothing here commits or rolls back, so after
' any thrown InvalidOperationException the caller must roll back.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Public NotInheritable Class VelratoItemCategoryNumericCodeMigrationService
    ''' <summary>
    ''' Key of the marker row written to TblSchemaMigration; HasFinalState needs exactly one such
    ''' row, and WriteMarkerIfMissing refuses to add another when one or more already exist.
    ''' </summary>
    Public Const MigrationKey As String = "InventoryItemCategoryNumericCodesV3"
    ''' <summary>
    ''' Name owned by this migration; DropNamedConstraintForRepair drops an object with this name
    ''' only when it is a check constraint on dbo.TblItemCategory, and throws if the name belongs to
    ''' anything else.
    ''' </summary>
    Public Const CheckConstraintName As String = "CK_TblItemCategory_CategoryCodeCanonicalPositiveBigInt"
    ''' <summary>
    ''' Resource string passed to sp_getapplock so concurrent runs of this migration serialize
    ''' against each other; it takes no lock on any table.
    ''' </summary>
    Private Const MigrationLockResource As String = "TelvaBex:InventoryItemCategoryNumericCodesV3"
    ''' <summary>
    ''' Binary collation used so code comparisons and prefix matches are exact code-point matches,
    ''' independent of the column's own collation.
    ''' </summary>
    Private Const BinaryCollation As String = "Latin1_General_100_BIN2"
    ''' <summary>
    ''' Check predicate: the code must cast to bigint, be greater than zero, and equal its own
    ''' bigint rendering, so '42' passes while '042', '0' and '4a' fail.
    ''' ExactTrustedConstraintExists compares the stored definition with this text after
    ''' NormalizeConstraintDefinition, so edits here must stay equal under that normalization.
    ''' </summary>
    Private Const ExpectedConstraintExpression As String =
        "TRY_CAST(CategoryCode AS bigint) IS NOT NULL AND TRY_CAST(CategoryCode AS bigint)>0 AND " &
        "CategoryCode COLLATE Latin1_General_100_BIN2=CONVERT(nvarchar(30),TRY_CAST(CategoryCode AS bigint)) COLLATE Latin1_General_100_BIN2"

    ''' <summary>
    ''' Private constructor: the type exposes only shared members and is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Read-only check for use without a transaction; it passes Nothing as the transaction, which
    ''' SqlClient accepts only while no local transaction is pending on the connection.
    ''' </summary>
    Public Shared Function IsMigrationRequired(connection As SqlConnection) As Boolean
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("The supplied SQL connection must be open.")
        Return Not HasFinalState(connection, Nothing)
    End Function

    ''' <summary>
    ''' Same check for callers already inside a transaction; ValidateContext requires that the
    ''' transaction was created on this very connection.
    ''' </summary>
    Public Shared Function IsMigrationRequired(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        ValidateContext(connection, transaction)
        Return Not HasFinalState(connection, transaction)
    End Function

    ''' <summary>
    ''' Runs the migration in the caller's transaction. It returns Skipped with the current category
    ''' count when the final state already holds, or Migrated with the snapshot's category count.
    ''' applicationVersion and appliedUser go only into the marker row. Every failed check throws an
    ''' InvalidOperationException whose message is a stable code, and earlier writes stay pending in
    ''' the open transaction.
    ''' </summary>
    Public Shared Function MigrateWithinTransaction(connection As SqlConnection, transaction As SqlTransaction, applicationVersion As String, appliedUser As Long) As VelratoItemMasterMigrationResult
        ValidateContext(connection, transaction)
        ' The lock comes first so the HasFinalState read and every later write happen while no
        ' other run of this migration can interleave.
        AcquireLock(connection, transaction)
        If HasFinalState(connection, transaction) Then
            Return New VelratoItemMasterMigrationResult With {.Status = SilaItemMasterMigrationStatus.Skipped, .SkippedCount = ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemCategory"), .Message = "ITEM_CATEGORY_NUMERIC_CODE_MIGRATION_ALREADY_APPLIED"}
        End If

        ' Prerequisites are checked only on the path that may write; the skip path relies on
        ' HasFinalState's own checks.
        RequireV2FinalSchema(connection, transaction)
        ' The snapshot is taken before any code changes so later comparisons can prove that only
        ' CategoryCode values moved.
        Dim snapshot = CaptureSnapshot(connection, transaction)
        ' Renumbering runs only when some code is non-canonical or duplicated, or when the
        ' protected row does not hold '1'. Data that already satisfies both keeps its codes, and
        ' only the constraint and marker are added.
        If Not (CodesAreCanonicalAndUnique(connection, transaction) AndAlso ProtectedCategoryHasCodeOne(connection, transaction)) Then
            ' The constraint must go before renumbering because the temporary '~V3...' codes
            ' written mid-conversion would violate it.
            DropNamedConstraintForRepair(connection, transaction)
            ConvertCodesDeterministically(connection, transaction, snapshot.CategoryCount)
        End If

        ' Reached on both paths. It recreates the constraint if it is missing, disabled, untrusted
        ' or defined differently, and WITH CHECK proves it against the current rows.
        EnsureExactTrustedConstraint(connection, transaction)
        ValidateDataContract(connection, transaction)
        ' The snapshot comparison runs before and after the marker insert, so a change to
        ' identities or assignments from either step aborts the run.
        ValidateSnapshotUnchanged(connection, transaction, snapshot)
        WriteMarkerIfMissing(connection, transaction, applicationVersion, appliedUser, snapshot.ItemAssignments.Rows.Count, snapshot.CategoryCount)
        ValidateSnapshotUnchanged(connection, transaction, snapshot)

        ' Final gate: the same predicate IsMigrationRequired uses must now report the finished
        ' state; otherwise the run throws instead of returning Migrated.
        If Not HasFinalState(connection, transaction) Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_FINAL_VALIDATION_FAILED")
        Return New VelratoItemMasterMigrationResult With {.Status = SilaItemMasterMigrationStatus.Migrated, .MigratedCount = snapshot.CategoryCount, .Message = "ITEM_CATEGORY_NUMERIC_CODE_MIGRATION_COMPLETED"}
    End Function

    ''' <summary>
    ''' Renumbers every category in two passes through a temp map: the protected root row gets '1'
    ''' and the others get 2, 3, ... in CategoryID order. For example, IDs 3, 5, 9 with protected ID
    ''' 5 map to 5→'1', 3→'2', 9→'3'. Each step's row count must equal categoryCount, so a row added
    ''' or lost mid-run throws.
    ''' </summary>
    Private Shared Sub ConvertCodesDeterministically(connection As SqlConnection, transaction As SqlTransaction, categoryCount As Integer)
        ' Drops any map left in this session by an earlier call before recreating it; the primary
        ' key and the unique NewCode keep the map one-to-one.
        Execute(connection, transaction, "IF OBJECT_ID(N'tempdb..#VelratoItemCategoryV3Map',N'U') IS NOT NULL DROP TABLE #VelratoItemCategoryV3Map; CREATE TABLE #VelratoItemCategoryV3Map(CategoryID bigint NOT NULL PRIMARY KEY,NewCode nvarchar(30) NOT NULL UNIQUE);")
        ' The protected row must exist exactly once, which RequireV2FinalSchema checks, so
        ' @ProtectedID resolves to one ID for the NOT NULL map column. ROW_NUMBER()+1 starts the
        ' other rows at 2, leaving 1 for the protected row.
        Using command As New SqlCommand(
            "DECLARE @ProtectedID bigint=(" &
            " SELECT CategoryID FROM dbo.TblItemCategory" &
            " WHERE CategoryName=@ProtectedName " &
            " AND ParentCategoryID IS NULL AND IsActive=1 AND IsSystem=1 AND Del=0);" &
            " INSERT #VelratoItemCategoryV3Map(CategoryID,NewCode) VALUES(@ProtectedID,N'1');" &
            " INSERT #VelratoItemCategoryV3Map(CategoryID,NewCode)" &
            " SELECT CategoryID,CONVERT(nvarchar(30),ROW_NUMBER() OVER(ORDER BY CategoryID)+1)" &
            " FROM dbo.TblItemCategory WHERE CategoryID<>@ProtectedID;",
            connection, transaction)
            ' The protected name is matched by exact parameter value; ProtectedCategoryHasCodeOne
            ' and ProtectedCategoryCount use the same literal, so all three must change together.
            command.Parameters.Add("@ProtectedName", SqlDbType.NVarChar, 200).Value = "غير مصنف"
            command.ExecuteNonQuery()
        End Using
        ' Guards against the map missing or duplicating rows compared with the snapshot count.
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM #VelratoItemCategoryV3Map") <> categoryCount Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_MAP_COUNT_MISMATCH")
        ' The prefix is reserved before the first pass so no temporary code can equal a code
        ' already in the table.
        Dim prefix = ReserveTemporaryPrefix(connection, transaction)
        ' First pass: every row gets the prefix plus its own CategoryID, so ID 42 becomes the
        ' 10-character prefix followed by '42'. These values are distinct per CategoryID and match
        ' no existing code, so the unique code index holds while codes move.
        Using command As New SqlCommand("UPDATE dbo.TblItemCategory SET CategoryCode=@Prefix+CONVERT(nvarchar(20),CategoryID); SELECT @@ROWCOUNT;", connection, transaction)
            command.Parameters.Add("@Prefix", SqlDbType.NVarChar, 10).Value = prefix
            ' The UPDATE has no WHERE clause, so @@ROWCOUNT must equal the snapshot's category
            ' count; a difference means rows appeared or vanished since capture.
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> categoryCount Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_TEMPORARY_UPDATE_COUNT_MISMATCH")
        End Using
        ' Second pass writes the final codes from the map. No row still holds an old code, so a
        ' new code never meets an old one under the unique index.
        If ScalarInt(connection, transaction, "UPDATE c SET CategoryCode=m.NewCode FROM dbo.TblItemCategory c JOIN #VelratoItemCategoryV3Map m ON m.CategoryID=c.CategoryID; SELECT @@ROWCOUNT;") <> categoryCount Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_FINAL_UPDATE_COUNT_MISMATCH")
    End Sub

    ''' <summary>
    ''' Builds '~V3' plus the first six hex characters of a new GUID plus '~', which is 10
    ''' characters and matches the parameter size. A candidate is accepted only if no current code
    ''' starts with it; after 100 taken candidates the function throws.
    ''' </summary>
    Private Shared Function ReserveTemporaryPrefix(connection As SqlConnection, transaction As SqlTransaction) As String
        For attempt = 1 To 100
            Dim candidate = "~V3" & Guid.NewGuid().ToString("N").Substring(0, 6) & "~"
            Using command As New SqlCommand(
                "SELECT COUNT(*) FROM dbo.TblItemCategory WHERE CategoryCode LIKE @Prefix+N'%' COLLATE " & BinaryCollation,
                connection, transaction)
                command.Parameters.Add("@Prefix", SqlDbType.NVarChar, 10).Value = candidate
                If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 0 Then Return candidate
            End Using
        Next
        Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_TEMPORARY_PREFIX_UNAVAILABLE")
    End Function

    ''' <summary>
    ''' Leaves an exact, enabled, trusted constraint untouched. Otherwise it replaces the constraint
    ''' and re-reads the catalog to confirm the new one matches.
    ''' </summary>
    Private Shared Sub EnsureExactTrustedConstraint(connection As SqlConnection, transaction As SqlTransaction)
        If ExactTrustedConstraintExists(connection, transaction) Then Return
        DropNamedConstraintForRepair(connection, transaction)
        ' WITH CHECK validates existing rows so the constraint is trusted, and the following CHECK
        ' CONSTRAINT enables it. Any row breaking the predicate makes the ALTER fail.
        Execute(
            connection,
            transaction,
            "ALTER TABLE dbo.TblItemCategory WITH CHECK ADD CONSTRAINT [" & CheckConstraintName & "] " &
            "CHECK (" & ExpectedConstraintExpression & "); ALTER TABLE dbo.TblItemCategory CHECK CONSTRAINT [" & CheckConstraintName & "];")
        If Not ExactTrustedConstraintExists(connection, transaction) Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_CONSTRAINT_SIGNATURE_INVALID")
    End Sub

    ''' <summary>
    ''' Drops the constraint name only after proving it belongs to a check constraint on
    ''' dbo.TblItemCategory. A missing name returns quietly. If the name is used by another object
    ''' type or by a check on another table, the method throws a conflict instead of dropping.
    ''' </summary>
    Private Shared Sub DropNamedConstraintForRepair(connection As SqlConnection, transaction As SqlTransaction)
        Dim objectType = Convert.ToString(
            Scalar(connection, transaction,
                   "SELECT TOP(1) o.type FROM sys.objects o " &
                   "WHERE o.schema_id=SCHEMA_ID(N'dbo') AND o.name=@Name",
                   New SqlParameter("@Name", SqlDbType.NVarChar, 128) With {.Value = CheckConstraintName}),
            CultureInfo.InvariantCulture).Trim()
        ' When the name is absent the query yields no row, and Nothing converts to an empty
        ' string.
        If objectType = "" Then Return
        ' A check constraint with this name on a different dbo table gives type C but a count of 0
        ' here, so it is reported as a conflict.
        If objectType <> "C" OrElse ScalarInt(connection, transaction, "SELECT COUNT(*) FROM sys.check_constraints WHERE parent_object_id=OBJECT_ID(N'dbo.TblItemCategory') AND name=N'" & CheckConstraintName & "'") <> 1 Then
            Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_CONSTRAINT_NAME_CONFLICT")
        End If
        Execute(connection, transaction, "ALTER TABLE dbo.TblItemCategory DROP CONSTRAINT [" & CheckConstraintName & "]")
    End Sub

    ''' <summary>
    ''' True only for exactly one check constraint with this name on the table that is enabled,
    ''' trusted, not marked NOT FOR REPLICATION, and whose normalized definition equals the expected
    ''' predicate.
    ''' </summary>
    Private Shared Function ExactTrustedConstraintExists(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        If Not TableExists(connection, transaction, "TblItemCategory") Then Return False
        Dim rows = Query(
            connection, transaction,
            "SELECT definition,is_disabled,is_not_trusted,is_not_for_replication " &
            "FROM sys.check_constraints WHERE parent_object_id=OBJECT_ID(N'dbo.TblItemCategory') AND name=@Name",
            New SqlParameter("@Name", SqlDbType.NVarChar, 128) With {.Value = CheckConstraintName})
        If rows.Rows.Count <> 1 Then Return False
        ' Any one of these flags disqualifies the constraint, which makes
        ' EnsureExactTrustedConstraint rebuild it.
        If Convert.ToBoolean(rows.Rows(0)("is_disabled"), CultureInfo.InvariantCulture) OrElse Convert.ToBoolean(rows.Rows(0)("is_not_trusted"), CultureInfo.InvariantCulture) OrElse Convert.ToBoolean(rows.Rows(0)("is_not_for_replication"), CultureInfo.InvariantCulture) Then Return False
        Return String.Equals(
            NormalizeConstraintDefinition(Convert.ToString(rows.Rows(0)("definition"), CultureInfo.InvariantCulture)),
            NormalizeConstraintDefinition(ExpectedConstraintExpression),
            StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Canonicalizes a definition for comparison. It removes whitespace, square brackets and
    ''' parentheses and lowercases the rest, so catalog text such as '([CategoryCode] ...)' and the
    ''' constant reduce to the same string. A null input is treated as empty.
    ''' </summary>
    Private Shared Function NormalizeConstraintDefinition(value As String) As String
        Dim builder As New StringBuilder()
        For Each character In If(value, "")
            If Not Char.IsWhiteSpace(character) AndAlso character <> "["c AndAlso character <> "]"c AndAlso character <> "("c AndAlso character <> ")"c Then
                builder.Append(Char.ToLowerInvariant(character))
            End If
        Next
        ' The catalog may store the CONVERT call with an explicit style argument 0, which after
        ' stripping reads '...asbigint,0collate...'. This replace drops the ',0' so that form
        ' equals the constant, which has no style argument.
        Return builder.ToString().Replace(
            "convertnvarchar30,try_castcategorycodeasbigint,0collatelatin1_general_100_bin2",
            "convertnvarchar30,try_castcategorycodeasbigintcollatelatin1_general_100_bin2")
    End Function

    ''' <summary>
    ''' Post-conversion contract, with a separate failure code for each check: canonical unique
    ''' codes, the protected row at '1', the exact constraint, and no orphaned references.
    ''' </summary>
    Private Shared Sub ValidateDataContract(connection As SqlConnection, transaction As SqlTransaction)
        If Not CodesAreCanonicalAndUnique(connection, transaction) Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_DATA_INVALID")
        If Not ProtectedCategoryHasCodeOne(connection, transaction) Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_PROTECTED_ROW_INVALID")
        If Not ExactTrustedConstraintExists(connection, transaction) Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_CONSTRAINT_INVALID")
        ValidateReferenceIntegrity(connection, transaction)
    End Sub

    ''' <summary>
    ''' Runs two counts against the table: rows whose code is not a positive bigint in canonical
    ''' form, then codes that occur more than once. For example, '007' casts to 7 but renders as
    ''' '7', so it is non-canonical, and '0' and '-3' fail the positive test. Returns False when the
    ''' table is missing.
    ''' </summary>
    Private Shared Function CodesAreCanonicalAndUnique(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        If Not TableExists(connection, transaction, "TblItemCategory") Then Return False
        Dim noncanonical = ScalarInt(
            connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemCategory " &
            "WHERE TRY_CAST(CategoryCode AS bigint) IS NULL OR TRY_CAST(CategoryCode AS bigint)<=0 " &
            "OR CategoryCode COLLATE Latin1_General_100_BIN2<>CONVERT(nvarchar(30),TRY_CAST(CategoryCode AS bigint)) COLLATE Latin1_General_100_BIN2")
        If noncanonical <> 0 Then Return False
        Return ScalarInt(
            connection, transaction,
            "SELECT COUNT(*) FROM (SELECT CategoryCode FROM dbo.TblItemCategory GROUP BY CategoryCode HAVING COUNT(*)<>1) d") = 0
    End Function

    ''' <summary>
    ''' True only when exactly one row has the protected name and code '1', no parent, and is
    ''' active, system and not deleted; a second matching row makes it False.
    ''' </summary>
    Private Shared Function ProtectedCategoryHasCodeOne(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        If Not TableExists(connection, transaction, "TblItemCategory") Then Return False
        Using command As New SqlCommand(
            "SELECT COUNT(*) FROM dbo.TblItemCategory " &
            "WHERE CategoryName=@Name AND CategoryCode=N'1' " &
            "AND ParentCategoryID IS NULL AND IsActive=1 AND IsSystem=1 AND Del=0",
            connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value = "غير مصنف"
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Throws the first drift code from V2FinalSchemaDriftCode. It then checks that the protected
    ''' root category exists exactly once and that every category reference resolves.
    ''' </summary>
    Private Shared Sub RequireV2FinalSchema(connection As SqlConnection, transaction As SqlTransaction)
        Dim drift = V2FinalSchemaDriftCode(connection, transaction)
        If drift <> "" Then Throw New InvalidOperationException(drift)
        For Each tableName In {"TblItem", "TblItemCategory", "TblItemCategoryAndSheet", "TblItemLegacyTaxonomy", "TblItemCodeSeries", "TblSchemaMigration"}
            If Not TableExists(connection, transaction, tableName) Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_" & tableName.ToUpperInvariant())
        Next
        For Each viewName In {"ViewItemCategoryPath", "ViewItemCategoryClosure", "ViewFatora"}
            If Not ObjectExists(connection, transaction, viewName, "V") Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_" & viewName.ToUpperInvariant())
        Next
        If Not MarkerExists(connection, transaction, "InventoryItemTaxonomyV2") Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_V2_MARKER")
        ' Any remaining legacy group or classification table means the V2 taxonomy is not final,
        ' so conversion refuses to run.
        If TableExists(connection, transaction, "TblItemGroup") OrElse TableExists(connection, transaction, "TblItemClassification") OrElse TableExists(connection, transaction, "TblItemGroupAndSheet") Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_FINAL_V2_TAXONOMY")
        For Each columnName In {"CategoryID", "CategoryCode", "CategoryName", "ParentCategoryID", "IsActive", "IsSystem", "Del"}
            If Not ColumnExists(connection, transaction, "TblItemCategory", columnName) Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_CATEGORY_" & columnName.ToUpperInvariant())
        Next
        ' The snapshot and integrity queries read these columns, so their absence stops the run
        ' before any write.
        If Not ColumnExists(connection, transaction, "TblItem", "ItemID") OrElse Not ColumnExists(connection, transaction, "TblItem", "ItemCategoryID") Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_ITEM_ASSIGNMENTS")
        If Not ColumnExists(connection, transaction, "TblItemCategoryAndSheet", "SheetID") OrElse Not ColumnExists(connection, transaction, "TblItemCategoryAndSheet", "ItemCategoryID") Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_SHEET_ASSIGNMENTS")
        If Not HasUsableUniqueCodeIndex(connection, transaction) Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_UNFILTERED_UNIQUE_CODE_INDEX")
        If ProtectedCategoryCount(connection, transaction) <> 1 Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_PROTECTED_ROW_INVALID")
        ValidateReferenceIntegrity(connection, transaction)
    End Sub

    ''' <summary>
    ''' Requires at least one enabled, real, unfiltered unique index on TblItemCategory whose only
    ''' key column is CategoryCode. Included columns have key_ordinal 0 and are not counted, so an
    ''' index with included columns still qualifies.
    ''' </summary>
    Private Shared Function HasUsableUniqueCodeIndex(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        Return ScalarInt(
            connection, transaction,
            "SELECT COUNT(*) FROM sys.indexes i WHERE i.object_id=OBJECT_ID(N'dbo.TblItemCategory') AND i.is_unique=1 AND i.is_disabled=0 AND i.is_hypothetical=0 AND i.has_filter=0 AND i.filter_definition IS NULL AND (SELECT COUNT(*) FROM sys.index_columns ic WHERE ic.object_id=i.object_id AND ic.index_id=i.index_id AND ic.key_ordinal>0)=1 AND EXISTS(SELECT 1 FROM sys.index_columns ic JOIN sys.columns c ON c.object_id=ic.object_id AND c.column_id=ic.column_id WHERE ic.object_id=i.object_id AND ic.index_id=i.index_id AND ic.key_ordinal=1 AND c.name=N'CategoryCode')") >= 1
    End Function

    Private Shared Function ProtectedCategoryCount(connection As SqlConnection, transaction As SqlTransaction) As Integer
        Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblItemCategory WHERE CategoryName=@Name AND ParentCategoryID IS NULL AND IsActive=1 AND IsSystem=1 AND Del=0", connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value = "غير مصنف"
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Each check is a LEFT JOIN that finds references with no matching category. For items,
    ''' sheets, memo lines and audit rows, a NULL category ID also counts as orphaned because the
    ''' join finds no row. Only ParentCategoryID may be NULL, for root categories. The memo table is
    ''' optional, but when present it must have ItemCategoryID.
    ''' </summary>
    Private Shared Sub ValidateReferenceIntegrity(connection As SqlConnection, transaction As SqlTransaction)
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemCategory c LEFT JOIN dbo.TblItemCategory p ON p.CategoryID=c.ParentCategoryID WHERE c.ParentCategoryID IS NOT NULL AND p.CategoryID IS NULL") <> 0 Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_ORPHAN_PARENT")
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem i LEFT JOIN dbo.TblItemCategory c ON c.CategoryID=i.ItemCategoryID WHERE c.CategoryID IS NULL") <> 0 Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_ORPHAN_ITEM")
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemCategoryAndSheet s LEFT JOIN dbo.TblItemCategory c ON c.CategoryID=s.ItemCategoryID WHERE c.CategoryID IS NULL") <> 0 Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_ORPHAN_SHEET")
        If TableExists(connection, transaction, "TblItemJardMemoLine") Then
            If Not ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemCategoryID") Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_MEMO_ASSIGNMENTS")
            If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemJardMemoLine m LEFT JOIN dbo.TblItemCategory c ON c.CategoryID=m.ItemCategoryID WHERE c.CategoryID IS NULL") <> 0 Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_ORPHAN_MEMO")
        End If
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemLegacyTaxonomy a LEFT JOIN dbo.TblItemCategory c ON c.CategoryID=a.MigratedCategoryID WHERE c.CategoryID IS NULL") <> 0 Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_ORPHAN_AUDIT")
    End Sub

    ''' <summary>
    ''' Captures identities and assignments, with each query ordered by its key so CompareTables can
    ''' match rows by position. CategoryCode is not captured, since it is the value the conversion
    ''' rewrites.
    ''' </summary>
    Private Shared Function CaptureSnapshot(connection As SqlConnection, transaction As SqlTransaction) As MigrationSnapshot
        Dim snapshot As New MigrationSnapshot()
        snapshot.Categories = Query(connection, transaction, "SELECT CategoryID,ParentCategoryID FROM dbo.TblItemCategory ORDER BY CategoryID")
        snapshot.ItemAssignments = Query(connection, transaction, "SELECT ItemID,ItemCategoryID FROM dbo.TblItem ORDER BY ItemID")
        snapshot.SheetAssignments = Query(connection, transaction, "SELECT SheetID,ItemCategoryID FROM dbo.TblItemCategoryAndSheet ORDER BY SheetID,ItemCategoryID")
        snapshot.AuditAssignments = Query(connection, transaction, "SELECT ItemID,MigratedCategoryID,MigratedCategoryPath FROM dbo.TblItemLegacyTaxonomy ORDER BY ItemID")
        ' This count sets the row count that every conversion step and the Migrated result use.
        snapshot.CategoryCount = snapshot.Categories.Rows.Count
        snapshot.MemoAssignments = CaptureMemoAssignments(connection, transaction)
        Return snapshot
    End Function

    ''' <summary>
    ''' Returns a zero-column table when the memo table is absent, which ValidateSnapshotUnchanged
    ''' reads as no memo data. Otherwise it keys on JardSessionLineID, falls back to JardMemoLineID,
    ''' and throws if neither exists.
    ''' </summary>
    Private Shared Function CaptureMemoAssignments(connection As SqlConnection, transaction As SqlTransaction) As DataTable
        If Not TableExists(connection, transaction, "TblItemJardMemoLine") Then Return New DataTable()
        Dim keyColumn As String = Nothing
        If ColumnExists(connection, transaction, "TblItemJardMemoLine", "JardSessionLineID") Then
            keyColumn = "JardSessionLineID"
        ElseIf ColumnExists(connection, transaction, "TblItemJardMemoLine", "JardMemoLineID") Then
            keyColumn = "JardMemoLineID"
        Else
            Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_MEMO_KEY_MISSING")
        End If
        Dim snapshot = Query(
            connection, transaction,
            "SELECT [" & keyColumn & "] AS MemoLineID,ItemID,ItemCategoryID " &
            "FROM dbo.TblItemJardMemoLine ORDER BY [" & keyColumn & "]")
        ' The key column name travels with the table so the re-read uses the same key and
        ' ordering.
        snapshot.ExtendedProperties("KeyColumn") = keyColumn
        Return snapshot
    End Function

    ''' <summary>
    ''' Re-runs the capture queries with identical SQL and ordering and compares each with the
    ''' snapshot; any difference throws that table's code.
    ''' </summary>
    Private Shared Sub ValidateSnapshotUnchanged(connection As SqlConnection, transaction As SqlTransaction, snapshot As MigrationSnapshot)
        CompareTables(snapshot.Categories, Query(connection, transaction, "SELECT CategoryID,ParentCategoryID FROM dbo.TblItemCategory ORDER BY CategoryID"), "ITEM_CATEGORY_NUMERIC_CODE_CATEGORY_IDENTITY_CHANGED")
        CompareTables(snapshot.ItemAssignments, Query(connection, transaction, "SELECT ItemID,ItemCategoryID FROM dbo.TblItem ORDER BY ItemID"), "ITEM_CATEGORY_NUMERIC_CODE_ITEM_ASSIGNMENT_CHANGED")
        CompareTables(snapshot.SheetAssignments, Query(connection, transaction, "SELECT SheetID,ItemCategoryID FROM dbo.TblItemCategoryAndSheet ORDER BY SheetID,ItemCategoryID"), "ITEM_CATEGORY_NUMERIC_CODE_SHEET_ASSIGNMENT_CHANGED")
        CompareTables(snapshot.AuditAssignments, Query(connection, transaction, "SELECT ItemID,MigratedCategoryID,MigratedCategoryPath FROM dbo.TblItemLegacyTaxonomy ORDER BY ItemID"), "ITEM_CATEGORY_NUMERIC_CODE_AUDIT_CHANGED")
        Dim currentMemo As DataTable
        ' Zero columns means the memo table was absent at capture, so an empty table is compared
        ' instead, which passes.
        If snapshot.MemoAssignments.Columns.Count = 0 Then
            currentMemo = New DataTable()
        Else
            Dim keyColumn = Convert.ToString(snapshot.MemoAssignments.ExtendedProperties("KeyColumn"), CultureInfo.InvariantCulture)
            currentMemo = Query(connection, transaction, "SELECT [" & keyColumn & "] AS MemoLineID,ItemID,ItemCategoryID FROM dbo.TblItemJardMemoLine ORDER BY [" & keyColumn & "]")
        End If
        CompareTables(snapshot.MemoAssignments, currentMemo, "ITEM_CATEGORY_NUMERIC_CODE_MEMO_ASSIGNMENT_CHANGED")
    End Sub

    ''' <summary>
    ''' Compares positionally: column and row counts must match, then each cell. DBNull equals only
    ''' DBNull. Object.Equals compares boxed values by type and value, so a Long 7 matches another
    ''' Long 7. The first mismatch throws failureCode.
    ''' </summary>
    Private Shared Sub CompareTables(expected As DataTable, actual As DataTable, failureCode As String)
        If expected.Columns.Count <> actual.Columns.Count OrElse expected.Rows.Count <> actual.Rows.Count Then Throw New InvalidOperationException(failureCode)
        For rowIndex = 0 To expected.Rows.Count - 1
            For columnIndex = 0 To expected.Columns.Count - 1
                Dim expectedValue = expected.Rows(rowIndex)(columnIndex)
                Dim actualValue = actual.Rows(rowIndex)(columnIndex)
                If expectedValue Is DBNull.Value AndAlso actualValue Is DBNull.Value Then Continue For
                If expectedValue Is DBNull.Value OrElse actualValue Is DBNull.Value OrElse Not Object.Equals(expectedValue, actualValue) Then
                    Throw New InvalidOperationException(failureCode)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Leaves a single existing marker alone and throws when more than one exists. Otherwise it
    ''' picks an INSERT matching the table's column layout. The wider layout stores categoryCount in
    ''' GroupCount, 0 in ClassificationCount and NULL in BackupPath; the narrower one stores only
    ''' the item count.
    ''' </summary>
    Private Shared Sub WriteMarkerIfMissing(connection As SqlConnection, transaction As SqlTransaction, applicationVersion As String, appliedUser As Long, itemCount As Integer, categoryCount As Integer)
        Dim existingMarkerCount = MarkerCount(connection, transaction, MigrationKey)
        If existingMarkerCount = 1 Then Return
        If existingMarkerCount <> 0 Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_MARKER_COUNT_INVALID")
        Dim sql As String
        If RequiredColumnsExist(connection, transaction, "TblSchemaMigration", {"MigrationKey", "ApplicationVersion", "AppliedAt", "AppliedUser", "BackupPath", "ItemCount", "GroupCount", "ClassificationCount"}) Then
            sql = "INSERT dbo.TblSchemaMigration(MigrationKey,ApplicationVersion,AppliedAt,AppliedUser,BackupPath,ItemCount,GroupCount,ClassificationCount) VALUES(@Key,@Version,SYSDATETIME(),@User,NULL,@ItemCount,@CategoryCount,0)"
        ElseIf RequiredColumnsExist(connection, transaction, "TblSchemaMigration", {"MigrationKey", "ApplicationVersion", "AppliedUser", "AppliedDateTime", "ItemCount"}) Then
            sql = "INSERT dbo.TblSchemaMigration(MigrationKey,ApplicationVersion,AppliedUser,AppliedDateTime,ItemCount) VALUES(@Key,@Version,@User,SYSDATETIME(),@ItemCount)"
        Else
            Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_MARKER_SCHEMA_INVALID")
        End If
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@Key", SqlDbType.NVarChar, 100).Value = MigrationKey
            ' A missing version is stored as an empty string rather than NULL.
            command.Parameters.Add("@Version", SqlDbType.NVarChar, 100).Value = If(applicationVersion, "")
            command.Parameters.Add("@User", SqlDbType.BigInt).Value = appliedUser
            command.Parameters.Add("@ItemCount", SqlDbType.Int).Value = itemCount
            ' @CategoryCount is added only when the chosen INSERT references it, since the
            ' narrower statement has no such parameter.
            If sql.Contains("@CategoryCount") Then command.Parameters.Add("@CategoryCount", SqlDbType.Int).Value = categoryCount
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Decides whether the work is done. A V4 marker, at any count above zero, returns True at once
    ''' without further checks. Otherwise every condition must hold: no V2 drift, exactly one V2
    ''' marker and one marker for this key, a usable unique code index, canonical unique codes, the
    ''' protected row at '1', and the exact trusted constraint.
    ''' </summary>
    Private Shared Function HasFinalState(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        ' Without the marker or category table the state is never final, so missing tables always
        ' yield False.
        If Not TableExists(connection, transaction, "TblSchemaMigration") OrElse Not TableExists(connection, transaction, "TblItemCategory") Then Return False
        If MarkerCount(connection, transaction, "InventoryItemCategoryOptionalV4") > 0 Then Return True
        If V2FinalSchemaDriftCode(connection, transaction) <> "" Then Return False
        If Not MarkerExists(connection, transaction, "InventoryItemTaxonomyV2") OrElse Not MarkerExists(connection, transaction, MigrationKey) Then Return False
        If Not HasUsableUniqueCodeIndex(connection, transaction) Then Return False
        If Not CodesAreCanonicalAndUnique(connection, transaction) OrElse Not ProtectedCategoryHasCodeOne(connection, transaction) Then Return False
        Return ExactTrustedConstraintExists(connection, transaction)
    End Function

    ''' <summary>
    ''' Returns the code for the first missing or leftover schema element, checked in a fixed order,
    ''' or an empty string when the V2 schema is complete. The order decides which code is reported:
    ''' with TblItem missing, the result is ..._REQUIRES_TBLITEM even if later checks would also
    ''' fail.
    ''' </summary>
    Private Shared Function V2FinalSchemaDriftCode(connection As SqlConnection, transaction As SqlTransaction) As String
        For Each tableName In {"TblItem", "TblItemCategory", "TblItemCategoryAndSheet", "TblItemLegacyTaxonomy", "TblItemCodeSeries", "TblSchemaMigration"}
            If Not TableExists(connection, transaction, tableName) Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_" & tableName.ToUpperInvariant()
        Next
        For Each viewName In {"ViewItemCategoryPath", "ViewItemCategoryClosure", "ViewFatora"}
            If Not ObjectExists(connection, transaction, viewName, "V") Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_" & viewName.ToUpperInvariant()
        Next
        If Not MarkerExists(connection, transaction, "InventoryItemTaxonomyV2") Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_V2_MARKER"
        If TableExists(connection, transaction, "TblItemGroup") OrElse TableExists(connection, transaction, "TblItemClassification") OrElse TableExists(connection, transaction, "TblItemGroupAndSheet") Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_FINAL_V2_TAXONOMY"
        Dim column = FirstMissingColumn(connection, transaction, "TblItemCategory", {"CategoryID", "CategoryCode", "CategoryName", "ParentCategoryID", "SortOrder", "IsActive", "IsSystem", "SaveUser", "SaveDate", "SaveTime", "EditUser", "EditDate", "EditTime", "DeleteUser", "DeleteDate", "DeleteTime", "Del"})
        If column <> "" Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_CATEGORY_" & column.ToUpperInvariant()
        column = FirstMissingColumn(connection, transaction, "TblItem", {"ItemID", "ItemCode", "ItemCategoryID"})
        If column <> "" Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_ITEM_" & column.ToUpperInvariant()
        ' Legacy columns must be gone from TblItem, and any one that remains counts as drift.
        For Each legacyColumn In {"ItemGroupID", "ItemClassificationID", "ItemGroup", "ItemAltasnef"}
            If ColumnExists(connection, transaction, "TblItem", legacyColumn) Then Return "ITEM_CATEGORY_NUMERIC_CODE_LEGACY_ITEM_COLUMN_REMAINS_" & legacyColumn.ToUpperInvariant()
        Next
        column = FirstMissingColumn(connection, transaction, "TblItemCategoryAndSheet", {"SheetID", "ItemCategoryID"})
        If column <> "" Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_CATEGORY_SHEET_" & column.ToUpperInvariant()
        column = FirstMissingColumn(connection, transaction, "TblItemLegacyTaxonomy", {"ItemID", "LegacyGroupName", "LegacyClassificationName", "MigratedCategoryID", "MigratedCategoryPath", "SaveUser", "SaveDate", "SaveTime"})
        If column <> "" Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_LEGACY_AUDIT_" & column.ToUpperInvariant()
        column = FirstMissingColumn(connection, transaction, "TblItemCodeSeries", {"SeriesID", "SeriesCode", "SeriesName", "Prefix", "Suffix", "DigitCount", "NextNumber", "IsDefault", "AllowManual", "IsActive", "IsSystem", "SaveUser", "SaveDate", "SaveTime", "EditUser", "EditDate", "EditTime", "DeleteUser", "DeleteDate", "DeleteTime", "Del"})
        If column <> "" Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_CODE_SERIES_" & column.ToUpperInvariant()
        ' The marker table must have the wider column layout for the schema to count as final.
        column = FirstMissingColumn(connection, transaction, "TblSchemaMigration", {"MigrationKey", "ApplicationVersion", "AppliedAt", "AppliedUser", "BackupPath", "ItemCount", "GroupCount", "ClassificationCount"})
        If column <> "" Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_MIGRATION_MARKER_" & column.ToUpperInvariant()
        If Not HasUsableUniqueCodeIndex(connection, transaction) Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_UNFILTERED_UNIQUE_CODE_INDEX"
        If Not NamedExactIndexExists(connection, transaction, "TblItemCategory", "UX_TblItemCategory_ParentName", "ParentCategoryID", "CategoryName") Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_CATEGORY_PARENT_NAME_INDEX"
        If Not NamedExactIndexExists(connection, transaction, "TblItem", "IX_TblItem_ItemCategoryID", "ItemCategoryID") Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_ITEM_CATEGORY_INDEX"
        If Not ExactForeignKeyExists(connection, transaction, "FK_TblItemCategory_Parent", "TblItemCategory", "ParentCategoryID", "TblItemCategory", "CategoryID") Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_CATEGORY_PARENT_FOREIGN_KEY"
        If Not ExactForeignKeyExists(connection, transaction, "FK_TblItem_Category", "TblItem", "ItemCategoryID", "TblItemCategory", "CategoryID") Then Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_ITEM_CATEGORY_FOREIGN_KEY"
        Return ""
    End Function

    ''' <summary>
    ''' Returns the first absent column in list order, or an empty string when all exist; callers
    ''' treat the empty string as no drift.
    ''' </summary>
    Private Shared Function FirstMissingColumn(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnNames As IEnumerable(Of String)) As String
        For Each columnName In columnNames
            If Not ColumnExists(connection, transaction, tableName, columnName) Then Return columnName
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Checks for an enabled, real, unfiltered index with the given name whose key columns are
    ''' exactly keyColumns in that order, with names compared case-insensitively. For example,
    ''' UX_TblItemCategory_ParentName keyed on (CategoryName, ParentCategoryID) fails because
    ''' position 0 reads CategoryName. Uniqueness is not checked here.
    ''' </summary>
    Private Shared Function NamedExactIndexExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String, indexName As String, ParamArray keyColumns() As String) As Boolean
        Dim rows = Query(
            connection, transaction,
            "SELECT c.name FROM sys.indexes i JOIN sys.index_columns ic ON ic.object_id=i.object_id AND ic.index_id=i.index_id AND ic.key_ordinal>0 JOIN sys.columns c ON c.object_id=ic.object_id AND c.column_id=ic.column_id WHERE i.object_id=OBJECT_ID(@TableName) AND i.name=@IndexName AND i.is_disabled=0 AND i.is_hypothetical=0 AND i.has_filter=0 AND i.filter_definition IS NULL ORDER BY ic.key_ordinal",
            New SqlParameter("@TableName", SqlDbType.NVarChar, 300) With {.Value = "dbo." & tableName},
            New SqlParameter("@IndexName", SqlDbType.NVarChar, 128) With {.Value = indexName})
        If rows.Rows.Count <> keyColumns.Length Then Return False
        For index = 0 To keyColumns.Length - 1
            If Not String.Equals(Convert.ToString(rows.Rows(index)(0), CultureInfo.InvariantCulture), keyColumns(index), StringComparison.OrdinalIgnoreCase) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' True only for one enabled, trusted, single-column foreign key with the given name from
    ''' parentTable.parentColumn to referencedTable.referencedColumn, both in dbo. A composite key
    ''' fails the inner column count.
    ''' </summary>
    Private Shared Function ExactForeignKeyExists(connection As SqlConnection, transaction As SqlTransaction, foreignKeyName As String, parentTable As String, parentColumn As String, referencedTable As String, referencedColumn As String) As Boolean
        Using command As New SqlCommand(
            "SELECT COUNT(*) FROM sys.foreign_keys fk JOIN sys.foreign_key_columns fkc ON fkc.constraint_object_id=fk.object_id JOIN sys.columns pc ON pc.object_id=fkc.parent_object_id AND pc.column_id=fkc.parent_column_id JOIN sys.columns rc ON rc.object_id=fkc.referenced_object_id AND rc.column_id=fkc.referenced_column_id WHERE fk.name=@Name AND fk.parent_object_id=OBJECT_ID(@ParentTable) AND fk.referenced_object_id=OBJECT_ID(@ReferencedTable) AND fk.is_disabled=0 AND fk.is_not_trusted=0 AND pc.name=@ParentColumn AND rc.name=@ReferencedColumn AND (SELECT COUNT(*) FROM sys.foreign_key_columns x WHERE x.constraint_object_id=fk.object_id)=1",
            connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 128).Value = foreignKeyName
            command.Parameters.Add("@ParentTable", SqlDbType.NVarChar, 300).Value = "dbo." & parentTable
            command.Parameters.Add("@ReferencedTable", SqlDbType.NVarChar, 300).Value = "dbo." & referencedTable
            command.Parameters.Add("@ParentColumn", SqlDbType.NVarChar, 128).Value = parentColumn
            command.Parameters.Add("@ReferencedColumn", SqlDbType.NVarChar, 128).Value = referencedColumn
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Exactly one row counts; zero or duplicate rows return False.
    ''' </summary>
    Private Shared Function MarkerExists(connection As SqlConnection, transaction As SqlTransaction, migrationKey As String) As Boolean
        Return MarkerCount(connection, transaction, migrationKey) = 1
    End Function

    ''' <summary>
    ''' Returns 0 without querying when the table or its MigrationKey column is absent.
    ''' </summary>
    Private Shared Function MarkerCount(connection As SqlConnection, transaction As SqlTransaction, migrationKey As String) As Integer
        If Not TableExists(connection, transaction, "TblSchemaMigration") OrElse Not ColumnExists(connection, transaction, "TblSchemaMigration", "MigrationKey") Then Return 0
        Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblSchemaMigration WHERE MigrationKey=@Key", connection, transaction)
            command.Parameters.Add("@Key", SqlDbType.NVarChar, 100).Value = migrationKey
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    Private Shared Function RequiredColumnsExist(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columns As IEnumerable(Of String)) As Boolean
        For Each columnName In columns
            If Not ColumnExists(connection, transaction, tableName, columnName) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Takes an exclusive application lock owned by the transaction, so it is released when the
    ''' caller commits or rolls back. sp_getapplock returns 0 or 1 when the lock is granted and a
    ''' negative value on timeout, cancellation, deadlock or error, which throws here.
    ''' CommandTimeout 0 lets the 60-second lock timeout, not the client timeout, decide how long to
    ''' wait.
    ''' </summary>
    Private Shared Sub AcquireLock(connection As SqlConnection, transaction As SqlTransaction)
        Using command As New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@Resource,@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=60000; SELECT @r;", connection, transaction)
            command.CommandTimeout = 0
            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = MigrationLockResource
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) < 0 Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_MIGRATION_LOCK_FAILED")
        End Using
    End Sub

    ''' <summary>
    ''' Runs a query in the shared transaction and loads every result row into a new DataTable.
    ''' </summary>
    Private Shared Function Query(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As DataTable
        Using command As New SqlCommand(sql, connection, transaction)
            If parameters IsNot Nothing Then command.Parameters.AddRange(parameters)
            Using adapter As New SqlDataAdapter(command)
                Dim table As New DataTable()
                adapter.Fill(table)
                Return table
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query yields no rows.
    ''' </summary>
    Private Shared Function Scalar(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As Object
        Using command As New SqlCommand(sql, connection, transaction)
            If parameters IsNot Nothing Then command.Parameters.AddRange(parameters)
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Used for count queries; the SQL takes no parameters, so callers build it from constants.
    ''' </summary>
    Private Shared Function ScalarInt(connection As SqlConnection, transaction As SqlTransaction, sql As String) As Integer
        Return Convert.ToInt32(Scalar(connection, transaction, sql), CultureInfo.InvariantCulture)
    End Function

    Private Shared Sub Execute(connection As SqlConnection, transaction As SqlTransaction, sql As String)
        Using command As New SqlCommand(sql, connection, transaction)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Looks in the dbo schema only; a same-named table in another schema does not count.
    ''' </summary>
    Private Shared Function TableExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String) As Boolean
        Return Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.tables WHERE schema_id=SCHEMA_ID(N'dbo') AND name=@Name", New SqlParameter("@Name", SqlDbType.NVarChar, 128) With {.Value = tableName}), CultureInfo.InvariantCulture) = 1
    End Function

    Private Shared Function ObjectExists(connection As SqlConnection, transaction As SqlTransaction, objectName As String, objectType As String) As Boolean
        Return Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.objects WHERE schema_id=SCHEMA_ID(N'dbo') AND name=@Name AND type=@Type", New SqlParameter("@Name", SqlDbType.NVarChar, 128) With {.Value = objectName}, New SqlParameter("@Type", SqlDbType.Char, 2) With {.Value = objectType}), CultureInfo.InvariantCulture) = 1
    End Function

    ''' <summary>
    ''' tableName is inserted into the OBJECT_ID text, so callers pass fixed names. A missing table
    ''' gives a NULL object_id and a count of 0.
    ''' </summary>
    Private Shared Function ColumnExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String) As Boolean
        Return Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo." & tableName & "') AND name=@Name", New SqlParameter("@Name", SqlDbType.NVarChar, 128) With {.Value = columnName}), CultureInfo.InvariantCulture) = 1
    End Function

    ''' <summary>
    ''' Requires both objects, an open connection, and a transaction created on this exact
    ''' connection instance.
    ''' </summary>
    Private Shared Sub ValidateContext(connection As SqlConnection, transaction As SqlTransaction)
        If connection Is Nothing OrElse transaction Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If connection.State <> ConnectionState.Open OrElse transaction.Connection Is Nothing OrElse Not Object.ReferenceEquals(connection, transaction.Connection) Then Throw New InvalidOperationException("ITEM_CATEGORY_NUMERIC_CODE_TRANSACTION_REQUIRED")
    End Sub

    ''' <summary>
    ''' Holds the pre-conversion state captured by CaptureSnapshot; ValidateSnapshotUnchanged
    ''' compares each table with a fresh read. CategoryCount also sets the row count every
    ''' conversion step must reach.
    ''' </summary>
    Private NotInheritable Class MigrationSnapshot
        Public Property CategoryCount As Integer
        Public Property Categories As DataTable
        Public Property ItemAssignments As DataTable
        Public Property SheetAssignments As DataTable
        Public Property MemoAssignments As DataTable
        Public Property AuditAssignments As DataTable
    End Class
End Class
