' Adds a nullable series reference column to TblItemCategory, links it to TblItemCodeSeries with a
' foreign key, and records a completion marker in TblSchemaMigration, all inside the caller's
' transaction. IsMigrationRequired decides whether any of the three parts is still absent.
' MigrateWithinTransaction repeats that check under an exclusive application lock, applies only
' the missing parts, and re-verifies all three before reporting success. Every query goes through
' the shared Execute and Scalar helpers, so each runs on the caller's connection and transaction
' with the same timeout.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.Data
Imports System.Data.SqlClient

Public NotInheritable Class SilaCategoryCodeSeriesMigrationService

    ''' <summary>
    ''' Stored in TblSchemaMigration.MigrationKey. The marker is only one of three conditions, so a
    ''' marker row by itself does not make the migration count as done.
    ''' </summary>
    Public Const MigrationKey As String = "InventoryItemCategoryCodeSeriesV10"
    Public Const SeriesColumn As String = "ItemCodeSeriesID"
    ''' <summary>
    ''' The foreign key must exist under exactly this name and shape. A constraint with this name
    ''' but any other shape stops the migration.
    ''' </summary>
    Public Const SeriesForeignKey As String = "FK_TblItemCategory_CodeSeries"

    ''' <summary>
    ''' Only shared members are exposed, and the private constructor prevents instances.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Checks in a fixed order: infrastructure, then marker, then column, then foreign key. It
    ''' returns True as soon as one of the last three is absent. The transaction is optional for
    ''' read-only checks outside a migration.
    ''' </summary>
    Public Shared Function IsMigrationRequired(connection As SqlConnection,
                                               Optional transaction As SqlTransaction = Nothing) As Boolean
        If connection Is Nothing Then Throw New ArgumentNullException(NameOf(connection))
        ' If a base table or key column is absent, there is nothing to migrate against, so this
        ' reports "not required" rather than failing.
        If InfrastructureMissing(connection, transaction) Then Return False
        If Not HasMarker(connection, transaction) Then Return True
        If Not HasColumn(connection, transaction, "TblItemCategory", SeriesColumn) Then Return True
        If Not HasSeriesForeignKey(connection, transaction) Then Return True
        Return False
    End Function

    Public Shared Function MigrateWithinTransaction(connection As SqlConnection,
                                                    transaction As SqlTransaction,
                                                    applicationVersion As String,
                                                    appliedUser As Long) As VelratoItemMasterMigrationResult
        ' Every command is bound to this transaction, so a transaction from another connection, or
        ' no transaction at all, is rejected before anything runs.
        If transaction Is Nothing OrElse Not Object.ReferenceEquals(transaction.Connection, connection) Then
            Throw New ArgumentException("ITEM_CATEGORY_CODE_SERIES_TRANSACTION_REQUIRED")
        End If
        ' With XACT_ABORT on, any runtime error in a later statement rolls back the whole
        ' transaction, not just that statement. The setting stays on the session afterwards.
        Execute(connection, transaction, "SET XACT_ABORT ON;")
        ' sp_getapplock returns a negative value on timeout, deadlock or error, and 0 or 1 when
        ' granted. Because the lock is owned by the transaction, it is released only at commit or
        ' rollback, which serialises concurrent migrators.
        If Scalar(connection,
                  transaction,
                  "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=N'TelvaBex:InventoryItemCategoryCodeSeriesV10',@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=60000; SELECT @r;") < 0 Then
            Throw New InvalidOperationException("ITEM_MASTER_CATEGORY_CODE_SERIES_APPLOCK_FAILED")
        End If
        ' This repeats the check now that the lock is held. A migrator that committed while this
        ' one waited leaves nothing to do, so this one returns Skipped.
        If Not IsMigrationRequired(connection, transaction) Then
            Return New VelratoItemMasterMigrationResult() With {.Status = SilaItemMasterMigrationStatus.Skipped}
        End If
        If Not HasColumn(connection, transaction, "TblItemCodeSeries", "SeriesID") Then
            Throw New InvalidOperationException("ITEM_SCHEMA_COLUMN_MISSING: TblItemCodeSeries.SeriesID")
        End If
        If Not HasColumn(connection, transaction, "TblItemCategory", SeriesColumn) Then
            ' The column is nullable, so existing category rows stay valid without a default.
            Execute(connection, transaction, "ALTER TABLE dbo.TblItemCategory ADD [ItemCodeSeriesID] bigint NULL")
        End If
        If Not HasSeriesForeignKey(connection, transaction) Then
            ' The exact-shape check failed, yet some foreign key already uses the name. The code
            ' throws instead of dropping it, because that constraint is not known to be ours.
            If Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM sys.foreign_keys WHERE name=@Name",
                      New SqlParameter("@Name", SeriesForeignKey)) > 0 Then
                Throw New InvalidOperationException("ITEM_SCHEMA_CONSTRAINT_CONTRACT_INVALID: FK_TblItemCategory_CodeSeries")
            End If
            ' WITH CHECK validates existing rows, so dangling references are cleared first. For
            ' example, a category holding series 42 when no TblItemCodeSeries row has SeriesID 42
            ' becomes NULL, while rows pointing at real series are kept.
            Execute(connection,
                    transaction,
                    "EXEC(N'UPDATE c SET c.[ItemCodeSeriesID]=NULL FROM dbo.TblItemCategory c WHERE c.[ItemCodeSeriesID] IS NOT NULL AND NOT EXISTS(SELECT 1 FROM dbo.TblItemCodeSeries s WHERE s.SeriesID=c.[ItemCodeSeriesID])');")
            Execute(connection,
                    transaction,
                    "EXEC(N'ALTER TABLE dbo.TblItemCategory WITH CHECK ADD CONSTRAINT [FK_TblItemCategory_CodeSeries] FOREIGN KEY([ItemCodeSeriesID]) REFERENCES dbo.TblItemCodeSeries(SeriesID)');")
        End If
        ' The marker is inserted only if absent, so a rerun after a partial migration does not add
        ' a duplicate key row.
        If Not HasMarker(connection, transaction) Then
            Using marker As New SqlCommand(
                "INSERT dbo.TblSchemaMigration(MigrationKey,ApplicationVersion,AppliedAt,AppliedUser,BackupPath,ItemCount,GroupCount,ClassificationCount) VALUES(@Key,@Version,SYSDATETIME(),@User,NULL,0,0,0)",
                connection,
                transaction)
                marker.Parameters.Add("@Key", SqlDbType.NVarChar, 100).Value = MigrationKey
                ' Nothing becomes an empty string. BackupPath is NULL and the three counts are
                ' zero, because this migration copies no data.
                marker.Parameters.Add("@Version", SqlDbType.NVarChar, 100).Value = If(applicationVersion, "")
                marker.Parameters.Add("@User", SqlDbType.BigInt).Value = appliedUser
                marker.ExecuteNonQuery()
            End Using
        End If
        ' All three conditions are re-read after the changes. If any is still missing, the method
        ' throws instead of reporting Migrated.
        If Not HasColumn(connection, transaction, "TblItemCategory", SeriesColumn) Then
            Throw New InvalidOperationException("ITEM_SCHEMA_COLUMN_MISSING: TblItemCategory.ItemCodeSeriesID")
        End If
        If Not HasSeriesForeignKey(connection, transaction) Then
            Throw New InvalidOperationException("ITEM_SCHEMA_CONSTRAINT_MISSING: FK_TblItemCategory_CodeSeries")
        End If
        If Not HasMarker(connection, transaction) Then
            Throw New InvalidOperationException("ITEM_MASTER_CATEGORY_CODE_SERIES_MARKER_MISSING")
        End If
        Return New VelratoItemMasterMigrationResult() With {.Status = SilaItemMasterMigrationStatus.Migrated}
    End Function

    ''' <summary>
    ''' True when any of the three tables, or the key columns the checks rely on, is missing. In
    ''' that case the migration is treated as not applicable.
    ''' </summary>
    Private Shared Function InfrastructureMissing(connection As SqlConnection,
                                                  transaction As SqlTransaction) As Boolean
        For Each table As String In {"TblItemCategory", "TblItemCodeSeries", "TblSchemaMigration"}
            If Not HasTable(connection, transaction, table) Then Return True
        Next
        If Not HasColumn(connection, transaction, "TblItemCategory", "CategoryID") Then Return True
        If Not HasColumn(connection, transaction, "TblSchemaMigration", "MigrationKey") Then Return True
        Return False
    End Function

    Private Shared Function HasSeriesForeignKey(connection As SqlConnection,
                                                transaction As SqlTransaction) As Boolean
        ' The join yields one row per constraint column. A row counts only if the name, both
        ' tables, the parent column and the referenced SeriesID column all match, and exactly one
        ' such row is required.
        Return Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM sys.foreign_keys fk JOIN sys.foreign_key_columns fc ON fc.constraint_object_id=fk.object_id WHERE fk.name=@Name AND fk.parent_object_id=OBJECT_ID(N'dbo.TblItemCategory') AND fk.referenced_object_id=OBJECT_ID(N'dbo.TblItemCodeSeries') AND COL_NAME(fc.parent_object_id,fc.parent_column_id)=@Column AND COL_NAME(fc.referenced_object_id,fc.referenced_column_id)=N'SeriesID'",
                      New SqlParameter("@Name", SeriesForeignKey),
                      New SqlParameter("@Column", SeriesColumn)) = 1
    End Function

    Private Shared Function HasMarker(connection As SqlConnection,
                                      transaction As SqlTransaction) As Boolean
        If Not HasTable(connection, transaction, "TblSchemaMigration") Then Return False
        Return Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM dbo.TblSchemaMigration WHERE MigrationKey=@Key",
                      New SqlParameter("@Key", MigrationKey)) > 0
    End Function

    Private Shared Function HasTable(connection As SqlConnection,
                                     transaction As SqlTransaction,
                                     name As String) As Boolean
        ' OBJECT_ID yields NULL for an unknown name, so the count is 0. Only a user table in dbo
        ' counts.
        Return Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM sys.tables WHERE object_id=OBJECT_ID(@Name)",
                      New SqlParameter("@Name", "dbo." & name)) = 1
    End Function

    Private Shared Function HasColumn(connection As SqlConnection,
                                      transaction As SqlTransaction,
                                      table As String,
                                      column As String) As Boolean
        ' Same dbo-qualified lookup as HasTable, matching a single column by name.
        Return Scalar(connection,
                      transaction,
                      "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(@Table) AND name=@Column",
                      New SqlParameter("@Table", "dbo." & table),
                      New SqlParameter("@Column", column)) = 1
    End Function

    Private Shared Sub Execute(connection As SqlConnection,
                               transaction As SqlTransaction,
                               sql As String)
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Every check here reads a single number, either a COUNT(*) or the lock result, and returns it
    ''' as a Long. Each command uses the caller's transaction and a 120-second timeout.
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
