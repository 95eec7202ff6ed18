' Checks that an open SQL Server database already has the finished item-master schema and
' consistent data, and answers with True or False without changing anything.
' HasRequiredFinalSchema runs a fixed chain of checks and returns False at the first one that
' fails. The checks cover required tables and columns, columns that must be gone, named indexes,
' foreign keys and check constraints, two optional tables and one optional view, seeded system
' rows, and the integrity of item rows. Exact column type, size and nullability checks for the
' master tables are handed to ExactMasterColumnDefinitionsMatch. Every helper gets the same
' connection and transaction, so all checks run inside the caller's transaction.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaItemMasterMigrationService

    ''' <summary>
    ''' Returns True only when every structural and data check below passes, so any single mismatch
    ''' makes the whole schema count as not final. The order runs from cheap existence checks to
    ''' whole-table data queries, and the first failure skips all later queries.
    ''' </summary>
    Private Shared Function HasRequiredFinalSchema(connection As SqlConnection,
                                                   transaction As SqlTransaction) As Boolean
        ' All six tables must exist. A missing table ends the check here, before any of its
        ' columns are examined.
        Dim requiredTables() As String = {
            "TblItem", "TblItemCategory", "TblItemGroup",
            "TblItemClassification", "TblItemCodeSeries", "TblSchemaMigration"
        }

        For Each tableName In requiredTables
            If Not TableExists(connection, transaction, tableName) Then Return False
        Next

        ' Only the item columns the later checks rely on are required here. Other TblItem columns
        ' are neither demanded nor rejected.
        If Not RequiredColumnsExist(connection, transaction, "TblItem",
                                    "ItemID", "ItemCode", "ItemCategoryID",
                                    "ItemGroupID", "ItemClassificationID") Then
            Return False
        End If

        ' The schema counts as final only when these two columns are absent from TblItem. If
        ' either is still present, the check fails even when every new column exists.
        If ColumnExists(connection, transaction, "TblItem", "ItemGroup") OrElse
           ColumnExists(connection, transaction, "TblItem", "ItemAltasnef") Then
            Return False
        End If

        ' The fifth argument sets nullability. ItemCode and ItemCategoryID must be NOT NULL, while
        ' group and classification may be NULL. This matches the data query further down, which
        ' treats a NULL group or classification as allowed.
        If Not ColumnMatches(connection, transaction, "TblItem", "ItemCode", "nvarchar", 100, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItem", "ItemCategoryID", "bigint", 8, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItem", "ItemGroupID", "bigint", 8, True) OrElse
           Not ColumnMatches(connection, transaction, "TblItem", "ItemClassificationID", "bigint", 8, True) Then
            Return False
        End If

        ' Each master table gets the same pattern: every expected column must exist, and its ID
        ' column is then checked with an extra True argument. That argument is passed only for the
        ' four master ID columns.
        If Not RequiredColumnsExist(connection, transaction, "TblItemCategory",
               "CategoryID", "CategoryCode", "CategoryName", "ParentCategoryID",
               "SortOrder", "IsActive", "IsSystem", "SaveUser", "SaveDate",
               "SaveTime", "EditUser", "EditDate", "EditTime",
               "DeleteUser", "DeleteDate", "DeleteTime", "Del") OrElse
           Not ColumnMatches(connection, transaction, "TblItemCategory", "CategoryID", "bigint", 8, False, True) Then
            Return False
        End If

        If Not RequiredColumnsExist(connection, transaction, "TblItemGroup",
               "ItemGroupID", "GroupCode", "GroupName", "IsActive", "IsSystem",
               "SaveUser", "SaveDate", "SaveTime", "EditUser", "EditDate",
               "EditTime", "DeleteUser", "DeleteDate", "DeleteTime", "Del") OrElse
           Not ColumnMatches(connection, transaction, "TblItemGroup", "ItemGroupID", "bigint", 8, False, True) Then
            Return False
        End If

        If Not RequiredColumnsExist(connection, transaction, "TblItemClassification",
               "ItemClassificationID", "ItemGroupID", "ClassificationCode",
               "ClassificationName", "IsActive", "IsSystem", "SaveUser",
               "SaveDate", "SaveTime", "EditUser", "EditDate", "EditTime",
               "DeleteUser", "DeleteDate", "DeleteTime", "Del") OrElse
           Not ColumnMatches(connection, transaction, "TblItemClassification", "ItemClassificationID", "bigint", 8, False, True) Then
            Return False
        End If

        If Not RequiredColumnsExist(connection, transaction, "TblItemCodeSeries",
               "SeriesID", "SeriesCode", "SeriesName", "Prefix", "Suffix",
               "DigitCount", "NextNumber", "IsDefault", "AllowManual",
               "IsActive", "IsSystem", "SaveUser", "SaveDate", "SaveTime",
               "EditUser", "EditDate", "EditTime", "DeleteUser", "DeleteDate",
               "DeleteTime", "Del") OrElse
           Not ColumnMatches(connection, transaction, "TblItemCodeSeries", "SeriesID", "bigint", 8, False, True) Then
            Return False
        End If

        ' TblSchemaMigration has no ID column check here. Its column types are checked in
        ' ExactMasterColumnDefinitionsMatch, and its key is covered by PK_TblSchemaMigration in
        ' the index list.
        If Not RequiredColumnsExist(connection, transaction, "TblSchemaMigration",
               "MigrationKey", "ApplicationVersion", "AppliedAt", "AppliedUser",
               "BackupPath", "ItemCount", "GroupCount", "ClassificationCount") Then
            Return False
        End If

        ' Runs before the index and constraint queries. A wrong column size or nullability stops
        ' the check before any catalog lookups for indexes.
        If Not ExactMasterColumnDefinitionsMatch(connection, transaction) Then Return False

        ' Despite its name, this list holds every required named index, not only primary keys. It
        ' includes unique (UQ/UX) and plain (IX) indexes, each as a table-name and index-name
        ' pair.
        Dim primaryKeys As String()() = {
            ({"TblItemCategory", "PK_TblItemCategory"}),
            ({"TblItemCategory", "UQ_TblItemCategory_CategoryCode"}),
            ({"TblItemCategory", "UX_TblItemCategory_ParentName"}),
            ({"TblItemGroup", "PK_TblItemGroup"}),
            ({"TblItemGroup", "UQ_TblItemGroup_GroupCode"}),
            ({"TblItemGroup", "UQ_TblItemGroup_GroupName"}),
            ({"TblItemClassification", "PK_TblItemClassification"}),
            ({"TblItemClassification", "UQ_TblItemClassification_Code"}),
            ({"TblItemClassification", "UQ_TblItemClassification_GroupName"}),
            ({"TblItemClassification", "UQ_TblItemClassification_ID_Group"}),
            ({"TblItemCodeSeries", "PK_TblItemCodeSeries"}),
            ({"TblItemCodeSeries", "UQ_TblItemCodeSeries_Code"}),
            ({"TblItemCodeSeries", "UQ_TblItemCodeSeries_Name"}),
            ({"TblItemCodeSeries", "UX_TblItemCodeSeries_OneDefault"}),
            ({"TblItem", "UX_TblItem_ItemCode"}),
            ({"TblItem", "IX_TblItem_ItemCategoryID"}),
            ({"TblItem", "IX_TblItem_ItemGroupID"}),
            ({"TblItem", "IX_TblItem_ClassificationGroup"}),
            ({"TblSchemaMigration", "PK_TblSchemaMigration"})
        }

        ' index(0) is the table and index(1) is the index name, matching the pair order in the
        ' array above.
        For Each index In primaryKeys
            If Not NamedIndexIsUsable(connection, transaction, index(0), index(1)) Then Return False
        Next

        ' Foreign keys are looked up by constraint name alone, with no table name passed.
        For Each foreignKey In {
            "FK_TblItemCategory_Parent",
            "FK_TblItemClassification_Group",
            "FK_TblItem_Category",
            "FK_TblItem_Group",
            "FK_TblItem_ClassificationGroup"
        }
            If Not ForeignKeyIsUsable(connection, transaction, foreignKey) Then Return False
        Next

        ' Three named check constraints must be usable: one on TblItem and two on
        ' TblItemCodeSeries.
        If Not CheckConstraintIsUsable(connection, transaction, "TblItem",
                                       "CK_TblItem_ClassificationRequiresGroup") OrElse
           Not CheckConstraintIsUsable(connection, transaction, "TblItemCodeSeries",
                                       "CK_TblItemCodeSeries_Digits") OrElse
           Not CheckConstraintIsUsable(connection, transaction, "TblItemCodeSeries",
                                       "CK_TblItemCodeSeries_NextNumber") Then
            Return False
        End If

        ' This table is optional. When it is absent, nothing is checked. When it is present, it
        ' must already use ItemGroupID instead of ItemGroup, with the matching index and foreign
        ' key.
        If TableExists(connection, transaction, "TblItemGroupAndSheet") Then
            If Not ColumnExists(connection, transaction, "TblItemGroupAndSheet", "ItemGroupID") OrElse
               ColumnExists(connection, transaction, "TblItemGroupAndSheet", "ItemGroup") Then
                Return False
            End If
            If Not NamedIndexIsUsable(connection, transaction,
                                      "TblItemGroupAndSheet", "IX_TblItemGroupAndSheet_ItemGroupID") Then
                Return False
            End If
            If Not ForeignKeyIsUsable(connection, transaction,
                                      "FK_TblItemGroupAndSheet_ItemGroup") Then
                Return False
            End If
        End If

        ' Also optional. When present, it must carry both new columns and none of the replaced
        ' ones, plus two indexes, two foreign keys and one check constraint, in the same pattern
        ' as TblItem.
        If TableExists(connection, transaction, "TblItemJardMemoLine") Then
            If Not RequiredColumnsExist(connection, transaction,
                "TblItemJardMemoLine", "ItemGroupID",
                "ItemClassificationID") OrElse ColumnExists(
                connection, transaction, "TblItemJardMemoLine", "ItemGroup") OrElse
                ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemAltasnef") Then
                Return False
            End If
            If Not NamedIndexIsUsable(connection, transaction,
                "TblItemJardMemoLine", "IX_TblItemJardMemoLine_ItemGroupID") OrElse
               Not NamedIndexIsUsable(connection, transaction,
                "TblItemJardMemoLine", "IX_TblItemJardMemoLine_ClassificationGroup") Then
                Return False
            End If
            If Not ForeignKeyIsUsable(connection, transaction,
                "FK_TblItemJardMemoLine_ItemGroup") OrElse
               Not ForeignKeyIsUsable(connection, transaction,
                "FK_TblItemJardMemoLine_ClassificationGroup") OrElse
               Not CheckConstraintIsUsable(connection, transaction,
                "TblItemJardMemoLine", "CK_TblItemJardMemoLine_ClassificationRequiresGroup") Then
                Return False
            End If
        End If

        ' The view is optional too. sys.columns has at most one row per column name for one
        ' object, so a count of exactly 5 means all five listed columns are exposed. For example,
        ' a view still missing ItemCategoryCode gives 4 and fails.
        If ViewExists(connection, transaction, "ViewFatora") Then
            Dim viewColumns = ToInteger(ExecuteScalar(connection, transaction,
                "SELECT COUNT(*) FROM sys.columns" & vbLf &
                "WHERE object_id=OBJECT_ID(N'dbo.ViewFatora')" & vbLf &
                "  AND name IN(N'ItemGroup',N'ItemAltasnef',N'ItemCategory',N'ItemCategoryCode',N'ItemCode')"))
            If viewColumns <> 5 Then Return False
        End If

        ' Requires exactly one matching active system category at the root. Zero rows fails, and
        ' so do two identical rows, because the comparison is <> 1 rather than = 0.
        If ToInteger(ExecuteScalar(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemCategory" & vbLf &
            "WHERE CategoryCode=N'CAT-000001' AND CategoryName=N'غير مصنف'" & vbLf &
            "  AND ParentCategoryID IS NULL AND IsActive=1 AND IsSystem=1 AND Del=0")) <> 1 Then
            Return False
        End If

        ' The default code series must exist exactly once with these exact settings. NextNumber
        ' only has to be at least 1, so a series that has already issued codes still passes.
        If ToInteger(ExecuteScalar(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemCodeSeries" & vbLf &
            "WHERE SeriesCode=N'SRS-000001' AND SeriesName=N'السلسلة الافتراضية'" & vbLf &
            "  AND Prefix=N'ITM-' AND Suffix=N'' AND DigitCount=6 AND NextNumber>=1" & vbLf &
            "  AND IsDefault=1 AND AllowManual=1 AND IsActive=1 AND IsSystem=1 AND Del=0")) <> 1 Then
            Return False
        End If

        ' Counts violating rows, not matching rows. A database with no GRP-000000 row passes, and
        ' the check fails only if such a row exists with a different name or flags.
        If ToInteger(ExecuteScalar(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblItemGroup" & vbLf &
            "WHERE GroupCode=N'GRP-000000'" & vbLf &
            "  AND (GroupName<>N'مجموعة غير محددة' OR IsActive<>1 OR IsSystem<>1 OR Del<>0)")) <> 0 Then
            Return False
        End If

        ' Counts items that break the relationship rules: a blank or whitespace-only code, a
        ' missing category, a group ID with no group row, or a classification without a matching
        ' group. The classification join also requires the same group. For example, an item with
        ' group 3 and classification 7 fails when classification 7 belongs to group 4, because x
        ' finds no row.
        If ToInteger(ExecuteScalar(connection, transaction,
            "SELECT COUNT(*)" & vbLf &
            "FROM dbo.TblItem i" & vbLf &
            "LEFT JOIN dbo.TblItemCategory c ON c.CategoryID=i.ItemCategoryID" & vbLf &
            "LEFT JOIN dbo.TblItemGroup g ON g.ItemGroupID=i.ItemGroupID" & vbLf &
            "LEFT JOIN dbo.TblItemClassification x" & vbLf &
            "  ON x.ItemClassificationID=i.ItemClassificationID AND x.ItemGroupID=i.ItemGroupID" & vbLf &
            "WHERE i.ItemCode IS NULL OR LEN(LTRIM(RTRIM(i.ItemCode)))=0" & vbLf &
            "   OR c.CategoryID IS NULL" & vbLf &
            "   OR (i.ItemGroupID IS NOT NULL AND g.ItemGroupID IS NULL)" & vbLf &
            "   OR (i.ItemClassificationID IS NOT NULL AND" & vbLf &
            "       (i.ItemGroupID IS NULL OR x.ItemClassificationID IS NULL))")) <> 0 Then
            Return False
        End If
        ' Any ItemCode value occurring more than once gives a row in d, so one duplicate pair is
        ' enough to fail. NULL codes would group together here, but the previous query already
        ' rejects them.
        If ToInteger(ExecuteScalar(connection, transaction,
            "SELECT COUNT(*) FROM(" & vbLf &
            "    SELECT ItemCode FROM dbo.TblItem GROUP BY ItemCode HAVING COUNT(*)>1" & vbLf &
            ") d")) <> 0 Then
            Return False
        End If
        ' Reached only after every structural and data check above has passed.
        Return True
    End Function


    ''' <summary>
    ''' Compares type, size and nullability for the non-ID columns of each master table and of
    ''' TblSchemaMigration. AuditColumnDefinitionsMatch is run for each master table's shared audit
    ''' columns. OrElse and AndAlso short-circuit, so checking stops at the first mismatch.
    ''' </summary>
    Private Shared Function ExactMasterColumnDefinitionsMatch(
        connection As SqlConnection,
        transaction As SqlTransaction) As Boolean

        ' The size argument is 8 for every bigint, 4 for every int and 1 for every bit throughout
        ' this method. Only ParentCategoryID may be NULL here, which allows root categories such
        ' as the seeded CAT-000001 row.
        If Not ColumnMatches(connection, transaction, "TblItemCategory",
               "CategoryCode", "nvarchar", 60, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCategory",
               "CategoryName", "nvarchar", 400, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCategory",
               "ParentCategoryID", "bigint", 8, True) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCategory",
               "SortOrder", "int", 4, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCategory",
               "IsActive", "bit", 1, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCategory",
               "IsSystem", "bit", 1, False) OrElse
           Not AuditColumnDefinitionsMatch(connection, transaction, "TblItemCategory") Then
            Return False
        End If

        ' Groups use the same code and name sizes as categories, with no parent or sort column.
        If Not ColumnMatches(connection, transaction, "TblItemGroup",
               "GroupCode", "nvarchar", 60, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemGroup",
               "GroupName", "nvarchar", 400, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemGroup",
               "IsActive", "bit", 1, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemGroup",
               "IsSystem", "bit", 1, False) OrElse
           Not AuditColumnDefinitionsMatch(connection, transaction, "TblItemGroup") Then
            Return False
        End If

        ' Unlike TblItem, the classification's ItemGroupID must be NOT NULL, so every
        ' classification belongs to a group. The item join on classification and group together
        ' relies on this.
        If Not ColumnMatches(connection, transaction, "TblItemClassification",
               "ItemGroupID", "bigint", 8, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemClassification",
               "ClassificationCode", "nvarchar", 60, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemClassification",
               "ClassificationName", "nvarchar", 400, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemClassification",
               "IsActive", "bit", 1, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemClassification",
               "IsSystem", "bit", 1, False) OrElse
           Not AuditColumnDefinitionsMatch(connection, transaction, "TblItemClassification") Then
            Return False
        End If

        ' Prefix and Suffix must be NOT NULL. This is consistent with the seeded default series,
        ' which stores an empty Suffix rather than NULL.
        If Not ColumnMatches(connection, transaction, "TblItemCodeSeries",
               "SeriesCode", "nvarchar", 60, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCodeSeries",
               "SeriesName", "nvarchar", 400, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCodeSeries",
               "Prefix", "nvarchar", 40, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCodeSeries",
               "Suffix", "nvarchar", 40, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCodeSeries",
               "DigitCount", "int", 4, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCodeSeries",
               "NextNumber", "bigint", 8, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCodeSeries",
               "IsDefault", "bit", 1, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCodeSeries",
               "AllowManual", "bit", 1, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCodeSeries",
               "IsActive", "bit", 1, False) OrElse
           Not ColumnMatches(connection, transaction, "TblItemCodeSeries",
               "IsSystem", "bit", 1, False) OrElse
           Not AuditColumnDefinitionsMatch(connection, transaction, "TblItemCodeSeries") Then
            Return False
        End If

        ' BackupPath is the only nullable column in TblSchemaMigration. Every count column and
        ' AppliedUser must be NOT NULL.
        Return ColumnMatches(connection, transaction, "TblSchemaMigration",
               "MigrationKey", "nvarchar", 200, False) AndAlso
               ColumnMatches(connection, transaction, "TblSchemaMigration",
               "ApplicationVersion", "nvarchar", 200, False) AndAlso
               ColumnMatches(connection, transaction, "TblSchemaMigration",
               "AppliedAt", "datetime2", 8, False) AndAlso
               ColumnMatches(connection, transaction, "TblSchemaMigration",
               "AppliedUser", "bigint", 8, False) AndAlso
               ColumnMatches(connection, transaction, "TblSchemaMigration",
               "BackupPath", "nvarchar", 2000, True) AndAlso
               ColumnMatches(connection, transaction, "TblSchemaMigration",
               "ItemCount", "int", 4, False) AndAlso
               ColumnMatches(connection, transaction, "TblSchemaMigration",
               "GroupCount", "int", 4, False) AndAlso
               ColumnMatches(connection, transaction, "TblSchemaMigration",
               "ClassificationCount", "int", 4, False)
    End Function


End Class
