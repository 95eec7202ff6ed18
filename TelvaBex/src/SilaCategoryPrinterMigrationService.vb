' Adds the Talabya and Bar printer columns to items and categories, and builds
' ViewItemEffectivePrinter, which gives every item its resolved printers. An item's own value is
' used first; otherwise the nearest category ancestor's value is taken through
' ViewItemCategoryClosure. IsMigrationRequired inspects the catalog: marker, columns, the view's
' column layout, its dependencies and its definition text. ReadinessFailure names the first
' missing prerequisite as an error code. MigrateWithinTransaction takes an exclusive lock,
' rechecks, adds columns, replaces the view, writes the marker, and then re-verifies everything.
' All SQL runs in the caller's transaction.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaCategoryPrinterMigrationService

    Public Const MigrationKey As String = "InventoryItemCategoryPrinterV9"
    ''' <summary>
    ''' Both sentinels are compared after trimming. The DisabledPrinterSentinel value counts like a
    ''' blank and falls through to the category. The NoPrintPrinterSentinel value on an item forces
    ''' an empty printer.
    ''' </summary>
    Public Const DisabledPrinterSentinel As String = "بدون"
    Public Const NoPrintPrinterSentinel As String = "لا تطبع"
    Public Const EffectivePrinterViewName As String = "ViewItemEffectivePrinter"

    ''' <summary>
    ''' Each printer column follows the same three branches. If the item value equals the no-print
    ''' sentinel, the result is empty. Otherwise, a non-blank value that is not the disabled
    ''' sentinel is returned untrimmed. Failing both, the result comes from TOP(1) over the
    ''' ancestors, ordered by the lowest Depth, skipping blank and disabled-sentinel values. For
    ''' example, an item with a NULL Bar printer whose ancestors are Depth 0 = disabled sentinel and
    ''' Depth 1 = N'P2' gets BarPrinter P2. With no qualifying ancestor, ISNULL yields an empty
    ''' string.
    ''' </summary>
    Public Const EffectivePrinterViewBody As String =
        "SELECT i.ItemID,CASE WHEN LTRIM(RTRIM(ISNULL(i.ItemTalabyaPrinter,N'')))=N'لا تطبع' THEN N'' WHEN LTRIM(RTRIM(ISNULL(i.ItemTalabyaPrinter,N''))) NOT IN(N'',N'بدون') THEN i.ItemTalabyaPrinter ELSE ISNULL(t.CategoryTalabyaPrinter,N'') END AS TalabyaPrinter,CASE WHEN LTRIM(RTRIM(ISNULL(i.ItemBarPrinter,N'')))=N'لا تطبع' THEN N'' WHEN LTRIM(RTRIM(ISNULL(i.ItemBarPrinter,N''))) NOT IN(N'',N'بدون') THEN i.ItemBarPrinter ELSE ISNULL(b.CategoryBarPrinter,N'') END AS BarPrinter FROM dbo.TblItem i OUTER APPLY (SELECT TOP(1) cat.CategoryTalabyaPrinter FROM dbo.ViewItemCategoryClosure cc JOIN dbo.TblItemCategory cat ON cat.CategoryID=cc.AncestorCategoryID WHERE cc.DescendantCategoryID=i.ItemCategoryID AND LTRIM(RTRIM(ISNULL(cat.CategoryTalabyaPrinter,N''))) NOT IN(N'',N'بدون') ORDER BY cc.Depth) t OUTER APPLY (SELECT TOP(1) cat.CategoryBarPrinter FROM dbo.ViewItemCategoryClosure cc JOIN dbo.TblItemCategory cat ON cat.CategoryID=cc.AncestorCategoryID WHERE cc.DescendantCategoryID=i.ItemCategoryID AND LTRIM(RTRIM(ISNULL(cat.CategoryBarPrinter,N''))) NOT IN(N'',N'بدون') ORDER BY cc.Depth) b"

    ''' <summary>
    ''' Rows are (table, column) pairs. Both EnsurePrinterColumns and MissingPrinterColumn walk them
    ''' in this order.
    ''' </summary>
    Private Shared ReadOnly PrinterColumns As String(,) = {
        {"TblItemCategory", "CategoryTalabyaPrinter"},
        {"TblItemCategory", "CategoryBarPrinter"},
        {"TblItem", "ItemTalabyaPrinter"},
        {"TblItem", "ItemBarPrinter"}
    }

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True at the first sign the view or columns are not in the expected final form. This
    ''' includes dependencies and definition text, not just existence.
    ''' </summary>
    Public Shared Function IsMigrationRequired(connection As SqlConnection,
                                               Optional transaction As SqlTransaction = Nothing) As Boolean
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        ' If a prerequisite table, column or the closure view is absent, the migration is reported
        ' as not applicable instead of required.
        If PrinterInfrastructureMissing(connection, transaction) Then Return False
        If Not HasMarker(connection, transaction, MigrationKey) Then Return True
        If MissingPrinterColumn(connection, transaction) <> "" Then Return True
        If Not IsView(connection, transaction, EffectivePrinterViewName) Then Return True
        If ViewContractFailure(connection,
                               transaction,
                               EffectivePrinterViewName,
                               New String() {"ItemID", "TalabyaPrinter", "BarPrinter"}) <> "" Then
            Return True
        End If
        ' Dependencies are matched by entity name only. The view must reference all three
        ' entities.
        For Each entity As String In {"TblItem", "TblItemCategory", "ViewItemCategoryClosure"}
            If Not ViewReferences(connection, transaction, EffectivePrinterViewName, entity) Then Return True
        Next
        If Not EffectivePrinterDefinitionMatches(connection, transaction) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns the first failing prerequisite as a code string, or an empty string when all pass.
    ''' MigrateWithinTransaction runs it both before and after the rebuild.
    ''' </summary>
    Public Shared Function ReadinessFailure(connection As SqlConnection,
                                            transaction As SqlTransaction) As String
        For Each table As String In {"TblItem", "TblItemCategory", "TblSchemaMigration"}
            If Not HasTable(connection, transaction, table) Then Return "ITEM_SCHEMA_TABLE_MISSING: " & table
        Next
        For Each column As String In {"ItemID", "ItemCategoryID"}
            If Not HasColumn(connection, transaction, "TblItem", column) Then Return "ITEM_SCHEMA_COLUMN_MISSING: TblItem." & column
        Next
        If Not HasColumn(connection, transaction, "TblItemCategory", "CategoryID") Then
            Return "ITEM_SCHEMA_COLUMN_MISSING: TblItemCategory.CategoryID"
        End If
        For Each column As String In {"MigrationKey", "ApplicationVersion", "AppliedAt", "AppliedUser",
                                      "BackupPath", "ItemCount", "GroupCount", "ClassificationCount"}
            If Not HasColumn(connection, transaction, "TblSchemaMigration", column) Then
                Return "ITEM_SCHEMA_COLUMN_MISSING: TblSchemaMigration." & column
            End If
        Next
        If Not IsView(connection, transaction, "ViewItemCategoryClosure") Then
            Return "ITEM_SCHEMA_VIEW_MISSING: ViewItemCategoryClosure"
        End If
        ' A closure view missing any of these three columns is reported with the same code as a
        ' missing view.
        For Each column As String In {"AncestorCategoryID", "DescendantCategoryID", "Depth"}
            If Not HasViewColumn(connection, transaction, "ViewItemCategoryClosure", column) Then
                Return "ITEM_SCHEMA_VIEW_MISSING: ViewItemCategoryClosure"
            End If
        Next
        ' ViewContractFailure returns an empty string when no object of that name exists. So a
        ' missing printer view is not a readiness failure, only a wrong layout or a non-view
        ' object of that name is.
        Dim failure = ViewContractFailure(connection,
                                          transaction,
                                          EffectivePrinterViewName,
                                          New String() {"ItemID", "TalabyaPrinter", "BarPrinter"})
        If failure <> "" Then Return failure
        Return ""
    End Function

    Public Shared Function MigrateWithinTransaction(connection As SqlConnection,
                                                    transaction As SqlTransaction,
                                                    applicationVersion As String,
                                                    appliedUser As Long) As VelratoItemMasterMigrationResult
        If transaction Is Nothing OrElse Not Object.ReferenceEquals(transaction.Connection, connection) Then
            Throw New ArgumentException("ITEM_CATEGORY_PRINTER_TRANSACTION_REQUIRED")
        End If
        ' Same guard as the code-series migration: XACT_ABORT, then a transaction-owned exclusive
        ' lock under this migration's own resource name. A negative lock result means it was not
        ' granted.
        Execute(connection, transaction, "SET XACT_ABORT ON;")
        If Scalar(connection,
                  transaction,
                  "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'TelvaBex:InventoryItemCategoryPrinterV9',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=60000; SELECT @r;") < 0 Then
            Throw New InvalidOperationException("ITEM_MASTER_CATEGORY_PRINTER_APPLOCK_FAILED")
        End If
        ' Rechecked under the lock. If another migrator committed first, this one returns Skipped.
        If Not IsMigrationRequired(connection, transaction) Then
            Return New VelratoItemMasterMigrationResult() With {.Status = SilaItemMasterMigrationStatus.Skipped}
        End If
        Dim readiness = ReadinessFailure(connection, transaction)
        ' An outdated printer view layout is what the rebuild replaces, so it does not block it.
        If readiness <> "" AndAlso Not readiness.StartsWith("ITEM_SCHEMA_VIEW_CONTRACT_INVALID: ", StringComparison.Ordinal) Then Throw New InvalidOperationException(readiness)
        ' Columns are added before the view is replaced, because the view body reads all four
        ' printer columns.
        EnsurePrinterColumns(connection, transaction)
        ReplaceView(connection, transaction, EffectivePrinterViewName, EffectivePrinterViewBody)
        ' The marker is inserted only when absent. applicationVersion is bound as given.
        If Not HasMarker(connection, transaction, MigrationKey) Then
            Using marker As New SqlCommand(
                "INSERT dbo.TblSchemaMigration(MigrationKey,ApplicationVersion,AppliedAt,AppliedUser,BackupPath,ItemCount,GroupCount,ClassificationCount) VALUES(@Key,@Version,SYSDATETIME(),@User,NULL,0,0,0)",
                connection,
                transaction)
                marker.Parameters.Add("@Key", SqlDbType.NVarChar, 100).Value = MigrationKey
                marker.Parameters.Add("@Version", SqlDbType.NVarChar, 100).Value = applicationVersion
                marker.Parameters.Add("@User", SqlDbType.BigInt).Value = appliedUser
                marker.ExecuteNonQuery()
            End Using
        End If
        ' Now that the view is rebuilt, any readiness failure fails the migration, including a
        ' contract mismatch that was tolerated beforehand.
        Dim postFailure = ReadinessFailure(connection, transaction)
        If postFailure <> "" Then Throw New InvalidOperationException(postFailure)
        Dim missingColumn = MissingPrinterColumn(connection, transaction)
        If missingColumn <> "" Then
            Throw New InvalidOperationException("ITEM_SCHEMA_COLUMN_MISSING: " & missingColumn)
        End If
        If Not IsView(connection, transaction, EffectivePrinterViewName) Then
            Throw New InvalidOperationException("ITEM_SCHEMA_VIEW_MISSING: ViewItemEffectivePrinter")
        End If
        If Not EffectivePrinterDefinitionMatches(connection, transaction) Then
            Throw New InvalidOperationException("ITEM_SCHEMA_VIEW_CONTRACT_INVALID: ViewItemEffectivePrinter")
        End If
        If Not HasMarker(connection, transaction, MigrationKey) Then
            Throw New InvalidOperationException("ITEM_MASTER_CATEGORY_PRINTER_MARKER_MISSING")
        End If
        Return New VelratoItemMasterMigrationResult() With {.Status = SilaItemMasterMigrationStatus.Migrated}
    End Function

    ''' <summary>
    ''' Adds each missing pair as nullable nvarchar(max). Existing columns are left as they are,
    ''' whatever their type.
    ''' </summary>
    Friend Shared Sub EnsurePrinterColumns(connection As SqlConnection,
                                           transaction As SqlTransaction)
        For index As Integer = 0 To PrinterColumns.GetLength(0) - 1
            Dim table = PrinterColumns(index, 0)
            Dim column = PrinterColumns(index, 1)
            If Not HasColumn(connection, transaction, table, column) Then
                Execute(connection,
                        transaction,
                        "ALTER TABLE dbo.[" & table & "] ADD [" & column & "] nvarchar(max) NULL")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns "Table.Column" for the first missing pair in PrinterColumns order, or an empty
    ''' string when all exist.
    ''' </summary>
    Private Shared Function MissingPrinterColumn(connection As SqlConnection,
                                                 transaction As SqlTransaction) As String
        For index As Integer = 0 To PrinterColumns.GetLength(0) - 1
            If Not HasColumn(connection,
                             transaction,
                             PrinterColumns(index, 0),
                             PrinterColumns(index, 1)) Then
                Return PrinterColumns(index, 0) & "." & PrinterColumns(index, 1)
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' CREATE OR ALTER replaces an existing view in place or creates a new one. The whole statement
    ''' is passed to EXEC as a Unicode literal.
    ''' </summary>
    Private Shared Sub ReplaceView(connection As SqlConnection,
                                   transaction As SqlTransaction,
                                   name As String,
                                   body As String)
        Dim definition = "CREATE OR ALTER VIEW dbo.[" & name & "] AS " & body
        ' Single quotes are doubled so the body's own literals survive. For example, N'' inside
        ' the body becomes N'''' inside the outer literal.
        Dim sqlLiteral = "N'" & definition.Replace("'", "''") & "'"
        Execute(connection, transaction, "EXEC(" & sqlLiteral & ");")
    End Sub

    ''' <summary>
    ''' Compares the view's columns with expectedColumns by count, position, name, type id and
    ''' non-computed status. Any mismatch returns the CONTRACT_INVALID code.
    ''' </summary>
    Private Shared Function ViewContractFailure(connection As SqlConnection,
                                                transaction As SqlTransaction,
                                                view As String,
                                                expectedColumns As String()) As String
        ' An absent object passes, leaving creation to the migration.
        If Not HasObject(connection, transaction, view) Then Return ""
        If Not IsView(connection, transaction, view) Then Return "ITEM_SCHEMA_VIEW_CONTRACT_INVALID: " & view
        Dim actualCount = Scalar(connection,
                                 transaction,
                                 "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Name)",
                                 New SqlParameter("@Name", "dbo." & view))
        ' Extra or missing columns fail before any per-column check.
        If actualCount <> expectedColumns.Length Then
            Return "ITEM_SCHEMA_VIEW_CONTRACT_INVALID: " & view
        End If
        For index As Integer = 0 To expectedColumns.Length - 1
            Dim column = expectedColumns(index)
            ' Position is enforced through column_id = index + 1. For example, TalabyaPrinter at
            ' index 1 must be column 2, and its type id must fall in the listed set.
            If Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Name) AND name=@Column AND column_id=@ColumnID AND system_type_id IN(56,127,231,241) AND is_computed=0",
                      New SqlParameter("@Name", "dbo." & view),
                      New SqlParameter("@Column", column),
                      New SqlParameter("@ColumnID", index + 1)) <> 1 Then
                Return "ITEM_SCHEMA_VIEW_CONTRACT_INVALID: " & view
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Applicability test for IsMigrationRequired. Unlike ReadinessFailure, it checks only
    ''' MigrationKey in TblSchemaMigration, and only whether the closure view exists.
    ''' </summary>
    Private Shared Function PrinterInfrastructureMissing(connection As SqlConnection,
                                                         transaction As SqlTransaction) As Boolean
        For Each table As String In {"TblItem", "TblItemCategory", "TblSchemaMigration"}
            If Not HasTable(connection, transaction, table) Then Return True
        Next
        If Not HasColumn(connection, transaction, "TblItem", "ItemID") Then Return True
        If Not HasColumn(connection, transaction, "TblItem", "ItemCategoryID") Then Return True
        If Not HasColumn(connection, transaction, "TblItemCategory", "CategoryID") Then Return True
        If Not HasColumn(connection, transaction, "TblSchemaMigration", "MigrationKey") Then Return True
        If Not IsView(connection, transaction, "ViewItemCategoryClosure") Then Return True
        Return False
    End Function

    ''' <summary>
    ''' A textual check on the stored definition. It needs both category printer column names
    ''' (case-insensitive), the quoted no-print literal (ordinal match), and at least two ORDER BY
    ''' cc.Depth clauses, one for each OUTER APPLY.
    ''' </summary>
    Private Shared Function EffectivePrinterDefinitionMatches(connection As SqlConnection,
                                                              transaction As SqlTransaction) As Boolean
        Dim definition = DefinitionText(connection, transaction, EffectivePrinterViewName)
        ' A missing view, or a NULL definition, gives a blank string here and counts as a
        ' mismatch.
        If String.IsNullOrWhiteSpace(definition) Then Return False
        If Not Regex.IsMatch(definition, "CategoryTalabyaPrinter", RegexOptions.IgnoreCase) Then Return False
        If Not Regex.IsMatch(definition, "CategoryBarPrinter", RegexOptions.IgnoreCase) Then Return False
        If Not definition.Contains("N'لا تطبع'") Then Return False
        Return Regex.Matches(definition, "ORDER\s+BY\s+cc\.Depth", RegexOptions.IgnoreCase).Count >= 2
    End Function

    Private Shared Function DefinitionText(connection As SqlConnection,
                                           transaction As SqlTransaction,
                                           view As String) As String
        Dim definition As String
        Using command As New SqlCommand(
            "SELECT definition FROM sys.sql_modules WHERE object_id=OBJECT_ID(@Name)",
            connection,
            transaction)
            command.CommandTimeout = 120
            command.Parameters.Add(New SqlParameter("@Name", SqlDbType.NVarChar, 200) With {
                .Value = "dbo." & view
            })
            ' Convert.ToString turns a missing row (Nothing) or a NULL definition (DBNull) into an
            ' empty string instead of throwing.
            definition = Convert.ToString(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
        Return definition
    End Function

    Private Shared Function ViewReferences(connection As SqlConnection,
                                           transaction As SqlTransaction,
                                           view As String,
                                           referencedEntity As String) As Boolean
        ' Entity names are compared without schema, so a same-named object in any schema satisfies
        ' the check.
        Return Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM sys.sql_expression_dependencies d WHERE d.referencing_id=OBJECT_ID(@Name) AND d.referenced_entity_name=@Referenced",
                      New SqlParameter("@Name", "dbo." & view),
                      New SqlParameter("@Referenced", referencedEntity)) > 0
    End Function

    Private Shared Function HasObject(connection As SqlConnection,
                                      transaction As SqlTransaction,
                                      name As String) As Boolean
        ' Matches any object type in dbo. ViewContractFailure uses it to tell "absent" apart from
        ' "present but not a view".
        Return Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM sys.objects WHERE object_id=OBJECT_ID(@Name)",
                      New SqlParameter("@Name", "dbo." & name)) = 1
    End Function

    Private Shared Function IsView(connection As SqlConnection,
                                   transaction As SqlTransaction,
                                   name As String) As Boolean
        Return Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM sys.views WHERE object_id=OBJECT_ID(@Name)",
                      New SqlParameter("@Name", "dbo." & name)) = 1
    End Function

    Private Shared Function HasViewColumn(connection As SqlConnection,
                                          transaction As SqlTransaction,
                                          view As String,
                                          column As String) As Boolean
        ' Same query shape as HasColumn, applied to a view's columns.
        Return Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Name) AND name=@Column",
                      New SqlParameter("@Name", "dbo." & view),
                      New SqlParameter("@Column", column)) = 1
    End Function

    Private Shared Function HasMarker(connection As SqlConnection,
                                      transaction As SqlTransaction,
                                      key As String) As Boolean
        ' Without the migration table there can be no marker, so the count query is skipped.
        If Not HasTable(connection, transaction, "TblSchemaMigration") Then Return False
        Return Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM dbo.TblSchemaMigration WHERE MigrationKey=@Key",
                      New SqlParameter("@Key", key)) > 0
    End Function

    Private Shared Function HasTable(connection As SqlConnection,
                                     transaction As SqlTransaction,
                                     name As String) As Boolean
        Return Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM sys.tables WHERE object_id=OBJECT_ID(@Name)",
                      New SqlParameter("@Name", "dbo." & name)) = 1
    End Function

    Private Shared Function HasColumn(connection As SqlConnection,
                                      transaction As SqlTransaction,
                                      table As String,
                                      column As String) As Boolean
        Return Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Table) AND name=@Column",
                      New SqlParameter("@Table", "dbo." & table),
                      New SqlParameter("@Column", column)) = 1
    End Function

    Private Shared Sub Execute(connection As SqlConnection,
                               transaction As SqlTransaction,
                               sql As String,
                               ParamArray parameters As SqlParameter())
        ' Runs a statement on the caller's connection and transaction with a 120-second timeout,
        ' adding any parameters supplied.
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            command.Parameters.AddRange(parameters)
            command.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function Scalar(connection As SqlConnection,
                                   transaction As SqlTransaction,
                                   sql As String,
                                   ParamArray parameters As SqlParameter()) As Long
        ' Returns the single value of a COUNT(*) or lock query as a Long, using the same
        ' transaction and timeout as Execute.
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            command.Parameters.AddRange(parameters)
            Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

End Class
