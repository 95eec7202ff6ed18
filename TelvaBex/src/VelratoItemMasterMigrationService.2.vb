' Finishes and verifies the item-master schema inside one transaction supplied by the caller.
' EnsureFinalKeysAndIndexes first rejects rows that would break the new rules, then tightens
' nullability and adds unique indexes, check constraints and foreign keys through three Ensure
' helpers. Each helper checks whether the object exists, compares it with an expected signature,
' creates it when absent and confirms the result. ValidateFinalState then compares row counts with
' counts passed in by the caller and looks for orphans, leftover legacy columns and view
' compatibility. WriteSuccessMarker upserts a row keyed by the class's MigrationKey, and
' HasSuccessMarker reads that row back.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaItemMasterMigrationService

    ''' <summary>
    ''' The three pre-checks come before ALTER COLUMN NOT NULL and the unique item-code index
    ''' because SQL Server would reject either statement on such rows; checking first turns that
    ''' into a named InvalidOperationException instead of a raw SQL error. Order matters further
    ''' down too: a foreign key must reference columns covered by a primary key or unique index, so
    ''' the referenced tables' unique indexes are created before the keys that point at them.
    ''' </summary>
    Private Shared Sub EnsureFinalKeysAndIndexes(connection As SqlConnection, transaction As SqlTransaction)
        ' LTRIM(RTRIM()) makes whitespace-only codes count as blank, so a code of three spaces is
        ' counted and triggers the exception just like NULL.
        If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem WHERE ItemCode IS NULL OR LEN(LTRIM(RTRIM(ItemCode)))=0")) <> 0 Then Throw New InvalidOperationException("ITEM_MASTER_ITEM_CODE_REQUIRED")
        If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem WHERE ItemCategoryID IS NULL")) <> 0 Then Throw New InvalidOperationException("ITEM_MASTER_CATEGORY_REQUIRED")
        ' Counts distinct codes used by more than one row; for example, two rows with code A1 give
        ' a count of 1 and abort. NULL codes were already rejected above, so they cannot form a
        ' group here.
        If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM(
    SELECT ItemCode FROM dbo.TblItem GROUP BY ItemCode HAVING COUNT(*)>1
) d")) <> 0 Then Throw New InvalidOperationException("ITEM_MASTER_ITEM_CODE_DUPLICATE")

        ' The ALTER runs only while the column is still nullable, so a second run skips it. The
        ' pre-checks above guarantee that no NULL values remain.
        If IsColumnNullable(connection, transaction, "TblItem", "ItemCode") Then ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItem ALTER COLUMN ItemCode nvarchar(50) NOT NULL;")
        If IsColumnNullable(connection, transaction, "TblItem", "ItemCategoryID") Then ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItem ALTER COLUMN ItemCategoryID bigint NOT NULL;")

        EnsureIndex(connection, transaction, "TblItemCategory", "UQ_TblItemCategory_CategoryCode", "CREATE UNIQUE INDEX UQ_TblItemCategory_CategoryCode ON dbo.TblItemCategory(CategoryCode);")
        ' SQL Server unique indexes treat NULLs as equal, so two top-level categories with a NULL
        ' ParentCategoryID and the same name are rejected, just like siblings under one parent.
        EnsureIndex(connection, transaction, "TblItemCategory", "UX_TblItemCategory_ParentName", "CREATE UNIQUE INDEX UX_TblItemCategory_ParentName ON dbo.TblItemCategory(ParentCategoryID,CategoryName);")
        ' Self-referencing key: every non-NULL ParentCategoryID must name an existing category in
        ' the same table.
        EnsureForeignKey(connection, transaction, "FK_TblItemCategory_Parent", "ALTER TABLE dbo.TblItemCategory WITH CHECK ADD CONSTRAINT FK_TblItemCategory_Parent FOREIGN KEY(ParentCategoryID) REFERENCES dbo.TblItemCategory(CategoryID);")

        EnsureIndex(connection, transaction, "TblItemGroup", "UQ_TblItemGroup_GroupCode", "CREATE UNIQUE INDEX UQ_TblItemGroup_GroupCode ON dbo.TblItemGroup(GroupCode);")
        EnsureIndex(connection, transaction, "TblItemGroup", "UQ_TblItemGroup_GroupName", "CREATE UNIQUE INDEX UQ_TblItemGroup_GroupName ON dbo.TblItemGroup(GroupName);")
        EnsureIndex(connection, transaction, "TblItemClassification", "UQ_TblItemClassification_Code", "CREATE UNIQUE INDEX UQ_TblItemClassification_Code ON dbo.TblItemClassification(ClassificationCode);")
        EnsureIndex(connection, transaction, "TblItemClassification", "UQ_TblItemClassification_GroupName", "CREATE UNIQUE INDEX UQ_TblItemClassification_GroupName ON dbo.TblItemClassification(ItemGroupID,ClassificationName);")
        ' This composite unique index gives the composite foreign keys
        ' FK_TblItem_ClassificationGroup and FK_TblItemJardMemoLine_ClassificationGroup a key to
        ' reference, so it must exist before they are created.
        EnsureIndex(connection, transaction, "TblItemClassification", "UQ_TblItemClassification_ID_Group", "CREATE UNIQUE INDEX UQ_TblItemClassification_ID_Group ON dbo.TblItemClassification(ItemClassificationID,ItemGroupID);")
        EnsureForeignKey(connection, transaction, "FK_TblItemClassification_Group", "ALTER TABLE dbo.TblItemClassification WITH CHECK ADD CONSTRAINT FK_TblItemClassification_Group FOREIGN KEY(ItemGroupID) REFERENCES dbo.TblItemGroup(ItemGroupID);")

        EnsureIndex(connection, transaction, "TblItemCodeSeries", "UQ_TblItemCodeSeries_Code", "CREATE UNIQUE INDEX UQ_TblItemCodeSeries_Code ON dbo.TblItemCodeSeries(SeriesCode);")
        EnsureIndex(connection, transaction, "TblItemCodeSeries", "UQ_TblItemCodeSeries_Name", "CREATE UNIQUE INDEX UQ_TblItemCodeSeries_Name ON dbo.TblItemCodeSeries(SeriesName);")
        ' A filtered unique index: any number of rows may have IsDefault=0, but at most one row
        ' may have IsDefault=1.
        EnsureIndex(connection, transaction, "TblItemCodeSeries", "UX_TblItemCodeSeries_OneDefault", "CREATE UNIQUE INDEX UX_TblItemCodeSeries_OneDefault ON dbo.TblItemCodeSeries(IsDefault) WHERE IsDefault=1;")
        ' WITH CHECK validates existing rows when the constraint is added, so a stored DigitCount
        ' of 0 or 51 makes the ALTER fail and stops the run.
        EnsureCheckConstraint(connection, transaction, "TblItemCodeSeries", "CK_TblItemCodeSeries_Digits", "ALTER TABLE dbo.TblItemCodeSeries WITH CHECK ADD CONSTRAINT CK_TblItemCodeSeries_Digits CHECK(DigitCount BETWEEN 1 AND 50);")
        EnsureCheckConstraint(connection, transaction, "TblItemCodeSeries", "CK_TblItemCodeSeries_NextNumber", "ALTER TABLE dbo.TblItemCodeSeries WITH CHECK ADD CONSTRAINT CK_TblItemCodeSeries_NextNumber CHECK(NextNumber>=0);")

        EnsureIndex(connection, transaction, "TblItem", "UX_TblItem_ItemCode", "CREATE UNIQUE INDEX UX_TblItem_ItemCode ON dbo.TblItem(ItemCode);")
        EnsureIndex(connection, transaction, "TblItem", "IX_TblItem_ItemCategoryID", "CREATE INDEX IX_TblItem_ItemCategoryID ON dbo.TblItem(ItemCategoryID);")
        EnsureIndex(connection, transaction, "TblItem", "IX_TblItem_ItemGroupID", "CREATE INDEX IX_TblItem_ItemGroupID ON dbo.TblItem(ItemGroupID);")
        EnsureIndex(connection, transaction, "TblItem", "IX_TblItem_ClassificationGroup", "CREATE INDEX IX_TblItem_ClassificationGroup ON dbo.TblItem(ItemClassificationID,ItemGroupID);")
        ' A composite foreign key is not enforced when any of its columns is NULL. This check
        ' covers the case where a classification is set but the group is NULL; together with
        ' FK_TblItem_ClassificationGroup, it ensures that a set classification belongs to the
        ' item's own group.
        EnsureCheckConstraint(connection, transaction, "TblItem", "CK_TblItem_ClassificationRequiresGroup", "ALTER TABLE dbo.TblItem WITH CHECK ADD CONSTRAINT CK_TblItem_ClassificationRequiresGroup CHECK(ItemClassificationID IS NULL OR ItemGroupID IS NOT NULL);")
        EnsureForeignKey(connection, transaction, "FK_TblItem_Category", "ALTER TABLE dbo.TblItem WITH CHECK ADD CONSTRAINT FK_TblItem_Category FOREIGN KEY(ItemCategoryID) REFERENCES dbo.TblItemCategory(CategoryID);")
        EnsureForeignKey(connection, transaction, "FK_TblItem_Group", "ALTER TABLE dbo.TblItem WITH CHECK ADD CONSTRAINT FK_TblItem_Group FOREIGN KEY(ItemGroupID) REFERENCES dbo.TblItemGroup(ItemGroupID);")
        EnsureForeignKey(connection, transaction, "FK_TblItem_ClassificationGroup", "ALTER TABLE dbo.TblItem WITH CHECK ADD CONSTRAINT FK_TblItem_ClassificationGroup FOREIGN KEY(ItemClassificationID,ItemGroupID) REFERENCES dbo.TblItemClassification(ItemClassificationID,ItemGroupID);")

        ' The dependent tables are optional and handled only when present. If the table exists
        ' without SheetID, the run stops, because the index below is built on SheetID.
        If TableExists(connection, transaction, "TblItemGroupAndSheet") Then
            If Not ColumnExists(connection, transaction, "TblItemGroupAndSheet", "SheetID") Then Throw New InvalidOperationException("ITEM_MASTER_GROUP_SHEET_REQUIRES_SHEETID")
            EnsureIndex(connection, transaction, "TblItemGroupAndSheet", "IX_TblItemGroupAndSheet_ItemGroupID", "CREATE INDEX IX_TblItemGroupAndSheet_ItemGroupID ON dbo.TblItemGroupAndSheet(SheetID,ItemGroupID);")
            EnsureForeignKey(connection, transaction, "FK_TblItemGroupAndSheet_ItemGroup", "ALTER TABLE dbo.TblItemGroupAndSheet WITH CHECK ADD CONSTRAINT FK_TblItemGroupAndSheet_ItemGroup FOREIGN KEY(ItemGroupID) REFERENCES dbo.TblItemGroup(ItemGroupID);")
        End If
        ' Applies the same classification-within-group rule as TblItem: a check constraint plus a
        ' composite foreign key.
        If TableExists(connection, transaction, "TblItemJardMemoLine") Then
            EnsureIndex(connection, transaction, "TblItemJardMemoLine", "IX_TblItemJardMemoLine_ItemGroupID", "CREATE INDEX IX_TblItemJardMemoLine_ItemGroupID ON dbo.TblItemJardMemoLine(ItemGroupID);")
            EnsureIndex(connection, transaction, "TblItemJardMemoLine", "IX_TblItemJardMemoLine_ClassificationGroup", "CREATE INDEX IX_TblItemJardMemoLine_ClassificationGroup ON dbo.TblItemJardMemoLine(ItemClassificationID,ItemGroupID);")
            EnsureCheckConstraint(connection, transaction, "TblItemJardMemoLine", "CK_TblItemJardMemoLine_ClassificationRequiresGroup", "ALTER TABLE dbo.TblItemJardMemoLine WITH CHECK ADD CONSTRAINT CK_TblItemJardMemoLine_ClassificationRequiresGroup CHECK(ItemClassificationID IS NULL OR ItemGroupID IS NOT NULL);")
            EnsureForeignKey(connection, transaction, "FK_TblItemJardMemoLine_ItemGroup", "ALTER TABLE dbo.TblItemJardMemoLine WITH CHECK ADD CONSTRAINT FK_TblItemJardMemoLine_ItemGroup FOREIGN KEY(ItemGroupID) REFERENCES dbo.TblItemGroup(ItemGroupID);")
            EnsureForeignKey(connection, transaction, "FK_TblItemJardMemoLine_ClassificationGroup", "ALTER TABLE dbo.TblItemJardMemoLine WITH CHECK ADD CONSTRAINT FK_TblItemJardMemoLine_ClassificationGroup FOREIGN KEY(ItemClassificationID,ItemGroupID) REFERENCES dbo.TblItemClassification(ItemClassificationID,ItemGroupID);")
        End If
    End Sub

    ''' <summary>
    ''' When exactly one index with this name exists on the dbo table, it is only verified; an index
    ''' with the right name but the wrong definition throws and is never dropped or replaced.
    ''' Otherwise createSql runs and the new index is verified the same way.
    ''' </summary>
    Private Shared Sub EnsureIndex(connection As SqlConnection, transaction As SqlTransaction, tableName As String, indexName As String, createSql As String)
        If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "') AND name=N'" & SqlLiteral(indexName) & "'")) = 1 Then
            If Not NamedIndexIsUsable(connection, transaction, tableName, indexName) Then Throw New InvalidOperationException("ITEM_MASTER_INDEX_SIGNATURE_MISMATCH: dbo." & tableName & "." & indexName)
            Return
        End If
        ExecuteNonQuery(connection, transaction, createSql)
        If Not NamedIndexIsUsable(connection, transaction, tableName, indexName) Then Throw New InvalidOperationException("ITEM_MASTER_INDEX_CREATION_INVALID: dbo." & tableName & "." & indexName)
    End Sub

    ''' <summary>
    ''' Existing keys are checked against their expected signature and missing keys are created. In
    ''' both cases the key is then re-enabled WITH CHECK, so a disabled or untrusted key is
    ''' revalidated against current rows before ForeignKeyIsUsable gives the final verdict.
    ''' </summary>
    Private Shared Sub EnsureForeignKey(connection As SqlConnection, transaction As SqlTransaction, constraintName As String, createSql As String)
        ' The lookup matches by name within the dbo schema, not by table, so the parent table for
        ' the re-check below is read from the catalog by ForeignKeyParentTable.
        Dim exists As Boolean = ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM sys.foreign_keys WHERE name=N'" & SqlLiteral(constraintName) & "' AND schema_id=SCHEMA_ID(N'dbo')")) = 1
        If exists AndAlso Not ForeignKeyHasExpectedSignature(connection, transaction, constraintName) Then Throw New InvalidOperationException("ITEM_MASTER_FOREIGN_KEY_SIGNATURE_MISMATCH: " & constraintName)
        If Not exists Then
            ExecuteNonQuery(connection, transaction, createSql)
            If Not ForeignKeyHasExpectedSignature(connection, transaction, constraintName) Then Throw New InvalidOperationException("ITEM_MASTER_FOREIGN_KEY_CREATION_INVALID: " & constraintName)
        End If
        ' WITH CHECK CHECK CONSTRAINT both enables the key and rescans every row, so any orphan
        ' makes this statement fail and the transaction cannot carry an untrusted key forward.
        ExecuteNonQuery(connection, transaction, "ALTER TABLE " & ForeignKeyParentTable(connection, transaction, constraintName) & " WITH CHECK CHECK CONSTRAINT " & QuoteIdentifier(constraintName) & ";")
        If Not ForeignKeyIsUsable(connection, transaction, constraintName) Then Throw New InvalidOperationException("ITEM_MASTER_FOREIGN_KEY_VALIDATION_FAILED: " & constraintName)
    End Sub

    ''' <summary>
    ''' Returns the parent table as a quoted two-part name such as [dbo].[TblItem], ready to splice
    ''' into ALTER TABLE. An empty result is treated as a missing key.
    ''' </summary>
    Private Shared Function ForeignKeyParentTable(connection As SqlConnection, transaction As SqlTransaction, constraintName As String) As String
        Dim tableName As String = SafeString(ExecuteScalar(connection, transaction, "SELECT QUOTENAME(OBJECT_SCHEMA_NAME(parent_object_id))+N'.'+QUOTENAME(OBJECT_NAME(parent_object_id)) FROM sys.foreign_keys WHERE name=N'" & SqlLiteral(constraintName) & "' AND schema_id=SCHEMA_ID(N'dbo')"))
        If tableName = "" Then Throw New InvalidOperationException("ITEM_MASTER_FOREIGN_KEY_NOT_CREATED: " & constraintName)
        Return tableName
    End Function

    ''' <summary>
    ''' Follows the same exist, verify, create and revalidate sequence as EnsureForeignKey, except
    ''' that the caller supplies the table name rather than it being read from the catalog.
    ''' </summary>
    Private Shared Sub EnsureCheckConstraint(connection As SqlConnection, transaction As SqlTransaction, tableName As String, constraintName As String, createSql As String)
        Dim exists As Boolean = ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM sys.check_constraints WHERE name=N'" & SqlLiteral(constraintName) & "' AND schema_id=SCHEMA_ID(N'dbo')")) = 1
        If exists AndAlso Not CheckConstraintHasExpectedSignature(connection, transaction, tableName, constraintName) Then Throw New InvalidOperationException("ITEM_MASTER_CHECK_SIGNATURE_MISMATCH: " & constraintName)
        If Not exists Then
            ExecuteNonQuery(connection, transaction, createSql)
            If Not CheckConstraintHasExpectedSignature(connection, transaction, tableName, constraintName) Then Throw New InvalidOperationException("ITEM_MASTER_CHECK_CREATION_INVALID: " & constraintName)
        End If
        ' Rescans all rows so that a constraint that was previously disabled or added without
        ' checking ends up enabled, or the ALTER fails.
        ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo." & QuoteIdentifier(tableName) & " WITH CHECK CHECK CONSTRAINT " & QuoteIdentifier(constraintName) & ";")
        If Not CheckConstraintIsUsable(connection, transaction, tableName, constraintName) Then Throw New InvalidOperationException("ITEM_MASTER_CHECK_VALIDATION_FAILED: " & constraintName)
    End Sub

    ''' <summary>
    ''' The nullable counts mark optional tables: Nothing skips that table's checks entirely, and a
    ''' value requires the row count to match exactly.
    ''' </summary>
    Private Shared Sub ValidateFinalState(connection As SqlConnection, transaction As SqlTransaction, originalItemCount As Integer, originalGroupSheetCount As Integer?, originalMemoLineCount As Integer?)
        ' Exact equality means the migration must neither add nor remove item rows; for example,
        ' 1200 items before and 1199 after aborts.
        If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem")) <> originalItemCount Then Throw New InvalidOperationException("ITEM_MASTER_ITEM_COUNT_CHANGED")
        If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem
 WHERE ItemCategoryID IS NULL OR ItemCode IS NULL OR LEN(LTRIM(RTRIM(ItemCode)))=0")) <> 0 Then Throw New InvalidOperationException("ITEM_MASTER_REQUIRED_ITEM_VALUES_MISSING")
        If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM(
    SELECT ItemCode FROM dbo.TblItem GROUP BY ItemCode HAVING COUNT(*)>1
) duplicateCodes")) <> 0 Then Throw New InvalidOperationException("ITEM_MASTER_DUPLICATE_ITEM_CODE")
        ' The LEFT JOINs find rows whose references point at nothing. An item with classification
        ' 7 and group 3 passes only if classification 7 exists with ItemGroupID 3; a
        ' classification with a NULL group is counted as a failure.
        If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*)
FROM dbo.TblItem i
LEFT JOIN dbo.TblItemCategory c ON c.CategoryID=i.ItemCategoryID
LEFT JOIN dbo.TblItemGroup g ON g.ItemGroupID=i.ItemGroupID
LEFT JOIN dbo.TblItemClassification x
  ON x.ItemClassificationID=i.ItemClassificationID AND x.ItemGroupID=i.ItemGroupID
WHERE c.CategoryID IS NULL
   OR (i.ItemGroupID IS NOT NULL AND g.ItemGroupID IS NULL)
   OR (i.ItemClassificationID IS NOT NULL AND
       (i.ItemGroupID IS NULL OR x.ItemClassificationID IS NULL))")) <> 0 Then Throw New InvalidOperationException("ITEM_MASTER_ORPHAN_OR_CLASSIFICATION_MISMATCH")
        If originalGroupSheetCount.HasValue Then
            If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemGroupAndSheet")) <> originalGroupSheetCount.Value Then Throw New InvalidOperationException("ITEM_MASTER_GROUP_SHEET_COUNT_CHANGED")
            ' Catches sheet rows whose non-NULL ItemGroupID has no matching group. Rows with a
            ' NULL group are allowed.
            If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*)
FROM dbo.TblItemGroupAndSheet s
LEFT JOIN dbo.TblItemGroup g ON g.ItemGroupID=s.ItemGroupID
WHERE s.ItemGroupID IS NOT NULL AND g.ItemGroupID IS NULL")) <> 0 Then Throw New InvalidOperationException("ITEM_MASTER_GROUP_SHEET_ORPHAN")
        End If
        If originalMemoLineCount.HasValue Then
            If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemJardMemoLine")) <> originalMemoLineCount.Value Then Throw New InvalidOperationException("ITEM_MASTER_MEMO_LINE_COUNT_CHANGED")
            ' Applies the same orphan and classification-within-group test as the item query
            ' above, except that memo lines may have no group at all.
            If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*)
FROM dbo.TblItemJardMemoLine l
LEFT JOIN dbo.TblItemGroup g ON g.ItemGroupID=l.ItemGroupID
LEFT JOIN dbo.TblItemClassification c
  ON c.ItemClassificationID=l.ItemClassificationID AND c.ItemGroupID=l.ItemGroupID
WHERE (l.ItemGroupID IS NOT NULL AND g.ItemGroupID IS NULL)
   OR (l.ItemClassificationID IS NOT NULL AND
       (l.ItemGroupID IS NULL OR c.ItemClassificationID IS NULL))")) <> 0 Then Throw New InvalidOperationException("ITEM_MASTER_MEMO_LINE_ORPHAN_OR_MISMATCH")
        End If
        ' By this point, the legacy text columns must be gone from TblItem and from whichever
        ' dependent tables exist.
        If ColumnExists(connection, transaction, "TblItem", "ItemGroup") OrElse ColumnExists(connection, transaction, "TblItem", "ItemAltasnef") Then Throw New InvalidOperationException("ITEM_MASTER_LEGACY_ITEM_COLUMNS_REMAIN")
        If TableExists(connection, transaction, "TblItemGroupAndSheet") AndAlso ColumnExists(connection, transaction, "TblItemGroupAndSheet", "ItemGroup") Then Throw New InvalidOperationException("ITEM_MASTER_LEGACY_GROUP_SHEET_COLUMN_REMAINS")
        If TableExists(connection, transaction, "TblItemJardMemoLine") AndAlso (ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemGroup") OrElse ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemAltasnef")) Then Throw New InvalidOperationException("ITEM_MASTER_LEGACY_MEMO_COLUMNS_REMAIN")

        ' sp_refreshview rebinds the view's metadata after its underlying columns changed. SELECT
        ' TOP(0) then forces the view to compile without reading rows, so a broken view raises an
        ' error here. Finally, all five compatibility column names must still be exposed; column
        ' names are unique within one object, so the count must be exactly 5.
        If ViewExists(connection, transaction, "ViewFatora") Then
            ExecuteNonQuery(connection, transaction, "EXEC sys.sp_refreshview N'dbo.ViewFatora';")
            ExecuteNonQuery(connection, transaction, "SELECT TOP(0) * FROM dbo.ViewFatora;")
            If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns
WHERE object_id=OBJECT_ID(N'dbo.ViewFatora')
  AND name IN(N'ItemGroup',N'ItemAltasnef',N'ItemCategory',N'ItemCategoryCode',N'ItemCode')")) <> 5 Then Throw New InvalidOperationException("ITEM_MASTER_VIEWFATORA_COMPATIBILITY_COLUMNS_MISSING")
        End If

        ' The final gate: the whole run fails unless the schema check reports success.
        If Not HasRequiredFinalSchema(connection, transaction) Then Throw New InvalidOperationException("ITEM_MASTER_FINAL_SCHEMA_VALIDATION_FAILED")
    End Sub

    ''' <summary>
    ''' UPDLOCK with HOLDLOCK on the existence test keeps the key range locked until the transaction
    ''' ends, so two concurrent runs cannot both take the INSERT branch for the same MigrationKey.
    ''' AppliedAt comes from the server clock, not the client's.
    ''' </summary>
    Private Shared Sub WriteSuccessMarker(connection As SqlConnection, transaction As SqlTransaction, applicationVersion As String, appliedUser As Long, backupPath As String, itemCount As Integer, groupCount As Integer, classificationCount As Integer)
        Using cmd As New SqlCommand("IF EXISTS(SELECT 1 FROM dbo.TblSchemaMigration WITH (UPDLOCK,HOLDLOCK) WHERE MigrationKey=@MigrationKey)
 UPDATE dbo.TblSchemaMigration
 SET ApplicationVersion=@ApplicationVersion,
     AppliedAt=SYSDATETIME(),
     AppliedUser=@AppliedUser,
     BackupPath=@BackupPath,
     ItemCount=@ItemCount,
     GroupCount=@GroupCount,
     ClassificationCount=@ClassificationCount
 WHERE MigrationKey=@MigrationKey;
ELSE
 INSERT INTO dbo.TblSchemaMigration(MigrationKey,ApplicationVersion,AppliedAt,AppliedUser,BackupPath,ItemCount,GroupCount,ClassificationCount)
 VALUES(@MigrationKey,@ApplicationVersion,SYSDATETIME(),@AppliedUser,@BackupPath,@ItemCount,@GroupCount,@ClassificationCount);", connection, transaction)
            cmd.Parameters.Add("@MigrationKey", SqlDbType.NVarChar, 100).Value = MigrationKey
            ' A Nothing version is stored as an empty string. A blank or whitespace backup path
            ' becomes NULL, and any other path is stored trimmed.
            cmd.Parameters.Add("@ApplicationVersion", SqlDbType.NVarChar, 100).Value = If(applicationVersion, "")
            cmd.Parameters.Add("@AppliedUser", SqlDbType.BigInt).Value = appliedUser
            cmd.Parameters.Add("@BackupPath", SqlDbType.NVarChar, 1000).Value = If(String.IsNullOrWhiteSpace(backupPath), CType(DBNull.Value, Object), CType(backupPath.Trim(), Object))
            cmd.Parameters.Add("@ItemCount", SqlDbType.Int).Value = itemCount
            cmd.Parameters.Add("@GroupCount", SqlDbType.Int).Value = groupCount
            cmd.Parameters.Add("@ClassificationCount", SqlDbType.Int).Value = classificationCount
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns False instead of throwing when the marker table or its required columns are absent,
    ''' so it can be called before the migration has created them. It returns True only when exactly
    ''' one row matches; zero rows or duplicate rows both give False.
    ''' </summary>
    Private Shared Function HasSuccessMarker(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        If Not TableExists(connection, transaction, "TblSchemaMigration") Then Return False
        If Not RequiredColumnsExist(connection, transaction, "TblSchemaMigration", New String() {"MigrationKey", "ItemCount", "GroupCount", "ClassificationCount"}) Then Return False
        Using cmd As New SqlCommand("SELECT COUNT(*)
 FROM dbo.TblSchemaMigration
 WHERE MigrationKey=@MigrationKey", connection, transaction)
            cmd.Parameters.Add("@MigrationKey", SqlDbType.NVarChar, 100).Value = MigrationKey
            Return ToInteger(cmd.ExecuteScalar()) = 1
        End Using
    End Function

End Class
