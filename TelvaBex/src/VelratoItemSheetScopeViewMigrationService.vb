' Rebuilds two SQL Server item-sheet views inside a caller's transaction and records a marker row
' when it does. IsMigrationRequired decides whether work is needed. ReadinessFailure checks the
' tables, columns and views the new view bodies depend on. MigrateWithinTransaction takes an
' exclusive application lock, runs both checks, recreates the views, inserts the marker and then
' re-verifies everything before reporting Migrated. Every catalog probe goes through Scalar or
' Execute on the same connection and transaction, so each check sees the uncommitted changes made
' earlier in the migration.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Runtime.CompilerServices

Public NotInheritable Class VelratoItemSheetScopeViewMigrationService
    ''' <summary>
    ''' Key of the marker row in dbo.TblSchemaMigration. While no row carries this key, the
    ''' migration is required whenever the infrastructure exists.
    ''' </summary>
    Public Const MigrationKey As String = "InventoryItemLegacyDimensionsV7"
    Public Const SheetDefinitionsViewName As String = "ViewItemEffectiveSheetDefinitions"
    Public Const SheetScopeViewName As String = "ViewItemEffectiveSheetScope"
    ''' <summary>
    ''' Lists each category-to-sheet link with the category's path as its name. The REPLACE turns
    ''' the " / " separator into " \ ".
    ''' </summary>
    Public Const SheetDefinitionsViewBody As String = "SELECT cs.SheetID,cs.ItemCategoryID AS DefinitionID,REPLACE(p.FullPath,N' / ',N' \ ') AS DefinitionName FROM dbo.TblItemCategoryAndSheet cs JOIN dbo.ViewItemCategoryPath p ON p.CategoryID=cs.ItemCategoryID"
    ''' <summary>
    ''' An item matches a sheet when any ancestor of its category, taken from the closure view, is
    ''' linked to that sheet. DISTINCT collapses the duplicate pairs that arise when several
    ''' ancestors link to the same sheet.
    ''' </summary>
    Public Const SheetScopeViewBody As String = "SELECT DISTINCT cs.SheetID,i.ItemID FROM dbo.TblItem i JOIN dbo.ViewItemCategoryClosure cc ON cc.DescendantCategoryID=i.ItemCategoryID JOIN dbo.TblItemCategoryAndSheet cs ON cs.ItemCategoryID=cc.AncestorCategoryID"

    ''' <summary>
    ''' The private constructor blocks instantiation, so all members are used through the class.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The checks run in order and stop at the first decisive answer. Missing base infrastructure
    ''' means False, which skips the migration rather than failing it. A missing marker means True.
    ''' After that, any drift in either view means True: it is not a view, it still references the
    ''' group-scope table, its columns differ, or it lacks a dependency its body needs.
    ''' </summary>
    Public Shared Function IsMigrationRequired(connection As SqlConnection,
                                               Optional transaction As SqlTransaction = Nothing) As Boolean
        If connection Is Nothing Then
            Throw New ArgumentNullException(NameOf(connection))
        End If
        ' This check comes first, so a database without the category tables is reported as not
        ' needing migration instead of raising the errors that ReadinessFailure would describe.
        If CategoryScopeInfrastructureMissing(connection, transaction) Then Return False
        If Not HasMarker(connection, transaction, MigrationKey) Then Return True

        For Each viewName As String In {SheetDefinitionsViewName, SheetScopeViewName}
            If Not IsView(connection, transaction, viewName) Then Return True
            If ReferencesGroupScopeTable(connection, transaction, viewName) Then Return True
        Next
        ' ViewContractFailure returns "" when the object is absent. That case is already caught by
        ' IsView above, so these lines only catch wrong columns.
        If ViewContractFailure(connection, transaction, SheetDefinitionsViewName, {"SheetID", "DefinitionID", "DefinitionName"}) <> "" Then Return True
        If ViewContractFailure(connection, transaction, SheetScopeViewName, {"SheetID", "ItemID"}) <> "" Then Return True
        ' Dependencies are matched by referenced entity name alone. A view still counts as current
        ' if it also references other objects besides these.
        For Each entity As String In {"TblItemCategoryAndSheet", "ViewItemCategoryPath"}
            If Not ViewReferences(connection, transaction, SheetDefinitionsViewName, entity) Then Return True
        Next
        For Each entity As String In {"TblItem", "TblItemCategoryAndSheet", "ViewItemCategoryClosure"}
            If Not ViewReferences(connection, transaction, SheetScopeViewName, entity) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the first problem found as a "CODE: object" string, or "" when ready. The sheet
    ''' views are checked last, and a sheet view that does not exist yet is not a failure, so a
    ''' first run can create it.
    ''' </summary>
    Public Shared Function ReadinessFailure(connection As SqlConnection,
                                            transaction As SqlTransaction) As String
        For Each table As String In {"TblItem", "TblItemCategory", "TblItemCategoryAndSheet", "TblSchemaMigration"}
            If Not HasTable(connection, transaction, table) Then Return "ITEM_SCHEMA_TABLE_MISSING: " & table
        Next
        For Each column As String In {"ItemID", "ItemCategoryID"}
            If Not HasColumn(connection, transaction, "TblItem", column) Then Return "ITEM_SCHEMA_COLUMN_MISSING: TblItem." & column
        Next
        If Not HasColumn(connection, transaction, "TblItemCategory", "CategoryID") Then Return "ITEM_SCHEMA_COLUMN_MISSING: TblItemCategory.CategoryID"
        For Each column As String In {"SheetID", "ItemCategoryID"}
            If Not HasColumn(connection, transaction, "TblItemCategoryAndSheet", column) Then Return "ITEM_SCHEMA_COLUMN_MISSING: TblItemCategoryAndSheet." & column
        Next
        For Each column As String In {"MigrationKey", "ApplicationVersion", "AppliedAt", "AppliedUser", "BackupPath", "ItemCount", "GroupCount", "ClassificationCount"}
            If Not HasColumn(connection, transaction, "TblSchemaMigration", column) Then Return "ITEM_SCHEMA_COLUMN_MISSING: TblSchemaMigration." & column
        Next
        ' The path view must exist and expose CategoryID, because the definitions view body joins
        ' on p.CategoryID.
        If Not IsView(connection, transaction, "ViewItemCategoryPath") OrElse
           Not HasViewColumn(connection, transaction, "ViewItemCategoryPath", "CategoryID") Then
            Return "ITEM_SCHEMA_VIEW_MISSING: ViewItemCategoryPath"
        End If
        If Not IsView(connection, transaction, "ViewItemCategoryClosure") Then Return "ITEM_SCHEMA_VIEW_MISSING: ViewItemCategoryClosure"
        If Not HasViewColumn(connection, transaction, "ViewItemCategoryClosure", "AncestorCategoryID") OrElse
           Not HasViewColumn(connection, transaction, "ViewItemCategoryClosure", "DescendantCategoryID") Then
            Return "ITEM_SCHEMA_VIEW_MISSING: ViewItemCategoryClosure"
        End If
        Dim definitionFailure As String = ViewContractFailure(connection, transaction, SheetDefinitionsViewName, {"SheetID", "DefinitionID", "DefinitionName"})
        If definitionFailure <> "" Then Return definitionFailure
        Dim scopeFailure As String = ViewContractFailure(connection, transaction, SheetScopeViewName, {"SheetID", "ItemID"})
        If scopeFailure <> "" Then Return scopeFailure
        Return ""
    End Function

    ''' <summary>
    ''' The caller owns the transaction, and its commit or rollback decides whether the rebuilt
    ''' views and the marker persist. The method only throws or returns Skipped or Migrated.
    ''' </summary>
    Public Shared Function MigrateWithinTransaction(connection As SqlConnection,
                                                    transaction As SqlTransaction,
                                                    applicationVersion As String,
                                                    appliedUser As Long) As VelratoItemMasterMigrationResult
        ' The transaction must belong to this very connection object. Otherwise commands would mix
        ' a connection with a transaction from another connection.
        If transaction Is Nothing OrElse Not Object.ReferenceEquals(transaction.Connection, connection) Then
            Throw New ArgumentException("ITEM_SHEET_SCOPE_TRANSACTION_REQUIRED")
        End If

        ' With XACT_ABORT on, any runtime error in the later statements dooms the whole
        ' transaction, so a half-rebuilt pair of views cannot be committed.
        Execute(connection, transaction, "SET XACT_ABORT ON;")
        ' The lock is owned by the transaction and released at commit or rollback. A concurrent
        ' migrator waits up to 60000 ms, and a negative return from sp_getapplock means the lock
        ' was not granted.
        If Scalar(connection, transaction, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'TelvaBex:InventoryItemSheetScopeV7',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=60000; SELECT @r;") < 0 Then _
            Throw New InvalidOperationException("ITEM_MASTER_SHEET_SCOPE_APPLOCK_FAILED")
        ' The requirement is checked again after the lock is held. A caller that waited behind
        ' another migrator then sees that migrator's marker and views and returns Skipped.
        If Not IsMigrationRequired(connection, transaction) Then Return New VelratoItemMasterMigrationResult() With {.Status = SilaItemMasterMigrationStatus.Skipped}

        Dim failure As String = ReadinessFailure(connection, transaction)
        ' An outdated sheet view layout is what the rebuild replaces, so it does not block it.
        If failure <> "" AndAlso Not failure.StartsWith("ITEM_SCHEMA_VIEW_CONTRACT_INVALID: ", StringComparison.Ordinal) Then Throw New InvalidOperationException(failure)
        ' Both views are always rewritten together, even if only one of them drifted.
        ReplaceView(connection, transaction, SheetDefinitionsViewName, SheetDefinitionsViewBody)
        ReplaceView(connection, transaction, SheetScopeViewName, SheetScopeViewBody)
        ' The marker is inserted only when absent. When a run was triggered only by view drift,
        ' the existing marker row is kept and not duplicated. The count columns are written as
        ' zero and BackupPath as NULL.
        If Not HasMarker(connection, transaction, MigrationKey) Then
            Using command As New SqlCommand("INSERT dbo.TblSchemaMigration(MigrationKey,ApplicationVersion,AppliedAt,AppliedUser,BackupPath,ItemCount,GroupCount,ClassificationCount) VALUES(@Key,@Version,SYSDATETIME(),@User,NULL,0,0,0)", connection, transaction)
                command.Parameters.Add("@Key", SqlDbType.NVarChar, 100).Value = MigrationKey
                command.Parameters.Add("@Version", SqlDbType.NVarChar, 100).Value = applicationVersion
                command.Parameters.Add("@User", SqlDbType.BigInt).Value = appliedUser
                command.ExecuteNonQuery()
            End Using
        End If

        ' The second readiness pass runs after the views exist, so it now checks their full column
        ' contract. A contract failure here is no longer tolerated and aborts the migration.
        failure = ReadinessFailure(connection, transaction)
        If failure <> "" Then Throw New InvalidOperationException(failure)
        If Not IsView(connection, transaction, SheetDefinitionsViewName) OrElse Not IsView(connection, transaction, SheetScopeViewName) Then Throw New InvalidOperationException("ITEM_SCHEMA_VIEW_MISSING: ViewItemEffectiveSheetScope")
        ' A rebuilt view that still depends on TblItemFilterGroupAndSheet fails the run, because
        ' IsMigrationRequired would otherwise report the same database as needing migration again.
        If ReferencesGroupScopeTable(connection, transaction, SheetDefinitionsViewName) OrElse ReferencesGroupScopeTable(connection, transaction, SheetScopeViewName) Then Throw New InvalidOperationException("ITEM_SCHEMA_VIEW_CONTRACT_INVALID: ViewItemEffectiveSheetScope")
        If Not HasMarker(connection, transaction, MigrationKey) Then Throw New InvalidOperationException("ITEM_MASTER_SHEET_SCOPE_MARKER_MISSING")
        Return New VelratoItemMasterMigrationResult() With {.Status = SilaItemMasterMigrationStatus.Migrated}
    End Function

    ''' <summary>
    ''' CREATE VIEW must be alone in its batch, so the statement is run through dynamic EXEC inside
    ''' the current batch. CREATE OR ALTER works whether or not the view already exists.
    ''' </summary>
    Private Shared Sub ReplaceView(connection As SqlConnection,
                                   transaction As SqlTransaction,
                                   name As String,
                                   body As String)
        Dim definition As String = "CREATE OR ALTER VIEW dbo.[" & name & "] AS " & body
        ' Single quotes are doubled so the body's own literals survive inside the N'...' string.
        ' For example, N' / ' becomes N'' / '' inside the literal.
        Dim literal As String = "N'" & definition.Replace("'", "''") & "'"
        Execute(connection, transaction, "EXEC(" & literal & ");")
    End Sub

    ''' <summary>
    ''' Returns "" when no object of that name exists, or when the view matches the contract. A
    ''' same-named object that is not a view fails immediately.
    ''' </summary>
    Private Shared Function ViewContractFailure(connection As SqlConnection,
                                                transaction As SqlTransaction,
                                                view As String,
                                                expectedColumns As String()) As String
        If Not HasObject(connection, transaction, view) Then Return ""
        If Not IsView(connection, transaction, view) Then Return "ITEM_SCHEMA_VIEW_CONTRACT_INVALID: " & view
        Dim columnFingerprint As String = "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Name)"
        ' The column count must equal the expected count exactly. For example, a scope view with a
        ' third column fails here even if SheetID and ItemID are correct.
        If Scalar(connection, transaction, columnFingerprint, New SqlParameter("@Name", "dbo." & view)) <> expectedColumns.Length Then
            Return "ITEM_SCHEMA_VIEW_CONTRACT_INVALID: " & view
        End If
        ' Each expected name must sit at its ordinal position, index + 1. For example, ItemID must
        ' have column_id 2 in the scope view, so swapping the two columns fails. The column must
        ' also be non-computed and have one of the four listed type ids.
        For index As Integer = 0 To expectedColumns.Length - 1
            Dim expectedColumn As String = expectedColumns(index)
            Dim contractColumn As String = "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Name) AND name=@Column AND column_id=@ColumnID AND system_type_id IN(56,127,231,241) AND is_computed=0"
            If Scalar(connection, transaction, contractColumn,
                      New SqlParameter("@Name", "dbo." & view),
                      New SqlParameter("@Column", expectedColumn),
                      New SqlParameter("@ColumnID", CObj(index + 1))) <> 1 Then
                Return "ITEM_SCHEMA_VIEW_CONTRACT_INVALID: " & view
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Checks a smaller set than ReadinessFailure. It looks only at table presence, the key columns
    ''' and the two base views, not at their columns. A database with partial infrastructure is
    ''' therefore judged by IsMigrationRequired, and MigrateWithinTransaction then fails on the
    ''' detailed readiness message.
    ''' </summary>
    Private Shared Function CategoryScopeInfrastructureMissing(connection As SqlConnection,
                                                               transaction As SqlTransaction) As Boolean
        For Each table As String In {"TblItem", "TblItemCategory", "TblItemCategoryAndSheet", "TblSchemaMigration"}
            If Not HasTable(connection, transaction, table) Then Return True
        Next
        If Not HasColumn(connection, transaction, "TblItem", "ItemID") OrElse
           Not HasColumn(connection, transaction, "TblItemCategory", "CategoryID") Then Return True
        For Each column As String In {"SheetID", "ItemCategoryID"}
            If Not HasColumn(connection, transaction, "TblItemCategoryAndSheet", column) Then Return True
        Next
        If Not HasColumn(connection, transaction, "TblSchemaMigration", "MigrationKey") Then Return True
        If Not IsView(connection, transaction, "ViewItemCategoryPath") OrElse
           Not IsView(connection, transaction, "ViewItemCategoryClosure") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' A count above zero means the view body names the group-scope table. This marks a view as an
    ''' older layout that must be rebuilt.
    ''' </summary>
    Private Shared Function ReferencesGroupScopeTable(connection As SqlConnection,
                                                      transaction As SqlTransaction,
                                                      view As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.sql_expression_dependencies d WHERE d.referencing_id=OBJECT_ID(@Name) AND d.referenced_entity_name=N'TblItemFilterGroupAndSheet'",
                      New SqlParameter("@Name", "dbo." & view)) > 0
    End Function

    ''' <summary>
    ''' The dependency is looked up by the name stored in the catalog for the view's referenced
    ''' entities. Schema is not compared.
    ''' </summary>
    Private Shared Function ViewReferences(connection As SqlConnection,
                                           transaction As SqlTransaction,
                                           view As String,
                                           referencedEntity As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.sql_expression_dependencies d WHERE d.referencing_id=OBJECT_ID(@Name) AND d.referenced_entity_name=@Referenced",
                      New SqlParameter("@Name", "dbo." & view),
                      New SqlParameter("@Referenced", referencedEntity)) > 0
    End Function

    ''' <summary>
    ''' Counts an object of any type, so it distinguishes an absent name from a name used by a table
    ''' or another object.
    ''' </summary>
    Private Shared Function HasObject(connection As SqlConnection,
                                      transaction As SqlTransaction,
                                      name As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.objects WHERE object_id=OBJECT_ID(@Name)",
                      New SqlParameter("@Name", "dbo." & name)) = 1
    End Function

    ''' <summary>
    ''' Names are resolved in the dbo schema by prefixing "dbo." before OBJECT_ID. The same applies
    ''' to the other catalog probes.
    ''' </summary>
    Private Shared Function IsView(connection As SqlConnection,
                                   transaction As SqlTransaction,
                                   name As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.views WHERE object_id=OBJECT_ID(@Name)",
                      New SqlParameter("@Name", "dbo." & name)) = 1
    End Function

    Private Shared Function HasViewColumn(connection As SqlConnection,
                                          transaction As SqlTransaction,
                                          view As String,
                                          column As String) As Boolean
        Return Scalar(connection, transaction,
                      "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Name) AND name=@Column",
                      New SqlParameter("@Name", "dbo." & view),
                      New SqlParameter("@Column", column)) = 1
    End Function

    ''' <summary>
    ''' The table check runs first, so the marker query never runs against a missing
    ''' TblSchemaMigration. If the table is absent, the marker counts as absent.
    ''' </summary>
    Private Shared Function HasMarker(connection As SqlConnection,
                                      transaction As SqlTransaction,
                                      key As String) As Boolean
        If Not HasTable(connection, transaction, "TblSchemaMigration") Then Return False
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblSchemaMigration WHERE MigrationKey=@Key",
                      New SqlParameter("@Key", key)) > 0
    End Function

    Private Shared Function HasTable(connection As SqlConnection,
                                     transaction As SqlTransaction,
                                     name As String) As Boolean
        Return Scalar(connection, transaction, "SELECT COUNT(*) FROM sys.tables WHERE object_id=OBJECT_ID(@Name)",
                      New SqlParameter("@Name", "dbo." & name)) = 1
    End Function

    Private Shared Function HasColumn(connection As SqlConnection,
                                      transaction As SqlTransaction,
                                      table As String,
                                      column As String) As Boolean
        Return Scalar(connection, transaction,
                      "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Table) AND name=@Column",
                      New SqlParameter("@Table", "dbo." & table),
                      New SqlParameter("@Column", column)) = 1
    End Function

    ''' <summary>
    ''' Commands use a 120-second timeout and run on the shared connection and transaction, so they
    ''' see and take part in the migration's uncommitted work.
    ''' </summary>
    Private Shared Sub Execute(connection As SqlConnection,
                               transaction As SqlTransaction,
                               sql As String,
                               ParamArray parameters As SqlParameter())
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            command.Parameters.AddRange(parameters)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Every query through here returns one numeric row. Convert.ToInt64 turns a null result into 0
    ''' and throws on DBNull or on a non-numeric value.
    ''' </summary>
    Private Shared Function Scalar(connection As SqlConnection,
                                   transaction As SqlTransaction,
                                   sql As String,
                                   ParamArray parameters As SqlParameter()) As Long
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            command.Parameters.AddRange(parameters)
            Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function
End Class
