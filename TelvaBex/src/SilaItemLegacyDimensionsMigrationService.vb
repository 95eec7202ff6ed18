' Brings a SQL Server item schema to a category-based layout and copies legacy item group and
' classification values into filter dimensions, all inside one caller-supplied transaction.
' ReadinessFailure inspects tables, columns, views, constraints, indexes and data, and returns the
' first failure code, or an empty string when the schema is ready. MigrateWithinTransaction takes
' an application lock and stops early when ReadinessFailure reports nothing to do. Otherwise it
' creates storage, runs the related migration services, imports legacy rows once, writes a marker
' row, builds views, and repeats the readiness check before returning. The small helpers at the
' end run every statement on the same connection and transaction with a 120-second timeout.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class SilaItemLegacyDimensionsMigrationService
    ''' <summary>
    ''' Key written to TblSchemaMigration after a legacy import. HasMarker looks for it so that the
    ''' import runs only once per database.
    ''' </summary>
    Public Const MigrationKey As String = "InventoryItemLegacyDimensionsV6"

    ''' <summary>
    ''' Private constructor, so the class is only used through its Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function IsMigrationRequired(connection As SqlConnection, Optional transaction As SqlTransaction = Nothing) As Boolean
        ' ReadinessFailure signals a ready schema with an empty string, so any non-empty code
        ' means the migration still has work to do.
        Return ReadinessFailure(connection, transaction) <> ""
    End Function

    ''' <summary>
    ''' Returns a code naming the first check that failed, such as "ITEM_SCHEMA_COLUMN_MISSING:
    ''' TblItem.ItemCode". The checks run in a fixed order: tables, columns, views, filter
    ''' dimensions, marker, column type, foreign keys, indexes, then data. Only the first failure is
    ''' reported.
    ''' </summary>
    Public Shared Function ReadinessFailure(connection As SqlConnection, transaction As SqlTransaction) As String
        ' One case-insensitive set holds bare table names and "Table.Column" keys, so later checks
        ' can test both with Contains.
        Dim tables As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' The LEFT JOIN returns every listed table with each of its columns. A table's name is
        ' added even when its column value comes back NULL.
        Using cmd As New SqlCommand("SELECT t.name, c.name FROM sys.tables t LEFT JOIN sys.columns c ON c.object_id=t.object_id WHERE t.schema_id=SCHEMA_ID(N'dbo') AND t.name IN (N'TblItem',N'TblItemCategory',N'TblItemCodeSeries',N'TblSchemaMigration',N'TblItemLegacyTaxonomy',N'TblItemCategoryAndSheet',N'TblItemFilterGroupAndSheet')", connection, transaction)
            cmd.CommandTimeout = 120
            Using reader As SqlDataReader = cmd.ExecuteReader()
                Do While reader.Read()
                    Dim name = reader.GetString(0)
                    tables.Add(name)
                    ' Each column becomes a key such as "TblItem.ItemCode" in the same set as the
                    ' table names.
                    If Not reader.IsDBNull(1) Then tables.Add(name & "." & reader.GetString(1))
                Loop
            End Using
        End Using
        Dim views As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using cmd As New SqlCommand("SELECT name FROM sys.views WHERE schema_id=SCHEMA_ID(N'dbo') AND name IN (N'ViewItemCategoryPath',N'ViewItemCategoryClosure',N'ViewItemEffectiveSheetScope',N'ViewItemEffectiveSheetDefinitions',N'ViewItemEffectivePrintGroup')", connection, transaction)
            cmd.CommandTimeout = 120
            Using reader As SqlDataReader = cmd.ExecuteReader()
                Do While reader.Read() : views.Add(reader.GetString(0)) : Loop
            End Using
        End Using
        ' Tables are checked before columns. When a table is missing, the message names the table
        ' rather than its first column.
        For Each required In {"TblItem", "TblItemCategory", "TblItemCodeSeries", "TblSchemaMigration", "TblItemLegacyTaxonomy", "TblItemCategoryAndSheet", "TblItemFilterGroupAndSheet"}
            If Not tables.Contains(required) Then Return "ITEM_SCHEMA_TABLE_MISSING: " & required
        Next
        For Each required In {"ItemID", "ItemCode", "ItemCategoryID", "ItemFilterGroupID", "ItemFilterClassificationID"}
            If Not tables.Contains("TblItem." & required) Then Return "ITEM_SCHEMA_COLUMN_MISSING: TblItem." & required
        Next
        For Each required In {"CategoryID", "CategoryCode", "CategoryName", "ParentCategoryID", "SortOrder", "IsActive", "IsSystem", "Del"}
            If Not tables.Contains("TblItemCategory." & required) Then Return "ITEM_SCHEMA_COLUMN_MISSING: TblItemCategory." & required
        Next
        ' Each spec is "Table|col1,col2,...". For example,
        ' "TblItemCategoryAndSheet|SheetID,ItemCategoryID" splits into parts(0) =
        ' "TblItemCategoryAndSheet" and two column names, each checked as
        ' "TblItemCategoryAndSheet.SheetID" and so on.
        For Each spec In {"TblItemCodeSeries|SeriesID,SeriesCode,SeriesName,Prefix,Suffix,DigitCount,NextNumber,IsDefault,AllowManual,IsActive,IsSystem,Del", "TblItemLegacyTaxonomy|ItemID,LegacyGroupName,LegacyClassificationName,MigratedCategoryID,MigratedCategoryPath", "TblSchemaMigration|MigrationKey,ApplicationVersion,AppliedAt,AppliedUser,BackupPath,ItemCount,GroupCount,ClassificationCount", "TblItemCategoryAndSheet|SheetID,ItemCategoryID", "TblItemFilterGroupAndSheet|SheetID,FilterGroupID"}
            Dim parts = spec.Split("|"c)
            For Each column In parts(1).Split(","c)
                If Not tables.Contains(parts(0) & "." & column) Then Return "ITEM_SCHEMA_COLUMN_MISSING: " & parts(0) & "." & column
            Next
        Next
        For Each required In {"ViewItemCategoryPath", "ViewItemCategoryClosure", "ViewItemEffectiveSheetScope", "ViewItemEffectiveSheetDefinitions", "ViewItemEffectivePrintGroup"}
            If Not views.Contains(required) Then Return "ITEM_SCHEMA_VIEW_MISSING: " & required
        Next
        ' Selects the overload of the filter-dimension service's check that matches whether a
        ' transaction was passed. If that check reports true, this step fails.
        If If(transaction Is Nothing, SilaItemFilterDimensionsMigrationService.IsMigrationRequired(connection), SilaItemFilterDimensionsMigrationService.IsMigrationRequired(connection, transaction)) Then Return "ITEM_SCHEMA_FILTER_DIMENSIONS_INCOMPLETE"
        ' An import is still owed unless a marker from one of the earlier migration keys, or from
        ' this one, exists in TblSchemaMigration.
        If Not HasPriorMigration(connection, transaction) AndAlso Not HasMarker(connection, transaction, MigrationKey) Then Return "ITEM_LEGACY_DIMENSIONS_IMPORT_REQUIRED"
        ' Requires exactly one TblItem.ItemCategoryID column that is nullable and has
        ' system_type_id 127. A NOT NULL column fails here.
        If Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItem') AND name=N'ItemCategoryID' AND system_type_id=127 AND is_nullable=1") <> 1 Then Return "ITEM_SCHEMA_CATEGORY_REFERENCE_INVALID"
        For Each fk In {"FK_TblItem_Category", "FK_TblItemCategory_Parent"}
            If Not SilaItemMasterMigrationService.ForeignKeyIsUsable(connection, transaction, fk) Then Return "ITEM_SCHEMA_CONSTRAINT_INVALID: " & fk
        Next
        ' TblItemJardMemoLine is optional. The check only applies when the table exists, and then
        ' its ItemCategoryID must have the same shape as TblItem's.
        If HasTable(connection, transaction, "TblItemJardMemoLine") AndAlso Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemJardMemoLine') AND name=N'ItemCategoryID' AND system_type_id=127 AND is_nullable=1") <> 1 Then Return "ITEM_SCHEMA_COLUMN_INVALID: TblItemJardMemoLine.ItemCategoryID"
        Dim indexFailure = IndexReadinessFailure(connection, transaction)
        If indexFailure <> "" Then Return indexFailure
        ' Counts items whose ItemCategoryID points at no category row. Any such item fails
        ' readiness.
        If Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem i LEFT JOIN dbo.TblItemCategory c ON c.CategoryID=i.ItemCategoryID WHERE i.ItemCategoryID IS NOT NULL AND c.CategoryID IS NULL") <> 0 Then Return "ITEM_CATEGORY_ORPHAN_ITEM"
        ' A code that is NULL, empty or only spaces becomes NULL through NULLIF, so all three
        ' cases count as empty.
        If Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemCategory WHERE NULLIF(LTRIM(RTRIM(CategoryCode)),N'') IS NULL") <> 0 Then Return "ITEM_CATEGORY_CODE_EMPTY"
        ' Total rows minus distinct codes. For example, codes A, A, B give 3 - 2 = 1, which is
        ' reported as duplicated.
        If Scalar(connection, transaction, "SELECT COUNT(*)-COUNT(DISTINCT CategoryCode) FROM dbo.TblItemCategory") <> 0 Then Return "ITEM_CATEGORY_CODE_DUPLICATED"
        ' The return value of Load is not used here. Any exception it raises propagates to the
        ' caller instead of becoming a failure code.
        VelratoItemCategoryHierarchyService.Load(connection, transaction)
        Return ""
    End Function

    ''' <summary>
    ''' The transaction must belong to the given connection. All DDL and data changes share it, and
    ''' the result is Skipped when nothing is required. It is Migrated otherwise, with MigratedCount
    ''' set to the item count only when legacy data was imported.
    ''' </summary>
    Public Shared Function MigrateWithinTransaction(connection As SqlConnection, transaction As SqlTransaction, applicationVersion As String, appliedUser As Long) As VelratoItemMasterMigrationResult
        If transaction Is Nothing OrElse Not ReferenceEquals(transaction.Connection, connection) Then Throw New ArgumentException("ITEM_MIGRATION_TRANSACTION_REQUIRED")
        ' With XACT_ABORT on, a runtime error in any later statement aborts the whole transaction
        ' instead of leaving it half applied.
        Execute(connection, transaction, "SET XACT_ABORT ON;")
        ' The lock is owned by the transaction, so it is held until commit or rollback.
        ' sp_getapplock returns a negative value on timeout or failure; here that means 60 seconds
        ' without the lock.
        If Scalar(connection, transaction, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'TelvaBex:InventoryItemTaxonomyV2',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=60000; SELECT @r;") < 0 Then Throw New InvalidOperationException("ITEM_MIGRATION_LOCK_FAILED")
        ' Readiness is checked only after the lock is held, so two concurrent callers cannot both
        ' decide to migrate.
        If Not IsMigrationRequired(connection, transaction) Then Return New VelratoItemMasterMigrationResult With {.Status = SilaItemMasterMigrationStatus.Skipped}
        If Not HasTable(connection, transaction, "TblItem") OrElse Not HasColumn(connection, transaction, "TblItem", "ItemID") Then Throw New InvalidOperationException("ITEM_SCHEMA_TABLE_MISSING: TblItem.ItemID")
        ' Decided before any schema change below. Import happens only when no earlier marker
        ' exists and none of the category tables or category references hold data yet.
        Dim importData = Not HasPriorMigration(connection, transaction) AndAlso Not HasMarker(connection, transaction, MigrationKey) AndAlso Not HasPriorCategoryData(connection, transaction)
        ' If an import is planned but legacy filter columns already hold values, the database is
        ' partly migrated. The method throws rather than overwriting them.
        If importData AndAlso (HasColumn(connection, transaction, "TblItem", "ItemFilterGroupID") OrElse HasColumn(connection, transaction, "TblItem", "ItemFilterClassificationID")) Then
            For Each column In {"ItemFilterGroupID", "ItemFilterClassificationID"}
                If HasColumn(connection, transaction, "TblItem", column) AndAlso Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem WHERE " & column & " IS NOT NULL") > 0 Then Throw New InvalidOperationException("ITEM_LEGACY_DIMENSIONS_AMBIGUOUS_PARTIAL_STATE: TblItem." & column)
            Next
        End If

        ' Item count taken before any change. It is compared again at the end and stored in the
        ' marker.
        Dim count = Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem")
        ' Captured before EnsureItemColumns runs, so it reflects whether ItemCode existed when
        ' this call started. Codes are generated only in that case.
        Dim initializeCodes = Not HasColumn(connection, transaction, "TblItem", "ItemCode")
        SilaItemMasterMigrationService.EnsureMasterTables(connection, transaction, False)
        SilaItemMasterMigrationService.EnsureItemColumns(connection, transaction, False)
        ' Must run before EnsureScopeViews, because it creates the category path and closure views
        ' that the scope views select from.
        EnsureRuntimeStorage(connection, transaction, appliedUser, initializeCodes)
        SilaItemFilterDimensionsMigrationService.MigrateWithinTransaction(connection, transaction, applicationVersion, appliedUser)
        ' Runs after the filter-dimension migration step, because the table it creates has a
        ' foreign key to dbo.TblItemFilterGroup.
        EnsureScopeStorage(connection, transaction)
        ' Items are imported before sheets. Both run after the scope table exists, because sheet
        ' import writes to TblItemFilterGroupAndSheet.
        If importData Then ImportLegacyItems(connection, transaction, appliedUser) : ImportLegacySheets(connection, transaction, appliedUser)
        If importData Then
            ' The marker is written only alongside an import. It records the item count, a NULL
            ' BackupPath and zero group and classification counts.
            Using marker As New SqlCommand("INSERT dbo.TblSchemaMigration(MigrationKey,ApplicationVersion,AppliedAt,AppliedUser,BackupPath,ItemCount,GroupCount,ClassificationCount) VALUES(@Key,@Version,SYSDATETIME(),@User,NULL,@Count,0,0)", connection, transaction)
                marker.Parameters.Add("@Key", SqlDbType.NVarChar, 100).Value = MigrationKey
                marker.Parameters.Add("@Version", SqlDbType.NVarChar, 100).Value = applicationVersion
                marker.Parameters.Add("@User", SqlDbType.BigInt).Value = appliedUser
                marker.Parameters.Add("@Count", SqlDbType.Int).Value = count
                marker.ExecuteNonQuery()
            End Using
        End If
        EnsureScopeViews(connection, transaction)
        ' Every readiness rule is rerun after the changes, inside the same transaction. Any
        ' remaining failure throws and leaves the caller to roll back.
        Dim failure = ReadinessFailure(connection, transaction)
        If failure <> "" Then Throw New InvalidOperationException(failure)
        ' The item count must be unchanged by the migration. Otherwise it throws.
        If count <> Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem") Then Throw New InvalidOperationException("ITEM_MIGRATION_ITEM_COUNT_CHANGED")
        Return New VelratoItemMasterMigrationResult With {.Status = SilaItemMasterMigrationStatus.Migrated, .MigratedCount = If(importData, CInt(count), 0)}
    End Function

    ''' <summary>
    ''' Makes category references nullable, creates the legacy taxonomy and category-sheet tables,
    ''' seeds a default code series, and fills missing item codes when requested. It then adds and
    ''' validates foreign keys and unique indexes and creates the two category views. Each step
    ''' first checks the current state, so repeated calls leave existing objects alone.
    ''' </summary>
    Private Shared Sub EnsureRuntimeStorage(connection As SqlConnection, transaction As SqlTransaction, user As Long, initializeCodes As Boolean)
        ' Only alters the column when it is currently NOT NULL. ReadinessFailure requires it to be
        ' nullable.
        If Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItem') AND name=N'ItemCategoryID' AND is_nullable=0") > 0 Then Execute(connection, transaction, "ALTER TABLE dbo.TblItem ALTER COLUMN ItemCategoryID bigint NULL")
        If Not HasTable(connection, transaction, "TblItemLegacyTaxonomy") Then
            Execute(connection, transaction, "CREATE TABLE dbo.TblItemLegacyTaxonomy(ItemID bigint NOT NULL PRIMARY KEY,LegacyGroupName nvarchar(200) NOT NULL,LegacyClassificationName nvarchar(200) NOT NULL,MigratedCategoryID bigint NULL,MigratedCategoryPath nvarchar(1000) NOT NULL,SaveUser bigint NOT NULL,SaveDate date NOT NULL,SaveTime time(7) NOT NULL)")
        End If
        If Not HasTable(connection, transaction, "TblItemCategoryAndSheet") Then
            Execute(connection, transaction, "CREATE TABLE dbo.TblItemCategoryAndSheet(SheetID bigint NOT NULL,ItemCategoryID bigint NOT NULL,CONSTRAINT PK_TblItemCategoryAndSheet PRIMARY KEY(SheetID,ItemCategoryID),CONSTRAINT FK_TblItemCategoryAndSheet_Category FOREIGN KEY(ItemCategoryID) REFERENCES dbo.TblItemCategory(CategoryID))")
        End If
        If HasTable(connection, transaction, "TblItemJardMemoLine") AndAlso Not HasColumn(connection, transaction, "TblItemJardMemoLine", "ItemCategoryID") Then
            Execute(connection, transaction, "ALTER TABLE dbo.TblItemJardMemoLine ADD ItemCategoryID bigint NULL")
        End If
        ' Same nullability rule for the memo line column. When the table does not exist, OBJECT_ID
        ' yields NULL, the count is 0 and nothing runs.
        If Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemJardMemoLine') AND name=N'ItemCategoryID' AND is_nullable=0") > 0 Then Execute(connection, transaction, "ALTER TABLE dbo.TblItemJardMemoLine ALTER COLUMN ItemCategoryID bigint NULL")
        ' Seeds one default, active, system series only when the table is empty. It uses prefix
        ' "ITM-", six digits and a next number of 1, and existing series are never touched.
        If Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemCodeSeries") = 0 Then
            Execute(connection, transaction, "INSERT dbo.TblItemCodeSeries(SeriesCode,SeriesName,Prefix,Suffix,DigitCount,NextNumber,IsDefault,AllowManual,IsActive,IsSystem,SaveUser,SaveDate,SaveTime,Del) VALUES(N'SRS-000001',N'السلسلة الافتراضية',N'ITM-',N'',6,1,1,1,1,1,@User,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()),0)", New SqlParameter("@User", user))
        End If
        Dim pending = Query(connection, transaction, "SELECT ItemID FROM dbo.TblItem WHERE ItemCode IS NULL ORDER BY ItemID")
        ' Codes are assigned in ItemID order, one reservation per item from the lowest-numbered
        ' default, active, non-deleted series.
        If initializeCodes AndAlso pending.Rows.Count > 0 Then
            Dim series = Scalar(connection, transaction, "SELECT TOP(1) SeriesID FROM dbo.TblItemCodeSeries WHERE IsDefault=1 AND IsActive=1 AND Del=0 ORDER BY SeriesID")
            For Each row As DataRow In pending.Rows
                Dim code = VelratoItemCodeService.ReserveNextCode(series, connection, transaction)
                ' The "ItemCode IS NULL" guard keeps an item that already has a code from being
                ' overwritten.
                Execute(connection, transaction, "UPDATE dbo.TblItem SET ItemCode=@Code WHERE ItemID=@ID AND ItemCode IS NULL", New SqlParameter("@Code", code), New SqlParameter("@ID", row("ItemID")))
            Next
        End If
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.FK_TblItem_Category',N'F') IS NULL ALTER TABLE dbo.TblItem WITH CHECK ADD CONSTRAINT FK_TblItem_Category FOREIGN KEY(ItemCategoryID) REFERENCES dbo.TblItemCategory(CategoryID)")
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.FK_TblItemCategory_Parent',N'F') IS NULL ALTER TABLE dbo.TblItemCategory WITH CHECK ADD CONSTRAINT FK_TblItemCategory_Parent FOREIGN KEY(ParentCategoryID) REFERENCES dbo.TblItemCategory(CategoryID)")
        ' Re-checking WITH CHECK validates existing rows against both foreign keys. Orphaned
        ' references make this statement fail.
        Execute(connection, transaction, "ALTER TABLE dbo.TblItem WITH CHECK CHECK CONSTRAINT FK_TblItem_Category; ALTER TABLE dbo.TblItemCategory WITH CHECK CHECK CONSTRAINT FK_TblItemCategory_Parent")
        ' The unique index skips NULL and empty codes, so only non-blank item codes must be
        ' distinct.
        Execute(connection, transaction, "IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblItem') AND name=N'UX_TblItem_ItemCode') CREATE UNIQUE INDEX UX_TblItem_ItemCode ON dbo.TblItem(ItemCode) WHERE ItemCode IS NOT NULL AND ItemCode<>N''")
        Execute(connection, transaction, "IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblItemCategory') AND name=N'UQ_TblItemCategory_CategoryCode') CREATE UNIQUE INDEX UQ_TblItemCategory_CategoryCode ON dbo.TblItemCategory(CategoryCode)")
        ' Recursive path: root categories start at depth 0 with their own name, and each child
        ' appends " / " plus its name. For example, root "Tools" with child "Hand" gives "Tools /
        ' Hand" at depth 1. A deleted category and everything below it drop out because recursion
        ' only passes through rows with Del=0.
        EnsureView(connection, transaction, "ViewItemCategoryPath", "WITH p AS (SELECT CategoryID,ParentCategoryID,CONVERT(nvarchar(max),CategoryName) AS FullPath,0 AS Depth FROM dbo.TblItemCategory WHERE ParentCategoryID IS NULL AND Del=0 UNION ALL SELECT c.CategoryID,c.ParentCategoryID,CONVERT(nvarchar(max),p.FullPath+N' / '+c.CategoryName),p.Depth+1 FROM dbo.TblItemCategory c JOIN p ON p.CategoryID=c.ParentCategoryID WHERE c.Del=0) SELECT CategoryID,ParentCategoryID,FullPath,Depth FROM p")
        ' Each non-deleted category pairs with itself at depth 0, then with each non-deleted
        ' descendant. For the chain 1→2→3 the rows are (1,1,0), (1,2,1), (1,3,2), (2,2,0), (2,3,1)
        ' and (3,3,0).
        EnsureView(connection, transaction, "ViewItemCategoryClosure", "WITH c AS (SELECT CategoryID AS AncestorCategoryID,CategoryID AS DescendantCategoryID,0 AS Depth FROM dbo.TblItemCategory WHERE Del=0 UNION ALL SELECT c.AncestorCategoryID,ch.CategoryID,c.Depth+1 FROM c JOIN dbo.TblItemCategory ch ON ch.ParentCategoryID=c.DescendantCategoryID WHERE ch.Del=0) SELECT AncestorCategoryID,DescendantCategoryID,Depth FROM c")
    End Sub

    ''' <summary>
    ''' For each item, resolves or creates the filter group and classification from the legacy names
    ''' and writes their IDs back to the item. It also records the original names in
    ''' TblItemLegacyTaxonomy.
    ''' </summary>
    Private Shared Sub ImportLegacyItems(connection As SqlConnection, transaction As SqlTransaction, user As Long)
        Dim rows = ReadLegacyRows(connection, transaction, "TblItem", "ItemID")
        For Each row As DataRow In rows.Rows
            ' ReadLegacyRows wraps both names in ISNULL, so these are strings, possibly empty, and
            ' are trimmed before use.
            Dim groupName = Convert.ToString(row("LegacyGroupName"), CultureInfo.InvariantCulture).Trim()
            Dim classificationName = Convert.ToString(row("LegacyClassificationName"), CultureInfo.InvariantCulture).Trim()
            Dim resolved = SilaItemFilterDimensionService.ResolveOrCreate(Nothing, groupName, Nothing, classificationName, user, connection, transaction, True, Nothing, Nothing)
            Execute(connection, transaction, "UPDATE dbo.TblItem SET ItemFilterGroupID=@GroupID,ItemFilterClassificationID=@ClassificationID WHERE ItemID=@ID", IdParameter("@GroupID", resolved.FilterGroupID), IdParameter("@ClassificationID", resolved.FilterClassificationID), New SqlParameter("@ID", row("RowID")))
            ' Inserts only when no taxonomy row exists for the item. MigratedCategoryID starts
            ' NULL and the path starts empty.
            Execute(connection, transaction, "IF NOT EXISTS(SELECT 1 FROM dbo.TblItemLegacyTaxonomy WHERE ItemID=@ID) INSERT dbo.TblItemLegacyTaxonomy(ItemID,LegacyGroupName,LegacyClassificationName,MigratedCategoryID,MigratedCategoryPath,SaveUser,SaveDate,SaveTime) VALUES(@ID,@GroupName,@ClassificationName,NULL,N'',@User,CONVERT(date,SYSDATETIME()),CONVERT(time(7),SYSDATETIME()))", New SqlParameter("@ID", row("RowID")), New SqlParameter("@GroupName", groupName), New SqlParameter("@ClassificationName", classificationName), New SqlParameter("@User", user))
        Next
    End Sub

    ''' <summary>
    ''' Copies legacy group-to-sheet links into TblItemFilterGroupAndSheet. It does nothing when the
    ''' legacy link table is absent.
    ''' </summary>
    Private Shared Sub ImportLegacySheets(connection As SqlConnection, transaction As SqlTransaction, user As Long)
        If Not HasTable(connection, transaction, "TblItemGroupAndSheet") Then Return
        Dim rows = ReadLegacyRows(connection, transaction, "TblItemGroupAndSheet", "SheetID")
        For Each row As DataRow In rows.Rows
            Dim groupName = Convert.ToString(row("LegacyGroupName"), CultureInfo.InvariantCulture).Trim()
            ' A sheet link with no resolvable group name throws, which fails the whole migration.
            If groupName = "" Then Throw New InvalidOperationException("ITEM_LEGACY_SHEET_GROUP_MISSING: TblItemGroupAndSheet")
            Dim resolved = SilaItemFilterDimensionService.ResolveOrCreate(Nothing, groupName, Nothing, "", user, connection, transaction, True, Nothing, Nothing)
            ' The NOT EXISTS guard stops a duplicate (SheetID, FilterGroupID) pair from violating
            ' the primary key.
            Execute(connection, transaction, "IF NOT EXISTS(SELECT 1 FROM dbo.TblItemFilterGroupAndSheet WHERE SheetID=@Sheet AND FilterGroupID=@Group) INSERT dbo.TblItemFilterGroupAndSheet(SheetID,FilterGroupID) VALUES(@Sheet,@Group)", New SqlParameter("@Sheet", row("RowID")), IdParameter("@Group", resolved.FilterGroupID))
        Next
    End Sub

    ''' <summary>
    ''' Builds a query returning RowID, LegacyGroupName and LegacyClassificationName for the given
    ''' table. Each name is read from a text column when present, from a lookup table through an ID
    ''' column otherwise, and is an empty string when neither exists. Before reading, it throws if a
    ''' lookup table is missing or any ID has no matching lookup row.
    ''' </summary>
    Private Shared Function ReadLegacyRows(connection As SqlConnection, transaction As SqlTransaction, table As String, key As String) As DataTable
        Dim joins = ""
        Dim groupExpression = "N''"
        Dim classificationExpression = "N''"
        ' The text column ItemGroup wins over ItemGroupID when both exist.
        If HasColumn(connection, transaction, table, "ItemGroup") Then
            groupExpression = "ISNULL(CONVERT(nvarchar(max),s.ItemGroup),N'')"
        ElseIf HasColumn(connection, transaction, table, "ItemGroupID") Then
            If Not HasTable(connection, transaction, "TblItemGroup") Then Throw New InvalidOperationException("ITEM_LEGACY_GROUP_SOURCE_MISSING: " & table)
            joins &= " LEFT JOIN dbo.TblItemGroup g ON g.ItemGroupID=s.ItemGroupID"
            groupExpression = "ISNULL(g.GroupName,N'')"
            ' Counts rows whose ItemGroupID has no matching TblItemGroup row. Any such row throws
            ' instead of importing an empty name.
            If Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.[" & table & "] s" & joins & " WHERE s.ItemGroupID IS NOT NULL AND g.ItemGroupID IS NULL") > 0 Then Throw New InvalidOperationException("ITEM_LEGACY_GROUP_ORPHAN: " & table)
        End If
        ' Same rule for classification: the text column ItemAltasnef wins over
        ' ItemClassificationID.
        If HasColumn(connection, transaction, table, "ItemAltasnef") Then
            classificationExpression = "ISNULL(CONVERT(nvarchar(max),s.ItemAltasnef),N'')"
        ElseIf HasColumn(connection, transaction, table, "ItemClassificationID") Then
            If Not HasTable(connection, transaction, "TblItemClassification") Then Throw New InvalidOperationException("ITEM_LEGACY_CLASSIFICATION_SOURCE_MISSING: " & table)
            ' The join string accumulates, so the classification checks below also carry the group
            ' join. Being LEFT JOINs, these do not change the row count.
            joins &= " LEFT JOIN dbo.TblItemClassification c ON c.ItemClassificationID=s.ItemClassificationID"
            classificationExpression = "ISNULL(c.ClassificationName,N'')"
            If Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.[" & table & "] s" & joins & " WHERE s.ItemClassificationID IS NOT NULL AND c.ItemClassificationID IS NULL") > 0 Then Throw New InvalidOperationException("ITEM_LEGACY_CLASSIFICATION_ORPHAN: " & table)
            ' A classification's ItemGroupID must equal the row's ItemGroupID. The extra OR terms
            ' catch a NULL on one side only, which the <> comparison alone treats as unknown. For
            ' example, c.ItemGroupID = 5 with s.ItemGroupID = NULL counts as a mismatch.
            If HasColumn(connection, transaction, table, "ItemGroupID") AndAlso HasColumn(connection, transaction, "TblItemClassification", "ItemGroupID") AndAlso Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.[" & table & "] s" & joins & " WHERE s.ItemClassificationID IS NOT NULL AND (c.ItemGroupID<>s.ItemGroupID OR (c.ItemGroupID IS NULL AND s.ItemGroupID IS NOT NULL) OR (c.ItemGroupID IS NOT NULL AND s.ItemGroupID IS NULL))") > 0 Then Throw New InvalidOperationException("ITEM_LEGACY_CLASSIFICATION_GROUP_MISMATCH: " & table)
        End If
        Return Query(connection, transaction, "SELECT s.[" & key & "] AS RowID," & groupExpression & " AS LegacyGroupName," & classificationExpression & " AS LegacyClassificationName FROM dbo.[" & table & "] s" & joins & " ORDER BY s.[" & key & "]")
    End Function

    ''' <summary>
    ''' Creates the sheet-to-filter-group link table with a composite primary key when it does not
    ''' already exist.
    ''' </summary>
    Private Shared Sub EnsureScopeStorage(connection As SqlConnection, transaction As SqlTransaction)
        If Not HasTable(connection, transaction, "TblItemFilterGroupAndSheet") Then
            Execute(connection, transaction, "CREATE TABLE dbo.TblItemFilterGroupAndSheet(SheetID bigint NOT NULL,FilterGroupID bigint NOT NULL,CONSTRAINT PK_TblItemFilterGroupAndSheet PRIMARY KEY(SheetID,FilterGroupID),CONSTRAINT FK_TblItemFilterGroupAndSheet_Group FOREIGN KEY(FilterGroupID) REFERENCES dbo.TblItemFilterGroup(FilterGroupID))")
        End If
    End Sub

    ''' <summary>
    ''' Creates the three sheet and print views over the category views. Each is created only if
    ''' missing, so an existing view keeps its current body.
    ''' </summary>
    Private Shared Sub EnsureScopeViews(connection As SqlConnection, transaction As SqlTransaction)
        ' Lists each sheet's directly linked categories, with the path separator " / " shown as "
        ' \ ".
        EnsureView(connection, transaction, "ViewItemEffectiveSheetDefinitions", "SELECT cs.SheetID,cs.ItemCategoryID AS DefinitionID,REPLACE(p.FullPath,N' / ',N' \ ') AS DefinitionName FROM dbo.TblItemCategoryAndSheet cs JOIN dbo.ViewItemCategoryPath p ON p.CategoryID=cs.ItemCategoryID")
        ' A sheet covers every item whose category is a linked category or any descendant of one.
        ' DISTINCT removes repeats when a sheet links both an ancestor and its descendant.
        EnsureView(connection, transaction, "ViewItemEffectiveSheetScope", "SELECT DISTINCT cs.SheetID,i.ItemID FROM dbo.TblItem i JOIN dbo.ViewItemCategoryClosure cc ON cc.DescendantCategoryID=i.ItemCategoryID JOIN dbo.TblItemCategoryAndSheet cs ON cs.ItemCategoryID=cc.AncestorCategoryID")
        ' Items without a category get GroupID 0 and a fixed label. The LEFT JOIN keeps those
        ' items in the view.
        EnsureView(connection, transaction, "ViewItemEffectivePrintGroup", "SELECT i.ItemID,ISNULL(i.ItemCategoryID,0) AS GroupID,ISNULL(REPLACE(p.FullPath,N' / ',N' \ '),N'بدون فئة') AS GroupName FROM dbo.TblItem i LEFT JOIN dbo.ViewItemCategoryPath p ON p.CategoryID=i.ItemCategoryID")
    End Sub

    ''' <summary>
    ''' Creates the view only when none exists under that name. CREATE VIEW is sent as its own batch
    ''' because it must be the first statement.
    ''' </summary>
    Private Shared Sub EnsureView(connection As SqlConnection, transaction As SqlTransaction, name As String, body As String)
        If Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.views WHERE object_id=OBJECT_ID(@Name)", New SqlParameter("@Name", "dbo." & name)) = 0 Then Execute(connection, transaction, "CREATE VIEW dbo.[" & name & "] AS " & body)
    End Sub

    Private Shared Function HasPriorMigration(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        ' Markers written by earlier migrations of this schema. Finding any of them means the
        ' legacy import is not needed.
        For Each key In {"InventoryItemTaxonomyV2", "InventoryItemCategoryNumericCodesV3", "InventoryItemCategoryOptionalV4", "InventoryItemFilterDimensionsV5"}
            If HasMarker(connection, transaction, key) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' True when any category table holds rows or any item already has a category. In that case
    ''' MigrateWithinTransaction does not import legacy data.
    ''' </summary>
    Private Shared Function HasPriorCategoryData(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        For Each table In {"TblItemCategory", "TblItemCategoryAndSheet", "TblItemLegacyTaxonomy"}
            If HasTable(connection, transaction, table) AndAlso Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.[" & table & "]") > 0 Then Return True
        Next
        Return HasColumn(connection, transaction, "TblItem", "ItemCategoryID") AndAlso Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem WHERE ItemCategoryID IS NOT NULL") > 0
    End Function

    ''' <summary>
    ''' Requires each named index to be unique, enabled and keyed on exactly one column, the named
    ''' one. For example, a unique index on (ItemCode, ItemID) fails because its key_ordinal 2 row
    ''' matches the NOT EXISTS check.
    ''' </summary>
    Private Shared Function IndexReadinessFailure(connection As SqlConnection, transaction As SqlTransaction) As String
        For Each spec In {"TblItem|UX_TblItem_ItemCode|ItemCode", "TblItemCategory|UQ_TblItemCategory_CategoryCode|CategoryCode"}
            Dim parts = spec.Split("|"c)
            Const sql = "SELECT COUNT(*) FROM sys.indexes ix JOIN sys.index_columns ic ON ic.object_id=ix.object_id AND ic.index_id=ix.index_id JOIN sys.columns c ON c.object_id=ic.object_id AND c.column_id=ic.column_id WHERE ix.object_id=OBJECT_ID(@Table) AND ix.name=@Index AND ix.is_unique=1 AND ix.is_disabled=0 AND ic.key_ordinal=1 AND c.name=@Column AND NOT EXISTS(SELECT 1 FROM sys.index_columns x WHERE x.object_id=ix.object_id AND x.index_id=ix.index_id AND x.key_ordinal>1)"
            ' The count must be exactly 1. A missing index gives 0 and returns the
            ' "ITEM_SCHEMA_INDEX_INVALID" code.
            If Scalar(connection, transaction, sql, New SqlParameter("@Table", "dbo." & parts(0)), New SqlParameter("@Index", parts(1)), New SqlParameter("@Column", parts(2))) <> 1 Then Return "ITEM_SCHEMA_INDEX_INVALID: " & parts(0) & "." & parts(1)
        Next
        Return ""
    End Function

    Private Shared Function HasMarker(connection As SqlConnection, transaction As SqlTransaction, key As String) As Boolean
        ' Without the marker table no marker can exist, so the method returns false instead of
        ' querying a missing table.
        If Not HasTable(connection, transaction, "TblSchemaMigration") Then Return False
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblSchemaMigration WHERE MigrationKey=@Key", New SqlParameter("@Key", key)) > 0
    End Function

    Private Shared Function HasTable(connection As SqlConnection, transaction As SqlTransaction, name As String) As Boolean
        ' OBJECT_ID returns NULL for a missing object, so the count is 0 and the result is false.
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.tables WHERE object_id=OBJECT_ID(@Name)", New SqlParameter("@Name", "dbo." & name)) = 1
    End Function

    Private Shared Function HasColumn(connection As SqlConnection, transaction As SqlTransaction, table As String, column As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Table) AND name=@Column", New SqlParameter("@Table", "dbo." & table), New SqlParameter("@Column", column)) = 1
    End Function

    Private Shared Function IdParameter(name As String, value As Long?) As SqlParameter
        ' A Nothing value becomes DBNull, so SQL stores NULL instead of 0.
        Return New SqlParameter(name, SqlDbType.BigInt) With {.Value = If(value.HasValue, CType(value.Value, Object), DBNull.Value)}
    End Function

    Private Shared Sub Execute(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter)
        Using cmd As New SqlCommand(sql, connection, transaction)
            cmd.CommandTimeout = 120
            cmd.Parameters.AddRange(parameters)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row as a Long. Every count and ID check in this class
    ''' goes through it.
    ''' </summary>
    Private Shared Function Scalar(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As Long
        Using cmd As New SqlCommand(sql, connection, transaction)
            cmd.CommandTimeout = 120
            cmd.Parameters.AddRange(parameters)
            Return Convert.ToInt64(cmd.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Fills a DataTable in memory, so the caller can run further commands on the same connection
    ''' while iterating the rows.
    ''' </summary>
    Private Shared Function Query(connection As SqlConnection, transaction As SqlTransaction, sql As String) As DataTable
        Dim table As New DataTable()
        Using cmd As New SqlCommand(sql, connection, transaction)
            cmd.CommandTimeout = 120
            Using adapter As New SqlDataAdapter(cmd) : adapter.Fill(table) : End Using
        End Using
        Return table
    End Function
End Class
