' Brings a SQL Server database to a fixed schema for item filter dimensions: two lookup tables,
' two nullable reference columns on TblItem, computed scope keys, keys, foreign keys and indexes,
' and then records a single marker row in TblSchemaMigration. All work runs on the caller's
' connection and transaction, and the caller owns commit and rollback. MigrateWithinTransaction
' first takes an application lock, then checks the finished state, then validates any schema that
' already exists. Only after that does it run idempotent DDL steps in a set order, write the
' marker and re-check the finished state. HasFinalState decides both whether migration is required
' and whether the run succeeded, and it reuses the same validators.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Inventory Item Filter Dimensions migration service.
'''
''' Creates the TblItemFilterGroup / TblItemFilterClassification master tables,
''' adds nullable ItemFilterGroupID / ItemFilterClassificationID columns to TblItem,
''' enforces them with keys, scope columns, foreign keys and indexes, and records
''' a one-time marker in TblSchemaMigration.
''' </summary>
Public NotInheritable Class SilaItemFilterDimensionsMigrationService
    ''' <summary>
    ''' Key of the marker row in TblSchemaMigration. HasFinalState counts as finished only when
    ''' exactly one row carries this key.
    ''' </summary>
    Public Const MigrationKey As String = "InventoryItemFilterDimensionsV5"
    ''' <summary>
    ''' Name passed to sp_getapplock, so that concurrent migrations of this kind queue behind one
    ''' another.
    ''' </summary>
    Private Const MigrationLockResource As String = "TelvaBex:InventoryItemFilterDimensionsV5"
    ''' <summary>
    ''' Timeout in seconds for every command built here. It exceeds the 60-second lock wait, so a
    ''' lock timeout comes back as a return code rather than as a command timeout.
    ''' </summary>
    Private Const MigrationCommandTimeoutSeconds As Integer = 300

    ''' <summary>
    ''' Private constructor: the class has only shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Overload for a caller with no open transaction. The commands run with a Nothing transaction,
    ''' and SqlClient rejects such commands on a connection that has a pending local transaction.
    ''' </summary>
    Public Shared Function IsMigrationRequired(connection As SqlConnection) As Boolean
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If connection.State <> ConnectionState.Open Then
            Throw New InvalidOperationException("The supplied SQL connection must be open.")
        End If

        Return Not HasFinalState(connection, Nothing)
    End Function

    ''' <summary>
    ''' Transactional overload. It reads the state through the caller's transaction, so uncommitted
    ''' schema changes made in that transaction are visible.
    ''' </summary>
    Public Shared Function IsMigrationRequired(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        ValidateContext(connection, transaction)
        Return Not HasFinalState(connection, transaction)
    End Function

    ''' <summary>
    ''' Returns Skipped when the finished state already holds, and Migrated otherwise. Any failure
    ''' throws, and the caller must roll back, since the DDL already run is not undone here. A
    ''' marker that exists while the state check fails is treated as a damaged install: the DDL is
    ''' rerun and no second marker is written.
    ''' </summary>
    Public Shared Function MigrateWithinTransaction(connection As SqlConnection,
                                                    transaction As SqlTransaction,
                                                    applicationVersion As String,
                                                    appliedUser As Long) As VelratoItemMasterMigrationResult
        ValidateContext(connection, transaction)
        ' Taken before any state is read. A second caller blocks until the first commits or rolls
        ' back, because the lock is owned by the transaction. After a commit, that second caller
        ' then sees the finished state and skips.
        AcquireLock(connection, transaction)
        ' XACT_ABORT: any T-SQL error dooms the transaction; the caller rolls
        ' everything back on exception.
        Execute(connection, transaction, "SET XACT_ABORT ON;")

        ' Already complete, so no DDL runs. SkippedCount reports the whole TblItem row count, not
        ' rows touched.
        If HasFinalState(connection, transaction) Then
            Dim skippedResult As New VelratoItemMasterMigrationResult()
            skippedResult.Status = SilaItemMasterMigrationStatus.Skipped
            skippedResult.SkippedCount = ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem")
            skippedResult.Message = "ITEM_FILTER_DIMENSIONS_MIGRATION_ALREADY_APPLIED"
            Return skippedResult
        End If

        Dim markerCount = SilaItemFilterDimensionsMigrationService.MarkerCount(connection, transaction, MigrationKey)
        If markerCount > 1 Then
            Throw New InvalidOperationException("ITEM_FILTER_DIMENSIONS_MARKER_DUPLICATED")
        End If

        ' The item and schema migration tables must already exist.
        RequireV4State(connection, transaction)
        ' The validators run before any DDL. Tables or columns that already exist with
        ' incompatible types stop the run, instead of being built on by the idempotent statements
        ' below.
        ValidateCompatiblePartialSchema(connection, transaction)
        ValidateAuditSchema(connection, transaction)

        ' Create item filter tables when missing.
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.TblItemFilterGroup',N'U') IS NULL CREATE TABLE dbo.TblItemFilterGroup(FilterGroupID bigint IDENTITY(1,1) NOT NULL,GroupName nvarchar(200) NOT NULL,IsActive bit NOT NULL CONSTRAINT DF_TblItemFilterGroup_IsActive DEFAULT(1),SaveUser bigint NOT NULL,SaveDate date NOT NULL,SaveTime time(7) NOT NULL,EditUser bigint NULL,EditDate date NULL,EditTime time(7) NULL,DeleteUser bigint NULL,DeleteDate date NULL,DeleteTime time(7) NULL,Del bigint NOT NULL CONSTRAINT DF_TblItemFilterGroup_Del DEFAULT(0),CONSTRAINT PK_TblItemFilterGroup PRIMARY KEY CLUSTERED(FilterGroupID),CONSTRAINT UQ_TblItemFilterGroup_GroupName UNIQUE(GroupName));")
        ' FilterGroupID is nullable, so a classification may belong to no group. The unique key on
        ' (FilterGroupID, ClassificationName) makes names unique within each group, and SQL Server
        ' treats NULLs as equal here, so names of ungrouped classifications are unique too.
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.TblItemFilterClassification',N'U') IS NULL CREATE TABLE dbo.TblItemFilterClassification(FilterClassificationID bigint IDENTITY(1,1) NOT NULL,FilterGroupID bigint NULL,ClassificationName nvarchar(200) NOT NULL,IsActive bit NOT NULL CONSTRAINT DF_TblItemFilterClassification_IsActive DEFAULT(1),SaveUser bigint NOT NULL,SaveDate date NOT NULL,SaveTime time(7) NOT NULL,EditUser bigint NULL,EditDate date NULL,EditTime time(7) NULL,DeleteUser bigint NULL,DeleteDate date NULL,DeleteTime time(7) NULL,Del bigint NOT NULL CONSTRAINT DF_TblItemFilterClassification_Del DEFAULT(0),CONSTRAINT PK_TblItemFilterClassification PRIMARY KEY CLUSTERED(FilterClassificationID),CONSTRAINT UQ_TblItemFilterClassification_GroupName UNIQUE(FilterGroupID,ClassificationName),CONSTRAINT UQ_TblItemFilterClassification_ID_Group UNIQUE(FilterClassificationID,FilterGroupID),CONSTRAINT FK_TblItemFilterClassification_Group FOREIGN KEY(FilterGroupID) REFERENCES dbo.TblItemFilterGroup(FilterGroupID));")

        ' Alter TblItem: add new filter ID columns.
        Execute(connection, transaction, "IF COL_LENGTH(N'dbo.TblItem',N'ItemFilterGroupID') IS NULL ALTER TABLE dbo.TblItem ADD ItemFilterGroupID bigint NULL; IF COL_LENGTH(N'dbo.TblItem',N'ItemFilterClassificationID') IS NULL ALTER TABLE dbo.TblItem ADD ItemFilterClassificationID bigint NULL;")

        ' Defensive cleanup of target constraints.
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.FK_TblItem_FilterClassificationGroup',N'F') IS NOT NULL ALTER TABLE dbo.TblItem DROP CONSTRAINT FK_TblItem_FilterClassificationGroup; IF OBJECT_ID(N'dbo.CK_TblItem_FilterClassificationRequiresGroup',N'C') IS NOT NULL ALTER TABLE dbo.TblItem DROP CONSTRAINT CK_TblItem_FilterClassificationRequiresGroup;")
        ' A classification table that already holds a NOT NULL FilterGroupID is loosened to NULL.
        ' The unique keys and the foreign key on that column are dropped first so ALTER COLUMN can
        ' run, and step 1 below adds them back.
        If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterClassification') AND name=N'FilterGroupID' AND is_nullable=0") > 0 Then
            Execute(connection, transaction, "IF OBJECT_ID(N'dbo.UQ_TblItemFilterClassification_GroupName',N'UQ') IS NOT NULL ALTER TABLE dbo.TblItemFilterClassification DROP CONSTRAINT UQ_TblItemFilterClassification_GroupName; IF OBJECT_ID(N'dbo.UQ_TblItemFilterClassification_ID_Group',N'UQ') IS NOT NULL ALTER TABLE dbo.TblItemFilterClassification DROP CONSTRAINT UQ_TblItemFilterClassification_ID_Group; IF OBJECT_ID(N'dbo.FK_TblItemFilterClassification_Group',N'F') IS NOT NULL ALTER TABLE dbo.TblItemFilterClassification DROP CONSTRAINT FK_TblItemFilterClassification_Group; ALTER TABLE dbo.TblItemFilterClassification ALTER COLUMN FilterGroupID bigint NULL;")
        End If

        ' 1. Ensure base constraints exist.
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.PK_TblItemFilterGroup',N'PK') IS NULL ALTER TABLE dbo.TblItemFilterGroup ADD CONSTRAINT PK_TblItemFilterGroup PRIMARY KEY(FilterGroupID); IF OBJECT_ID(N'dbo.PK_TblItemFilterClassification',N'PK') IS NULL ALTER TABLE dbo.TblItemFilterClassification ADD CONSTRAINT PK_TblItemFilterClassification PRIMARY KEY(FilterClassificationID);")
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.UQ_TblItemFilterGroup_GroupName',N'UQ') IS NULL ALTER TABLE dbo.TblItemFilterGroup ADD CONSTRAINT UQ_TblItemFilterGroup_GroupName UNIQUE(GroupName); IF OBJECT_ID(N'dbo.UQ_TblItemFilterClassification_GroupName',N'UQ') IS NULL ALTER TABLE dbo.TblItemFilterClassification ADD CONSTRAINT UQ_TblItemFilterClassification_GroupName UNIQUE(FilterGroupID,ClassificationName); IF OBJECT_ID(N'dbo.UQ_TblItemFilterClassification_ID_Group',N'UQ') IS NULL ALTER TABLE dbo.TblItemFilterClassification ADD CONSTRAINT UQ_TblItemFilterClassification_ID_Group UNIQUE(FilterClassificationID,FilterGroupID);")
        ' WITH CHECK validates existing rows. An orphan FilterGroupID raises an error, which under
        ' XACT_ABORT dooms the whole transaction.
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.FK_TblItemFilterClassification_Group',N'F') IS NULL BEGIN ALTER TABLE dbo.TblItemFilterClassification WITH CHECK ADD CONSTRAINT FK_TblItemFilterClassification_Group FOREIGN KEY(FilterGroupID) REFERENCES dbo.TblItemFilterGroup(FilterGroupID); ALTER TABLE dbo.TblItemFilterClassification CHECK CONSTRAINT FK_TblItemFilterClassification_Group; END;")
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.FK_TblItem_FilterGroup',N'F') IS NULL BEGIN ALTER TABLE dbo.TblItem WITH CHECK ADD CONSTRAINT FK_TblItem_FilterGroup FOREIGN KEY(ItemFilterGroupID) REFERENCES dbo.TblItemFilterGroup(FilterGroupID); ALTER TABLE dbo.TblItem CHECK CONSTRAINT FK_TblItem_FilterGroup; END;")
        ' The scope keys map a NULL group to 0. A composite foreign key is not checked when any of
        ' its columns is NULL, so without this an item with a classification but no group would
        ' escape the check. For example, an item with classification 5 and group NULL gets scope
        ' key 0 and must match classification 5 whose own scope key is 0.
        Execute(connection, transaction, "IF COL_LENGTH(N'dbo.TblItem',N'ItemFilterGroupScopeKey') IS NULL ALTER TABLE dbo.TblItem ADD ItemFilterGroupScopeKey AS ISNULL(ItemFilterGroupID,CONVERT(bigint,0)) PERSISTED; IF COL_LENGTH(N'dbo.TblItemFilterClassification',N'FilterGroupScopeKey') IS NULL ALTER TABLE dbo.TblItemFilterClassification ADD FilterGroupScopeKey AS ISNULL(FilterGroupID,CONVERT(bigint,0)) PERSISTED;")
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.CK_TblItemFilterGroup_PositiveID',N'C') IS NULL ALTER TABLE dbo.TblItemFilterGroup WITH CHECK ADD CONSTRAINT CK_TblItemFilterGroup_PositiveID CHECK(FilterGroupID>0); IF OBJECT_ID(N'dbo.UQ_TblItemFilterClassification_ID_Scope',N'UQ') IS NULL ALTER TABLE dbo.TblItemFilterClassification ADD CONSTRAINT UQ_TblItemFilterClassification_ID_Scope UNIQUE(FilterClassificationID,FilterGroupScopeKey); IF OBJECT_ID(N'dbo.FK_TblItem_FilterClassificationScope',N'F') IS NULL ALTER TABLE dbo.TblItem WITH CHECK ADD CONSTRAINT FK_TblItem_FilterClassificationScope FOREIGN KEY(ItemFilterClassificationID,ItemFilterGroupScopeKey) REFERENCES dbo.TblItemFilterClassification(FilterClassificationID,FilterGroupScopeKey);")

        ' 1b. Create supporting indexes on the item filter columns.
        Execute(connection, transaction, "IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblItem') AND name=N'IX_TblItem_ItemFilterGroupID') CREATE INDEX IX_TblItem_ItemFilterGroupID ON dbo.TblItem(ItemFilterGroupID); IF NOT EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblItem') AND name=N'IX_TblItem_ItemFilterClassificationGroup') CREATE INDEX IX_TblItem_ItemFilterClassificationGroup ON dbo.TblItem(ItemFilterClassificationID,ItemFilterGroupID);")

        ' 1c. Re-validate the foreign keys so they are enabled and trusted.
        Execute(connection, transaction, "ALTER TABLE dbo.TblItemFilterClassification WITH CHECK CHECK CONSTRAINT FK_TblItemFilterClassification_Group; ALTER TABLE dbo.TblItem WITH CHECK CHECK CONSTRAINT FK_TblItem_FilterGroup,FK_TblItem_FilterClassificationScope;")

        ' Written after all DDL, so the marker and the schema commit or roll back together.
        If markerCount = 0 Then WriteMarker(connection, transaction, applicationVersion, appliedUser)

        ' Re-reads the whole state inside the transaction. If it fails, the caller rolls back
        ' everything, marker included.
        If Not HasFinalState(connection, transaction) Then
            Throw New InvalidOperationException("ITEM_FILTER_DIMENSIONS_FINAL_VALIDATION_FAILED")
        End If

        Dim result As New VelratoItemMasterMigrationResult()
        result.Status = SilaItemMasterMigrationStatus.Migrated
        ' Counts every TblItem row. The items themselves are not changed here.
        result.MigratedCount = ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem")
        result.Message = "ITEM_FILTER_DIMENSIONS_MIGRATION_COMPLETED"
        Return result
    End Function

    ''' <summary>
    ''' Both tables must already exist. Their names, upper-cased, form the error code, such as
    ''' ITEM_FILTER_DIMENSIONS_REQUIRES_TBLITEM.
    ''' </summary>
    Private Shared Sub RequireV4State(connection As SqlConnection, transaction As SqlTransaction)
        Dim tableName = {"TblItem", "TblSchemaMigration"}
        For Each targetTable In tableName
            If Not TableExists(connection, transaction, targetTable) Then
                Throw New InvalidOperationException("ITEM_FILTER_DIMENSIONS_REQUIRES_" & targetTable.ToUpperInvariant())
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each check runs only when its table or column already exists, since absent objects are
    ''' created later. Incompatibility is always reported as InvalidOperationException, which
    ''' HasFinalState relies on to turn a failure into False.
    ''' </summary>
    Private Shared Sub ValidateCompatiblePartialSchema(connection As SqlConnection,
                                                       transaction As SqlTransaction)
        ' Checks the key, name, active and delete columns against the type, length, nullability
        ' and identity that the CREATE TABLE above declares. Other differences, such as extra
        ' columns, are not examined.
        If TableExists(connection, transaction, "TblItemFilterGroup") AndAlso ScalarInt(connection, transaction, "SELECT CASE WHEN EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterGroup') AND name=N'FilterGroupID' AND system_type_id=127 AND is_nullable=0) AND EXISTS(SELECT 1 FROM sys.identity_columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterGroup') AND name=N'FilterGroupID') AND EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterGroup') AND name=N'GroupName' AND system_type_id=231 AND max_length=400 AND is_nullable=0) AND EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterGroup') AND name=N'IsActive' AND system_type_id=104 AND is_nullable=0) AND EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterGroup') AND name=N'Del' AND system_type_id=127 AND is_nullable=0) THEN 1 ELSE 0 END") <> 1 Then
            Throw New InvalidOperationException("ITEM_FILTER_GROUP_PARTIAL_SCHEMA_INCOMPATIBLE")
        End If
        If TableExists(connection, transaction, "TblItemFilterClassification") AndAlso ScalarInt(connection, transaction, "SELECT CASE WHEN EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterClassification') AND name=N'FilterClassificationID' AND system_type_id=127 AND is_nullable=0) AND EXISTS(SELECT 1 FROM sys.identity_columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterClassification') AND name=N'FilterClassificationID') AND EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterClassification') AND name=N'FilterGroupID' AND system_type_id=127) AND EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterClassification') AND name=N'ClassificationName' AND system_type_id=231 AND max_length=400 AND is_nullable=0) AND EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterClassification') AND name=N'IsActive' AND system_type_id=104 AND is_nullable=0) AND EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterClassification') AND name=N'Del' AND system_type_id=127 AND is_nullable=0) THEN 1 ELSE 0 END") <> 1 Then
            Throw New InvalidOperationException("ITEM_FILTER_CLASSIFICATION_PARTIAL_SCHEMA_INCOMPATIBLE")
        End If
        ' Both item columns must be nullable bigint if present. A NOT NULL column would reject
        ' existing rows that have no filter.
        Dim tableName = {"ItemFilterGroupID", "ItemFilterClassificationID"}
        For Each targetColumn In tableName
            If ColumnExists(connection, transaction, "TblItem", targetColumn) _
                    AndAlso ScalarInt(connection, transaction, "SELECT CASE WHEN EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItem') AND name=@ColumnName AND system_type_id=127 AND is_nullable=1) THEN 1 ELSE 0 END",
                                      New SqlParameter("@ColumnName", SqlDbType.NVarChar, 128) With {.Value = targetColumn}) <> 1 Then
                Throw New InvalidOperationException("ITEM_FILTER_DIMENSION_COLUMN_PARTIAL_SCHEMA_INCOMPATIBLE")
            End If
        Next
        ' Also run from HasFinalState through this method, so a finished install is judged by the
        ' same scope rules.
        ValidateScopeSchema(connection, transaction)
    End Sub

    Private Shared Sub ValidateScopeSchema(connection As SqlConnection, transaction As SqlTransaction)
        Dim tableName = {"TblItem|ItemFilterGroupScopeKey|ItemFilterGroupID", "TblItemFilterClassification|FilterGroupScopeKey|FilterGroupID"}
        For Each target In tableName
            Dim p = target.Split("|"c)
            If Not ColumnExists(connection, transaction, p(0), p(1)) Then Continue For
            Using cmd As New SqlCommand("SELECT definition FROM sys.computed_columns WHERE object_id=OBJECT_ID(@Table) AND name=@Column AND is_persisted=1 AND system_type_id=127", connection, transaction)
                cmd.Parameters.AddWithValue("@Table", "dbo." & p(0))
                cmd.Parameters.AddWithValue("@Column", p(1))
                ' Brackets, parentheses and spaces are stripped before comparing. SQL Server
                ' stores the definition as "(isnull([ItemFilterGroupID],CONVERT([bigint],(0))))",
                ' which becomes "isnullitemfiltergroupid,convertbigint,0". If the column is not
                ' persisted or not bigint, the query returns no row, the string is empty, and the
                ' check throws.
                If Regex.Replace(Convert.ToString(cmd.ExecuteScalar()), "[\[\]\(\)\s]", "").ToLowerInvariant() <> "isnull" & p(2).ToLowerInvariant() & ",convertbigint,0" Then
                    Throw New InvalidOperationException("ITEM_FILTER_SCOPE_EXPRESSION_INCOMPATIBLE: " & p(0) & "." & p(1))
                End If
            End Using
        Next
        ' Each entry is "constraint|parent table|parent columns|referenced table|referenced
        ' columns", with the columns comma-separated and in key order.
        Dim tName = {"FK_TblItem_FilterGroup|TblItem|ItemFilterGroupID|TblItemFilterGroup|FilterGroupID", "FK_TblItemFilterClassification_Group|TblItemFilterClassification|FilterGroupID|TblItemFilterGroup|FilterGroupID", "FK_TblItem_FilterClassificationScope|TblItem|ItemFilterClassificationID,ItemFilterGroupScopeKey|TblItemFilterClassification|FilterClassificationID,FilterGroupScopeKey"}
        For Each t In tName
            Dim p = t.Split("|"c)
            ' A foreign key that does not exist yet is skipped, because the DDL steps create it
            ' with the expected columns.
            If ScalarInt(connection, transaction, "SELECT COUNT(*) FROM sys.foreign_keys WHERE object_id=OBJECT_ID(@Name)", New SqlParameter("@Name", "dbo." & p(0))) = 0 Then Continue For
            Dim actualColumn = New List(Of String)()
            ' The rows are ordered by constraint_column_id, so each position lines up with the
            ' expected column at the same index.
            Using cmd As New SqlCommand("SELECT OBJECT_NAME(f.parent_object_id),COL_NAME(f.parent_object_id,f.parent_column_id),OBJECT_NAME(f.referenced_object_id),COL_NAME(f.referenced_object_id,f.referenced_column_id) FROM sys.foreign_key_columns f WHERE f.constraint_object_id=OBJECT_ID(@Name) ORDER BY f.constraint_column_id", connection, transaction)
                cmd.Parameters.AddWithValue("@Name", "dbo." & p(0))
                Using rd = cmd.ExecuteReader()
                    While rd.Read() : actualColumn.Add(rd.GetString(0) & "|" & rd.GetString(1) & "|" & rd.GetString(2) & "|" & rd.GetString(3)) : End While
                End Using
            End Using
            Dim pCols = p(2).Split(","c), rCols = p(4).Split(","c)
            ' A column count that differs, such as a single-column FK under the composite name, is
            ' rejected before the comparison by position.
            If actualColumn.Count <> pCols.Length Then Throw New InvalidOperationException("ITEM_FILTER_SCOPE_CONSTRAINT_INCOMPATIBLE: " & p(0))
            For I = 0 To pCols.Length - 1
                If actualColumn(I) <> p(1) & "|" & pCols(I) & "|" & p(3) & "|" & rCols(I) Then Throw New InvalidOperationException("ITEM_FILTER_SCOPE_CONSTRAINT_INCOMPATIBLE: " & p(0))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Every audit column must match by name, type and nullability: Save* columns NOT NULL, Edit*
    ''' and Delete* nullable. Each match yields one join row, so any missing or mismatched column
    ''' brings the count below 9.
    ''' </summary>
    Private Shared Sub ValidateAuditSchema(connection As SqlConnection, transaction As SqlTransaction)
        For Each targetTable In {"TblItemFilterGroup", "TblItemFilterClassification"}
            If TableExists(connection, transaction, targetTable) _
                    AndAlso ScalarInt(connection, transaction,
                                      "SELECT COUNT(*) FROM (VALUES (N'SaveUser',127,0),(N'SaveDate',40,0),(N'SaveTime',41,0),(N'EditUser',127,1),(N'EditDate',40,1),(N'EditTime',41,1),(N'DeleteUser',127,1),(N'DeleteDate',40,1),(N'DeleteTime',41,1)) r(Name,TypeID,Nullable) JOIN sys.columns c ON c.object_id=OBJECT_ID(@Table) AND c.name=r.Name AND c.system_type_id=r.TypeID AND c.is_nullable=r.Nullable",
                                      New SqlParameter("@Table", SqlDbType.NVarChar, 128) With {.Value = "dbo." & targetTable}) <> 9 Then
                Throw New InvalidOperationException("ITEM_FILTER_AUDIT_SCHEMA_INCOMPATIBLE: " & targetTable)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns False rather than throwing for every kind of incompleteness. The cheap existence
    ''' checks run first, and the large query at the end runs only on a schema that passed
    ''' validation.
    ''' </summary>
    Private Shared Function HasFinalState(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        ' Zero or duplicate markers both count as not finished. MigrateWithinTransaction then
        ' handles them differently.
        If MarkerCount(connection, transaction, MigrationKey) <> 1 Then Return False
        If Not TableExists(connection, transaction, "TblItemFilterGroup") OrElse
               Not TableExists(connection, transaction, "TblItemFilterClassification") Then Return False
        If Not ColumnExists(connection, transaction, "TblItem", "ItemFilterGroupID") OrElse
               Not ColumnExists(connection, transaction, "TblItem", "ItemFilterClassificationID") Then Return False
        ' Validate all required columns, constraints, FKs, scope key, indexes, and orphan checks.
        Try
            ValidateCompatiblePartialSchema(connection, transaction)
            ValidateAuditSchema(connection, transaction)
        Catch ex As InvalidOperationException
            ' A validator failure means "not finished" here. MigrateWithinTransaction runs the
            ' same validators on its own path and throws there.
            Return False
        End Try
        ' Also demands a nullable classification FilterGroupID, enabled and trusted foreign keys
        ' and check constraint, and no orphans. An item with classification 5 and group 2 passes
        ' only if classification 5 has group 2. With a NULL group, the classification's group must
        ' also be NULL.
        Return ScalarInt(connection, transaction,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.PK_TblItemFilterGroup',N'PK') IS NOT NULL AND OBJECT_ID(N'dbo.PK_TblItemFilterClassification',N'PK') IS NOT NULL AND OBJECT_ID(N'dbo.UQ_TblItemFilterGroup_GroupName',N'UQ') IS NOT NULL AND OBJECT_ID(N'dbo.UQ_TblItemFilterClassification_GroupName',N'UQ') IS NOT NULL AND OBJECT_ID(N'dbo.UQ_TblItemFilterClassification_ID_Group',N'UQ') IS NOT NULL AND OBJECT_ID(N'dbo.FK_TblItemFilterClassification_Group',N'F') IS NOT NULL AND OBJECT_ID(N'dbo.FK_TblItem_FilterGroup',N'F') IS NOT NULL AND OBJECT_ID(N'dbo.FK_TblItem_FilterClassificationScope',N'F') IS NOT NULL AND EXISTS(SELECT 1 FROM sys.check_constraints WHERE object_id=OBJECT_ID(N'dbo.CK_TblItemFilterGroup_PositiveID') AND is_disabled=0 AND is_not_trusted=0) AND EXISTS(SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemFilterClassification') AND name=N'FilterGroupID' AND is_nullable=1) AND NOT EXISTS(SELECT 1 FROM sys.foreign_keys WHERE name IN(N'FK_TblItemFilterClassification_Group',N'FK_TblItem_FilterGroup',N'FK_TblItem_FilterClassificationScope') AND (is_disabled=1 OR is_not_trusted=1)) AND NOT EXISTS(SELECT 1 FROM dbo.TblItem i LEFT JOIN dbo.TblItemFilterGroup g ON g.FilterGroupID=i.ItemFilterGroupID  WHERE i.ItemFilterGroupID IS NOT NULL AND g.FilterGroupID IS NULL) AND NOT EXISTS(SELECT 1 FROM dbo.TblItem i LEFT JOIN dbo.TblItemFilterClassification c  ON c.FilterClassificationID=i.ItemFilterClassificationID AND (c.FilterGroupID=i.ItemFilterGroupID OR (c.FilterGroupID IS NULL AND i.ItemFilterGroupID IS NULL))  WHERE i.ItemFilterClassificationID IS NOT NULL AND c.FilterClassificationID IS NULL) AND EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblItem') AND name=N'IX_TblItem_ItemFilterGroupID') AND EXISTS(SELECT 1 FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.TblItem') AND name=N'IX_TblItem_ItemFilterClassificationGroup') THEN 1 ELSE 0 END;") = 1
    End Function

    ''' <summary>
    ''' GroupCount and ClassificationCount are written as 0. ItemCount is read at insert time inside
    ''' the same transaction.
    ''' </summary>
    Private Shared Sub WriteMarker(connection As SqlConnection, transaction As SqlTransaction, applicationVersion As String, appliedUser As Long)
        Using command As New SqlCommand("INSERT dbo.TblSchemaMigration(MigrationKey,ApplicationVersion,AppliedAt,AppliedUser,BackupPath,ItemCount,GroupCount,ClassificationCount) VALUES(@Key,@Version,SYSDATETIME(),@User,NULL,(SELECT COUNT(*) FROM dbo.TblItem),0,0)", connection, transaction)
            command.Parameters.Add("@Key", SqlDbType.NVarChar, 100).Value = MigrationKey
            ' A Nothing version is stored as an empty string.
            command.Parameters.Add("@Version", SqlDbType.NVarChar, 100).Value = If(applicationVersion, "")
            command.Parameters.Add("@User", SqlDbType.BigInt).Value = appliedUser
            If command.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("ITEM_FILTER_DIMENSIONS_MARKER_WRITE_FAILED")
        End Using
    End Sub

    Private Shared Sub AcquireLock(connection As SqlConnection, transaction As SqlTransaction)
        ' The return code of sp_getapplock is 0 or 1 on success and negative on timeout, deadlock
        ' or error. Ownership by the transaction means the lock is released only at commit or
        ' rollback, and never by this code.
        Using command As New SqlCommand("DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@Resource,@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=60000; SELECT @r;", connection, transaction)
            command.CommandTimeout = MigrationCommandTimeoutSeconds
            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = MigrationLockResource
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) < 0 Then Throw New InvalidOperationException("ITEM_FILTER_DIMENSIONS_MIGRATION_LOCK_FAILED")
        End Using
    End Sub

    ''' <summary>
    ''' Returns 0 when the migration table or its key column is absent. HasFinalState can then run
    ''' on a database that is still older than the table.
    ''' </summary>
    Private Shared Function MarkerCount(connection As SqlConnection, transaction As SqlTransaction, Optional key As String = "InventoryItemFilterDimensionsV5") As Integer
        If Not TableExists(connection, transaction, "TblSchemaMigration") OrElse Not ColumnExists(connection, transaction, "TblSchemaMigration", "MigrationKey") Then Return 0
        Return ScalarInt(connection, transaction, "SELECT COUNT(*) FROM dbo.TblSchemaMigration WHERE MigrationKey=@Key", New SqlParameter("@Key", SqlDbType.NVarChar, 100) With {.Value = key})
    End Function

    Private Shared Function TableExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String) As Boolean
        ' OBJECT_ID resolves "dbo." plus the name, and sys.tables holds user tables only. A view
        ' of the same name therefore counts as absent.
        Return ScalarInt(connection, transaction, "SELECT COUNT(*) FROM sys.tables WHERE object_id=OBJECT_ID(@TableName)", New SqlParameter("@TableName", SqlDbType.NVarChar, 300) With {.Value = "dbo." & tableName}) = 1
    End Function

    Private Shared Function ColumnExists(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String) As Boolean
        ' The table name is qualified with dbo the same way TableExists does, so both helpers look
        ' at the same schema.
        Return ScalarInt(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@TableName) AND name=@ColumnName", New SqlParameter("@TableName", SqlDbType.NVarChar, 300) With {.Value = "dbo." & tableName}, New SqlParameter("@ColumnName", SqlDbType.NVarChar, 128) With {.Value = columnName}) = 1
    End Function

    ''' <summary>
    ''' Every count and flag query goes through here with the shared timeout. The callers pass
    ''' queries that always return a row, so the scalar converts to an integer.
    ''' </summary>
    Private Shared Function ScalarInt(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters As SqlParameter()) As Integer
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = MigrationCommandTimeoutSeconds
            If parameters IsNot Nothing Then command.Parameters.AddRange(parameters)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Runs DDL batches without a result. Errors surface as SqlException, and under XACT_ABORT they
    ''' doom the caller's transaction.
    ''' </summary>
    Private Shared Sub Execute(connection As SqlConnection, transaction As SqlTransaction, sql As String)
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = MigrationCommandTimeoutSeconds
            command.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub ValidateContext(connection As SqlConnection, transaction As SqlTransaction)
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        If transaction Is Nothing Then Throw New ArgumentNullException(NameOf(transaction))
        ' Connection and transaction are compared by reference. A transaction that was already
        ' committed or rolled back no longer has a connection, so it is rejected too.
        If connection.State <> ConnectionState.Open OrElse Not Object.ReferenceEquals(connection, transaction.Connection) Then Throw New InvalidOperationException("The supplied SQL transaction must belong to the open connection.")
    End Sub


End Class
