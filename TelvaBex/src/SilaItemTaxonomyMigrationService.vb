' Converts a database from a two-level item taxonomy (a group plus a classification inside it) to
' a single tree of categories, entirely inside a transaction the caller owns.
' MigrateWithinTransaction takes an application lock and returns Skipped when the final schema and
' its marker row are already present. Otherwise it reads every legacy group and classification
' name from items, sheet links and memo lines into DataTables before anything is dropped. It then
' creates one category for each distinct name pair and loads a hierarchy snapshot that maps those
' names to category IDs. Items, sheets and memo lines are repointed through that snapshot, after
' which the views are built or rewritten, the legacy columns and tables are dropped, the result is
' validated and a marker row is written. Every step throws rather than continuing, so a failure
' leaves the commit or rollback to the caller.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaItemTaxonomyMigrationService
    ''' <summary>
    ''' Key of the marker row in TblSchemaMigration. MarkerExists repeats this text as a literal in
    ''' its SQL, so both places must change together.
    ''' </summary>
    Public Const MigrationKey As String = "InventoryItemTaxonomyV2"
    ''' <summary>
    ''' Category code that sheet links with no usable group name are mapped to. It is resolved
    ''' through the snapshot, and no step here inserts a category for it by name.
    ''' </summary>
    Private Const UnclassifiedCode As String = "CAT-000001"
    ''' <summary>
    ''' A group with this code counts as "no group": every loader turns its name into an empty
    ''' string. Its items therefore map by classification alone, or keep their current category.
    ''' </summary>
    Private Const V1UnspecifiedGroupCode As String = "GRP-000000"

    ''' <summary>
    ''' Private constructor, because the class only exposes shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Overload for a connection with no transaction. It passes Nothing as the transaction, so use
    ''' the other overload when a local transaction is pending, because SqlClient rejects commands
    ''' that leave out a pending transaction.
    ''' </summary>
    Public Shared Function IsMigrationRequired(connection As SqlConnection) As Boolean
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("The supplied SQL connection must be open.")
        Return Not HasFinalSchema(connection, Nothing)
    End Function

    ''' <summary>
    ''' Same test as above, but every probe runs inside the supplied transaction, which must belong
    ''' to this connection.
    ''' </summary>
    Public Shared Function IsMigrationRequired(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        ValidateContext(connection, transaction)
        Return Not HasFinalSchema(connection, transaction)
    End Function

    Public Shared Function MigrateWithinTransaction(connection As SqlConnection, transaction As SqlTransaction,
                                                    applicationVersion As String, appliedUser As Long) As VelratoItemMasterMigrationResult
        ' The lock is taken before the schema check so two concurrent callers cannot both see the
        ' v1 schema and both migrate. It is held until the transaction ends.
        ValidateContext(connection, transaction)
        AcquireLock(connection, transaction)

        ' The skip path reports the current item count as SkippedCount and changes nothing.
        If HasFinalSchema(connection, transaction) Then
            Return New VelratoItemMasterMigrationResult With {
                .Status = SilaItemMasterMigrationStatus.Skipped,
                .SkippedCount = ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem"),
                .Message = "ITEM_TAXONOMY_MIGRATION_ALREADY_APPLIED"}
        End If

        ' A half-migrated database fails HasFinalSchema but also lacks some v1 table or column, so
        ' it stops here with a named error.
        RequireV1Schema(connection, transaction)
        ' The count is captured before any change, and ValidateFinalState compares against it at
        ' the end.
        Dim originalItemCount = ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem")
        ' All legacy data is read up front because later steps drop the columns and tables these
        ' queries join.
        Dim itemRows = LoadItemRows(connection, transaction)
        Dim sheetRows = LoadSheetRows(connection, transaction)
        Dim memoRows = LoadMemoRows(connection, transaction)

        ' The audit table must not exist yet. One left over from an unfinished run makes this
        ' throw instead of mixing in old rows.
        EnsureAuditTable(connection, transaction)
        ' Categories must exist before the snapshot is loaded. appliedUser travels as the last
        ' ParamArray element after the three tables.
        EnsureAllMappedCategories(connection, transaction, itemRows, sheetRows, memoRows, appliedUser)
        ' The snapshot is taken once, after every category has been created. All later name
        ' resolution reads it, not the database.
        Dim hierarchy = VelratoItemCategoryHierarchyService.Load(connection, transaction)
        ' This runs before memo conversion, because memo lines without legacy names copy the
        ' item's ItemCategoryID, and that value must already be migrated.
        SaveItemAuditAndAssignments(connection, transaction, itemRows, hierarchy, appliedUser)
        ConvertSheetRestrictions(connection, transaction, sheetRows, hierarchy)
        ConvertMemoHistory(connection, transaction, memoRows, hierarchy)

        ' The path view must exist before ViewFatora is rewritten, because the new joins reference
        ' it.
        CreateHierarchyViews(connection, transaction)
        ' This runs before the drops, because DropColumn and DropTableFailClosed throw while any
        ' module still references the legacy objects.
        RewriteV1CompatibilityView(connection, transaction)
        DropItemLegacyColumns(connection, transaction)
        ' Each drop throws if any SQL module still references the table. A table that is already
        ' absent is skipped.
        DropTableFailClosed(connection, transaction, "TblItemGroupAndSheet")
        DropTableFailClosed(connection, transaction, "TblItemClassification")
        DropTableFailClosed(connection, transaction, "TblItemGroup")
        ' The marker is written only after validation, so HasFinalSchema becomes true only for a
        ' run that passed every check.
        ValidateFinalState(connection, transaction, originalItemCount)
        WriteMarker(connection, transaction, applicationVersion, appliedUser, originalItemCount)

        Return New VelratoItemMasterMigrationResult With {
            .Status = SilaItemMasterMigrationStatus.Migrated,
            .MigratedCount = originalItemCount,
            .Message = "ITEM_TAXONOMY_MIGRATION_COMPLETED"}
    End Function

    ''' <summary>
    ''' Returns one row per item, ordered by ItemID. The LEFT JOINs exclude soft-deleted groups and
    ''' classifications, which then read as empty names with IsActive defaulting to 1. A
    ''' classification whose ItemGroupID differs from the item's own group also reads as empty.
    ''' </summary>
    Private Shared Function LoadItemRows(connection As SqlConnection, transaction As SqlTransaction) As DataTable
        Return Query(connection, transaction,
            "SELECT i.ItemID,i.ItemCategoryID,CASE WHEN g.GroupCode=@UnspecifiedCode THEN N'' ELSE ISNULL(g.GroupName,N'') END AS LegacyGroupName," &
            "ISNULL(c.ClassificationName,N'') AS LegacyClassificationName,ISNULL(g.IsActive,1) AS GroupActive,ISNULL(c.IsActive,1) AS ClassificationActive " &
            "FROM dbo.TblItem i LEFT JOIN dbo.TblItemGroup g ON g.ItemGroupID=i.ItemGroupID AND g.Del=0 " &
            "LEFT JOIN dbo.TblItemClassification c ON c.ItemClassificationID=i.ItemClassificationID AND c.ItemGroupID=i.ItemGroupID AND c.Del=0 ORDER BY i.ItemID",
            New SqlParameter("@UnspecifiedCode", SqlDbType.NVarChar, 30) With {.Value = V1UnspecifiedGroupCode})
    End Function

    ''' <summary>
    ''' When the sheet link table is missing, an empty table with the same columns is returned, so
    ''' the later loops simply do nothing. These rows have no classification column; ReadColumn
    ''' turns that column into an empty string.
    ''' </summary>
    Private Shared Function LoadSheetRows(connection As SqlConnection, transaction As SqlTransaction) As DataTable
        If Not TableExists(connection, transaction, "TblItemGroupAndSheet") Then
            Dim emptyRows As New DataTable()
            emptyRows.Columns.Add("IDNumber", GetType(Long))
            emptyRows.Columns.Add("SheetID", GetType(Long))
            emptyRows.Columns.Add("LegacyGroupName", GetType(String))
            emptyRows.Columns.Add("GroupActive", GetType(Boolean))
            Return emptyRows
        End If
        Return Query(connection, transaction,
            "SELECT s.IDNumber,s.SheetID,CASE WHEN g.GroupCode=@UnspecifiedCode THEN N'' ELSE ISNULL(g.GroupName,N'') END AS LegacyGroupName,ISNULL(g.IsActive,1) AS GroupActive " &
            "FROM dbo.TblItemGroupAndSheet s LEFT JOIN dbo.TblItemGroup g ON g.ItemGroupID=s.ItemGroupID AND g.Del=0 ORDER BY s.IDNumber",
            New SqlParameter("@UnspecifiedCode", SqlDbType.NVarChar, 30) With {.Value = V1UnspecifiedGroupCode})
    End Function

    ''' <summary>
    ''' Memo lines are read with the same join rules as items. The returned table has the same
    ''' columns whether or not the source table exists.
    ''' </summary>
    Private Shared Function LoadMemoRows(connection As SqlConnection, transaction As SqlTransaction) As DataTable
        If Not TableExists(connection, transaction, "TblItemJardMemoLine") Then
            Dim emptyRows As New DataTable()
            emptyRows.Columns.Add("MemoLineID", GetType(Long))
            emptyRows.Columns.Add("ItemID", GetType(Long))
            emptyRows.Columns.Add("LegacyGroupName", GetType(String))
            emptyRows.Columns.Add("LegacyClassificationName", GetType(String))
            emptyRows.Columns.Add("GroupActive", GetType(Boolean))
            emptyRows.Columns.Add("ClassificationActive", GetType(Boolean))
            Return emptyRows
        End If
        ' The memo table's key column name varies between databases, so it is detected here and
        ' reused in the UPDATE statement later.
        Dim memoKeyColumn As String
        ' When both candidate columns exist, JardSessionLineID wins.
        If ColumnExists(connection, transaction, "TblItemJardMemoLine", "JardSessionLineID") Then
            memoKeyColumn = "JardSessionLineID"
        ElseIf ColumnExists(connection, transaction, "TblItemJardMemoLine", "JardMemoLineID") Then
            memoKeyColumn = "JardMemoLineID"
        Else
            Throw New InvalidOperationException("ITEM_TAXONOMY_MEMO_LINE_KEY_MISSING")
        End If
        ' The key column name comes only from the two fixed literals above, so the bracketed
        ' concatenation cannot carry other text.
        Dim rows = Query(connection, transaction,
            "SELECT l.[" & memoKeyColumn & "] AS MemoLineID,l.ItemID,CASE WHEN g.GroupCode=@UnspecifiedCode THEN N'' ELSE ISNULL(g.GroupName,N'') END AS LegacyGroupName," &
            "ISNULL(c.ClassificationName,N'') AS LegacyClassificationName,ISNULL(g.IsActive,1) AS GroupActive,ISNULL(c.IsActive,1) AS ClassificationActive " &
            "FROM dbo.TblItemJardMemoLine l LEFT JOIN dbo.TblItemGroup g ON g.ItemGroupID=l.ItemGroupID AND g.Del=0 " &
            "LEFT JOIN dbo.TblItemClassification c ON c.ItemClassificationID=l.ItemClassificationID AND c.ItemGroupID=l.ItemGroupID AND c.Del=0 ORDER BY l.[" & memoKeyColumn & "]",
            New SqlParameter("@UnspecifiedCode", SqlDbType.NVarChar, 30) With {.Value = V1UnspecifiedGroupCode})
        ' The chosen key column name travels with the DataTable, so ConvertMemoHistory updates by
        ' the same column that was read.
        rows.ExtendedProperties("MemoKeyColumn") = memoKeyColumn
        Return rows
    End Function

    ''' <summary>
    ''' Collects distinct normalized (group, classification) name pairs from all the row tables and
    ''' makes sure each has a category. The last ParamArray element is the user ID; every earlier
    ''' element must be a DataTable.
    ''' </summary>
    Private Shared Sub EnsureAllMappedCategories(connection As SqlConnection, transaction As SqlTransaction, ParamArray tables() As Object)
        Dim appliedUser = Convert.ToInt64(tables(tables.Length - 1), CultureInfo.InvariantCulture)
        Dim pairs As New Dictionary(Of String, LegacyPair)(StringComparer.Ordinal)
        For index = 0 To tables.Length - 2
            Dim sourceTable = DirectCast(tables(index), DataTable)
            For Each row As DataRow In sourceTable.Rows
                Dim groupName = Normalize(ReadColumn(row, "LegacyGroupName"))
                Dim classificationName = Normalize(ReadColumn(row, "LegacyClassificationName"))
                ' Rows with neither name keep their existing category, so they need no new
                ' category.
                If groupName = "" AndAlso classificationName = "" Then Continue For
                ' Chr(0) separates the two names so ("ab","c") and ("a","bc") get different keys.
                Dim key = groupName & Chr(0) & classificationName
                Dim groupActive = ReadBoolean(row, "GroupActive", True)
                Dim classificationActive = ReadBoolean(row, "ClassificationActive", True)
                ' The first occurrence wins, so the active flags come from the earliest row in the
                ' order items, sheets, memos, each by ID.
                If Not pairs.ContainsKey(key) Then pairs.Add(key, New LegacyPair(groupName, classificationName, groupActive, classificationActive))
            Next
        Next

        ' Ordinal sorting makes creation order deterministic, and with it the assigned codes and
        ' SortOrder values. A pair with an empty classification sorts before the other pairs of
        ' its group.
        For Each pair In pairs.Values.OrderBy(Function(value) value.GroupName, StringComparer.Ordinal).ThenBy(Function(value) value.ClassificationName, StringComparer.Ordinal)
            ' A classification with no group becomes a root category under its own name. If a
            ' group has the same name, both map to one root.
            If pair.GroupName = "" Then
                EnsureCategory(connection, transaction, Nothing, pair.ClassificationName, pair.ClassificationActive, False, appliedUser)
            Else
                ' EnsureCategory returns an existing category without updating it. A group root's
                ' IsActive therefore comes from the first pair of that group in sorted order; for
                ' example, if ("Paint","") exists, its GroupActive decides.
                Dim groupID = EnsureCategory(connection, transaction, Nothing, pair.GroupName, pair.GroupActive, False, appliedUser)
                ' A child category is active only when both its group and its classification were
                ' active.
                If pair.ClassificationName <> "" Then EnsureCategory(connection, transaction, groupID, pair.ClassificationName, pair.GroupActive AndAlso pair.ClassificationActive, False, appliedUser)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the ID of a non-deleted category with this exact name under the given parent, or
    ''' under no parent when parentCategoryID is Nothing. If none exists, it inserts one. Name
    ''' equality follows the column's SQL collation, and among duplicates the lowest CategoryID
    ''' wins.
    ''' </summary>
    Private Shared Function EnsureCategory(connection As SqlConnection, transaction As SqlTransaction, parentCategoryID As Long?,
                                           categoryName As String, isActive As Boolean, isSystem As Boolean, appliedUser As Long) As Long
        Dim sql = "SELECT TOP(1) CategoryID FROM dbo.TblItemCategory WHERE Del=0 AND CategoryName=@Name AND " &
            If(parentCategoryID.HasValue, "ParentCategoryID=@ParentID", "ParentCategoryID IS NULL") & " ORDER BY CategoryID"
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value = categoryName
            If parentCategoryID.HasValue Then command.Parameters.Add("@ParentID", SqlDbType.BigInt).Value = parentCategoryID.Value
            Dim existingValue = command.ExecuteScalar()
            If existingValue IsNot Nothing AndAlso existingValue IsNot DBNull.Value Then Return Convert.ToInt64(existingValue, CultureInfo.InvariantCulture)
        End Using

        ' A code is reserved only when an insert is certain, so lookups that find an existing
        ' category consume no code.
        Dim categoryCode = ReserveCategoryCode(connection, transaction)
        ' The generated ID is returned through OUTPUT INTO a table variable, a form SQL Server
        ' accepts even when the table has enabled triggers. A plain OUTPUT clause would be
        ' rejected there.
        Using command As New SqlCommand("DECLARE @Inserted TABLE(ID bigint); INSERT dbo.TblItemCategory(CategoryCode,CategoryName,ParentCategoryID,SortOrder,IsActive,IsSystem,SaveUser,SaveDate,SaveTime,Del) " &
                "OUTPUT INSERTED.CategoryID INTO @Inserted VALUES(@Code,@Name,@ParentID,@SortOrder,@IsActive,@IsSystem,@SaveUser,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); SELECT ID FROM @Inserted;", connection, transaction)
            command.Parameters.Add("@Code", SqlDbType.NVarChar, 30).Value = categoryCode
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value = categoryName
            command.Parameters.Add("@ParentID", SqlDbType.BigInt).Value = If(parentCategoryID.HasValue, CObj(parentCategoryID.Value), DBNull.Value)
            ' SortOrder is one past the largest value in the whole table, not per parent. For
            ' example, if the maximum is 7, the new row gets 8; for an empty table it gets 1.
            command.Parameters.Add("@SortOrder", SqlDbType.Int).Value = ScalarInt(connection, transaction, "SELECT ISNULL(MAX(SortOrder),0)+1 FROM dbo.TblItemCategory")
            command.Parameters.Add("@IsActive", SqlDbType.Bit).Value = isActive
            command.Parameters.Add("@IsSystem", SqlDbType.Bit).Value = isSystem
            command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = appliedUser
            Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Finds the next free CAT-nnnnnn code. Every CAT- code row is read under UPDLOCK and HOLDLOCK,
    ''' so the scanned range stays locked until the transaction ends.
    ''' </summary>
    Private Shared Function ReserveCategoryCode(connection As SqlConnection, transaction As SqlTransaction) As String
        Dim nextNumber = 1
        Using command As New SqlCommand("SELECT CategoryCode FROM dbo.TblItemCategory WITH (UPDLOCK,HOLDLOCK) WHERE CategoryCode LIKE N'CAT-%'", connection, transaction)
            Using reader = command.ExecuteReader()
                While reader.Read()
                    Dim code = Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture)
                    Dim value As Integer
                    ' Only codes exactly ten characters long with six plain digits count;
                    ' NumberStyles.None rejects signs and spaces. For example, if CAT-000041 is
                    ' the highest such code, nextNumber becomes 42.
                    If code.Length = 10 AndAlso Integer.TryParse(code.Substring(4), NumberStyles.None, CultureInfo.InvariantCulture, value) Then nextNumber = Math.Max(nextNumber, value + 1)
                End While
            End Using
        End Using
        ' The candidate is then probed for an exact match and incremented until no row uses it.
        ' This also steps past codes the scan ignored.
        Do
            Dim candidate = "CAT-" & nextNumber.ToString("000000", CultureInfo.InvariantCulture)
            Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblItemCategory WHERE CategoryCode=@Code", connection, transaction)
                command.Parameters.Add("@Code", SqlDbType.NVarChar, 30).Value = candidate
                If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 0 Then Return candidate
            End Using
            nextNumber += 1
        Loop
    End Function

    ''' <summary>
    ''' Writes one audit row per item and sets its final ItemCategoryID. An item with any legacy
    ''' name gets the category resolved from those names. An item with none keeps its current
    ''' ItemCategoryID, which cannot be DBNull here because Convert.ToInt64 throws on DBNull.
    ''' </summary>
    Private Shared Sub SaveItemAuditAndAssignments(connection As SqlConnection, transaction As SqlTransaction, rows As DataTable, hierarchy As VelratoItemCategoryHierarchySnapshot, appliedUser As Long)
        For Each row As DataRow In rows.Rows
            Dim itemID = Convert.ToInt64(row("ItemID"), CultureInfo.InvariantCulture)
            Dim groupName = Normalize(ReadColumn(row, "LegacyGroupName"))
            Dim classificationName = Normalize(ReadColumn(row, "LegacyClassificationName"))
            Dim categoryID = Convert.ToInt64(row("ItemCategoryID"), CultureInfo.InvariantCulture)
            If groupName <> "" OrElse classificationName <> "" Then categoryID = ResolveLegacyCategory(hierarchy, groupName, classificationName)
            ' The stored path is the snapshot's full path at migration time, not a live value.
            Dim categoryPath = hierarchy.GetFullPath(categoryID)

            ' The audit table's primary key is ItemID, so each item can be audited only once per
            ' run. The names stored are the normalized forms used for matching.
            Using command As New SqlCommand("INSERT dbo.TblItemLegacyTaxonomy(ItemID,LegacyGroupName,LegacyClassificationName,MigratedCategoryID,MigratedCategoryPath,SaveUser,SaveDate,SaveTime) " &
                    "VALUES(@ItemID,@GroupName,@ClassificationName,@CategoryID,@Path,@SaveUser,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()))", connection, transaction)
                command.Parameters.Add("@ItemID", SqlDbType.BigInt).Value = itemID
                command.Parameters.Add("@GroupName", SqlDbType.NVarChar, 200).Value = groupName
                command.Parameters.Add("@ClassificationName", SqlDbType.NVarChar, 200).Value = classificationName
                command.Parameters.Add("@CategoryID", SqlDbType.BigInt).Value = categoryID
                command.Parameters.Add("@Path", SqlDbType.NVarChar, 1000).Value = categoryPath
                command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = appliedUser
                command.ExecuteNonQuery()
            End Using
            Using command As New SqlCommand("UPDATE dbo.TblItem SET ItemCategoryID=@CategoryID WHERE ItemID=@ItemID", connection, transaction)
                command.Parameters.Add("@CategoryID", SqlDbType.BigInt).Value = categoryID
                command.Parameters.Add("@ItemID", SqlDbType.BigInt).Value = itemID
                command.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds sheet restrictions at category level, creating the target table on first use. Only
    ''' the group name matters here: a sheet with a group maps to that group's root category, and a
    ''' sheet without one maps to UnclassifiedCode.
    ''' </summary>
    Private Shared Sub ConvertSheetRestrictions(connection As SqlConnection, transaction As SqlTransaction, rows As DataTable, hierarchy As VelratoItemCategoryHierarchySnapshot)
        If Not TableExists(connection, transaction, "TblItemCategoryAndSheet") Then
            Execute(connection, transaction, "CREATE TABLE dbo.TblItemCategoryAndSheet(SheetID bigint NOT NULL,ItemCategoryID bigint NOT NULL,CONSTRAINT PK_TblItemCategoryAndSheet PRIMARY KEY(SheetID,ItemCategoryID))")
        End If
        For Each row As DataRow In rows.Rows
            Dim groupName = Normalize(ReadColumn(row, "LegacyGroupName"))
            Dim categoryID = If(groupName = "", hierarchy.ResolveByCodeOrFullPath(UnclassifiedCode).CategoryID, ResolveLegacyCategory(hierarchy, groupName, ""))
            ' IF NOT EXISTS keeps the composite primary key from failing when several legacy rows
            ' of one sheet resolve to the same category.
            Using command As New SqlCommand("IF NOT EXISTS(SELECT 1 FROM dbo.TblItemCategoryAndSheet WHERE SheetID=@SheetID AND ItemCategoryID=@CategoryID) INSERT dbo.TblItemCategoryAndSheet(SheetID,ItemCategoryID) VALUES(@SheetID,@CategoryID)", connection, transaction)
                command.Parameters.Add("@SheetID", SqlDbType.BigInt).Value = Convert.ToInt64(row("SheetID"), CultureInfo.InvariantCulture)
                command.Parameters.Add("@CategoryID", SqlDbType.BigInt).Value = categoryID
                command.ExecuteNonQuery()
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Moves memo lines to ItemCategoryID in three stages: add a nullable column, fill it, then
    ''' make it NOT NULL. The NOT NULL change fails if any memo line was left without a value.
    ''' </summary>
    Private Shared Sub ConvertMemoHistory(connection As SqlConnection, transaction As SqlTransaction, rows As DataTable, hierarchy As VelratoItemCategoryHierarchySnapshot)
        If Not TableExists(connection, transaction, "TblItemJardMemoLine") Then Return
        If Not ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemCategoryID") Then Execute(connection, transaction, "ALTER TABLE dbo.TblItemJardMemoLine ADD ItemCategoryID bigint NULL")
        ' The fallback name applies only when the table carries no MemoKeyColumn property;
        ' LoadMemoRows always sets it when the memo table exists.
        Dim memoKeyColumn = CStr(If(rows.ExtendedProperties.ContainsKey("MemoKeyColumn"), rows.ExtendedProperties("MemoKeyColumn"), "JardSessionLineID"))

        For Each row As DataRow In rows.Rows
            Dim groupName = Normalize(ReadColumn(row, "LegacyGroupName"))
            Dim classificationName = Normalize(ReadColumn(row, "LegacyClassificationName"))
            Dim categoryID As Long
            ' A memo line with no legacy names inherits its item's category. That value was
            ' already rewritten by SaveItemAuditAndAssignments, so it matches the migrated item.
            If groupName = "" AndAlso classificationName = "" Then
                If row("ItemID") Is DBNull.Value Then Throw New InvalidOperationException("ITEM_CATEGORY_MEMO_HISTORY_MISSING")
                categoryID = Convert.ToInt64(Scalar(connection, transaction, "SELECT ItemCategoryID FROM dbo.TblItem WHERE ItemID=@ItemID", New SqlParameter("@ItemID", SqlDbType.BigInt) With {.Value = row("ItemID")}), CultureInfo.InvariantCulture)
            Else
                categoryID = ResolveLegacyCategory(hierarchy, groupName, classificationName)
            End If
            Using command As New SqlCommand("UPDATE dbo.TblItemJardMemoLine SET ItemCategoryID=@CategoryID WHERE [" & memoKeyColumn & "]=@ID", connection, transaction)
                command.Parameters.Add("@CategoryID", SqlDbType.BigInt).Value = categoryID
                command.Parameters.Add("@ID", SqlDbType.BigInt).Value = Convert.ToInt64(row("MemoLineID"), CultureInfo.InvariantCulture)
                command.ExecuteNonQuery()
            End Using
        Next

        Execute(connection, transaction, "ALTER TABLE dbo.TblItemJardMemoLine ALTER COLUMN ItemCategoryID bigint NOT NULL")
        ' Constraints and indexes that use the legacy columns go first, because SQL Server refuses
        ' to drop a column they still reference.
        DropKnownV1MemoDependencies(connection, transaction)
        DropColumn(connection, transaction, "TblItemJardMemoLine", "ItemClassificationID")
        DropColumn(connection, transaction, "TblItemJardMemoLine", "ItemGroupID")
        DropColumn(connection, transaction, "TblItemJardMemoLine", "ItemAltasnef")
        DropColumn(connection, transaction, "TblItemJardMemoLine", "ItemGroup")
    End Sub

    ''' <summary>
    ''' Builds the snapshot path from legacy names using the " / " separator that
    ''' ViewItemCategoryPath also uses. For example, ("Paint","Gloss") becomes "Paint / Gloss",
    ''' ("Paint","") becomes "Paint" and ("","Gloss") becomes the root "Gloss". The matching
    ''' categories were created by EnsureAllMappedCategories.
    ''' </summary>
    Private Shared Function ResolveLegacyCategory(hierarchy As VelratoItemCategoryHierarchySnapshot, groupName As String, classificationName As String) As Long
        Dim fullPath As String
        If groupName = "" AndAlso classificationName <> "" Then
            fullPath = classificationName
        ElseIf classificationName <> "" Then
            fullPath = groupName & " / " & classificationName
        Else
            fullPath = groupName
        End If
        Return hierarchy.ResolveByCodeOrFullPath(fullPath).CategoryID
    End Function

    Private Shared Sub EnsureAuditTable(connection As SqlConnection, transaction As SqlTransaction)
        ' This table exists only after a migration, and HasFinalSchema was false at this point, so
        ' finding it means an earlier run stopped partway.
        If TableExists(connection, transaction, "TblItemLegacyTaxonomy") Then Throw New InvalidOperationException("ITEM_TAXONOMY_AUDIT_ALREADY_EXISTS_WITH_V1_SCHEMA")
        Execute(connection, transaction, "CREATE TABLE dbo.TblItemLegacyTaxonomy(ItemID bigint NOT NULL CONSTRAINT PK_TblItemLegacyTaxonomy PRIMARY KEY,LegacyGroupName nvarchar(200) NOT NULL,LegacyClassificationName nvarchar(200) NOT NULL,MigratedCategoryID bigint NOT NULL,MigratedCategoryPath nvarchar(1000) NOT NULL,SaveUser bigint NOT NULL,SaveDate date NOT NULL,SaveTime time(7) NOT NULL)")
    End Sub

    ''' <summary>
    ''' Recreates both views from scratch on every run. Only non-deleted categories appear, and a
    ''' deleted category also hides all its descendants from both views.
    ''' </summary>
    Private Shared Sub CreateHierarchyViews(connection As SqlConnection, transaction As SqlTransaction)
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.ViewItemCategoryPath',N'V') IS NOT NULL DROP VIEW dbo.ViewItemCategoryPath")
        ' Paths are built recursively from the roots. For example, root "Paint" gives "Paint" at
        ' depth 0, and its child "Gloss" gives "Paint / Gloss" at depth 1.
        Execute(connection, transaction, "CREATE VIEW dbo.ViewItemCategoryPath AS WITH p AS (SELECT CategoryID,ParentCategoryID,CONVERT(nvarchar(max),CategoryName) AS FullPath,0 AS Depth FROM dbo.TblItemCategory WHERE ParentCategoryID IS NULL AND Del=0 UNION ALL SELECT c.CategoryID,c.ParentCategoryID,CONVERT(nvarchar(max),p.FullPath+N' / '+c.CategoryName),p.Depth+1 FROM dbo.TblItemCategory c JOIN p ON p.CategoryID=c.ParentCategoryID WHERE c.Del=0) SELECT CategoryID,ParentCategoryID,FullPath,Depth FROM p")
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.ViewItemCategoryClosure',N'V') IS NOT NULL DROP VIEW dbo.ViewItemCategoryClosure")
        ' Pairs every category with itself at depth 0 and with each descendant at its distance.
        ' For example, Paint→Gloss appears at depth 1.
        Execute(connection, transaction, "CREATE VIEW dbo.ViewItemCategoryClosure AS WITH c AS (SELECT CategoryID AS AncestorCategoryID,CategoryID AS DescendantCategoryID,0 AS Depth FROM dbo.TblItemCategory WHERE Del=0 UNION ALL SELECT c.AncestorCategoryID,ch.CategoryID,c.Depth+1 FROM c JOIN dbo.TblItemCategory ch ON ch.ParentCategoryID=c.DescendantCategoryID WHERE ch.Del=0) SELECT AncestorCategoryID,DescendantCategoryID,Depth FROM c")
    End Sub

    ''' <summary>
    ''' Rewrites ViewFatora so it reads the audit table and category paths instead of the legacy
    ''' tables. Nothing is done when the view is absent.
    ''' </summary>
    Private Shared Sub RewriteV1CompatibilityView(connection As SqlConnection, transaction As SqlTransaction)
        If Not ObjectExists(connection, transaction, "ViewFatora", "V") Then Return
        Dim definitionValue = Scalar(connection, transaction, "SELECT definition FROM sys.sql_modules WHERE object_id=OBJECT_ID(N'dbo.ViewFatora')")
        ' sys.sql_modules reports a NULL definition for encrypted modules, which cannot be
        ' rewritten.
        If definitionValue Is Nothing OrElse definitionValue Is DBNull.Value Then
            Throw New InvalidOperationException("ITEM_TAXONOMY_VIEWFATORA_ENCRYPTED")
        End If

        Dim definition = Convert.ToString(definitionValue, CultureInfo.InvariantCulture)
        ' Matches only the exact three-join shape with these bracketed aliases, and is
        ' case-insensitive across line breaks. The item alias is captured once and backreferenced,
        ' so all three joins must use the same alias.
        Const V1GroupJoinPattern = "(?is)LEFT\s+JOIN\s+dbo\.TblItemGroup\s+AS\s+\[__SilaItemGroup\]\s+ON\s+\[__SilaItemGroup\]\.\[ItemGroupID\]\s*=\s*(?<item>\[[^\]]+\])" &
            "\.\[ItemGroupID\]\s+LEFT\s+JOIN\s+dbo\.TblItemClassification\s+AS\s+\[__SilaItemClassification\]\s+ON\s+\[__SilaItemClassification\]\.\[ItemClassificationID\]\s*=" &
            "\s*\k<item>\.\[ItemClassificationID\]\s+AND\s+\[__SilaItemClassification\]\.\[ItemGroupID\]\s*=\s*\k<item>\.\[ItemGroupID\]\s+LEFT\s+JOIN\s+dbo\.TblItemCategory\s+" &
            "AS\s+\[__SilaItemCategory\]\s+ON\s+\[__SilaItemCategory\]\.\[CategoryID\]\s*=\s*\k<item>\.\[ItemCategoryID\]"
        Dim joinMatch = Regex.Match(definition, V1GroupJoinPattern)
        If Not joinMatch.Success Then
            Throw New InvalidOperationException("ITEM_TAXONOMY_VIEWFATORA_V1_JOIN_NOT_FOUND")
        End If
        Dim itemAlias = joinMatch.Groups("item").Value
        Dim v2Join = "LEFT JOIN dbo.TblItemLegacyTaxonomy AS [__SilaLegacyTaxonomy] ON [__SilaLegacyTaxonomy].[ItemID]=" & itemAlias & ".[ItemID]" & Environment.NewLine &
            "LEFT JOIN dbo.TblItemCategory AS [__SilaItemCategory] ON [__SilaItemCategory].[CategoryID]=" & itemAlias & ".[ItemCategoryID]" & Environment.NewLine &
            "LEFT JOIN dbo.ViewItemCategoryPath AS [__SilaCategoryPath] ON [__SilaCategoryPath].[CategoryID]=" & itemAlias & ".[ItemCategoryID]"
        ' Only the first match is replaced. The new category join keeps the [__SilaItemCategory]
        ' alias, so other references to that alias still resolve.
        definition = New Regex(V1GroupJoinPattern).Replace(definition, v2Join, 1)

        ' Group and classification names now come from the per-item audit row, so the view keeps
        ' showing the names each item had before migration.
        definition = Regex.Replace(definition, "(?i)\[__SilaItemGroup\]\.\[GroupName\]", "[__SilaLegacyTaxonomy].[LegacyGroupName]")
        definition = Regex.Replace(definition, "(?i)\[__SilaItemClassification\]\.\[ClassificationName\]", "[__SilaLegacyTaxonomy].[LegacyClassificationName]")
        ' Category name becomes the full path with the separator swapped. For example, "Paint /
        ' Gloss" is shown as "Paint \ Gloss".
        definition = Regex.Replace(definition, "(?i)\[__SilaItemCategory\]\.\[CategoryName\]", "REPLACE(CONVERT(nvarchar(1000),[__SilaCategoryPath].[FullPath]),N' / ',N' \ ')")

        ' The leading CREATE, CREATE OR ALTER or ALTER VIEW keyword becomes ALTER VIEW, so the
        ' existing view is changed in place and keeps its permissions.
        definition = New Regex("(?is)^\s*(?:CREATE(?:\s+OR\s+ALTER)?|ALTER)\s+VIEW").Replace(definition, "ALTER VIEW", 1)
        Execute(connection, transaction, definition)

        ' After the ALTER, no reference from ViewFatora to the two legacy tables may remain. A
        ' reference that used another alias makes this throw.
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM sys.sql_expression_dependencies WHERE referencing_id=OBJECT_ID(N'dbo.ViewFatora') AND referenced_id IN (OBJECT_ID(N'dbo.TblItemGroup'),OBJECT_ID(N'dbo.TblItemClassification'))") <> 0 Then
            Throw New InvalidOperationException("ITEM_TAXONOMY_VIEWFATORA_LEGACY_DEPENDENCY_REMAINS")
        End If
    End Sub

    ''' <summary>
    ''' Known constraints and indexes are removed before the columns, for the same reason as in the
    ''' memo conversion. Each DropColumn still throws if a SQL module references that column.
    ''' </summary>
    Private Shared Sub DropItemLegacyColumns(connection As SqlConnection, transaction As SqlTransaction)
        DropKnownV1ItemDependencies(connection, transaction)
        DropColumn(connection, transaction, "TblItem", "ItemClassificationID")
        DropColumn(connection, transaction, "TblItem", "ItemGroupID")
        DropColumn(connection, transaction, "TblItem", "ItemAltasnef")
        DropColumn(connection, transaction, "TblItem", "ItemGroup")
    End Sub

    Private Shared Sub DropKnownV1ItemDependencies(connection As SqlConnection, transaction As SqlTransaction)
        DropConstraintIfOwned(connection, transaction, "TblItem", "FK_TblItem_ClassificationGroup")
        DropConstraintIfOwned(connection, transaction, "TblItem", "FK_TblItem_Group")
        DropConstraintIfOwned(connection, transaction, "TblItem", "CK_TblItem_ClassificationRequiresGroup")
        DropIndexIfOwned(connection, transaction, "TblItem", "IX_TblItem_ClassificationGroup")
        DropIndexIfOwned(connection, transaction, "TblItem", "IX_TblItem_ItemGroupID")
    End Sub

    Private Shared Sub DropKnownV1MemoDependencies(connection As SqlConnection, transaction As SqlTransaction)
        DropConstraintIfOwned(connection, transaction, "TblItemJardMemoLine", "FK_TblItemJardMemoLine_ClassificationGroup")
        DropConstraintIfOwned(connection, transaction, "TblItemJardMemoLine", "FK_TblItemJardMemoLine_ItemGroup")
        DropConstraintIfOwned(connection, transaction, "TblItemJardMemoLine", "CK_TblItemJardMemoLine_ClassificationRequiresGroup")
        DropIndexIfOwned(connection, transaction, "TblItemJardMemoLine", "IX_TblItemJardMemoLine_ClassificationGroup")
        DropIndexIfOwned(connection, transaction, "TblItemJardMemoLine", "IX_TblItemJardMemoLine_ItemGroupID")
    End Sub

    Private Shared Sub DropConstraintIfOwned(connection As SqlConnection, transaction As SqlTransaction, tableName As String, constraintName As String)
        ' Only foreign key and check constraints on the named table count. The table and
        ' constraint names are fixed literals from this file.
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM sys.objects WHERE parent_object_id=OBJECT_ID(N'dbo." & tableName & "') AND name=N'" & constraintName & "' AND type IN (N'F',N'C')") = 1 Then
            Execute(connection, transaction, "ALTER TABLE dbo.[" & tableName & "] DROP CONSTRAINT [" & constraintName & "]")
        End If
    End Sub

    Private Shared Sub DropIndexIfOwned(connection As SqlConnection, transaction As SqlTransaction, tableName As String, indexName As String)
        ' A missing index is skipped silently, so this is harmless on databases that never had it.
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo." & tableName & "') AND name=N'" & indexName & "'") = 1 Then
            Execute(connection, transaction, "DROP INDEX [" & indexName & "] ON dbo.[" & tableName & "]")
        End If
    End Sub

    ''' <summary>
    ''' A missing column is skipped. An existing column is dropped only when no SQL module depends
    ''' on it by column ID; otherwise the error names the table and column.
    ''' </summary>
    Private Shared Sub DropColumn(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String)
        If ColumnExists(connection, transaction, tableName, columnName) Then
            If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM sys.sql_expression_dependencies WHERE referenced_id=OBJECT_ID(N'dbo." & tableName & "') AND referenced_minor_id=COLUMNPROPERTY(OBJECT_ID(N'dbo." & tableName & "'),N'" & columnName & "','ColumnId')") > 0 Then
                Throw New InvalidOperationException("ITEM_TAXONOMY_COLUMN_DEPENDENCY: " & tableName & "." & columnName)
            End If
            Execute(connection, transaction, "ALTER TABLE dbo.[" & tableName.Replace("]", "]]") & "] DROP COLUMN [" & columnName.Replace("]", "]]") & "]")
        End If
    End Sub

    ''' <summary>
    ''' Refuses to drop a table that any SQL module still references, throwing instead of letting
    ''' those modules break after the drop.
    ''' </summary>
    Private Shared Sub DropTableFailClosed(connection As SqlConnection, transaction As SqlTransaction, tableName As String)
        If TableExists(connection, transaction, tableName) Then
            If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM sys.sql_expression_dependencies WHERE referenced_id=OBJECT_ID(N'dbo." & tableName & "')") > 0 Then
                Throw New InvalidOperationException("ITEM_TAXONOMY_TABLE_DEPENDENCY: " & tableName)
            End If
            Execute(connection, transaction, "DROP TABLE dbo.[" & tableName.Replace("]", "]]") & "]")
        End If
    End Sub

    ''' <summary>
    ''' Final checks before the marker: the item count is unchanged, every item has a category that
    ''' exists, one audit row per original item, and every item's category has a non-empty path in
    ''' ViewItemCategoryPath. That last check also fails for items under a deleted category.
    ''' </summary>
    Private Shared Sub ValidateFinalState(connection As SqlConnection, transaction As SqlTransaction, originalItemCount As Integer)
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem") <> originalItemCount Then Throw New InvalidOperationException("ITEM_TAXONOMY_ITEM_COUNT_CHANGED")
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem WHERE ItemCategoryID IS NULL") <> 0 Then Throw New InvalidOperationException("ITEM_TAXONOMY_NULL_ITEM_CATEGORY")
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem i LEFT JOIN dbo.TblItemCategory c ON c.CategoryID=i.ItemCategoryID WHERE c.CategoryID IS NULL") <> 0 Then Throw New InvalidOperationException("ITEM_TAXONOMY_ORPHAN_ITEM_CATEGORY")
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemLegacyTaxonomy") <> originalItemCount Then Throw New InvalidOperationException("ITEM_TAXONOMY_AUDIT_COUNT_MISMATCH")
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem i LEFT JOIN dbo.ViewItemCategoryPath p ON p.CategoryID=i.ItemCategoryID WHERE p.CategoryID IS NULL OR NULLIF(p.FullPath,N'') IS NULL") <> 0 Then Throw New InvalidOperationException("ITEM_TAXONOMY_PATH_MISSING")
    End Sub

    ''' <summary>
    ''' True only when all nine conditions hold: both new tables, no legacy tables or TblItem
    ''' columns, both views, and the marker row. Any partial state returns False and lets the
    ''' migration run.
    ''' </summary>
    Private Shared Function HasFinalSchema(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        Return TableExists(connection, transaction, "TblItemLegacyTaxonomy") AndAlso TableExists(connection, transaction, "TblItemCategoryAndSheet") AndAlso
            Not TableExists(connection, transaction, "TblItemGroup") AndAlso Not TableExists(connection, transaction, "TblItemClassification") AndAlso
            Not ColumnExists(connection, transaction, "TblItem", "ItemGroupID") AndAlso Not ColumnExists(connection, transaction, "TblItem", "ItemClassificationID") AndAlso
            ObjectExists(connection, transaction, "ViewItemCategoryPath", "V") AndAlso ObjectExists(connection, transaction, "ViewItemCategoryClosure", "V") AndAlso MarkerExists(connection, transaction)
    End Function

    ''' <summary>
    ''' Checks that the four v1 tables and the three TblItem columns the migration reads are all
    ''' present, and throws with the missing name in upper case.
    ''' </summary>
    Private Shared Sub RequireV1Schema(connection As SqlConnection, transaction As SqlTransaction)
        For Each tableName In New String() {"TblItem", "TblItemCategory", "TblItemGroup", "TblItemClassification"}
            If Not TableExists(connection, transaction, tableName) Then Throw New InvalidOperationException("ITEM_TAXONOMY_REQUIRES_" & tableName.ToUpperInvariant)
        Next
        For Each columnName In New String() {"ItemCategoryID", "ItemGroupID", "ItemClassificationID"}
            If Not ColumnExists(connection, transaction, "TblItem", columnName) Then Throw New InvalidOperationException("ITEM_TAXONOMY_REQUIRES_TBLITEM_" & columnName.ToUpperInvariant)
        Next
    End Sub

    ''' <summary>
    ''' Creates the marker table if needed. If the existing table lacks AppliedAt, it writes the
    ''' alternate column set with AppliedDateTime instead. Group and classification counts are
    ''' written as 0, and a null version is stored as an empty string.
    ''' </summary>
    Private Shared Sub WriteMarker(connection As SqlConnection, transaction As SqlTransaction, version As String, userID As Long, itemCount As Integer)
        If Not TableExists(connection, transaction, "TblSchemaMigration") Then
            Execute(connection, transaction, "CREATE TABLE dbo.TblSchemaMigration(MigrationKey nvarchar(100) NOT NULL PRIMARY KEY,ApplicationVersion nvarchar(100) NOT NULL,AppliedAt datetime2(7) NOT NULL,AppliedUser bigint NOT NULL,BackupPath nvarchar(1000) NULL,ItemCount int NOT NULL,GroupCount int NOT NULL,ClassificationCount int NOT NULL)")
        End If
        Dim sql = If(ColumnExists(connection, transaction, "TblSchemaMigration", "AppliedAt"),
            "INSERT dbo.TblSchemaMigration(MigrationKey,ApplicationVersion,AppliedAt,AppliedUser,BackupPath,ItemCount,GroupCount,ClassificationCount) VALUES(@Key,@Version,SYSDATETIME(),@User,NULL,@ItemCount,0,0)",
            "INSERT dbo.TblSchemaMigration(MigrationKey,ApplicationVersion,AppliedUser,AppliedDateTime,ItemCount) VALUES(@Key,@Version,@User,SYSDATETIME(),@ItemCount)")
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@Key", SqlDbType.NVarChar, 100).Value = MigrationKey
            command.Parameters.Add("@Version", SqlDbType.NVarChar, 100).Value = If(version, "")
            command.Parameters.Add("@User", SqlDbType.BigInt).Value = userID
            command.Parameters.Add("@ItemCount", SqlDbType.Int).Value = itemCount
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Requires exactly one row for the key. The literal must stay equal to MigrationKey.
    ''' </summary>
    Private Shared Function MarkerExists(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        Return TableExists(connection, transaction, "TblSchemaMigration") AndAlso ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblSchemaMigration WHERE MigrationKey=N'InventoryItemTaxonomyV2'") = 1
    End Function

    Private Shared Sub AcquireLock(connection As SqlConnection, transaction As SqlTransaction)
        ' sp_getapplock returns 0 or 1 when the lock is granted and a negative code on timeout,
        ' cancellation, deadlock or error. It waits at most 60000 ms, and the lock is released
        ' when the transaction commits or rolls back.
        If Convert.ToInt32(Scalar(connection, transaction, "DECLARE @r int;EXEC @r=sys.sp_getapplock @Resource=N'TelvaBex:InventoryItemTaxonomyV2',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=60000;SELECT @r;"), CultureInfo.InvariantCulture) < 0 Then Throw New InvalidOperationException("ITEM_TAXONOMY_MIGRATION_LOCK_FAILED")
    End Sub

    ''' <summary>
    ''' Fills a DataTable using the command's default timeout, whereas Scalar raises the timeout to
    ''' 120 seconds.
    ''' </summary>
    Private Shared Function Query(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As DataTable
        Using command As New SqlCommand(sql, connection, transaction)
            If parameters IsNot Nothing Then command.Parameters.AddRange(parameters)
            Using adapter As New SqlDataAdapter(command)
                Dim result As New DataTable()
                adapter.Fill(result)
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns ExecuteScalar's raw result, which is Nothing when no row comes back and DBNull for a
    ''' NULL value.
    ''' </summary>
    Private Shared Function Scalar(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters() As SqlParameter) As Object
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            If parameters IsNot Nothing Then command.Parameters.AddRange(parameters)
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Meant for COUNT queries. Convert.ToInt32 maps Nothing to 0 and throws on DBNull.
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
    ''' Looks only in the dbo schema. The name is compared through a parameter under the database's
    ''' collation.
    ''' </summary>
    Private Shared Function TableExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String) As Boolean
        Return Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.tables WHERE schema_id=SCHEMA_ID(N'dbo') AND name=@Name", New SqlParameter("@Name", SqlDbType.NVarChar, 128) With {.Value = tableName}), CultureInfo.InvariantCulture) = 1
    End Function

    ''' <summary>
    ''' The type is a sys.objects code such as "V" for a view, sent as char(2).
    ''' </summary>
    Private Shared Function ObjectExists(connection As SqlConnection, transaction As SqlTransaction, objectName As String, objectType As String) As Boolean
        Return Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.objects WHERE schema_id=SCHEMA_ID(N'dbo') AND name=@Name AND type=@Type",
            New SqlParameter("@Name", SqlDbType.NVarChar, 128) With {.Value = objectName}, New SqlParameter("@Type", SqlDbType.Char, 2) With {.Value = objectType}), CultureInfo.InvariantCulture) = 1
    End Function

    ''' <summary>
    ''' OBJECT_ID yields NULL for a missing table, so the count is 0 and the result is False rather
    ''' than an error.
    ''' </summary>
    Private Shared Function ColumnExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String) As Boolean
        Return Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo." & tableName & "') AND name=@Name",
            New SqlParameter("@Name", SqlDbType.NVarChar, 128) With {.Value = columnName}), CultureInfo.InvariantCulture) = 1
    End Function

    ''' <summary>
    ''' Every name is passed through here before it is compared, used as a key or stored. Dedup
    ''' keys, snapshot paths and audit values therefore use one form, with Nothing treated as an
    ''' empty string.
    ''' </summary>
    Private Shared Function Normalize(value As String) As String
        Return SilaItemMasterCore.NormalizeLegacyDisplayName(If(value, ""))
    End Function

    ''' <summary>
    ''' A missing column and DBNull both read as an empty string. This lets sheet rows, which have
    ''' no classification column, go through the shared code.
    ''' </summary>
    Private Shared Function ReadColumn(row As DataRow, columnName As String) As String
        If Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then Return ""
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A missing column and DBNull both give the default; the category creation pass passes True,
    ''' so unknown flags count as active.
    ''' </summary>
    Private Shared Function ReadBoolean(row As DataRow, columnName As String, defaultValue As Boolean) As Boolean
        If Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then Return defaultValue
        Return Convert.ToBoolean(row(columnName), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Both null cases are reported against the connection argument. A committed or rolled-back
    ''' SqlTransaction reports a Nothing Connection, so a finished transaction is rejected here too.
    ''' </summary>
    Private Shared Sub ValidateContext(connection As SqlConnection, transaction As SqlTransaction)
        If connection Is Nothing OrElse transaction Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If connection.State <> ConnectionState.Open OrElse transaction.Connection Is Nothing OrElse Not Object.ReferenceEquals(connection, transaction.Connection) Then Throw New InvalidOperationException("ITEM_TAXONOMY_TRANSACTION_REQUIRED")
    End Sub

    ''' <summary>
    ''' One distinct normalized name pair, with the active flags of the first row that produced it.
    ''' </summary>
    Private NotInheritable Class LegacyPair
        Public ReadOnly GroupName As String
        Public ReadOnly ClassificationName As String
        Public ReadOnly GroupActive As Boolean
        Public ReadOnly ClassificationActive As Boolean

        Public Sub New(groupNameValue As String, classificationNameValue As String, groupActiveValue As Boolean, classificationActiveValue As Boolean)
            Me.GroupName = groupNameValue
            Me.ClassificationName = classificationNameValue
            Me.GroupActive = groupActiveValue
            Me.ClassificationActive = classificationActiveValue
        End Sub
    End Class
End Class
