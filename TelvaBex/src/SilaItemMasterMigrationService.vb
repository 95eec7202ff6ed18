' Converts legacy free-text item group and classification columns on dbo.TblItem, and on two
' optional related tables, into rows of master tables referenced by ID, all inside a transaction
' the caller supplies. MigrateWithinTransaction drives the whole run: it takes an application
' lock, checks which schema shape is present, and then takes either a short repair path or the
' full legacy path. The full path loads and normalizes legacy text on the client and bulk-copies
' it into session temp tables. Later steps in the same transaction map those rows to master IDs,
' rewrite the schema and validate it, and the path ends by writing a success marker and running
' the taxonomy migration. The temp tables, the lock and every change share that one connection and
' transaction, so the caller's commit or rollback decides the outcome of everything.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaItemMasterMigrationService

#Region "Constants"
    ''' <summary>
    ''' Used as the TblSchemaMigration lookup key, and it matches the suffix of the literal
    ''' sp_getapplock resource name in AcquireMigrationLock, so changing it means changing that
    ''' literal too.
    ''' </summary>
    Public Const MigrationKey As String = "InventoryItemMasterV1"
    Private Const UncategorizedCode As String = "CAT-000001"
    Private Const UncategorizedName As String = "غير مصنف"
    Private Const UnspecifiedGroupCode As String = "GRP-000000"
    Private Const UnspecifiedGroupName As String = "مجموعة غير محددة"
    Private Const DefaultSeriesCode As String = "SRS-000001"
    Private Const DefaultSeriesName As String = "السلسلة الافتراضية"
#End Region

    ''' <summary>
    ''' Every member is Shared, so the private constructor prevents instances.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Public API"
    ''' <summary>
    ''' Runs without a transaction and takes no lock, so the answer can be out of date by the time
    ''' MigrateWithinTransaction runs, which checks again under the lock.
    ''' </summary>
    Public Shared Function IsMigrationRequired(connection As SqlConnection) As Boolean
        ValidateOpenConnection(connection)
        Return SilaItemTaxonomyMigrationService.IsMigrationRequired(connection)
    End Function

    ''' <summary>
    ''' The caller owns the transaction and must commit or roll it back. Nothing here commits, and
    ''' any exception leaves partial work that only that rollback undoes.
    ''' </summary>
    Public Shared Function MigrateWithinTransaction(connection As SqlConnection,
                                                    transaction As SqlTransaction,
                                                    applicationVersion As String,
                                                    appliedUser As Long,
                                                    backupPath As String) As VelratoItemMasterMigrationResult
        ValidateDatabaseContext(connection, transaction)
        ' Taking the lock before the "required" check makes concurrent callers run one after
        ' another. A second caller waits up to the lock timeout and, once the first commits,
        ' normally takes the skip branch.
        AcquireMigrationLock(connection, transaction)

        ' When nothing is required, the current item count is returned as SkippedCount and no
        ' schema work is done.
        If Not SilaItemTaxonomyMigrationService.IsMigrationRequired(connection, transaction) Then
            Return New VelratoItemMasterMigrationResult() With {
                .Status = SilaItemMasterMigrationStatus.Skipped,
                .SkippedCount = ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem")),
                .Message = "ITEM_TAXONOMY_MIGRATION_ALREADY_APPLIED"
            }
        End If

        If Not TableExists(connection, transaction, "TblItem") Then
            Throw New InvalidOperationException("ITEM_MASTER_MIGRATION_REQUIRES_TBLITEM")
        End If
        If Not ColumnExists(connection, transaction, "TblItem", "ItemID") Then
            Throw New InvalidOperationException("ITEM_MASTER_MIGRATION_REQUIRES_TBLITEM_ITEMID")
        End If

        Dim legacyGroupExists = ColumnExists(connection, transaction, "TblItem", "ItemGroup")
        Dim legacyClassificationExists = ColumnExists(connection, transaction, "TblItem", "ItemAltasnef")

        ' Neither legacy text column exists, so there is nothing to convert and only the final
        ' schema is ensured and checked.
        If Not legacyGroupExists AndAlso Not legacyClassificationExists Then
            Return RepairFinalSchemaWithoutLegacyText(connection,
                                                      transaction,
                                                      applicationVersion,
                                                      appliedUser,
                                                      backupPath)
        End If

        ' Exactly one of the two legacy columns exists. That shape is neither legacy nor final, so
        ' the run stops before anything is staged.
        If Not legacyGroupExists OrElse Not legacyClassificationExists Then
            Throw New InvalidOperationException("ITEM_MASTER_LEGACY_COLUMNS_ARE_INCOMPLETE")
        End If

        ' These checks run before any staging so that a table that already holds final IDs or
        ' codes is never overwritten from legacy text.
        RejectMeaningfulMixedFinalAssignments(connection, transaction)
        RejectUnexpectedLegacyDependencies(connection, transaction)

        ' Row counts are captured before any change so ValidateFinalState can compare against
        ' them. The optional tables stay Nothing when absent.
        Dim expectedItemCount = ToInteger(ExecuteScalar(connection,
                                                       transaction,
                                                       "SELECT COUNT(*) FROM dbo.TblItem"))
        Dim expectedGroupSheetRows As Integer? = Nothing
        Dim expectedMemoLineRows As Integer? = Nothing
        If TableExists(connection, transaction, "TblItemGroupAndSheet") Then
            expectedGroupSheetRows = ToInteger(ExecuteScalar(
                connection,
                transaction,
                "SELECT COUNT(*) FROM dbo.TblItemGroupAndSheet"))
        End If

        If TableExists(connection, transaction, "TblItemJardMemoLine") Then
            expectedMemoLineRows = ToInteger(ExecuteScalar(
                connection,
                transaction,
                "SELECT COUNT(*) FROM dbo.TblItemJardMemoLine"))
        End If

        ' The in-memory table is kept for the whole run. It feeds the item stage and, at the end,
        ' the per-item result list, even after the legacy columns are dropped.
        Dim legacyItems = LoadLegacyItems(connection, transaction)
        ' All three stages must be filled before DropLegacyStorageColumns, because after that drop
        ' the legacy text exists only in these temp tables.
        CreateAndBulkCopyLegacyItemStage(connection, transaction, legacyItems)
        Dim hasGroupSheet = CreateAndBulkCopyGroupSheetStage(connection, transaction)
        Dim hasMemoLines = CreateAndBulkCopyMemoLineStage(connection, transaction)
        ' Master tables and their protected rows must exist before legacy groups and
        ' classifications are inserted and mapped to IDs.
        EnsureMasterTables(connection, transaction, True)
        EnsureProtectedMasterRows(connection, transaction, appliedUser)
        InsertLegacyGroupsAndClassifications(connection,
                                             transaction,
                                             appliedUser,
                                             hasGroupSheet,
                                             hasMemoLines)
        MapLegacyStageToMasterIds(connection, transaction)
        ValidateStagedLegacyMappings(connection, transaction)
        ' The item columns must exist before codes are allocated and mappings applied, and later
        ' steps rely on this order.
        EnsureItemColumns(connection, transaction, True)
        AllocateLegacyItemCodes(connection, transaction)
        ApplyLegacyItemMappings(connection, transaction)
        ConvertOptionalReferenceTables(connection, transaction, hasGroupSheet, hasMemoLines)
        RebuildItemFullName(connection, transaction)
        RewriteViewFatora(connection, transaction)
        ' Dependencies are checked before the legacy columns are dropped, after the view has been
        ' rewritten.
        EnsureNoRemainingColumnDependencies(connection, transaction)
        DropLegacyStorageColumns(connection, transaction, hasGroupSheet)
        EnsureFinalKeysAndIndexes(connection, transaction)
        ValidateFinalState(connection,
                           transaction,
                           expectedItemCount,
                           expectedGroupSheetRows,
                           expectedMemoLineRows)

        Dim groupCount = ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemGroup"))
        Dim classificationCount = ToInteger(ExecuteScalar(connection,
                                                         transaction,
                                                         "SELECT COUNT(*) FROM dbo.TblItemClassification"))
        ' The marker is written inside the same transaction, so a rollback from a later failure,
        ' including in the taxonomy step, removes it as well.
        WriteSuccessMarker(connection, transaction, applicationVersion, appliedUser, backupPath, expectedItemCount, groupCount, classificationCount)

        SilaItemTaxonomyMigrationService.MigrateWithinTransaction(connection, transaction, applicationVersion, appliedUser)

        Dim result As New VelratoItemMasterMigrationResult() With {
            .Status = SilaItemMasterMigrationStatus.Migrated,
            .MigratedCount = expectedItemCount,
            .Message = "ITEM_MASTER_MIGRATION_COMPLETED"
        }
        ' Per-item results come from the snapshot loaded before conversion. For example, group "A"
        ' with an empty classification gives "A / ", which Trim turns into "A /", and two empty
        ' values give "/".
        For Each row As DataRow In legacyItems.Rows
            Dim legacyGroup = SafeString(row("LegacyGroup"))
            Dim legacyClassification = SafeString(row("LegacyClassification"))
            result.Items.Add(New VelratoItemMasterMigrationItemResult() With {
                .ItemID = Convert.ToInt64(row("ItemID"), CultureInfo.InvariantCulture),
                .LegacyDisplayName = (legacyGroup & " / " & legacyClassification).Trim(),
                .NormalizedDisplayName = (SafeString(row("NormalizedGroup")) & " / " & SafeString(row("NormalizedClassification"))).Trim(),
                .Status = SilaItemMasterMigrationStatus.Migrated,
                .Message = ""
            })
        Next
        Return result
    End Function
#End Region

#Region "Lock and already-applied completion"
    ''' <summary>
    ''' With LockOwner Transaction the lock is released only when the caller's transaction commits
    ''' or rolls back. LockTimeout is in milliseconds, here 60 seconds. Return values 0 and 1 both
    ''' mean the lock was granted.
    ''' </summary>
    Private Shared Sub AcquireMigrationLock(connection As SqlConnection, transaction As SqlTransaction)
        Dim lockResult = ToInteger(ExecuteScalar(connection,
            transaction,
            "DECLARE @LockResult int;
EXEC @LockResult=sys.sp_getapplock
    @Resource=N'TelvaBex:InventoryItemMasterV1',
    @LockMode=N'Exclusive',
    @LockOwner=N'Transaction',
    @LockTimeout=60000;
SELECT @LockResult;"))
        ' Negative values identify every sp_getapplock error/timeout/deadlock return.
        If lockResult < 0 Then
            Throw New InvalidOperationException("ITEM_MASTER_MIGRATION_LOCK_FAILED")
        End If
    End Sub

    ''' <summary>
    ''' Reads the item count stored with this migration's marker row and reports it as a skipped
    ''' result without touching any schema.
    ''' </summary>
    Private Shared Function AlreadyAppliedResult(connection As SqlConnection, transaction As SqlTransaction) As VelratoItemMasterMigrationResult
        Dim itemCount As Integer
        Using command As New SqlCommand("SELECT ItemCount FROM dbo.TblSchemaMigration WHERE MigrationKey=@MigrationKey", connection, transaction)
            command.Parameters.Add("@MigrationKey", SqlDbType.NVarChar, 100).Value = MigrationKey
            itemCount = ToInteger(command.ExecuteScalar())
        End Using
        Return New VelratoItemMasterMigrationResult() With {
            .Status = SilaItemMasterMigrationStatus.Skipped,
            .SkippedCount = itemCount,
            .Message = "ITEM_MASTER_MIGRATION_ALREADY_APPLIED"
        }
    End Function

    ''' <summary>
    ''' Used when both legacy text columns are already gone. It ensures the master tables, protected
    ''' rows and item columns, fills a missing category with the uncategorized category, and then
    ''' requires every item to already have a code. No stages are created, so the optional-table
    ''' counts passed to validation are Nothing.
    ''' </summary>
    Private Shared Function RepairFinalSchemaWithoutLegacyText(connection As SqlConnection,
                                                               transaction As SqlTransaction,
                                                               applicationVersion As String,
                                                               appliedUser As Long,
                                                               backupPath As String) As VelratoItemMasterMigrationResult
        EnsureMasterTables(connection, transaction, True)
        EnsureProtectedMasterRows(connection, transaction, appliedUser)
        EnsureItemColumns(connection, transaction, True)

        Dim expectedItemCount = ToInteger(ExecuteScalar(connection,
                                                       transaction,
                                                       "SELECT COUNT(*) FROM dbo.TblItem"))
        ' Only NULL categories change. The subquery finds the row with UncategorizedCode, which
        ' EnsureProtectedMasterRows has just ensured in this transaction.
        ExecuteNonQuery(connection,
                        transaction,
                        "UPDATE dbo.TblItem
 SET ItemCategoryID=(SELECT CategoryID FROM dbo.TblItemCategory WHERE CategoryCode=N'" & UncategorizedCode & "')
 WHERE ItemCategoryID IS NULL;")
        ' A code that is NULL, empty or only spaces counts as missing. For example, with ItemCode
        ' N'  ' the item counts here, and the repair aborts because there is no legacy text to
        ' derive a code from.
        If ToInteger(ExecuteScalar(connection,
                                   transaction,
                                   "SELECT COUNT(*) FROM dbo.TblItem WHERE NULLIF(LTRIM(RTRIM(ISNULL(ItemCode,N''))),N'') IS NULL")) > 0 Then
            Throw New InvalidOperationException("ITEM_MASTER_SCHEMA_REPAIR_REQUIRES_LEGACY_ITEM_CODES")
        End If

        EnsureFinalKeysAndIndexes(connection, transaction)
        ValidateFinalState(connection, transaction, expectedItemCount, Nothing, Nothing)

        Dim groupCount = ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemGroup"))
        Dim classificationCount = ToInteger(ExecuteScalar(connection,
                                                         transaction,
                                                         "SELECT COUNT(*) FROM dbo.TblItemClassification"))
        WriteSuccessMarker(connection,
                           transaction,
                           applicationVersion,
                           appliedUser,
                           backupPath,
                           expectedItemCount,
                           groupCount,
                           classificationCount)

        SilaItemTaxonomyMigrationService.MigrateWithinTransaction(connection, transaction, applicationVersion, appliedUser)

        Return New VelratoItemMasterMigrationResult() With {
            .Status = SilaItemMasterMigrationStatus.Migrated,
            .MigratedCount = expectedItemCount,
            .Message = "ITEM_MASTER_MIGRATION_SCHEMA_REPAIRED"
        }
    End Function
#End Region

#Region "Validation helpers"
    ''' <summary>
    ''' ISNULL makes missing legacy text an empty string, and ORDER BY ItemID keeps staged and
    ''' reported rows in a fixed order. Raw and normalized values are kept side by side: the
    ''' normalized ones drive mapping, and the raw ones only appear in results.
    ''' </summary>
    Private Shared Function LoadLegacyItems(connection As SqlConnection, transaction As SqlTransaction) As DataTable
        Dim source = ExecuteDataTable(connection,
            transaction,
            "SELECT ItemID,
        CONVERT(nvarchar(max),ISNULL(ItemGroup,N'')) AS ItemGroup,
        CONVERT(nvarchar(max),ISNULL(ItemAltasnef,N'')) AS ItemAltasnef
 FROM dbo.TblItem
 ORDER BY ItemID")
        Dim legacyItems As New DataTable()
        legacyItems.Columns.Add("ItemID", GetType(Long))
        legacyItems.Columns.Add("LegacyGroup", GetType(String))
        legacyItems.Columns.Add("LegacyClassification", GetType(String))
        legacyItems.Columns.Add("NormalizedGroup", GetType(String))
        legacyItems.Columns.Add("NormalizedClassification", GetType(String))
        For Each sourceRow As DataRow In source.Rows
            Dim legacyGroup = SafeString(sourceRow("ItemGroup"))
            Dim legacyClassification = SafeString(sourceRow("ItemAltasnef"))
            legacyItems.Rows.Add(
                Convert.ToInt64(sourceRow("ItemID"), CultureInfo.InvariantCulture),
                legacyGroup,
                legacyClassification,
                SilaItemMasterCore.NormalizeLegacyDisplayName(legacyGroup),
                SilaItemMasterCore.NormalizeLegacyDisplayName(legacyClassification))
        Next
        Return legacyItems
    End Function

    ''' <summary>
    ''' Any non-blank ItemCode or any non-NULL final ID column on TblItem means final data already
    ''' sits beside legacy text. The run then stops instead of choosing between the two. Only final
    ''' columns that exist are checked.
    ''' </summary>
    Private Shared Sub RejectMeaningfulMixedFinalAssignments(connection As SqlConnection,
                                                             transaction As SqlTransaction)
        Dim checks As New List(Of String)
        If ColumnExists(connection, transaction, "TblItem", "ItemCode") Then
            ' A code of only spaces counts as empty here, so a leftover blank default does not
            ' block the run.
            checks.Add("NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(max),ItemCode))),N'') IS NOT NULL")
        End If
        For Each columnName In {"ItemCategoryID", "ItemGroupID", "ItemClassificationID"}
            If ColumnExists(connection, transaction, "TblItem", columnName) Then
                checks.Add(QuoteIdentifier(columnName) & " IS NOT NULL")
            End If
        Next
        ' For example, if ItemCode and ItemGroupID exist, the query is "SELECT COUNT(*) FROM
        ' dbo.TblItem WHERE <blank-code test> OR [ItemGroupID] IS NOT NULL", and one matching row
        ' is enough to throw.
        If checks.Count > 0 AndAlso
           ToInteger(ExecuteScalar(connection,
                                   transaction,
                                   "SELECT COUNT(*) FROM dbo.TblItem WHERE " & String.Join(" OR ", checks.ToArray()))) > 0 Then
            Throw New InvalidOperationException("ITEM_MASTER_MIXED_SCHEMA_REQUIRES_REVIEW: TblItem")
        End If

        ' The group sheet counts as mixed only when it has both the legacy ItemGroup column and a
        ' filled ItemGroupID.
        If TableExists(connection, transaction, "TblItemGroupAndSheet") AndAlso
           ColumnExists(connection, transaction, "TblItemGroupAndSheet", "ItemGroup") AndAlso
           ColumnExists(connection, transaction, "TblItemGroupAndSheet", "ItemGroupID") AndAlso
           ToInteger(ExecuteScalar(connection,
                                   transaction,
                                   "SELECT COUNT(*) FROM dbo.TblItemGroupAndSheet WHERE ItemGroupID IS NOT NULL")) > 0 Then
            Throw New InvalidOperationException("ITEM_MASTER_MIXED_SCHEMA_REQUIRES_REVIEW: TblItemGroupAndSheet")
        End If

        ' Memo lines are checked only while at least one legacy text column remains, and then only
        ' against whichever final ID columns exist.
        If TableExists(connection, transaction, "TblItemJardMemoLine") AndAlso
           (ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemGroup") OrElse
            ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemAltasnef")) Then
            Dim memoChecks As New List(Of String)
            If ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemGroupID") Then
                memoChecks.Add("ItemGroupID IS NOT NULL")
            End If
            If ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemClassificationID") Then
                memoChecks.Add("ItemClassificationID IS NOT NULL")
            End If
            If memoChecks.Count > 0 AndAlso
               ToInteger(ExecuteScalar(connection,
                                       transaction,
                                       "SELECT COUNT(*) FROM dbo.TblItemJardMemoLine WHERE " & String.Join(" OR ", memoChecks.ToArray()))) > 0 Then
                Throw New InvalidOperationException("ITEM_MASTER_MIXED_SCHEMA_REQUIRES_REVIEW: TblItemJardMemoLine")
            End If
        End If
    End Sub

    ''' <summary>
    ''' The # temp table belongs to this connection's session and disappears when the session ends.
    ''' COLLATE DATABASE_DEFAULT keeps later comparisons with database columns free of collation
    ''' conflicts with tempdb.
    ''' </summary>
    Private Shared Sub CreateAndBulkCopyLegacyItemStage(connection As SqlConnection,
                                                        transaction As SqlTransaction,
                                                        legacyItems As DataTable)
        ' ItemCode, ItemGroupID and ItemClassificationID are left NULL on purpose. They are filled
        ' later by MapLegacyStageToMasterIds and AllocateLegacyItemCodes, which run on this table.
        ExecuteNonQuery(connection, transaction,
            "CREATE TABLE #SilaLegacyItemStage(
    ItemID bigint NOT NULL PRIMARY KEY,
    LegacyGroup nvarchar(max) COLLATE DATABASE_DEFAULT NOT NULL,
    LegacyClassification nvarchar(max) COLLATE DATABASE_DEFAULT NOT NULL,
    NormalizedGroup nvarchar(200) COLLATE DATABASE_DEFAULT NOT NULL,
    NormalizedClassification nvarchar(200) COLLATE DATABASE_DEFAULT NOT NULL,
    ItemCode nvarchar(50) COLLATE DATABASE_DEFAULT NULL,
    ItemGroupID bigint NULL,
    ItemClassificationID bigint NULL);")
        ' The primary key on ItemID rejects a duplicate ItemID and fails the whole run. Normalized
        ' values must fit nvarchar(200) or the copy fails.
        Using bulkCopy As New SqlBulkCopy(connection, SqlBulkCopyOptions.CheckConstraints, transaction)
            bulkCopy.DestinationTableName = "#SilaLegacyItemStage"
            ' This item copy gets 120 seconds, while the other stage copies keep the SqlBulkCopy
            ' default of 30 seconds.
            bulkCopy.BulkCopyTimeout = 120
            bulkCopy.ColumnMappings.Add("ItemID", "ItemID")
            bulkCopy.ColumnMappings.Add("LegacyGroup", "LegacyGroup")
            bulkCopy.ColumnMappings.Add("LegacyClassification", "LegacyClassification")
            bulkCopy.ColumnMappings.Add("NormalizedGroup", "NormalizedGroup")
            bulkCopy.ColumnMappings.Add("NormalizedClassification", "NormalizedClassification")
            bulkCopy.WriteToServer(legacyItems)
        End Using
    End Sub

    ''' <summary>
    ''' Returns False, and stages nothing, when the table or its legacy ItemGroup column is absent.
    ''' The result tells later steps whether a group-sheet stage exists.
    ''' </summary>
    Private Shared Function CreateAndBulkCopyGroupSheetStage(connection As SqlConnection,
                                                             transaction As SqlTransaction) As Boolean
        If Not TableExists(connection, transaction, "TblItemGroupAndSheet") OrElse
           Not ColumnExists(connection, transaction, "TblItemGroupAndSheet", "ItemGroup") Then
            Return False
        End If
        ' IDNumber is the stage key. Without it, staged rows could not be matched back to sheet
        ' rows.
        If Not ColumnExists(connection, transaction, "TblItemGroupAndSheet", "IDNumber") Then
            Throw New InvalidOperationException("ITEM_MASTER_GROUP_SHEET_REQUIRES_IDNUMBER")
        End If

        Dim source = ExecuteDataTable(connection,
            transaction,
            "SELECT IDNumber,CONVERT(nvarchar(max),ISNULL(ItemGroup,N'')) AS ItemGroup FROM dbo.TblItemGroupAndSheet ORDER BY IDNumber")
        Dim staged As New DataTable()
        staged.Columns.Add("IDNumber", GetType(Long))
        staged.Columns.Add("NormalizedGroup", GetType(String))
        For Each sourceRow As DataRow In source.Rows
            staged.Rows.Add(
                Convert.ToInt64(sourceRow("IDNumber"), CultureInfo.InvariantCulture),
                SilaItemMasterCore.NormalizeLegacyDisplayName(SafeString(sourceRow("ItemGroup"))))
        Next
        ' Each IDNumber appears once because it is the primary key, and the normalized group must
        ' fit nvarchar(200).
        ExecuteNonQuery(connection, transaction,
            "CREATE TABLE #SilaLegacyGroupSheetStage(
    IDNumber bigint NOT NULL PRIMARY KEY,
    NormalizedGroup nvarchar(200) COLLATE DATABASE_DEFAULT NOT NULL);")
        Using bulkCopy As New SqlBulkCopy(connection, SqlBulkCopyOptions.CheckConstraints, transaction)
            bulkCopy.DestinationTableName = "#SilaLegacyGroupSheetStage"
            bulkCopy.ColumnMappings.Add("IDNumber", "IDNumber")
            bulkCopy.ColumnMappings.Add("NormalizedGroup", "NormalizedGroup")
            bulkCopy.WriteToServer(staged)
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Stages memo lines when at least one legacy text column exists. A missing column is replaced
    ''' by an empty string, so the other can still be converted.
    ''' </summary>
    Private Shared Function CreateAndBulkCopyMemoLineStage(connection As SqlConnection,
                                                           transaction As SqlTransaction) As Boolean
        If Not TableExists(connection, transaction, "TblItemJardMemoLine") Then Return False
        Dim hasGroup = ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemGroup")
        Dim hasClassification = ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemAltasnef")
        If Not hasGroup AndAlso Not hasClassification Then
            Return False
        End If
        If Not ColumnExists(connection, transaction, "TblItemJardMemoLine", "JardSessionLineID") Then
            Throw New InvalidOperationException("ITEM_MASTER_MEMO_LINE_REQUIRES_JARDSESSIONLINEID")
        End If

        ' Without an ItemID column, ItemExists is always 0 and ItemID is NULL, so any line with
        ' non-blank normalized text fails the next check.
        Dim hasItemID = ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemID")
        Dim groupExpression = If(hasGroup,
                                 "CONVERT(nvarchar(max),ISNULL(l.ItemGroup,N''))",
                                 "CONVERT(nvarchar(max),N'')")
        Dim classificationExpression = If(hasClassification,
                                          "CONVERT(nvarchar(max),ISNULL(l.ItemAltasnef,N''))",
                                          "CONVERT(nvarchar(max),N'')")
        Dim itemIDExpression = If(hasItemID,
                                  "CONVERT(bigint,l.ItemID)",
                                  "CONVERT(bigint,NULL)")
        Dim itemExistsExpression = If(hasItemID,
                                      "CONVERT(bit,CASE WHEN i.ItemID IS NULL THEN 0 ELSE 1 END)",
                                      "CONVERT(bit,0)")
        ' The LEFT JOIN keeps memo lines whose item has no row in TblItem. ItemExists then marks
        ' them as 0 instead of dropping them.
        Dim itemJoin = If(hasItemID,
                          " LEFT JOIN dbo.TblItem i ON i.ItemID=l.ItemID",
                          "")
        Dim source = ExecuteDataTable(connection,
            transaction,
            "SELECT CONVERT(bigint,l.JardSessionLineID) AS JardSessionLineID,
        " & itemIDExpression & " AS ItemID,
        " & groupExpression & " AS LegacyGroup,
        " & classificationExpression & " AS LegacyClassification,
        " & itemExistsExpression & " AS ItemExists
 FROM dbo.TblItemJardMemoLine l" & itemJoin & "
 ORDER BY l.JardSessionLineID;")
        Dim staged As New DataTable()
        staged.Columns.Add("JardSessionLineID", GetType(Long))
        staged.Columns.Add("ItemID", GetType(Long))
        staged.Columns.Add("NormalizedGroup", GetType(String))
        staged.Columns.Add("NormalizedClassification", GetType(String))
        staged.Columns.Add("ItemExists", GetType(Boolean))
        For Each sourceRow As DataRow In source.Rows
            Dim normalizedGroup = SilaItemMasterCore.NormalizeLegacyDisplayName(SafeString(sourceRow("LegacyGroup")))
            Dim normalizedClassification = SilaItemMasterCore.NormalizeLegacyDisplayName(SafeString(sourceRow("LegacyClassification")))
            Dim itemExists = Convert.ToBoolean(sourceRow("ItemExists"), CultureInfo.InvariantCulture)
            If (normalizedGroup <> "" OrElse normalizedClassification <> "") AndAlso Not itemExists Then
                Throw New InvalidOperationException("ITEM_MASTER_MEMO_LINE_ITEM_MAPPING_INCOMPLETE: " & SafeString(sourceRow("JardSessionLineID")))
            End If
            staged.Rows.Add(
                Convert.ToInt64(sourceRow("JardSessionLineID"), CultureInfo.InvariantCulture),
                If(sourceRow.IsNull("ItemID"), DBNull.Value, sourceRow("ItemID")),
                normalizedGroup,
                normalizedClassification,
                itemExists)
        Next
        ' ItemGroupID and ItemClassificationID start NULL and are filled by the mapping steps that
        ' run after staging.
        ExecuteNonQuery(connection, transaction,
            "CREATE TABLE #SilaLegacyMemoLineStage(
    JardSessionLineID bigint NOT NULL PRIMARY KEY,
    ItemID bigint NULL,
    NormalizedGroup nvarchar(200) COLLATE DATABASE_DEFAULT NOT NULL,
    NormalizedClassification nvarchar(200) COLLATE DATABASE_DEFAULT NOT NULL,
    ItemExists bit NOT NULL,
    ItemGroupID bigint NULL,
    ItemClassificationID bigint NULL);")
        Using bulkCopy As New SqlBulkCopy(connection, SqlBulkCopyOptions.CheckConstraints, transaction)
            bulkCopy.DestinationTableName = "#SilaLegacyMemoLineStage"
            bulkCopy.ColumnMappings.Add("JardSessionLineID", "JardSessionLineID")
            bulkCopy.ColumnMappings.Add("ItemID", "ItemID")
            bulkCopy.ColumnMappings.Add("NormalizedGroup", "NormalizedGroup")
            bulkCopy.ColumnMappings.Add("NormalizedClassification", "NormalizedClassification")
            bulkCopy.ColumnMappings.Add("ItemExists", "ItemExists")
            bulkCopy.WriteToServer(staged)
        End Using
        Return True
    End Function

#End Region

End Class
