' Moves an item-category schema from the state recorded by the V2 and V3 markers to one where
' category references on items are optional. Everything runs inside a SqlTransaction that the
' caller owns. MigrateWithinTransaction takes an application lock and returns early if
' FinalStateDriftCode finds nothing wrong. Otherwise it either repairs a single leftover legacy
' root, or runs the full path: null out and delete the unclassified root, dissolve the legacy
' ungrouped root, renumber every CategoryCode as 1..N, write the TblSchemaMigration marker and
' re-validate. FinalStateDriftCode and BaseSchemaDriftCode return the first failing check as a
' code string, with empty meaning valid, and the catalog helpers below read sys views through the
' same connection and transaction.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Public NotInheritable Class VelratoItemCategoryOptionalMigrationService

    ''' <summary>
    ''' Key of the dbo.TblSchemaMigration row for this migration. FinalStateDriftCode demands
    ''' exactly one such row, WriteMarker inserts it and RefreshMarker updates it.
    ''' </summary>
    Public Const MigrationKey As String = "InventoryItemCategoryOptionalV4"

    ''' <summary>
    ''' Resource name passed to sp_getapplock, so concurrent callers of this migration serialize on
    ''' one exclusive lock.
    ''' </summary>
    Private Const MigrationLockResource As String =
        "TelvaBex:InventoryItemCategoryOptionalV4"
    ''' <summary>
    ''' CHECK constraint on CategoryCode that RecodeCategories drops and re-creates and
    ''' ExactNumericConstraintExists inspects.
    ''' </summary>
    Private Const NumericConstraintName As String =
        "CK_TblItemCategory_CategoryCodeCanonicalPositiveBigInt"
    ''' <summary>
    ''' CHECK or foreign key on TblItem that the full path drops. Its presence after migration is
    ''' reported as drift.
    ''' </summary>
    Private Const ObsoleteItemConstraintName As String =
        "CK_TblItem_ClassificationRequiresGroup"
    ''' <summary>
    ''' Name of the system root that RemoveLegacyUngroupedRoot dissolves. It is matched exactly
    ''' through an NVarChar(200) parameter.
    ''' </summary>
    Private Const LegacyUngroupedName As String =
        "بيانات قديمة بلا مجموعة"

    ''' <summary>
    ''' Expected constraint definition, compared after NormalizeConstraintDefinition with
    ''' sys.check_constraints. It must stay equivalent to the CHECK text that RecodeCategories adds,
    ''' or every finished run reports ITEM_CATEGORY_NUMERIC_CODE_CONSTRAINT_INVALID. It accepts only
    ''' positive bigints written canonically: "12" passes, "012" fails because CONVERT of TRY_CAST
    ''' gives "12", and "0" and "-3" fail the &gt;0 test.
    ''' </summary>
    Private Const NumericConstraintExpression As String =
        "TRY_CAST(CategoryCode AS bigint) IS NOT NULL " &
        "AND TRY_CAST(CategoryCode AS bigint)>0 " &
        "AND CategoryCode COLLATE Latin1_General_100_BIN2=" &
        "CONVERT(nvarchar(30),TRY_CAST(CategoryCode AS bigint)) " &
        "COLLATE Latin1_General_100_BIN2"

    ''' <summary>
    ''' Private constructor: every member is Shared and the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Reports whether the final state is missing, running its queries with no transaction.
    ''' SqlClient rejects a command that is not enlisted in a connection's pending local
    ''' transaction, so this overload suits a connection with no transaction open.
    ''' </summary>
    Public Shared Function IsMigrationRequired(
        ByVal connection As SqlConnection
    ) As Boolean
        If connection Is Nothing Then Throw New ArgumentNullException("connection")
        If connection.State <> ConnectionState.Open Then Throw New InvalidOperationException("The supplied SQL connection must be open.")
        Return Not HasFinalState(connection, Nothing)
    End Function

    ''' <summary>
    ''' Same check inside the caller's transaction, so it sees uncommitted changes made earlier in
    ''' it. It takes no application lock, so the answer can change before MigrateWithinTransaction
    ''' runs.
    ''' </summary>
    Public Shared Function IsMigrationRequired(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction
    ) As Boolean
        ValidateContext(connection, transaction)
        Return Not HasFinalState(connection, transaction)
    End Function

    ''' <summary>
    ''' True when at least one marker row exists, even if the rest of the final state has drifted.
    ''' This separates a migrated but drifted database from an untouched one.
    ''' </summary>
    Public Shared Function HasMarkerRow(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction
    ) As Boolean
        ValidateContext(connection, transaction)
        Return MarkerCount(connection, transaction, MigrationKey) > 0
    End Function

    ''' <summary>
    ''' Commit or rollback stays with the caller; any InvalidOperationException thrown here leaves
    ''' partial changes for the caller to roll back. Returns Skipped when the final state already
    ''' holds and Migrated otherwise, each with the current category row count.
    ''' </summary>
    Public Shared Function MigrateWithinTransaction(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal applicationVersion As String, ByVal appliedUser As Long
    ) As VelratoItemMasterMigrationResult
        ValidateContext(connection, transaction)
        ' The lock is taken before any state is read, so two callers cannot both see the old state
        ' and both migrate. With LockOwner Transaction it is held until the caller commits or
        ' rolls back.
        AcquireLock(connection, transaction)
        ' Rerun on a finished database: nothing changes, and SkippedCount reports how many
        ' category rows exist now.
        If HasFinalState(connection, transaction) Then
            Return New VelratoItemMasterMigrationResult() With {
                .Status = SilaItemMasterMigrationStatus.Skipped,
                .SkippedCount = ScalarInt(connection, transaction,
                    "SELECT COUNT(*) FROM dbo.TblItemCategory"),
                .Message = "ITEM_CATEGORY_OPTIONAL_MIGRATION_ALREADY_APPLIED"
            }
        End If

        ' A marker without a valid final state means the data drifted after a completed run. Only
        ' one kind of drift is repaired here; every other kind throws.
        Dim markerCountBeforeRepair As Integer =
            MarkerCount(connection, transaction, MigrationKey)
        If markerCountBeforeRepair <> 0 Then
            Dim repairDriftCode As String =
                FinalStateDriftCode(connection, transaction)
            ' FinalStateDriftCode stops at its first failing check, so this code means every check
            ' ordered before the legacy-root test passed. The later orphan and numeric-code checks
            ' were never evaluated, which is why the repair recodes and then re-validates in full.
            If markerCountBeforeRepair = 1 AndAlso
              String.Equals(repairDriftCode,
                "ITEM_CATEGORY_OPTIONAL_LEGACY_UNGROUPED_ROOT_REMAINS",
                StringComparison.Ordinal) Then
                ' The repair reuses the full path's steps in the same order: dissolve the root,
                ' renumber codes so they are again 1..N without the deleted rows, then refresh
                ' rather than insert the marker, because exactly one already exists.
                RemoveLegacyUngroupedRoot(connection, transaction)
                RecodeCategories(connection, transaction)
                RefreshMarker(connection, transaction,
                              applicationVersion, appliedUser)
                If Not HasFinalState(connection, transaction) Then
                    Throw New InvalidOperationException(
                        "ITEM_CATEGORY_OPTIONAL_LEGACY_UNGROUPED_REPAIR_FAILED")
                End If
                Return New VelratoItemMasterMigrationResult() With {
                    .Status = SilaItemMasterMigrationStatus.Migrated,
                    .MigratedCount = ScalarInt(
                        connection, transaction,
                        "SELECT COUNT(*) FROM dbo.TblItemCategory"),
                    .Message =
                    "ITEM_CATEGORY_OPTIONAL_LEGACY_UNGROUPED_REPAIRED"
                }
            End If
            ' Any other drift, or a duplicated marker, is not repaired. The specific drift code is
            ' thrown when there is one, the generic code otherwise.
            Throw New InvalidOperationException(
                If(repairDriftCode = "", "ITEM_CATEGORY_OPTIONAL_FINAL_STATE_DRIFT",
                   repairDriftCode))
        End If

        ' Full path: no marker exists yet, so the database must be in the V3 state before anything
        ' is altered.
        RequireV3State(connection, transaction)
        ' Exactly one active system root with code '1' and the unclassified name must exist. This
        ' is the row whose references become NULL and which is then deleted.
        Dim unclassifiedCategoryID As Long =
            ResolveLegacyUnclassifiedCategoryID(connection, transaction)
        ' Children would be left under a deleted row, so the migration refuses instead of
        ' reparenting them.
        If ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemCategory WHERE ParentCategoryID=@CategoryID",
            New SqlParameter("@CategoryID", SqlDbType.BigInt) With {
                .Value = unclassifiedCategoryID}) <> 0 Then
            Throw New InvalidOperationException(
                "ITEM_CATEGORY_OPTIONAL_UNCLASSIFIED_HAS_CHILDREN")
        End If

        ' FinalStateDriftCode treats this constraint's presence as drift. It is removed before the
        ' columns change and before any item is set to NULL.
        DropOwnedConstraint(connection, transaction, "TblItem",
                            ObsoleteItemConstraintName)
        ' The columns must accept NULL before the UPDATEs below write NULL into them. The order of
        ' these ALTERs and those UPDATEs cannot be swapped.
        Execute(connection, transaction,
            "ALTER TABLE dbo.TblItem ALTER COLUMN ItemCategoryID bigint NULL")
        ' TblItemJardMemoLine is optional. It is touched only when both the table and its
        ' ItemCategoryID column exist, the same test used everywhere this table appears.
        If TableExists(connection, transaction, "TblItemJardMemoLine") AndAlso
          ColumnExists(connection, transaction,
                       "TblItemJardMemoLine", "ItemCategoryID") Then
            Execute(connection, transaction,
                "ALTER TABLE dbo.TblItemJardMemoLine ALTER COLUMN ItemCategoryID bigint NULL")
        End If
        Execute(connection, transaction,
            "ALTER TABLE dbo.TblItemLegacyTaxonomy ALTER COLUMN MigratedCategoryID bigint NULL")
        ' Items filed under the unclassified root end up with no category.
        Execute(connection, transaction,
            "UPDATE dbo.TblItem SET ItemCategoryID=NULL " &
            "WHERE ItemCategoryID=@CategoryID",
            New SqlParameter("@CategoryID", SqlDbType.BigInt) With {
                .Value = unclassifiedCategoryID})
        ' Sheet links are deleted rather than nulled, because the sheet orphan check in
        ' FinalStateDriftCode has no IS NOT NULL escape and would count a NULL link.
        Execute(connection, transaction,
            "DELETE dbo.TblItemCategoryAndSheet " &
            "WHERE ItemCategoryID=@CategoryID",
            New SqlParameter("@CategoryID", SqlDbType.BigInt) With {
                .Value = unclassifiedCategoryID})
        If TableExists(connection, transaction, "TblItemJardMemoLine") AndAlso
          ColumnExists(connection, transaction,
                       "TblItemJardMemoLine", "ItemCategoryID") Then
            Execute(connection, transaction,
                "UPDATE dbo.TblItemJardMemoLine SET ItemCategoryID=NULL " &
                "WHERE ItemCategoryID=@CategoryID",
                New SqlParameter("@CategoryID", SqlDbType.BigInt) With {
                    .Value = unclassifiedCategoryID})
        End If
        ' Audit rows are detached only when both legacy names trim to empty. Example: a group name
        ' of two spaces and an empty classification name are cleared, while a row with a nonblank
        ' group name keeps its reference and trips the check below.
        Execute(connection, transaction,
            "UPDATE dbo.TblItemLegacyTaxonomy " &
            "SET MigratedCategoryID=NULL,MigratedCategoryPath=N'' " &
            "WHERE MigratedCategoryID=@CategoryID " &
            "AND LTRIM(RTRIM(LegacyGroupName))=N'' " &
            "AND LTRIM(RTRIM(LegacyClassificationName))=N''",
            New SqlParameter("@CategoryID", SqlDbType.BigInt) With {
                .Value = unclassifiedCategoryID})
        ' Any audit row still pointing at the root carries real legacy names, and deleting the
        ' root would lose that mapping, so the migration stops.
        If ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemLegacyTaxonomy " &
            "WHERE MigratedCategoryID=@CategoryID",
            New SqlParameter("@CategoryID", SqlDbType.BigInt) With {
                .Value = unclassifiedCategoryID}) <> 0 Then
            Throw New InvalidOperationException(
                "ITEM_CATEGORY_OPTIONAL_UNCLASSIFIED_AUDIT_REFERENCE_INVALID")
        End If
        ' Every reference cleared above is gone, so the row can be removed. The orphan checks in
        ' FinalStateDriftCode would still catch a reference that was missed.
        Execute(connection, transaction,
            "DELETE dbo.TblItemCategory WHERE CategoryID=@CategoryID",
            New SqlParameter("@CategoryID", SqlDbType.BigInt) With {
                .Value = unclassifiedCategoryID})
        ' The legacy root is removed after the unclassified row is gone and before recoding, so
        ' RecodeCategories numbers only the surviving rows.
        RemoveLegacyUngroupedRoot(connection, transaction)
        RecodeCategories(connection, transaction)
        ' WriteMarker requires zero markers. That holds here, because the marker branch above
        ' either returned or threw.
        WriteMarker(connection, transaction, applicationVersion, appliedUser)

        ' Full self-check of schema and data. A failure throws, so the caller rolls back instead
        ' of committing a marker over a wrong state.
        If Not HasFinalState(connection, transaction) Then
            Throw New InvalidOperationException(
                "ITEM_CATEGORY_OPTIONAL_FINAL_VALIDATION_FAILED")
        End If
        Return New VelratoItemMasterMigrationResult() With {
            .Status = SilaItemMasterMigrationStatus.Migrated,
            .MigratedCount = ScalarInt(connection, transaction,
                "SELECT COUNT(*) FROM dbo.TblItemCategory"),
            .Message = "ITEM_CATEGORY_OPTIONAL_MIGRATION_COMPLETED"
        }
    End Function

    ''' <summary>
    ''' Removes the single undeleted system root with the legacy ungrouped name. No such root:
    ''' no-op. More than one: throws. Each child, deleted or not, either becomes a root or is merged into
    ''' an existing root with the same name.
    ''' </summary>
    Private Shared Sub RemoveLegacyUngroupedRoot(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction)
        ' The matches are loaded into a DataTable so their count is known before anything changes;
        ' several matches are an error, not a choice.
        Dim roots As New DataTable()
        Using command As New SqlCommand(
            "SELECT CategoryID FROM dbo.TblItemCategory " &
            "WHERE CategoryName=@Name AND ParentCategoryID IS NULL " &
            "AND IsSystem=1 AND Del=0 ORDER BY CategoryID",
            connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value =
                LegacyUngroupedName
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(roots)
            End Using
        End Using
        ' No matching root leaves nothing to remove, so both the repair path and the full path
        ' tolerate its absence.
        If roots.Rows.Count = 0 Then Return
        If roots.Rows.Count <> 1 Then
            Throw New InvalidOperationException(
                "ITEM_CATEGORY_OPTIONAL_LEGACY_UNGROUPED_ROOT_INVALID")
        End If

        Dim rootID As Long = Convert.ToInt64(
            roots.Rows(0)(0), CultureInfo.InvariantCulture)
        ' Direct references are not moved anywhere and would be orphaned by the final delete, so
        ' the method throws instead.
        If HasDirectCategoryReference(connection, transaction, rootID) Then
            Throw New InvalidOperationException(
                "ITEM_CATEGORY_OPTIONAL_LEGACY_UNGROUPED_ROOT_REFERENCED")
        End If

        ' Children marked Del=1 are selected too, so no child keeps a reference to the root.
        Dim children As New DataTable()
        Using command As New SqlCommand(
            "SELECT CategoryID,CategoryName FROM dbo.TblItemCategory " &
            "WHERE ParentCategoryID=@RootID ORDER BY CategoryID",
            connection, transaction)
            command.Parameters.Add("@RootID", SqlDbType.BigInt).Value = rootID
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(children)
            End Using
        End Using

        ' Each child is handled on its own: it is promoted to a root when no other active root has
        ' its name, and folded into that root otherwise.
        For Each child As DataRow In children.Rows
            Dim childID As Long = Convert.ToInt64(
                child("CategoryID"), CultureInfo.InvariantCulture)
            Dim childName As String = Convert.ToString(
                child("CategoryName"), CultureInfo.InvariantCulture)
            Dim targetValue As Object
            ' Searches active roots only (Del=0) and excludes the child itself. When several roots
            ' match, the lowest CategoryID becomes the target.
            Using command As New SqlCommand(
                "SELECT TOP(1) CategoryID FROM dbo.TblItemCategory " &
                "WHERE ParentCategoryID IS NULL " &
                "AND CategoryName=@Name AND CategoryID<>@ChildID AND Del=0 " &
                "ORDER BY CategoryID",
                connection, transaction)
                command.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value =
                    childName
                command.Parameters.Add("@ChildID", SqlDbType.BigInt).Value = childID
                targetValue = command.ExecuteScalar()
            End Using

            ' ExecuteScalar returns Nothing when no row matches; DBNull is tested as well.
            If targetValue Is Nothing OrElse targetValue Is DBNull.Value Then
                ' Promotion: clearing ParentCategoryID makes the child a root, and its audit rows
                ' get MigratedCategoryPath set to just the child's name, matching its new
                ' top-level position.
                Execute(connection, transaction,
                    "UPDATE dbo.TblItemCategory SET ParentCategoryID=NULL " &
                    "WHERE CategoryID=@ChildID",
                    New SqlParameter("@ChildID", SqlDbType.BigInt) With {
                        .Value = childID})
                Execute(connection, transaction,
                    "UPDATE dbo.TblItemLegacyTaxonomy " &
                    "SET MigratedCategoryPath=@Path " &
                    "WHERE MigratedCategoryID=@ChildID",
                    New SqlParameter("@Path", SqlDbType.NVarChar, 1000) With {
                        .Value = childName},
                    New SqlParameter("@ChildID", SqlDbType.BigInt) With {
                        .Value = childID})
            Else
                Dim targetID As Long = Convert.ToInt64(
                    targetValue, CultureInfo.InvariantCulture)
                ' A colliding child that has children of its own would leave them under a deleted
                ' row after the merge, so the collision is refused.
                If ScalarInt(connection, transaction,
                    "SELECT COUNT(*) FROM dbo.TblItemCategory " &
                    "WHERE ParentCategoryID=@ChildID",
                    New SqlParameter("@ChildID", SqlDbType.BigInt) With {
                        .Value = childID}) <> 0 Then
                    Throw New InvalidOperationException(
                        "ITEM_CATEGORY_OPTIONAL_LEGACY_UNGROUPED_COLLISION_HAS_CHILDREN")
                End If
                ' References move to the existing root first; deleting the child before the merge
                ' would orphan its items, sheet links and audit rows.
                MergeCategoryReferences(
                    connection, transaction, childID, targetID, childName)
                Execute(connection, transaction,
                    "DELETE dbo.TblItemCategory " &
                    "WHERE CategoryID=@ChildID",
                    New SqlParameter("@ChildID", SqlDbType.BigInt) With {
                        .Value = childID})
            End If
        Next

        ' Every child has been promoted or deleted, so no row still has this root as its parent
        ' when it is removed.
        Execute(connection, transaction,
            "DELETE dbo.TblItemCategory WHERE CategoryID=@RootID",
            New SqlParameter("@RootID", SqlDbType.BigInt) With {.Value = rootID})
    End Sub

    ''' <summary>
    ''' Looks for the ID in the four tables that store a category reference (the memo table only
    ''' when it and its column exist) and returns True at the first table with a match.
    ''' </summary>
    Private Shared Function HasDirectCategoryReference(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal categoryID As Long) As Boolean
        ' Each ScalarInt call gets a new SqlParameter, because ADO.NET refuses to add a parameter
        ' object that already belongs to another command's collection.
        Dim p As New SqlParameter(
            "@CategoryID", SqlDbType.BigInt) With {.Value = categoryID}
        If ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItem " &
            "WHERE ItemCategoryID=@CategoryID", p) <> 0 Then Return True
        If ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemCategoryAndSheet " &
            "WHERE ItemCategoryID=@CategoryID",
            New SqlParameter("@CategoryID", SqlDbType.BigInt) With {
                .Value = categoryID}) <> 0 Then Return True
        If ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemLegacyTaxonomy " &
            "WHERE MigratedCategoryID=@CategoryID",
            New SqlParameter("@CategoryID", SqlDbType.BigInt) With {
                .Value = categoryID}) <> 0 Then Return True
        If TableExists(connection, transaction, "TblItemJardMemoLine") AndAlso
          ColumnExists(connection, transaction,
                       "TblItemJardMemoLine", "ItemCategoryID") AndAlso
          ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemJardMemoLine " &
            "WHERE ItemCategoryID=@CategoryID",
            New SqlParameter("@CategoryID", SqlDbType.BigInt) With {
                .Value = categoryID}) <> 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Repoints every stored reference from sourceID to targetID. targetPath becomes the path on
    ''' the audit rows that move.
    ''' </summary>
    Private Shared Sub MergeCategoryReferences(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal sourceID As Long, ByVal targetID As Long, ByVal targetPath As String)
        ' s and t serve the first command only; later commands build their own parameters for the
        ' reason noted in HasDirectCategoryReference.
        Dim s As New SqlParameter("@SourceID", SqlDbType.BigInt) With {
            .Value = sourceID}
        Dim t As New SqlParameter("@TargetID", SqlDbType.BigInt) With {
            .Value = targetID}
        Execute(connection, transaction,
            "UPDATE dbo.TblItem SET ItemCategoryID=@TargetID " &
            "WHERE ItemCategoryID=@SourceID", s, t)
        ' Two statements in one batch keep a sheet from being linked twice to the target: links
        ' the target already has are deleted from the source, and the rest are repointed. Example:
        ' source 7 on sheets A and B, target 3 on B; (B,7) is deleted and (A,7) becomes (A,3),
        ' leaving (A,3) and (B,3).
        Execute(connection, transaction,
            "DELETE s FROM dbo.TblItemCategoryAndSheet s " &
            "WHERE s.ItemCategoryID=@SourceID " &
            "AND EXISTS(SELECT 1 FROM dbo.TblItemCategoryAndSheet x " &
            "WHERE x.SheetID=s.SheetID AND x.ItemCategoryID=@TargetID); " &
            "UPDATE dbo.TblItemCategoryAndSheet SET ItemCategoryID=@TargetID " &
            "WHERE ItemCategoryID=@SourceID",
            New SqlParameter("@SourceID", SqlDbType.BigInt) With {
                .Value = sourceID},
            New SqlParameter("@TargetID", SqlDbType.BigInt) With {
                .Value = targetID})
        If TableExists(connection, transaction, "TblItemJardMemoLine") AndAlso
          ColumnExists(connection, transaction,
                       "TblItemJardMemoLine", "ItemCategoryID") Then
            Execute(connection, transaction,
                "UPDATE dbo.TblItemJardMemoLine SET ItemCategoryID=@TargetID " &
                "WHERE ItemCategoryID=@SourceID",
                New SqlParameter("@SourceID", SqlDbType.BigInt) With {
                    .Value = sourceID},
                New SqlParameter("@TargetID", SqlDbType.BigInt) With {
                    .Value = targetID})
        End If
        ' Audit rows follow the merged category and take targetPath. The caller passes the child's
        ' name, which equals the target root's name.
        Execute(connection, transaction,
            "UPDATE dbo.TblItemLegacyTaxonomy " &
            "SET MigratedCategoryID=@TargetID,MigratedCategoryPath=@Path " &
            "WHERE MigratedCategoryID=@SourceID",
            New SqlParameter("@SourceID", SqlDbType.BigInt) With {
                .Value = sourceID},
            New SqlParameter("@TargetID", SqlDbType.BigInt) With {
                .Value = targetID},
            New SqlParameter("@Path", SqlDbType.NVarChar, 1000) With {
                .Value = targetPath})
    End Sub

    ''' <summary>
    ''' Preconditions for the full path, each failure throwing a code that names the missing piece.
    ''' It covers both markers, five tables, two columns and the numeric constraint in its exact,
    ''' trusted form.
    ''' </summary>
    Private Shared Sub RequireV3State(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        If MarkerCount(connection, transaction, "InventoryItemTaxonomyV2") <> 1 Then
            Throw New InvalidOperationException(
                "ITEM_CATEGORY_OPTIONAL_REQUIRES_V2_MARKER")
        End If
        If MarkerCount(connection, transaction,
                       "InventoryItemCategoryNumericCodesV3") <> 1 Then
            Throw New InvalidOperationException(
                "ITEM_CATEGORY_OPTIONAL_REQUIRES_V3_MARKER")
        End If
        For Each tableName As String In {
            "TblItem", "TblItemCategory", "TblItemCategoryAndSheet",
            "TblItemLegacyTaxonomy", "TblSchemaMigration"}
            If Not TableExists(connection, transaction, tableName) Then
                Throw New InvalidOperationException(
                    "ITEM_CATEGORY_OPTIONAL_REQUIRES_" &
                    tableName.ToUpperInvariant())
            End If
        Next
        If Not ColumnExists(connection, transaction,
                            "TblItem", "ItemCategoryID") OrElse
          Not ColumnExists(connection, transaction,
                           "TblItemLegacyTaxonomy", "MigratedCategoryID") Then
            Throw New InvalidOperationException(
                "ITEM_CATEGORY_OPTIONAL_REQUIRES_V3_COLUMNS")
        End If
        ' The constraint must already match exactly. RecodeCategories later drops and re-creates
        ' it, but a mismatch here means the database is not in the expected V3 state.
        If Not ExactNumericConstraintExists(connection, transaction) Then
            Throw New InvalidOperationException(
                "ITEM_CATEGORY_OPTIONAL_REQUIRES_V3_NUMERIC_CONSTRAINT")
        End If
    End Sub

    ''' <summary>
    ''' Code '1', the name, root position, IsSystem and Del=0 must all match. Zero or several rows
    ''' throw rather than picking one.
    ''' </summary>
    Private Shared Function ResolveLegacyUnclassifiedCategoryID(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction
    ) As Long
        Using command As New SqlCommand(
            "SELECT CategoryID FROM dbo.TblItemCategory " &
            "WHERE CategoryCode=N'1' AND CategoryName=@Name " &
            "AND ParentCategoryID IS NULL AND IsSystem=1 AND Del=0",
            connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 200).Value =
                "غير مصنف"
            Dim dt As New DataTable()
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(dt)
            End Using
            If dt.Rows.Count <> 1 Then
                Throw New InvalidOperationException(
                    "ITEM_CATEGORY_OPTIONAL_UNCLASSIFIED_ROW_INVALID")
            End If
            Return Convert.ToInt64(dt.Rows(0)(0), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Renumbers every category, deleted or not, as 1..N in CategoryID order, so the dense-code
    ''' check in FinalStateDriftCode passes. Example: IDs 4, 9 and 15 get codes "1", "2" and "3".
    ''' </summary>
    Private Shared Sub RecodeCategories(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        ' Dropped first because the temporary codes written below are not numeric and the
        ' constraint would reject them.
        DropOwnedConstraint(connection, transaction, "TblItemCategory",
                            NumericConstraintName)
        ' The map is built from the current rows before any code changes. The temp table is
        ' dropped first in case an earlier call on this session left it behind, and its PRIMARY
        ' KEY and UNIQUE enforce one distinct code per category.
        Execute(connection, transaction,
            "IF OBJECT_ID(N'tempdb..#VelratoItemCategoryV4Map',N'U') IS NOT NULL " &
            "DROP TABLE #VelratoItemCategoryV4Map; " &
            "CREATE TABLE #VelratoItemCategoryV4Map(" &
            "CategoryID bigint NOT NULL PRIMARY KEY," &
            "NewCode nvarchar(30) NOT NULL UNIQUE); " &
            "INSERT #VelratoItemCategoryV4Map(CategoryID,NewCode) " &
            "SELECT CategoryID,CONVERT(nvarchar(30),ROW_NUMBER() OVER(ORDER BY CategoryID)) " &
            "FROM dbo.TblItemCategory;")
        ' A random 8-hex-digit tag makes the temporary codes unlikely to equal any real code. The
        ' whole prefix is 12 characters, within the 16 the parameter allows.
        Dim prefix As String = "~V4" & Guid.NewGuid().ToString("N").Substring(0, 8) & "~"
        ' Each row first gets a distinct temporary code (the prefix plus its own CategoryID), so
        ' no row still holds an old code when the new ones are written. Example: row 9 with old
        ' code "1" becomes the prefix followed by "9" before the map gives row 4 the code "1".
        Execute(connection, transaction,
            "UPDATE dbo.TblItemCategory SET CategoryCode=@Prefix+CONVERT(nvarchar(20),CategoryID)",
            New SqlParameter("@Prefix", SqlDbType.NVarChar, 16) With {.Value = prefix})
        Execute(connection, transaction,
            "UPDATE c SET CategoryCode=m.NewCode " &
            "FROM dbo.TblItemCategory c JOIN #VelratoItemCategoryV4Map m ON m.CategoryID=c.CategoryID")
        ' WITH CHECK validates every row and leaves the constraint trusted, and CHECK CONSTRAINT
        ' keeps it enabled; ExactNumericConstraintExists rejects a disabled or untrusted
        ' constraint. This text must stay equivalent to NumericConstraintExpression.
        Execute(connection, transaction,
            "ALTER TABLE dbo.TblItemCategory WITH CHECK ADD CONSTRAINT " &
            "CK_TblItemCategory_CategoryCodeCanonicalPositiveBigInt CHECK(" &
            "TRY_CAST(CategoryCode AS bigint) IS NOT NULL " &
            "AND TRY_CAST(CategoryCode AS bigint)>0 " &
            "AND CategoryCode COLLATE Latin1_General_100_BIN2=" &
            "CONVERT(nvarchar(30),TRY_CAST(CategoryCode AS bigint)) COLLATE Latin1_General_100_BIN2); " &
            "ALTER TABLE dbo.TblItemCategory CHECK CONSTRAINT " &
            "CK_TblItemCategory_CategoryCodeCanonicalPositiveBigInt")
    End Sub

    ''' <summary>
    ''' Inserts the marker only when none exists, recording the item and category counts at this
    ''' moment, a NULL BackupPath and a ClassificationCount of 0. A null applicationVersion is
    ''' stored as an empty string.
    ''' </summary>
    Private Shared Sub WriteMarker(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal applicationVersion As String, ByVal appliedUser As Long)
        If MarkerCount(connection, transaction, MigrationKey) <> 0 Then
            Throw New InvalidOperationException(
                "ITEM_CATEGORY_OPTIONAL_MARKER_COUNT_INVALID")
        End If
        Using command As New SqlCommand(
            "INSERT dbo.TblSchemaMigration(MigrationKey,ApplicationVersion," &
            "AppliedAt,AppliedUser,BackupPath,ItemCount,GroupCount,ClassificationCount) " &
            "VALUES(@Key,@Version,SYSDATETIME(),@User,NULL," &
            "(SELECT COUNT(*) FROM dbo.TblItem)," &
            "(SELECT COUNT(*) FROM dbo.TblItemCategory),0)",
            connection, transaction)
            command.Parameters.Add("@Key", SqlDbType.NVarChar, 100).Value = MigrationKey
            command.Parameters.Add("@Version", SqlDbType.NVarChar, 100).Value =
                If(applicationVersion, "")
            command.Parameters.Add("@User", SqlDbType.BigInt).Value = appliedUser
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Used only by the repair path. It requires exactly one marker, refreshes its version, time,
    ''' user and counts, and throws unless exactly one row was updated.
    ''' </summary>
    Private Shared Sub RefreshMarker(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal applicationVersion As String, ByVal appliedUser As Long)
        If MarkerCount(connection, transaction, MigrationKey) <> 1 Then
            Throw New InvalidOperationException(
                "ITEM_CATEGORY_OPTIONAL_MARKER_COUNT_INVALID")
        End If
        Using command As New SqlCommand(
            "UPDATE dbo.TblSchemaMigration SET ApplicationVersion=@Version," &
            "AppliedAt=SYSDATETIME(),AppliedUser=@User," &
            "ItemCount=(SELECT COUNT(*) FROM dbo.TblItem)," &
            "GroupCount=(SELECT COUNT(*) FROM dbo.TblItemCategory)," &
            "ClassificationCount=0 WHERE MigrationKey=@Key",
            connection, transaction)
            command.Parameters.Add("@Key", SqlDbType.NVarChar, 100).Value = MigrationKey
            command.Parameters.Add("@Version", SqlDbType.NVarChar, 100).Value =
                If(applicationVersion, "")
            command.Parameters.Add("@User", SqlDbType.BigInt).Value = appliedUser
            If command.ExecuteNonQuery() <> 1 Then
                Throw New InvalidOperationException(
                    "ITEM_CATEGORY_OPTIONAL_MARKER_REFRESH_FAILED")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The final state is valid exactly when no drift code is found.
    ''' </summary>
    Private Shared Function HasFinalState(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction
    ) As Boolean
        Return FinalStateDriftCode(connection, transaction) = ""
    End Function

    ''' <summary>
    ''' Runs the checks in a fixed order and returns the first failure's code, or "" when every
    ''' check passes. The repair branch in MigrateWithinTransaction relies on this order.
    ''' </summary>
    Private Shared Function FinalStateDriftCode(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As String
        Dim baseDriftCode As String =
            BaseSchemaDriftCode(connection, transaction)
        If baseDriftCode <> "" Then Return baseDriftCode

        ' A duplicated marker counts as drift as well as a missing one.
        If MarkerCount(connection, transaction, MigrationKey) <> 1 Then
            Return "ITEM_CATEGORY_OPTIONAL_REQUIRES_V4_MARKER"
        End If
        ' Both reference columns must accept NULL, the change the full path makes with ALTER
        ' COLUMN.
        If Not ColumnAllowsNull(connection, transaction,
                                "TblItem", "ItemCategoryID") OrElse
          Not ColumnAllowsNull(connection, transaction,
                               "TblItemLegacyTaxonomy",
                               "MigratedCategoryID") Then
            Return "ITEM_CATEGORY_OPTIONAL_REQUIRES_NULLABLE_REFERENCES"
        End If
        If TableExists(connection, transaction, "TblItemJardMemoLine") AndAlso
          ColumnExists(connection, transaction,
                       "TblItemJardMemoLine", "ItemCategoryID") AndAlso
          Not ColumnAllowsNull(connection, transaction,
                               "TblItemJardMemoLine", "ItemCategoryID") Then
            Return "ITEM_CATEGORY_OPTIONAL_REQUIRES_NULLABLE_MEMO_CATEGORY"
        End If
        If ConstraintOwned(connection, transaction,
                           "TblItem", ObsoleteItemConstraintName) Then
            Return "ITEM_CATEGORY_OPTIONAL_OBSOLETE_ITEM_CHECK_REMAINS"
        End If
        ' The unclassified root and the legacy ungrouped root must both be gone. Only active
        ' system roots count, so deleted rows with these names are ignored.
        If ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemCategory " &
            "WHERE CategoryName=@Name AND ParentCategoryID IS NULL " &
            "AND IsSystem=1 AND Del=0",
            New SqlParameter("@Name", SqlDbType.NVarChar, 200) With {
                .Value = "غير مصنف"}) <> 0 Then
            Return "ITEM_CATEGORY_OPTIONAL_UNCLASSIFIED_ROW_REMAINS"
        End If
        If ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemCategory " &
            "WHERE CategoryName=@Name AND ParentCategoryID IS NULL " &
            "AND IsSystem=1 AND Del=0",
            New SqlParameter("@Name", SqlDbType.NVarChar, 200) With {
                .Value = LegacyUngroupedName}) <> 0 Then
            Return "ITEM_CATEGORY_OPTIONAL_LEGACY_UNGROUPED_ROOT_REMAINS"
        End If

        ' Orphan checks look for a non-null reference with no matching category row.
        If ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItem i " &
            "LEFT JOIN dbo.TblItemCategory c ON c.CategoryID=i.ItemCategoryID " &
            "WHERE i.ItemCategoryID IS NOT NULL AND c.CategoryID IS NULL") <> 0 Then
            Return "ITEM_CATEGORY_OPTIONAL_ORPHAN_ITEM"
        End If
        If ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemCategoryAndSheet s " &
            "LEFT JOIN dbo.TblItemCategory c ON c.CategoryID=s.ItemCategoryID " &
            "WHERE c.CategoryID IS NULL") <> 0 Then
            Return "ITEM_CATEGORY_OPTIONAL_ORPHAN_SHEET"
        End If
        If ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemLegacyTaxonomy a " &
            "LEFT JOIN dbo.TblItemCategory c ON c.CategoryID=a.MigratedCategoryID " &
            "WHERE a.MigratedCategoryID IS NOT NULL AND c.CategoryID IS NULL") <> 0 Then
            Return "ITEM_CATEGORY_OPTIONAL_ORPHAN_AUDIT"
        End If
        If TableExists(connection, transaction, "TblItemJardMemoLine") AndAlso
          ColumnExists(connection, transaction,
                       "TblItemJardMemoLine", "ItemCategoryID") AndAlso
          ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemJardMemoLine m " &
            "LEFT JOIN dbo.TblItemCategory c ON c.CategoryID=m.ItemCategoryID " &
            "WHERE m.ItemCategoryID IS NOT NULL AND c.CategoryID IS NULL") <> 0 Then
            Return "ITEM_CATEGORY_OPTIONAL_ORPHAN_MEMO"
        End If
        ' Re-checks the constraint, because RecodeCategories drops it and re-adds it.
        If Not ExactNumericConstraintExists(connection, transaction) Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_CONSTRAINT_INVALID"
        End If
        ' total guards the range check below. On an empty table MIN is NULL, the CASE yields 1,
        ' and the table would be reported invalid without the guard.
        Dim total As Integer = ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemCategory")
        ' Checks the data independently of the constraint, counting non-numeric, zero, negative
        ' and non-canonical codes. Example: "007" casts to 7 and "7" <> "007", so it is counted.
        ' This comparison uses the column's own collation, not the binary one of the constraint.
        If ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemCategory " &
            "WHERE TRY_CAST(CategoryCode AS bigint) IS NULL " &
            "OR TRY_CAST(CategoryCode AS bigint)<=0 " &
            "OR CategoryCode<>CONVERT(nvarchar(30),TRY_CAST(CategoryCode AS bigint))") <> 0 Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_DATA_INVALID"
        End If
        ' COUNT(*) minus COUNT(DISTINCT CategoryCode) is the number of duplicated codes; 0 means
        ' all codes are unique.
        If ScalarInt(connection, transaction,
            "SELECT COUNT(*)-COUNT(DISTINCT CategoryCode) " &
            "FROM dbo.TblItemCategory") <> 0 Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_DATA_INVALID"
        End If
        ' With uniqueness and positivity already checked, MIN=1 and MAX=COUNT(*) mean the codes
        ' are exactly 1..N. Example: codes 1,2,3 pass, while codes 1,2,4 give MAX 4 against COUNT
        ' 3 and fail.
        If total > 0 AndAlso
          ScalarInt(connection, transaction,
            "SELECT CASE WHEN MIN(TRY_CAST(CategoryCode AS bigint))=1 " &
            "AND MAX(TRY_CAST(CategoryCode AS bigint))=COUNT(*) " &
            "THEN 0 ELSE 1 END FROM dbo.TblItemCategory") <> 0 Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_DATA_INVALID"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Schema prerequisites for the final-state check, returned in order as the first failing code.
    ''' Beyond what RequireV3State checks, it requires three views, the code-series table with its
    ''' columns, exact indexes and foreign keys, and the absence of the V2-era tables and TblItem
    ''' columns.
    ''' </summary>
    Private Shared Function BaseSchemaDriftCode(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As String
        If Not TableExists(connection, transaction, "TblSchemaMigration") Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_TBLSCHEMAMIGRATION"
        End If
        If MarkerCount(connection, transaction, "InventoryItemTaxonomyV2") <> 1 Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_V2_MARKER"
        End If
        If MarkerCount(connection, transaction, "InventoryItemCategoryNumericCodesV3") <> 1 Then
            Return "ITEM_CATEGORY_OPTIONAL_REQUIRES_V3_MARKER"
        End If

        For Each tableName As String In {
            "TblItem", "TblItemCategory", "TblItemCategoryAndSheet",
            "TblItemLegacyTaxonomy", "TblItemCodeSeries"}
            If Not TableExists(connection, transaction, tableName) Then
                Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_" &
                       tableName.ToUpperInvariant()
            End If
        Next

        ' Views are checked with type 'V' through ObjectExists, because TableExists only sees
        ' sys.tables.
        For Each viewName As String In {
            "ViewItemCategoryPath", "ViewItemCategoryClosure", "ViewFatora"}
            If Not ObjectExists(
                connection, transaction, viewName, "V") Then
                Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_" &
                       viewName.ToUpperInvariant()
            End If
        Next

        ' Any of these tables still present is reported as an unfinished V2 taxonomy.
        For Each oldTableName As String In {
            "TblItemGroup", "TblItemClassification", "TblItemGroupAndSheet"}
            If TableExists(connection, transaction, oldTableName) Then
                Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_FINAL_V2_TAXONOMY"
            End If
        Next

        ' Only presence is checked, not type or nullability.
        If FirstMissingColumn(connection, transaction, "TblItemCategory",
            {"CategoryID", "CategoryCode", "CategoryName", "ParentCategoryID",
             "SortOrder", "IsActive", "IsSystem", "Del"}) <> "" Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_CATEGORY_COLUMNS"
        End If
        Dim missingItemColumn As String = FirstMissingColumn(
            connection, transaction, "TblItem",
            {"ItemID", "ItemCode", "ItemCategoryID"})
        If missingItemColumn <> "" Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_ITEM_" &
                missingItemColumn.ToUpperInvariant()
        End If
        For Each oldColumn As String In {
            "ItemGroupID", "ItemClassificationID",
            "ItemGroup", "ItemAltasnef"}
            If ColumnExists(connection, transaction,
                            "TblItem", oldColumn) Then
                Return "ITEM_CATEGORY_NUMERIC_CODE_LEGACY_ITEM_COLUMN_REMAINS_" &
                       oldColumn.ToUpperInvariant()
            End If
        Next
        Dim missingSeriesColumn As String = FirstMissingColumn(
            connection, transaction, "TblItemCodeSeries",
            {"SeriesID", "SeriesCode", "SeriesName", "Prefix", "Suffix",
             "DigitCount", "NextNumber", "IsDefault", "AllowManual",
             "IsActive", "IsSystem", "SaveUser", "SaveDate", "SaveTime",
             "EditUser", "EditDate", "EditTime", "DeleteUser",
             "DeleteDate", "DeleteTime", "Del"})
        If missingSeriesColumn <> "" Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_CODE_SERIES_" &
                   missingSeriesColumn.ToUpperInvariant()
        End If

        ' Indexes and foreign keys must match by name, key columns and column order, as enforced
        ' by NamedExactIndexExists and ExactForeignKeyExists.
        If Not NamedExactIndexExists(
            connection, transaction, "TblItem", "IX_TblItem_ItemCategoryID",
            "ItemCategoryID") Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_ITEM_CATEGORY_INDEX"
        End If
        If Not NamedExactIndexExists(
            connection, transaction, "TblItemCategory",
            "UX_TblItemCategory_ParentName", "ParentCategoryID",
            "CategoryName") Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_CATEGORY_PARENT_NAME_INDEX"
        End If
        If Not ExactForeignKeyExists(
            connection, transaction, "FK_TblItemCategory_Parent",
            "TblItemCategory", "ParentCategoryID",
            "TblItemCategory", "CategoryID") Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_CATEGORY_PARENT_FOREIGN_KEY"
        End If
        If Not ExactForeignKeyExists(
            connection, transaction, "FK_TblItem_Category",
            "TblItem", "ItemCategoryID",
            "TblItemCategory", "CategoryID") Then
            Return "ITEM_CATEGORY_NUMERIC_CODE_REQUIRES_ITEM_CATEGORY_FOREIGN_KEY"
        End If

        Return ""
    End Function

    ''' <summary>
    ''' True only when a constraint with this name exists on TblItemCategory, is enabled, trusted
    ''' and not NOT FOR REPLICATION, and its normalized definition equals
    ''' NumericConstraintExpression.
    ''' </summary>
    Private Shared Function ExactNumericConstraintExists(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As Boolean
        Using command As New SqlCommand(
            "SELECT definition,is_disabled,is_not_trusted," &
            "is_not_for_replication FROM sys.check_constraints " &
            "WHERE parent_object_id=OBJECT_ID(N'dbo.TblItemCategory') " &
            "AND name=@Name",
            connection, transaction)
            command.Parameters.Add(
                "@Name", SqlDbType.NVarChar, 128).Value = NumericConstraintName
            Using reader As SqlDataReader = command.ExecuteReader()
                If Not reader.Read() Then Return False
                Dim actual As String = Convert.ToString(
                    reader("definition"), CultureInfo.InvariantCulture)
                If Convert.ToBoolean(reader("is_disabled"),
                    CultureInfo.InvariantCulture) OrElse
                  Convert.ToBoolean(reader("is_not_trusted"),
                    CultureInfo.InvariantCulture) OrElse
                  Convert.ToBoolean(reader("is_not_for_replication"),
                    CultureInfo.InvariantCulture) Then Return False
                ' A second row is treated as a mismatch rather than picking one of them.
                If reader.Read() Then Return False
                Return String.Equals(
                    NormalizeConstraintDefinition(actual),
                    NormalizeConstraintDefinition(
                        NumericConstraintExpression),
                    StringComparison.Ordinal)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reduces a definition to a comparable form by removing whitespace, square brackets and
    ''' parentheses and lowercasing letters; Nothing becomes empty. The Replace then drops a ",0"
    ''' style argument after the CONVERT expression. Example:
    ''' "CONVERT([nvarchar](30),TRY_CAST([CategoryCode] AS [bigint]),(0)) COLLATE
    ''' Latin1_General_100_BIN2" becomes
    ''' "convertnvarchar30,try_castcategorycodeasbigint,0collatelatin1_general_100_bin2", and the
    ''' Replace removes the ",0" so it matches the constant.
    ''' </summary>
    Private Shared Function NormalizeConstraintDefinition(
        ByVal value As String) As String
        Dim builder As New StringBuilder()
        For Each ch As Char In If(value, "")
            If Not Char.IsWhiteSpace(ch) AndAlso _
              ch <> "["c AndAlso ch <> "]"c AndAlso _
              ch <> "("c AndAlso ch <> ")"c Then
                builder.Append(Char.ToLowerInvariant(ch))
            End If
        Next
        Return builder.ToString().Replace(
            "convertnvarchar30,try_castcategorycodeasbigint,0" &
            "collatelatin1_general_100_bin2",
            "convertnvarchar30,try_castcategorycodeasbigint" &
            "collatelatin1_general_100_bin2")
    End Function

    ''' <summary>
    ''' Reads sys.columns.is_nullable. A missing table or column returns no row, so the answer is
    ''' False.
    ''' </summary>
    Private Shared Function ColumnAllowsNull(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal tableName As String, ByVal columnName As String) As Boolean
        Using command As New SqlCommand(
            "SELECT is_nullable FROM sys.columns " &
            "WHERE object_id=OBJECT_ID(@TableName) AND name=@ColumnName",
            connection, transaction)
            command.Parameters.Add("@TableName", SqlDbType.NVarChar, 300).Value =
                "dbo." & tableName
            command.Parameters.Add("@ColumnName", SqlDbType.NVarChar, 128).Value =
                columnName
            Dim value As Object = command.ExecuteScalar()
            Return value IsNot Nothing AndAlso value IsNot DBNull.Value AndAlso
                Convert.ToBoolean(value, CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Drops the constraint only when it exists on that table, so a second call does nothing. Names
    ''' are bracket-quoted with "]" doubled, as T-SQL delimited identifiers require.
    ''' </summary>
    Private Shared Sub DropOwnedConstraint(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal tableName As String, ByVal constraintName As String)
        If ConstraintOwned(
            connection, transaction, tableName, constraintName) Then
            Execute(connection, transaction,
                    "ALTER TABLE dbo.[" & tableName.Replace("]", "]]") &
                    "] DROP CONSTRAINT [" &
                    constraintName.Replace("]", "]]") & "]")
        End If
    End Sub

    ''' <summary>
    ''' Counts CHECK ('C') and foreign key ('F') objects only, and requires exactly one.
    ''' </summary>
    Private Shared Function ConstraintOwned(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal tableName As String, ByVal constraintName As String) As Boolean
        Using command As New SqlCommand(
            "SELECT COUNT(*) FROM sys.objects WHERE parent_object_id=OBJECT_ID(@TableName) " &
            "AND name=@Name AND type IN(N'C',N'F')", connection, transaction)
            command.Parameters.Add("@TableName", SqlDbType.NVarChar, 300).Value = "dbo." & tableName
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 128).Value =
                constraintName
            Return Convert.ToInt32(
                command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Returns 0 instead of failing when the marker table or its key column is absent, so every
    ''' check can run against a database that lacks them.
    ''' </summary>
    Private Shared Function MarkerCount(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal markerKey As String) As Integer
        If Not TableExists(connection, transaction, "TblSchemaMigration") OrElse
          Not ColumnExists(connection, transaction,
                           "TblSchemaMigration", "MigrationKey") Then Return 0
        Return ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblSchemaMigration WHERE MigrationKey=@Key",
            New SqlParameter("@Key", SqlDbType.NVarChar, 100) With {
                .Value = markerKey})
    End Function

    ''' <summary>
    ''' Tests names in the given order and returns the first missing one, so the reported column is
    ''' deterministic.
    ''' </summary>
    Private Shared Function FirstMissingColumn(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal tableName As String,
        ByVal columnNames As IEnumerable(Of String)) As String
        For Each columnName As String In columnNames
            If Not ColumnExists(connection, transaction,
                                tableName, columnName) Then Return columnName
        Next
        Return ""
    End Function

    ''' <summary>
    ''' objectType goes through an NChar(2) parameter. T-SQL equality ignores trailing spaces, so
    ''' 'V' matches the padded type 'V ' stored in sys.objects.
    ''' </summary>
    Private Shared Function ObjectExists(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal objectName As String, ByVal objectType As String) As Boolean
        Return ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM sys.objects WHERE object_id=OBJECT_ID(@ObjectName) " &
            "AND type=@ObjectType",
            New SqlParameter("@ObjectName", SqlDbType.NVarChar, 300) With {
                .Value = "dbo." & objectName},
            New SqlParameter("@ObjectType", SqlDbType.NChar, 2) With {
                .Value = objectType}) = 1
    End Function

    ''' <summary>
    ''' Reads the key columns of an enabled, non-hypothetical, unfiltered index in key order;
    ''' key_ordinal&gt;0 excludes included columns. It then requires the same count and the same
    ''' names in the same order, ignoring case. Example: expecting (ParentCategoryID, CategoryName)
    ''' but finding (CategoryName, ParentCategoryID) returns False, and a missing index yields zero
    ''' rows and fails the count test.
    ''' </summary>
    Private Shared Function NamedExactIndexExists(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal tableName As String, ByVal indexName As String,
        ByVal ParamArray keyColumns() As String) As Boolean
        Using command As New SqlCommand(
            "SELECT c.name FROM sys.indexes i JOIN sys.index_columns ic " &
            "ON ic.object_id=i.object_id AND ic.index_id=i.index_id " &
            "AND ic.key_ordinal>0 " &
            "JOIN sys.columns c ON c.object_id=ic.object_id AND c.column_id=ic.column_id " &
            "WHERE i.object_id=OBJECT_ID(@TableName) AND i.name=@IndexName " &
            "AND i.is_disabled=0 AND i.is_hypothetical=0 " &
            "AND i.has_filter=0 AND i.filter_definition IS NULL " &
            "ORDER BY ic.key_ordinal",
            connection, transaction)
            command.Parameters.Add("@TableName", SqlDbType.NVarChar, 300).Value = "dbo." & tableName
            command.Parameters.Add("@IndexName", SqlDbType.NVarChar, 128).Value =
                indexName
            Dim actual As New List(Of String)()
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    actual.Add(Convert.ToString(
                        reader(0), CultureInfo.InvariantCulture))
                End While
            End Using
            If actual.Count <> keyColumns.Length Then Return False
            For index As Integer = 0 To keyColumns.Length - 1
                If Not String.Equals(actual(index), keyColumns(index),
                                     StringComparison.OrdinalIgnoreCase) Then Return False
            Next
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Counts enabled, trusted foreign keys with this name from parentTable.parentColumn to
    ''' referencedTable.referencedColumn. The subquery demands exactly one column pair, so a
    ''' composite key never matches.
    ''' </summary>
    Private Shared Function ExactForeignKeyExists(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal foreignKeyName As String, ByVal parentTable As String,
        ByVal parentColumn As String, ByVal referencedTable As String,
        ByVal referencedColumn As String) As Boolean
        Using command As New SqlCommand(
            "SELECT COUNT(*) FROM sys.foreign_keys fk " &
            "JOIN sys.foreign_key_columns fkc ON fkc.constraint_object_id=fk.object_id " &
            "JOIN sys.columns pc ON pc.object_id=fkc.parent_object_id " &
            "AND pc.column_id=fkc.parent_column_id " &
            "JOIN sys.columns rc ON rc.object_id=fkc.referenced_object_id " &
            "AND rc.column_id=fkc.referenced_column_id " &
            "WHERE fk.name=@Name AND fk.parent_object_id=OBJECT_ID(@ParentTable) " &
            "AND fk.referenced_object_id=OBJECT_ID(@ReferencedTable) " &
            "AND fk.is_disabled=0 AND fk.is_not_trusted=0 " &
            "AND pc.name=@ParentColumn AND rc.name=@ReferencedColumn " &
            "AND (SELECT COUNT(*) FROM sys.foreign_key_columns x " &
            "WHERE x.constraint_object_id=fk.object_id)=1",
            connection, transaction)
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 128).Value =
                foreignKeyName
            command.Parameters.Add("@ParentTable", SqlDbType.NVarChar, 300).Value = "dbo." & parentTable
            command.Parameters.Add("@ReferencedTable", SqlDbType.NVarChar, 300).Value = "dbo." & referencedTable
            command.Parameters.Add("@ParentColumn", SqlDbType.NVarChar, 128).Value =
                parentColumn
            command.Parameters.Add("@ReferencedColumn", SqlDbType.NVarChar, 128).Value = referencedColumn
            Return Convert.ToInt32(command.ExecuteScalar(),
                CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Counts only user tables; views go through ObjectExists.
    ''' </summary>
    Private Shared Function TableExists(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal tableName As String) As Boolean
        Return ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM sys.tables WHERE object_id=OBJECT_ID(@TableName)",
            New SqlParameter("@TableName", SqlDbType.NVarChar, 300) With {
                .Value = "dbo." & tableName}) = 1
    End Function

    Private Shared Function ColumnExists(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal tableName As String, ByVal columnName As String) As Boolean
        Return ScalarInt(connection, transaction,
            "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@TableName) " &
            "AND name=@ColumnName",
            New SqlParameter("@TableName", SqlDbType.NVarChar, 300) With {
                .Value = "dbo." & tableName},
            New SqlParameter("@ColumnName", SqlDbType.NVarChar, 128) With {
                .Value = columnName}) = 1
    End Function

    ''' <summary>
    ''' sp_getapplock returns 0 or 1 when the lock is granted and a negative value on timeout,
    ''' cancellation, deadlock or error, so any negative result throws. The 60-second lock timeout
    ''' is shorter than the 120-second command timeout, so a held lock surfaces as this error rather
    ''' than a client timeout.
    ''' </summary>
    Private Shared Sub AcquireLock(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        Using command As New SqlCommand(
            "DECLARE @r int; EXEC @r=sys.sp_getapplock " &
            "@Resource=@Resource,@LockMode=N'Exclusive',@LockOwner=N'Transaction'," &
            "@LockTimeout=60000; SELECT @r;",
            connection, transaction)
            command.CommandTimeout = 120
            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value =
                MigrationLockResource
            If Convert.ToInt32(
                command.ExecuteScalar(), CultureInfo.InvariantCulture) < 0 Then Throw New InvalidOperationException("ITEM_CATEGORY_OPTIONAL_MIGRATION_LOCK_FAILED")
        End Using
    End Sub

    ''' <summary>
    ''' Rejects a transaction whose Connection is not this exact connection object. That includes a
    ''' committed or rolled-back transaction, whose Connection is Nothing.
    ''' </summary>
    Private Shared Sub ValidateContext(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        If connection Is Nothing Then Throw New ArgumentNullException("connection")
        If transaction Is Nothing Then Throw New ArgumentNullException("transaction")
        If connection.State <> ConnectionState.Open OrElse
          Not ReferenceEquals(transaction.Connection, connection) Then
            Throw New InvalidOperationException(
                "The supplied SQL transaction must belong to the open connection.")
        End If
    End Sub

    ''' <summary>
    ''' Runs a non-query inside the transaction with a 120-second timeout. Parameters are attached
    ''' as given, so each SqlParameter must be new to this call.
    ''' </summary>
    Private Shared Sub Execute(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal sql As String, ByVal ParamArray parameters() As SqlParameter)
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            If parameters IsNot Nothing AndAlso parameters.Length > 0 Then
                command.Parameters.AddRange(parameters)
            End If
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Meant for COUNT(*) and CASE queries, which return one row. Convert.ToInt32 turns a Nothing
    ''' result into 0, while a DBNull result would throw.
    ''' </summary>
    Private Shared Function ScalarInt(
        ByVal connection As SqlConnection, ByVal transaction As SqlTransaction,
        ByVal sql As String, ByVal ParamArray parameters() As SqlParameter) As Integer
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            If parameters IsNot Nothing AndAlso parameters.Length > 0 Then
                command.Parameters.AddRange(parameters)
            End If
            Return Convert.ToInt32(
                command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

End Class
