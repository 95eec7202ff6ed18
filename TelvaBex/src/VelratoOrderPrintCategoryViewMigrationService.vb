' Rebuilds the SQL Server view that gives each item its effective print group, so that the group
' comes from the item's own category and the category path view, and records the change under a
' key in the schema migration table. IsMigrationRequired decides from catalog checks whether work
' is due. ReadinessFailure reports the first missing table, column or view.
' MigrateWithinTransaction runs both checks under an application lock, before and after it
' replaces the view. Every query goes through Scalar or Execute on the caller's connection and
' transaction, so the later checks see the uncommitted rebuild, and the caller owns the commit or
' rollback.
Imports System.Data.SqlClient

Public NotInheritable Class VelratoOrderPrintCategoryViewMigrationService
    ''' <summary>
    ''' This key is both the marker that the checks look for and the row that the migration inserts.
    ''' Changing it makes every database look unmigrated again.
    ''' </summary>
    Public Const MigrationKey As String = "InventoryItemLegacyDimensionsV8"
    Public Const PrintGroupViewName As String = "ViewItemEffectivePrintGroup"
    ''' <summary>
    ''' An item with no category gets GroupID 0 and a fixed fallback name. Otherwise the path
    ''' separator ' / ' becomes ' \ '. PrintGroupDefinitionMatches searches the stored text for
    ''' fragments of this body, so any edit here must keep those fragments intact.
    ''' </summary>
    Public Const PrintGroupViewBody As String = "SELECT i.ItemID,ISNULL(i.ItemCategoryID,0) AS GroupID,ISNULL(REPLACE(p.FullPath,N' / ',N' \ '),N'بدون فئة') AS GroupName FROM dbo.TblItem i LEFT JOIN dbo.ViewItemCategoryPath p ON p.CategoryID=i.ItemCategoryID"

    ''' <summary>
    ''' All members are shared, and the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A missing base table, column or category path view answers False, so nothing can be built
    ''' and the caller skips. After that, any single gap answers True: the marker, the object kind,
    ''' the dependencies, the column layout or the definition text.
    ''' </summary>
    Public Shared Function IsMigrationRequired(connection As SqlConnection, Optional transaction As SqlTransaction = Nothing) As Boolean
        If connection Is Nothing Then Throw New ArgumentNullException("connection")
        If PrintGroupInfrastructureMissing(connection, transaction) Then Return False
        If Not HasMarker(connection, transaction, MigrationKey) Then Return True
        If Not IsView(connection, transaction, PrintGroupViewName) Then Return True
        ' A view that still depends on the classification table counts as outdated even when its
        ' columns look right.
        If ReferencesClassificationTable(connection, transaction, PrintGroupViewName) Then Return True
        If ViewContractFailure(connection, transaction, PrintGroupViewName, New String() {"ItemID", "GroupID", "GroupName"}) <> "" Then Return True
        ' The view must read from both sources. A view with the right columns that reads elsewhere
        ' still needs rebuilding.
        For Each referenced As String In New String() {"TblItem", "ViewItemCategoryPath"}
            If Not ViewReferences(connection, transaction, PrintGroupViewName, referenced) Then Return True
        Next
        Return Not PrintGroupDefinitionMatches(connection, transaction)
    End Function

    ''' <summary>
    ''' Returns a coded message for the first problem, or empty text when ready. The print group
    ''' view passes when it does not exist, because ViewContractFailure returns empty text for an
    ''' absent object, so a view not yet created does not make the schema unready.
    ''' </summary>
    Public Shared Function ReadinessFailure(connection As SqlConnection, transaction As SqlTransaction) As String
        For Each table In New String() {"TblItem", "TblItemCategory", "TblSchemaMigration"}
            If Not HasTable(connection, transaction, table) Then Return "ITEM_SCHEMA_TABLE_MISSING: " & table
        Next
        For Each column In New String() {"ItemID", "ItemCategoryID"}
            If Not HasColumn(connection, transaction, "TblItem", column) Then Return "ITEM_SCHEMA_COLUMN_MISSING: TblItem." & column
        Next
        If Not HasColumn(connection, transaction, "TblItemCategory", "CategoryID") Then Return "ITEM_SCHEMA_COLUMN_MISSING: TblItemCategory.CategoryID"
        For Each column In New String() {"MigrationKey", "ApplicationVersion", "AppliedAt", "AppliedUser", "BackupPath", "ItemCount", "GroupCount", "ClassificationCount"}
            If Not HasColumn(connection, transaction, "TblSchemaMigration", column) Then Return "ITEM_SCHEMA_COLUMN_MISSING: TblSchemaMigration." & column
        Next
        If Not IsView(connection, transaction, "ViewItemCategoryPath") OrElse Not HasViewColumn(connection, transaction, "ViewItemCategoryPath", "CategoryID") Then Return "ITEM_SCHEMA_VIEW_MISSING: ViewItemCategoryPath"
        Dim contractFailure As String = ViewContractFailure(connection, transaction, PrintGroupViewName, New String() {"ItemID", "GroupID", "GroupName"})
        If contractFailure <> "" Then Return contractFailure
        Return ""
    End Function

    Public Shared Function MigrateWithinTransaction(connection As SqlConnection, transaction As SqlTransaction, applicationVersion As String, appliedUser As Long) As VelratoItemMasterMigrationResult
        ' Every command is built with both objects, so the transaction must belong to this exact
        ' connection instance.
        If transaction Is Nothing OrElse Not Object.ReferenceEquals(transaction.Connection, connection) Then Throw New ArgumentException("ITEM_ORDER_PRINT_CATEGORY_TRANSACTION_REQUIRED")
        ' With this setting, a runtime error in any later statement dooms the whole transaction
        ' instead of leaving a half-built view.
        Execute(connection, transaction, "SET XACT_ABORT ON;")
        ' The lock is owned by the transaction and is released at commit or rollback.
        ' sp_getapplock returns a negative code when the lock isn't granted, for example after the
        ' 60000 ms timeout, and the migration stops before touching anything.
        If Scalar(connection, transaction, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'TelvaBex:InventoryItemOrderPrintCategoryV8',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=60000; SELECT @r;") < 0 Then Throw New InvalidOperationException("ITEM_MASTER_ORDER_PRINT_CATEGORY_APPLOCK_FAILED")
        ' The check is repeated under the lock because another session may have finished the work
        ' while this one waited. In that case the result is Skipped and nothing is changed.
        If Not IsMigrationRequired(connection, transaction) Then Return New VelratoItemMasterMigrationResult With {.Status = SilaItemMasterMigrationStatus.Skipped}
        Dim failure As String = ReadinessFailure(connection, transaction)
        ' An outdated print group view layout is what the rebuild replaces, so it does not block it.
        If failure <> "" AndAlso Not failure.StartsWith("ITEM_SCHEMA_VIEW_CONTRACT_INVALID: ", StringComparison.Ordinal) Then Throw New InvalidOperationException(failure)
        ' By this point only an outdated layout of the print group view can still be failing, and
        ' replacing it is the purpose of the migration.
        ReplaceView(connection, transaction, PrintGroupViewName, PrintGroupViewBody)
        ' The row is inserted only when the key is absent, so a rerun for a stale view keeps the
        ' existing marker row. The counts are zero and the backup path is NULL because only the
        ' view changes.
        If Not HasMarker(connection, transaction, MigrationKey) Then
            Using command As New SqlCommand("INSERT dbo.TblSchemaMigration(MigrationKey,ApplicationVersion,AppliedAt,AppliedUser,BackupPath,ItemCount,GroupCount,ClassificationCount) VALUES(@Key,@Version,SYSDATETIME(),@User,NULL,0,0,0)", connection, transaction)
                command.Parameters.Add("@Key", SqlDbType.NVarChar, 100).Value = MigrationKey
                command.Parameters.Add("@Version", SqlDbType.NVarChar, 100).Value = applicationVersion
                command.Parameters.Add("@User", SqlDbType.BigInt).Value = appliedUser
                command.ExecuteNonQuery()
            End Using
        End If
        ' The second readiness pass tolerates nothing, since the view has just been rebuilt.
        failure = ReadinessFailure(connection, transaction)
        If failure <> "" Then Throw New InvalidOperationException(failure)
        ' These checks repeat the IsMigrationRequired criteria against the new view. Any throw
        ' leaves the view and the marker inside the open transaction for the caller to roll back.
        If Not IsView(connection, transaction, PrintGroupViewName) Then Throw New InvalidOperationException("ITEM_SCHEMA_VIEW_MISSING: ViewItemEffectivePrintGroup")
        If ReferencesClassificationTable(connection, transaction, PrintGroupViewName) Then Throw New InvalidOperationException("ITEM_SCHEMA_VIEW_CONTRACT_INVALID: ViewItemEffectivePrintGroup")
        If Not PrintGroupDefinitionMatches(connection, transaction) Then Throw New InvalidOperationException("ITEM_SCHEMA_VIEW_CONTRACT_INVALID: ViewItemEffectivePrintGroup")
        If Not HasMarker(connection, transaction, MigrationKey) Then Throw New InvalidOperationException("ITEM_MASTER_ORDER_PRINT_CATEGORY_MARKER_MISSING")
        Return New VelratoItemMasterMigrationResult With {.Status = SilaItemMasterMigrationStatus.Migrated}
    End Function

    Private Shared Sub ReplaceView(connection As SqlConnection, transaction As SqlTransaction, name As String, body As String)
        ' CREATE VIEW must be the first statement of its batch, so the statement runs through EXEC
        ' as a string literal. Single quotes are doubled, so N' / ' in the body becomes N'' / ''
        ' inside the literal.
        Dim sqlText As String = "CREATE OR ALTER VIEW dbo.[" & name & "] AS " & body
        Dim quoted As String = "N'" & sqlText.Replace("'", "''") & "'"
        Execute(connection, transaction, "EXEC(" & quoted & ");")
    End Sub

    ''' <summary>
    ''' Empty text means no object has this name, or it is a view with exactly the expected columns
    ''' in order. For ItemID, GroupID and GroupName, the view needs three columns, and GroupID must
    ''' have column_id 2, be non-computed and have one of the listed system type ids.
    ''' </summary>
    Private Shared Function ViewContractFailure(connection As SqlConnection, transaction As SqlTransaction, view As String, expectedColumns As String()) As String
        If Not HasObject(connection, transaction, view) Then Return ""
        If Not IsView(connection, transaction, view) Then Return "ITEM_SCHEMA_VIEW_CONTRACT_INVALID: " & view
        ' Checking the total count first rejects extra trailing columns, which the per-position
        ' loop would not notice.
        If Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Name)", New SqlParameter("@Name", "dbo." & view)) <> expectedColumns.Length Then Return "ITEM_SCHEMA_VIEW_CONTRACT_INVALID: " & view
        For index As Integer = 0 To expectedColumns.Length - 1
            Dim expected As String = expectedColumns(index)
            If Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Name) AND name=@Column AND column_id=@ColumnID AND system_type_id IN(56,127,231,241) AND is_computed=0",
                New SqlParameter("@Name", "dbo." & view), New SqlParameter("@Column", expected), New SqlParameter("@ColumnID", index + 1)) <> 1 Then
                Return "ITEM_SCHEMA_VIEW_CONTRACT_INVALID: " & view
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Only the columns that the view body reads and the marker lookup uses are required here. The
    ''' fuller list in ReadinessFailure is enforced later, inside the migration.
    ''' </summary>
    Private Shared Function PrintGroupInfrastructureMissing(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        For Each table In New String() {"TblItem", "TblItemCategory", "TblSchemaMigration"}
            If Not HasTable(connection, transaction, table) Then Return True
        Next
        If Not HasColumn(connection, transaction, "TblItem", "ItemID") Then Return True
        If Not HasColumn(connection, transaction, "TblItem", "ItemCategoryID") Then Return True
        If Not HasColumn(connection, transaction, "TblItemCategory", "CategoryID") Then Return True
        If Not HasColumn(connection, transaction, "TblSchemaMigration", "MigrationKey") Then Return True
        If Not IsView(connection, transaction, "ViewItemCategoryPath") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Dependencies are matched by referenced name only, so a reference from any schema counts.
    ''' </summary>
    Private Shared Function ReferencesClassificationTable(connection As SqlConnection, transaction As SqlTransaction, view As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.sql_expression_dependencies d WHERE d.referencing_id=OBJECT_ID(@Name) AND d.referenced_entity_name=N'TblItemFilterClassification'",
            New SqlParameter("@Name", "dbo." & view)) > 0
    End Function

    ''' <summary>
    ''' The stored definition is checked with whitespace-tolerant, case-insensitive patterns, so
    ''' reformatting of the same SQL still matches.
    ''' </summary>
    Private Shared Function PrintGroupDefinitionMatches(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        Dim definition As String = DefinitionText(connection, transaction, PrintGroupViewName)
        ' When there is no module row the text comes back empty, so a missing view fails the
        ' match.
        If String.IsNullOrWhiteSpace(definition) Then Return False
        If Not System.Text.RegularExpressions.Regex.IsMatch(definition, "ISNULL\s*\(\s*i\.ItemCategoryID\s*,\s*0\s*\)\s+AS\s+GroupID", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then Return False
        If Not System.Text.RegularExpressions.Regex.IsMatch(definition, "REPLACE\s*\(\s*p\.FullPath\s*,", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then Return False
        ' A GroupID taken from a classification column marks the old layout, even if the category
        ' fragments are also present.
        Return Not System.Text.RegularExpressions.Regex.IsMatch(definition, "ItemFilterClassificationID\s*,\s*0\s*\)\s+AS\s+GroupID", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function

    Private Shared Function DefinitionText(connection As SqlConnection, transaction As SqlTransaction, view As String) As String
        Using command As New SqlCommand("SELECT definition FROM sys.sql_modules WHERE object_id=OBJECT_ID(@Name)", connection, transaction)
            command.CommandTimeout = 120
            command.Parameters.Add(New SqlParameter("@Name", SqlDbType.NVarChar, 200) With {.Value = "dbo." & view})
            Return Convert.ToString(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function

    Private Shared Function ViewReferences(connection As SqlConnection, transaction As SqlTransaction, view As String, referencedEntity As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.sql_expression_dependencies d WHERE d.referencing_id=OBJECT_ID(@Name) AND d.referenced_entity_name=@Referenced",
            New SqlParameter("@Name", "dbo." & view), New SqlParameter("@Referenced", referencedEntity)) > 0
    End Function

    ''' <summary>
    ''' OBJECT_ID yields NULL for an unknown name, so the count is 0 and the result is False, with
    ''' no error.
    ''' </summary>
    Private Shared Function HasObject(connection As SqlConnection, transaction As SqlTransaction, name As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.objects WHERE object_id=OBJECT_ID(@Name)", New SqlParameter("@Name", "dbo." & name)) = 1
    End Function

    Private Shared Function IsView(connection As SqlConnection, transaction As SqlTransaction, name As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.views WHERE object_id=OBJECT_ID(@Name)", New SqlParameter("@Name", "dbo." & name)) = 1
    End Function

    Private Shared Function HasViewColumn(connection As SqlConnection, transaction As SqlTransaction, view As String, column As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Name) AND name=@Column",
            New SqlParameter("@Name", "dbo." & view), New SqlParameter("@Column", column)) = 1
    End Function

    Private Shared Function HasMarker(connection As SqlConnection, transaction As SqlTransaction, key As String) As Boolean
        ' Checking the table first turns a missing migration table into False instead of a SQL
        ' error.
        If Not HasTable(connection, transaction, "TblSchemaMigration") Then Return False
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblSchemaMigration WHERE MigrationKey=@Key", New SqlParameter("@Key", key)) > 0
    End Function

    Private Shared Function HasTable(connection As SqlConnection, transaction As SqlTransaction, name As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.tables WHERE object_id=OBJECT_ID(@Name)", New SqlParameter("@Name", "dbo." & name)) = 1
    End Function

    ''' <summary>
    ''' sys.columns covers views as well as tables, so this query matches the one in HasViewColumn.
    ''' </summary>
    Private Shared Function HasColumn(connection As SqlConnection, transaction As SqlTransaction, table As String, column As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Table) AND name=@Column",
            New SqlParameter("@Table", "dbo." & table), New SqlParameter("@Column", column)) = 1
    End Function

    Private Shared Sub Execute(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters As SqlParameter())
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            command.Parameters.AddRange(parameters)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The first cell is returned as Long. COUNT(*) always yields one row, and for the app lock
    ''' batch the cell is the sp_getapplock return code.
    ''' </summary>
    Private Shared Function Scalar(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters As SqlParameter()) As Long
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            command.Parameters.AddRange(parameters)
            Return Convert.ToInt64(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
    End Function
End Class
