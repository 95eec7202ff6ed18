' Checks whether the item-master schema objects already in a SQL Server database have exactly the
' shape the migration expects, by reading catalog views inside the caller's connection and
' transaction. Each check compares live metadata with a hard-coded expectation: column type, byte
' length and nullability; index uniqueness, key columns and filter; foreign key tables, columns
' and referential actions; and check constraint text. Names with no expectation in the lookup
' tables always fail. Foreign keys and check constraints must also be enabled and trusted, and
' that is checked only after their shape matches.
Imports System.Globalization
Imports System.Text
Imports DevExpress.Spreadsheet

Partial Public NotInheritable Class SilaItemMasterMigrationService

    ''' <summary>
    ''' Returns True only if all ten audit columns on dbo.tableName match their expected type, byte
    ''' length and nullability. SaveUser and Del must be NOT NULL, and the other eight columns must
    ''' allow NULL. AndAlso stops at the first mismatch, so no further catalog queries run after a
    ''' failure.
    ''' </summary>
    Private Shared Function AuditColumnDefinitionsMatch(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, tableName As String) As Boolean
        Return ColumnMatches(connection, transaction, tableName, "SaveUser", "bigint", 8, False) AndAlso
               ColumnMatches(connection, transaction, tableName, "SaveDate", "date", 3, True) AndAlso
               ColumnMatches(connection, transaction, tableName, "SaveTime", "time", 5, True) AndAlso
               ColumnMatches(connection, transaction, tableName, "EditUser", "bigint", 8, True) AndAlso
               ColumnMatches(connection, transaction, tableName, "EditDate", "date", 3, True) AndAlso
               ColumnMatches(connection, transaction, tableName, "EditTime", "time", 5, True) AndAlso
               ColumnMatches(connection, transaction, tableName, "DeleteUser", "bigint", 8, True) AndAlso
               ColumnMatches(connection, transaction, tableName, "DeleteDate", "date", 3, True) AndAlso
               ColumnMatches(connection, transaction, tableName, "DeleteTime", "time", 5, True) AndAlso
               ColumnMatches(connection, transaction, tableName, "Del", "bigint", 8, False)
    End Function

    ''' <summary>
    ''' Returns False at the first column that ColumnExists reports missing. With an empty
    ''' columnNames it returns True without querying.
    ''' </summary>
    Private Shared Function RequiredColumnsExist(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, tableName As String, ParamArray columnNames As String()) As Boolean
        For Each columnName As String In columnNames
            If Not ColumnExists(connection, transaction, tableName, columnName) Then Return False
        Next columnName
        Return True
    End Function

    ''' <summary>
    ''' Reads one column's type name, max_length, is_nullable and is_identity from sys.columns
    ''' joined to sys.types, then compares each value with the expected one.
    ''' </summary>
    Private Shared Function ColumnMatches(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, tableName As String, columnName As String, expectedType As String,
                                     expectedMaxLength As Integer, expectedNullable As Boolean, Optional expectedIdentity As Boolean? = Nothing) As Boolean
        Dim dtShape As DataTable = ExecuteDataTable(connection, transaction, "SELECT t.name AS TypeName,c.max_length,c.is_nullable,c.is_identity" & vbLf &
                                           "FROM sys.columns c" & vbLf &
                                           "JOIN sys.types t ON t.user_type_id=c.user_type_id" & vbLf &
                                           "WHERE c.object_id=OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "')" & vbLf &
                                           "  AND c.name=N'" & SqlLiteral(columnName) & "';")
        ' No row means the table or column does not exist under dbo, so the shape check fails
        ' rather than throwing.
        If dtShape.Rows.Count <> 1 Then Return False
        Dim column As DataRow = dtShape.Rows(0)
        ' The type name comes from user_type_id, so a column declared with an alias type reports
        ' the alias name and fails against a base name such as "bigint".
        If Not String.Equals(SafeString(column("TypeName")), expectedType, StringComparison.OrdinalIgnoreCase) Then Return False
        ' max_length is the storage length in bytes, compared exactly, so bigint must report 8 and
        ' date must report 3.
        If Convert.ToInt32(column("max_length"), CultureInfo.InvariantCulture) <> expectedMaxLength Then Return False
        If Convert.ToBoolean(column("is_nullable"), CultureInfo.InvariantCulture) <> expectedNullable Then Return False
        ' Identity is checked only when the caller passes a value; leaving the argument as Nothing
        ' accepts identity and non-identity columns alike.
        If expectedIdentity.HasValue AndAlso Convert.ToBoolean(column("is_identity"), CultureInfo.InvariantCulture) <> expectedIdentity.Value Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Accepts a named index on dbo.tableName only if it exists, is enabled and real, has the
    ''' uniqueness its name prefix implies, and has exactly the expected key columns in key order.
    ''' </summary>
    Private Shared Function NamedIndexIsUsable(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, tableName As String, indexName As String) As Boolean
        Dim dtIndex As DataTable = ExecuteDataTable(connection, transaction, "SELECT is_unique,is_primary_key,is_unique_constraint,is_disabled,is_hypothetical,has_filter,ISNULL(filter_definition,N'') AS filter_definition" & vbLf &
                                           "FROM sys.indexes" & vbLf &
                                           "WHERE object_id=OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "')" & vbLf &
                                           "  AND name=N'" & SqlLiteral(indexName) & "';")
        If dtIndex.Rows.Count <> 1 Then Return False
        Dim index As DataRow = dtIndex.Rows(0)
        ' A disabled or hypothetical index is not enforced or used, so it counts as unusable even
        ' when its definition matches.
        If Convert.ToBoolean(index("is_disabled"), CultureInfo.InvariantCulture) OrElse Convert.ToBoolean(index("is_hypothetical"), CultureInfo.InvariantCulture) Then Return False
        ' Uniqueness is inferred from the name. PK_, UQ_ and UX_ must be unique, and any other
        ' prefix must not be. So a unique index named IX_TblItem_ItemGroupID fails the next check.
        Dim expectedUnique As Boolean = indexName.StartsWith("PK_", StringComparison.OrdinalIgnoreCase) OrElse
                                        indexName.StartsWith("UQ_", StringComparison.OrdinalIgnoreCase) OrElse
                                        indexName.StartsWith("UX_", StringComparison.OrdinalIgnoreCase)
        If Convert.ToBoolean(index("is_unique"), CultureInfo.InvariantCulture) <> expectedUnique Then Return False
        ' A PK_ name must be the table's actual primary key, not just a unique index with that
        ' name.
        If indexName.StartsWith("PK_", StringComparison.OrdinalIgnoreCase) AndAlso Not Convert.ToBoolean(index("is_primary_key"), CultureInfo.InvariantCulture) Then Return False
        ' The single-default index must be filtered. Brackets and spaces are stripped before the
        ' search, so a stored filter such as "([IsDefault]=(1))" becomes "(IsDefault=(1))" and
        ' contains "IsDefault=(1)".
        If String.Equals(indexName, "UX_TblItemCodeSeries_OneDefault", StringComparison.OrdinalIgnoreCase) Then
            If Not Convert.ToBoolean(index("has_filter"), CultureInfo.InvariantCulture) OrElse
               SafeString(index("filter_definition")).Replace("[", "").Replace("]", "").Replace(" ", "").IndexOf("IsDefault=(1)", StringComparison.OrdinalIgnoreCase) < 0 Then Return False
        End If
        Dim expectedColumns As String = ExpectedIndexColumns(tableName, indexName)
        ' A table and index pair with no entry in ExpectedIndexColumns fails here, before the
        ' column query runs.
        If expectedColumns = "" Then Return False
        ' The query orders key columns by key_ordinal. Included columns have key_ordinal 0, so
        ' they sort last instead of first.
        Dim dtColumns As DataTable = ExecuteDataTable(connection, transaction, "SELECT c.name,ic.is_included_column,ic.key_ordinal" & vbLf &
                                           "FROM sys.index_columns ic" & vbLf &
                                           "JOIN sys.columns c ON c.object_id=ic.object_id AND c.column_id=ic.column_id" & vbLf &
                                           "WHERE ic.object_id=OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "')" & vbLf &
                                           "  AND ic.index_id=(SELECT index_id FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "') AND name=N'" & SqlLiteral(indexName) & "')" & vbLf &
                                           "ORDER BY CASE WHEN ic.key_ordinal=0 THEN 2147483647 ELSE ic.key_ordinal END,c.column_id;")
        Dim actualColumns As New List(Of String)()
        For Each row As DataRow In dtColumns.Rows
            ' Any included column fails the check, so the index must contain exactly its key
            ' columns and nothing more.
            If Convert.ToBoolean(row("is_included_column"), CultureInfo.InvariantCulture) Then Return False
            actualColumns.Add(SafeString(row("name")))
        Next row
        ' Order matters. For IX_TblItem_ClassificationGroup, the live list must join to
        ' "ItemClassificationID,ItemGroupID"; the reverse order fails, although case is ignored.
        Return String.Equals(String.Join(",", actualColumns.ToArray()), expectedColumns, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Looks up the comma-separated key column list for a "table.index" pair in key order, or
    ''' returns an empty string for unknown pairs. NamedIndexIsUsable treats an empty result as
    ''' unusable.
    ''' </summary>
    Private Shared Function ExpectedIndexColumns(tableName As String, indexName As String) As String
        Select Case tableName & "." & indexName
            Case "TblItemCategory.PK_TblItemCategory" : Return "CategoryID"
            Case "TblItemCategory.UQ_TblItemCategory_CategoryCode" : Return "CategoryCode"
            Case "TblItemCategory.UX_TblItemCategory_ParentName" : Return "ParentCategoryID,CategoryName"
            Case "TblItemGroup.PK_TblItemGroup" : Return "ItemGroupID"
            Case "TblItemGroup.UQ_TblItemGroup_GroupCode" : Return "GroupCode"
            Case "TblItemGroup.UQ_TblItemGroup_GroupName" : Return "GroupName"
            Case "TblItemClassification.PK_TblItemClassification" : Return "ItemClassificationID"
            Case "TblItemClassification.UQ_TblItemClassification_Code" : Return "ClassificationCode"
            Case "TblItemClassification.UQ_TblItemClassification_GroupName" : Return "ItemGroupID,ClassificationName"
            Case "TblItemClassification.UQ_TblItemClassification_ID_Group" : Return "ItemClassificationID,ItemGroupID"
            Case "TblItemCodeSeries.PK_TblItemCodeSeries" : Return "SeriesID"
            Case "TblItemCodeSeries.UQ_TblItemCodeSeries_Code" : Return "SeriesCode"
            Case "TblItemCodeSeries.UQ_TblItemCodeSeries_Name" : Return "SeriesName"
            Case "TblItemCodeSeries.UX_TblItemCodeSeries_OneDefault" : Return "IsDefault"
            Case "TblItem.UX_TblItem_ItemCode" : Return "ItemCode"
            Case "TblItem.IX_TblItem_ItemCategoryID" : Return "ItemCategoryID"
            Case "TblItem.IX_TblItem_ItemGroupID" : Return "ItemGroupID"
            Case "TblItem.IX_TblItem_ClassificationGroup" : Return "ItemClassificationID,ItemGroupID"
            Case "TblSchemaMigration.PK_TblSchemaMigration" : Return "MigrationKey"
            Case "TblItemGroupAndSheet.IX_TblItemGroupAndSheet_ItemGroupID" : Return "SheetID,ItemGroupID"
            Case "TblItemJardMemoLine.IX_TblItemJardMemoLine_ItemGroupID" : Return "ItemGroupID"
            Case "TblItemJardMemoLine.IX_TblItemJardMemoLine_ClassificationGroup" : Return "ItemClassificationID,ItemGroupID"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Visible to the rest of the assembly. The shape is checked first. The key must then be found
    ''' exactly once under the dbo schema, enabled and trusted, so a key added WITH NOCHECK is
    ''' rejected.
    ''' </summary>
    Friend Shared Function ForeignKeyIsUsable(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, foreignKeyName As String) As Boolean
        If Not ForeignKeyHasExpectedSignature(connection, transaction, foreignKeyName) Then Return False
        Return ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM sys.foreign_keys" & vbLf &
                                                                     "WHERE name=N'" & SqlLiteral(foreignKeyName) & "'" & vbLf &
                                                                     "  AND schema_id=SCHEMA_ID(N'dbo')" & vbLf &
                                                                     "  AND is_disabled=0 AND is_not_trusted=0")) = 1
    End Function

    ''' <summary>
    ''' Builds a signature string from the live key and compares it with the expected string,
    ''' ignoring case.
    ''' </summary>
    Private Shared Function ForeignKeyHasExpectedSignature(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, foreignKeyName As String) As Boolean
        Dim expectedSignature As String = ExpectedForeignKeySignature(foreignKeyName)
        If expectedSignature = "" Then Return False
        Dim dtSignature As DataTable = ExecuteDataTable(connection, transaction, "SELECT OBJECT_SCHEMA_NAME(fk.parent_object_id) AS ParentSchema," & vbLf &
                                           "        OBJECT_NAME(fk.parent_object_id) AS ParentTable," & vbLf &
                                           "        OBJECT_SCHEMA_NAME(fk.referenced_object_id) AS ReferencedSchema," & vbLf &
                                           "        OBJECT_NAME(fk.referenced_object_id) AS ReferencedTable," & vbLf &
                                           "        fk.delete_referential_action_desc AS DeleteAction," & vbLf &
                                           "        fk.update_referential_action_desc AS UpdateAction," & vbLf &
                                           "        pc.name AS ParentColumn," & vbLf &
                                           "        rc.name AS ReferencedColumn" & vbLf &
                                           " FROM sys.foreign_keys fk" & vbLf &
                                           " JOIN sys.foreign_key_columns fkc ON fkc.constraint_object_id=fk.object_id" & vbLf &
                                           " JOIN sys.columns pc ON pc.object_id=fkc.parent_object_id AND pc.column_id=fkc.parent_column_id" & vbLf &
                                           " JOIN sys.columns rc ON rc.object_id=fkc.referenced_object_id AND rc.column_id=fkc.referenced_column_id" & vbLf &
                                           " WHERE fk.name=N'" & SqlLiteral(foreignKeyName) & "'" & vbLf &
                                           "   AND fk.schema_id=SCHEMA_ID(N'dbo')" & vbLf &
                                           " ORDER BY fkc.constraint_column_id;")
        ' No rows means no key with that name under dbo.
        If dtSignature.Rows.Count = 0 Then Return False
        ' Rows are in constraint_column_id order, so composite keys keep their declared column
        ' pairing.
        Dim parentColumns As New List(Of String)(), referencedColumns As New List(Of String)()
        For Each row As DataRow In dtSignature.Rows
            parentColumns.Add(SafeString(row("ParentColumn")))
            referencedColumns.Add(SafeString(row("ReferencedColumn")))
        Next row
        ' Schema, table and action values are the same on every row of one key, so they are read
        ' from the first row only.
        Dim first As DataRow = dtSignature.Rows(0)
        ' The format is parent|parentColumns|referenced|referencedColumns|delete|update, for
        ' example "dbo.TblItem|ItemGroupID|dbo.TblItemGroup|ItemGroupID|NO_ACTION|NO_ACTION". A
        ' key with CASCADE on either action therefore fails.
        Dim actualSignature As String = SafeString(first("ParentSchema")) & "." & SafeString(first("ParentTable")) & "|" & String.Join(",", parentColumns.ToArray()) & "|" &
                                        SafeString(first("ReferencedSchema")) & "." & SafeString(first("ReferencedTable")) & "|" & String.Join(",", referencedColumns.ToArray()) & "|" &
                                        SafeString(first("DeleteAction")) & "|" & SafeString(first("UpdateAction"))
        Return String.Equals(actualSignature, expectedSignature, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Maps a foreign key name to its expected signature in the format built by
    ''' ForeignKeyHasExpectedSignature; every listed key uses NO_ACTION for delete and update.
    ''' Unknown names return an empty string, which fails the check.
    ''' </summary>
    Private Shared Function ExpectedForeignKeySignature(foreignKeyName As String) As String
        Select Case foreignKeyName
            Case "FK_TblItemCategory_Parent" : Return "dbo.TblItemCategory|ParentCategoryID|dbo.TblItemCategory|CategoryID|NO_ACTION|NO_ACTION"
            Case "FK_TblItemClassification_Group" : Return "dbo.TblItemClassification|ItemGroupID|dbo.TblItemGroup|ItemGroupID|NO_ACTION|NO_ACTION"
            Case "FK_TblItem_Category" : Return "dbo.TblItem|ItemCategoryID|dbo.TblItemCategory|CategoryID|NO_ACTION|NO_ACTION"
            Case "FK_TblItem_Group" : Return "dbo.TblItem|ItemGroupID|dbo.TblItemGroup|ItemGroupID|NO_ACTION|NO_ACTION"
            Case "FK_TblItem_ClassificationGroup" : Return "dbo.TblItem|ItemClassificationID,ItemGroupID|dbo.TblItemClassification|ItemClassificationID,ItemGroupID|NO_ACTION|NO_ACTION"
            Case "FK_TblItemGroupAndSheet_ItemGroup" : Return "dbo.TblItemGroupAndSheet|ItemGroupID|dbo.TblItemGroup|ItemGroupID|NO_ACTION|NO_ACTION"
            Case "FK_TblItemJardMemoLine_ItemGroup" : Return "dbo.TblItemJardMemoLine|ItemGroupID|dbo.TblItemGroup|ItemGroupID|NO_ACTION|NO_ACTION"
            Case "FK_TblItemJardMemoLine_ClassificationGroup" : Return "dbo.TblItemJardMemoLine|ItemClassificationID,ItemGroupID|dbo.TblItemClassification|ItemClassificationID,ItemGroupID|NO_ACTION|NO_ACTION"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Passes only if the definition matches and the constraint on dbo.tableName is enabled and
    ''' trusted.
    ''' </summary>
    Private Shared Function CheckConstraintIsUsable(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, tableName As String, constraintName As String) As Boolean
        If Not CheckConstraintHasExpectedSignature(connection, transaction, tableName, constraintName) Then Return False
        Return ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM sys.check_constraints" & vbLf &
                                                                     "WHERE parent_object_id=OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "')" & vbLf &
                                                                     "  AND name=N'" & SqlLiteral(constraintName) & "'" & vbLf &
                                                                     "  AND is_disabled=0 AND is_not_trusted=0")) = 1
    End Function

    ''' <summary>
    ''' Compares the stored definition with the expected text after both go through
    ''' NormalizeCheckDefinition, so differences in the brackets, parentheses, spacing and case that
    ''' SQL Server adds are ignored.
    ''' </summary>
    Private Shared Function CheckConstraintHasExpectedSignature(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, tableName As String, constraintName As String) As Boolean
        Dim expectedDefinition As String = ExpectedCheckDefinition(tableName, constraintName)
        If expectedDefinition = "" Then Return False
        Dim actualDefinition As Object = ExecuteScalar(connection, transaction, "SELECT definition FROM sys.check_constraints" & vbLf &
                                                                                    "WHERE parent_object_id=OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "')" & vbLf &
                                                                                    "  AND name=N'" & SqlLiteral(constraintName) & "';")
        ' Nothing or DBNull means no constraint with that name exists on the table.
        If actualDefinition Is Nothing OrElse actualDefinition Is DBNull.Value Then Return False
        Return String.Equals(NormalizeCheckDefinition(SafeString(actualDefinition)), NormalizeCheckDefinition(expectedDefinition), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns the expected definition text for a "table.constraint" pair, or an empty string for
    ''' unknown pairs. Both classification constraints share one rule: a classification can be set
    ''' only when a group is also set.
    ''' </summary>
    Private Shared Function ExpectedCheckDefinition(tableName As String, constraintName As String) As String
        Select Case tableName & "." & constraintName
            Case "TblItemCodeSeries.CK_TblItemCodeSeries_Digits" : Return "DigitCount>=1 AND DigitCount<=50"
            Case "TblItemCodeSeries.CK_TblItemCodeSeries_NextNumber" : Return "NextNumber>=0"
            Case "TblItem.CK_TblItem_ClassificationRequiresGroup", "TblItemJardMemoLine.CK_TblItemJardMemoLine_ClassificationRequiresGroup"
                Return "ItemClassificationID IS NULL OR ItemGroupID IS NOT NULL"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Removes brackets, parentheses and all whitespace, then lowercases the rest. For example,
    ''' "([DigitCount]&gt;=(1) AND [DigitCount]&lt;=(50))" and "DigitCount&gt;=1 AND
    ''' DigitCount&lt;=50" both become "digitcount&gt;=1anddigitcount&lt;=50". Because grouping is
    ''' dropped, two definitions that differ only in parenthesization compare equal.
    ''' </summary>
    Private Shared Function NormalizeCheckDefinition(value As String) As String
        If value Is Nothing Then Return ""
        Dim builder As New StringBuilder(value.Length)
        For Each ch As Char In value
            Select Case ch
                Case "["c, "]"c
                    Continue For
            End Select
            If ch = "("c OrElse ch = ")"c OrElse Char.IsWhiteSpace(ch) Then Continue For
            builder.Append(Char.ToLowerInvariant(ch))
        Next ch
        Return builder.ToString()
    End Function

End Class
