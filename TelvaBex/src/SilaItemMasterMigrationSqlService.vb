' Runs the startup database migration as one serializable transaction that holds an exclusive
' application lock, and retries once when the server rolled the work back before commit.
' ExecuteTransaction calls ExecuteTransactionCore. That method moves a stage marker through
' request checks, capture of the permission baseline, the optional packaged schema script, several
' MigrateWithinTransaction services, readiness checks and the version stamp, and then commits. Any
' exception triggers a rollback, and TransactionFailure turns the stage, the rollback outcome and
' the SQL error signatures into a diagnostic plus a user message. Its RolledBackBeforeCommit flag
' tells ExecuteTransaction whether a retry is allowed. EnsureNewCompanyFinalSchema runs the same
' core for a new company database and maps the result to a startup result.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Public NotInheritable Class SilaItemMasterMigrationSqlService
    ''' <summary>
    ''' Every process running this migration contends for this one resource name, so two instances
    ''' cannot migrate the same database at the same time.
    ''' </summary>
    Private Const MigrationLockResource As String = "TelvaBex:InventoryItemTaxonomyV2"
    ''' <summary>
    ''' Used for the lock, version and count commands; the packaged schema script runs with no
    ''' timeout at all.
    ''' </summary>
    Friend Const MigrationCommandTimeoutSeconds As Integer = 300
    ''' <summary>
    ''' TransactionFailure picks this user message only when the rollback state is ServerAborted.
    ''' </summary>
    Friend Const ServerTimeoutRolledBackMessage As String = "تأخر رد الخادم أثناء تحديث قاعدة البيانات، ولم يتغير شيء. أعد المحاولة بعد لحظات."

    ''' <summary>
    ''' Only shared members exist, so the private constructor keeps the class from being
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Makes at most two calls to ExecuteTransactionCore. For example, a first attempt that times
    ''' out at stage Schema with a successful rollback waits 3 seconds and retries, and the retry's
    ''' result is returned whether or not it succeeds.
    ''' </summary>
    Public Shared Function ExecuteTransaction(
            request As SilaItemMasterMigrationStartupRequest,
            verifiedBackupPath As String) As SilaItemMasterTransactionResult
        Dim firstResult = ExecuteTransactionCore(request, verifiedBackupPath, SilaPermissionPriorOrigin.ExistingCompanyTransition)
        ' A failure that the server rolled back before commit is retried once: either after a
        ' server timeout, or after a full transaction log that the recovery guard could free.
        If firstResult.Succeeded OrElse Not firstResult.RolledBackBeforeCommit OrElse request Is Nothing Then Return firstResult

        ' The timeout check walks the inner-exception chain and comes before the log-full path, so
        ' a timed-out attempt never reaches the recovery guard.
        If IsServerTimeout(firstResult.FailureException) Then
            Trace.WriteLine("Startup migration timed out before commit and was rolled back by the server; retrying once.")
            Thread.Sleep(3000)
            Return ExecuteTransactionCore(request, verifiedBackupPath, SilaPermissionPriorOrigin.ExistingCompanyTransition)
        End If

        ' Log recovery needs the registry connection string; without one, the first failure is
        ' returned unchanged.
        If String.IsNullOrWhiteSpace(request.RecoveryRegistryConnectionString) Then Return firstResult
        ' TryCast yields Nothing unless the failure is a SqlException, and that value is what the
        ' guard classifies.
        Dim backupLogFull = TryCast(firstResult.FailureException, SqlException)
        If Not SilaDatabaseRecoveryGuard.IsLogBackupFull(backupLogFull) Then Return firstResult

        ' The first transaction is already rolled back and disposed. Release its connection
        ' pool entries while the guard requests a fresh BACKUP LOG, otherwise SQL Server
        ' correctly keeps a still-live active transaction in the log. When the guard reports
        ' a confirmed rollback and freed log space, retry exactly this packaged migration once.
        Using escapedFirstAttempt As New SqlConnection(request.ConnectionString)
            ' The connection is handed over without being opened here, and the Using block
            ' disposes it once the guard returns, whether or not the guard freed space.
            If Not SilaDatabaseRecoveryGuard.TryHealLogFull(
                    escapedFirstAttempt, backupLogFull, request.RecoveryRegistryConnectionString) Then
                Return firstResult
            End If
        End Using

        Trace.WriteLine("Startup migration log recovered after confirmed rollback; retrying once.")
        ' This is the last attempt; a second log-full failure is returned as it is.
        Return ExecuteTransactionCore(request, verifiedBackupPath, SilaPermissionPriorOrigin.ExistingCompanyTransition)
    End Function

    ''' <summary>
    ''' Every exception inside the Try is returned as a failure result instead of being thrown. The
    ''' stage variable names the last step entered, so the diagnostic shows where the work stopped.
    ''' </summary>
    Private Shared Function ExecuteTransactionCore(
            request As SilaItemMasterMigrationStartupRequest,
            verifiedBackupPath As String,
            permissionOrigin As SilaPermissionPriorOrigin) As SilaItemMasterTransactionResult
        If request Is Nothing Then Return Failure("تعذر بدء معاملة تحديث قاعدة البيانات.", "STARTUP_MIGRATION_REQUEST_REQUIRED")
        Dim connection As SqlConnection = Nothing
        Dim transaction As SqlTransaction = Nothing
        Dim stage As String = "Request"
        Try
            ' A request that fails validation reports stage Request with Rollback=NotStarted, so
            ' RolledBackBeforeCommit stays false and no retry follows.
            ValidateRequest(request)
            SilaPermissionPriorPolicy.RequireIntegratedNativeCallers()
            stage = "Connection"
            connection = New SqlConnection(request.ConnectionString)
            connection.Open()
            stage = "Transaction"
            ' XACT_ABORT is set on the connection before the transaction starts. A run-time error
            ' in any later statement then makes the server roll back the whole transaction. This
            ' is why a later client Rollback can itself fail and is handled as ServerAborted.
            Using xactAbortCommand As New SqlCommand("SET XACT_ABORT ON;", connection)
                xactAbortCommand.ExecuteNonQuery()
            End Using
            ' Serializable isolation holds range locks on everything read until commit, so the
            ' schema and rows the checks see cannot change under them.
            transaction = connection.BeginTransaction(IsolationLevel.Serializable)
            stage = "Lock"
            ' The lock is owned by the transaction, so it is held until commit or rollback and
            ' needs no explicit release.
            AcquireApplicationLock(connection, transaction, request.LockTimeoutMilliseconds)
            stage = "PermissionPriorCapture"
            Dim permissionPrior As SilaPermissionPriorCapture = Nothing
            ' There are three cases. With a stored protocol, the current grant rows are protected.
            ' Without one, an existing company is captured before the schema changes. A new
            ' company leaves permissionPrior as Nothing until after the packaged SQL.
            Dim initializePermissionPrior = Not SilaPermissionPriorPolicyStore.HasStoredProtocol(connection, transaction)
            If Not initializePermissionPrior Then
                permissionPrior = SilaPermissionPriorPolicyStore.ProtectCurrentGrantRows(connection, transaction)
            ElseIf permissionOrigin = SilaPermissionPriorOrigin.ExistingCompanyTransition Then
                permissionPrior = SilaPermissionPriorPolicyStore.CaptureBeforeSchema(connection, transaction, permissionOrigin)
            End If
            stage = "PermissionSchema"
            ' Prepared in every case, before any baseline is bound or persisted, so the persisted
            ' rows can rely on the native schema.
            SilaPermissionV2SchemaService.PrepareNativeSchema(connection, transaction)
            If permissionPrior IsNot Nothing AndAlso initializePermissionPrior Then
                SilaPermissionPriorPolicyStore.BindInstancesBeforePackagedSql(permissionPrior)
            End If
            ' Persist the captured baseline before the packaged SQL runs.
            If permissionPrior IsNot Nothing AndAlso initializePermissionPrior Then
                stage = "PermissionPriorPersist"
                SilaPermissionPriorPolicyStore.InitializeModeRows(permissionPrior, request.AppliedUser)
                SilaPermissionPriorPolicyStore.PersistInitialMetadata(permissionPrior)
            End If
            ' For a new company this flag is true only when a script path was supplied.
            If request.NormalSchemaUpdateRequired Then
                stage = "Schema"
                ' New-company database creation runs this same transaction through the packaged
                ' final-schema update script, so the migration policy is exercised before startup.
                ExecutePackagedSchemaSql(connection, transaction, request.UpdateScriptPath)
            End If
            ' Reached when initialization is needed but nothing was captured above; in the
            ' branches shown, that is the new-company origin.
            If permissionPrior Is Nothing AndAlso initializePermissionPrior Then
                stage = "PermissionPriorPersist"
                ' No baseline was captured before the packaged SQL (a new company), so capture
                ' and persist it now, before the permission validation below.
                permissionPrior = SilaPermissionPriorPolicyStore.CaptureBeforeSchema(connection, transaction, permissionOrigin)
                SilaPermissionPriorPolicyStore.BindInstancesBeforePackagedSql(permissionPrior)
                SilaPermissionPriorPolicyStore.InitializeModeRows(permissionPrior, request.AppliedUser)
                SilaPermissionPriorPolicyStore.PersistInitialMetadata(permissionPrior)
            End If
            stage = "PermissionActionKeySeed"
            ' Backfill the seeded action keys once after the packaged SQL and before validation.
            SilaPermissionV2SchemaService.BackfillSeededActionKeys(connection, transaction, 1026)
            stage = "PermissionLateBridgeKeys"
            SilaPermissionV2SchemaService.BackfillLateBridgeKeys(connection, transaction)
            stage = "Inspect"
            stage = "FilterDimensions"
            ' Each service reports Migrated only when it changed something; these flags later
            ' decide whether the run counts as already applied.
            Dim filterMigration = SilaItemLegacyDimensionsMigrationService.MigrateWithinTransaction(connection, transaction, request.ApplicationVersion, request.AppliedUser)
            Dim itemFilterDimensionsNeeded = filterMigration.Status = SilaItemMasterMigrationStatus.Migrated
            stage = "SheetScopeViews"
            Dim sheetScopeMigration = VelratoItemSheetScopeViewMigrationService.MigrateWithinTransaction(connection, transaction, request.ApplicationVersion, request.AppliedUser)
            Dim sheetScopeViewsNeeded = sheetScopeMigration.Status = SilaItemMasterMigrationStatus.Migrated
            stage = "OrderPrintCategoryViews"
            Dim orderPrintCategoryMigration = VelratoOrderPrintCategoryViewMigrationService.MigrateWithinTransaction(connection, transaction, request.ApplicationVersion, request.AppliedUser)
            Dim orderPrintCategoryViewsNeeded = orderPrintCategoryMigration.Status = SilaItemMasterMigrationStatus.Migrated
            stage = "CategoryPrinterViews"
            ' Category printer routing runs after the order print category views and the item
            ' filter dimensions have been migrated.
            Dim categoryPrinterMigration = SilaCategoryPrinterMigrationService.MigrateWithinTransaction(connection, transaction, request.ApplicationVersion, request.AppliedUser)
            Dim categoryPrintersNeeded = categoryPrinterMigration.Status = SilaItemMasterMigrationStatus.Migrated
            stage = "CategoryCodeSeries"
            Dim categoryCodeSeriesMigration = SilaCategoryCodeSeriesMigrationService.MigrateWithinTransaction(connection, transaction, request.ApplicationVersion, request.AppliedUser)
            Dim categoryCodeSeriesNeeded = categoryCodeSeriesMigration.Status = SilaItemMasterMigrationStatus.Migrated
            stage = "Validation"
            ' Checked after every migration step, so a step that left the legacy dimensions
            ' incomplete aborts the whole transaction.
            ValidateFinalState(connection, transaction)
            stage = "MedicalValidation"
            ' Medical readiness is checked here, before the version stamp, and again just before
            ' commit, after the count queries.
            Dim medicalReadiness = MedicalSchemaReadinessService.InspectStartup(connection, transaction)
            If Not medicalReadiness.IsReady Then Throw New MedicalSchemaNotReadyException(medicalReadiness)
            stage = "Version"
            ' Stamped only after validation passes, and it fails when the settings table has no
            ' row.
            UpdateApplicationVersion(connection, transaction, request.ApplicationVersion)
            ' Resets the stage so that a failing count query is reported as Validation rather than
            ' Version.
            stage = "Validation"
            Dim result As New SilaItemMasterTransactionResult With {.Succeeded = True}
            ' True only when nothing changed. For example, with a stored protocol, no schema
            ' update and no service reporting Migrated, the result is true. If any one service
            ' reports Migrated, the result is false.
            result.AlreadyApplied = Not initializePermissionPrior AndAlso Not request.NormalSchemaUpdateRequired AndAlso
                Not itemFilterDimensionsNeeded AndAlso Not sheetScopeViewsNeeded AndAlso
                Not orderPrintCategoryViewsNeeded AndAlso Not categoryPrintersNeeded AndAlso Not categoryCodeSeriesNeeded
            ' Counted inside the transaction, so the numbers include the uncommitted changes of
            ' this run.
            result.ItemCount = ScalarInteger(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItem")
            result.GroupCount = ScalarInteger(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemFilterGroup")
            result.ClassificationCount = ScalarInteger(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemFilterClassification")
            stage = "MedicalValidation"
            medicalReadiness = MedicalSchemaReadinessService.InspectStartup(connection, transaction)
            If Not medicalReadiness.IsReady Then Throw New MedicalSchemaNotReadyException(medicalReadiness)
            stage = "PermissionPriorValidation"
            ' Grant rows are compared with the capture and then checked read-only, and any
            ' non-empty message aborts before commit.
            SilaPermissionPriorPolicyStore.AssertOriginalGrantRows(permissionPrior)
            Dim permissionPriorMessage = SilaPermissionPriorPolicyStore.VerifyReadOnly(connection, transaction)
            If permissionPriorMessage <> String.Empty Then Throw New InvalidOperationException(permissionPriorMessage)
            stage = "Commit"
            transaction.Commit()
            ' Clearing the reference keeps the Catch block from rolling back a committed
            ' transaction. If Commit itself throws, the reference stays set and the stage is still
            ' Commit, so no retry follows.
            transaction = Nothing
            Return result
        Catch ex As Exception
            ' The state is one of NotStarted (no transaction yet), Succeeded, ServerAborted or
            ' Failed.
            Dim rollbackState = "NotStarted"
            If transaction IsNot Nothing Then
                Try
                    transaction.Rollback()
                    rollbackState = "Succeeded"
                Catch rollbackEx As Exception
                    ' The original error was a timeout before commit, and the rollback failed
                    ' because the server had already ended the transaction. The work is then
                    ' treated as rolled back.
                    If stage <> "Commit" AndAlso IsServerTimeout(ex) AndAlso IsCompletedTransactionFailure(rollbackEx) Then
                        Return TransactionFailure(stage, ex, "ServerAborted")
                    End If
                    ' The rollback outcome is uncertain here, so the failure carries the rollback
                    ' exception and does not allow a retry.
                    Return TransactionFailure(stage, ex, "Failed", rollbackEx)
                End Try
            End If
            ' NotStarted covers failures before BeginTransaction, such as a connection that cannot
            ' open, and these are never retried.
            Return TransactionFailure(stage, ex, rollbackState)
        Finally
            ' Runs on every path, including the early returns inside the Catch block.
            If transaction IsNot Nothing Then transaction.Dispose()
            If connection IsNot Nothing Then connection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs the core once with no retry, no backup path and the new-company origin. The schema
    ''' script runs only when updateScriptPath is not blank.
    ''' </summary>
    Public Shared Function EnsureNewCompanyFinalSchema(
            connectionString As String,
            applicationVersion As String,
            appliedUser As Long,
            lockTimeoutMilliseconds As Integer,
            Optional updateScriptPath As String = "") As SilaItemMasterMigrationStartupResult
        Dim result = ExecuteTransactionCore(New SilaItemMasterMigrationStartupRequest With {
            .ConnectionString = connectionString,
            .ApplicationVersion = applicationVersion,
            .AppliedUser = appliedUser,
            .UpdateScriptPath = If(updateScriptPath, "").Trim(),
            .NormalSchemaUpdateRequired = Not String.IsNullOrWhiteSpace(updateScriptPath),
            .EnableDestructiveItemMasterMigration = True,
            .LockTimeoutMilliseconds = lockTimeoutMilliseconds},
            String.Empty,
            SilaPermissionPriorOrigin.NewCompanyInitialization)
        ' AlreadyApplied and Migrated differ only in status and message; both carry the counts
        ' read before commit.
        If result.Succeeded Then
            Return New SilaItemMasterMigrationStartupResult With {
                .Status = If(result.AlreadyApplied,
                    SilaItemMasterMigrationStartupStatus.AlreadyApplied,
                    SilaItemMasterMigrationStartupStatus.Migrated),
                .UserMessage = If(result.AlreadyApplied, "قاعدة البيانات محدثة.", "تم تجهيز قاعدة الشركة بنجاح."),
                .ItemCount = result.ItemCount,
                .GroupCount = result.GroupCount,
                .ClassificationCount = result.ClassificationCount}
        End If
        ' A failure keeps the core's message, exception and diagnostic so the caller can log the
        ' stage and SQL signatures.
        Return New SilaItemMasterMigrationStartupResult With {
            .Status = SilaItemMasterMigrationStartupStatus.Failed,
            .UserMessage = result.UserMessage,
            .FailureException = result.FailureException,
            .Diagnostic = result.Diagnostic}
    End Function

    ''' <summary>
    ''' The messages are fixed codes, not user text. The lock timeout must be between 0 and 60000
    ''' milliseconds, and a value of 0 makes sp_getapplock give up at once when the lock is taken.
    ''' </summary>
    Private Shared Sub ValidateRequest(request As SilaItemMasterMigrationStartupRequest)
        If String.IsNullOrWhiteSpace(request.ConnectionString) Then Throw New InvalidOperationException("STARTUP_MIGRATION_CONNECTION_REQUIRED")
        If String.IsNullOrWhiteSpace(request.ApplicationVersion) Then Throw New InvalidOperationException("STARTUP_MIGRATION_APPLICATION_VERSION_REQUIRED")
        If request.LockTimeoutMilliseconds < 0 OrElse request.LockTimeoutMilliseconds > 60000 Then Throw New InvalidOperationException("STARTUP_MIGRATION_LOCK_TIMEOUT_INVALID")
        If request.NormalSchemaUpdateRequired AndAlso String.IsNullOrWhiteSpace(request.UpdateScriptPath) Then Throw New InvalidOperationException("STARTUP_MIGRATION_SCHEMA_SCRIPT_REQUIRED")
    End Sub

    Private Shared Sub AcquireApplicationLock(connection As SqlConnection, transaction As SqlTransaction, timeoutMilliseconds As Integer)
        Using command As New SqlCommand(
                "DECLARE @LockResult int; " &
                "EXEC @LockResult=sys.sp_getapplock @Resource=@Resource,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=@LockTimeout; " &
                "SELECT @LockResult;",
                connection, transaction)
            ' The extra 30 seconds lets the server-side wait finish before the client times out.
            ' Within the validated range the result is always 300; for example, 60000 ms gives 60
            ' + 30 = 90, and Math.Max keeps 300.
            command.CommandTimeout = Math.Max(MigrationCommandTimeoutSeconds, (timeoutMilliseconds \ 1000) + 30)
            command.Parameters.Add("@Resource", SqlDbType.NVarChar, 255).Value = MigrationLockResource
            command.Parameters.Add("@LockTimeout", SqlDbType.Int).Value = timeoutMilliseconds
            ' sp_getapplock returns 0 or 1 when the lock is granted and a negative code when it is
            ' not; the code is appended to the error text.
            Dim lockResult As Integer = Convert.ToInt32(command.ExecuteScalar())
            If lockResult < 0 Then Throw New InvalidOperationException("ITEM_MASTER_MIGRATION_APPLOCK_FAILED:" & lockResult.ToString())
        End Using
    End Sub

    ''' <summary>
    ''' The script is read with code page 1256, cleaned and trimmed, then sent as one batch with no
    ''' timeout. A file that is missing, empty after trimming or split by GO lines fails before any
    ''' SQL runs.
    ''' </summary>
    Private Shared Sub ExecutePackagedSchemaSql(connection As SqlConnection, transaction As SqlTransaction, scriptPath As String)
        If Not File.Exists(scriptPath) Then Throw New FileNotFoundException("STARTUP_MIGRATION_SCHEMA_SCRIPT_NOT_FOUND", scriptPath)
        Dim sql = RemoveObsoleteTaxonomyBootstrap(
            File.ReadAllText(scriptPath, Encoding.GetEncoding(1256))).Trim()
        If sql = "" Then Throw New InvalidOperationException("STARTUP_MIGRATION_SCHEMA_SCRIPT_EMPTY")
        If ContainsStandaloneGoBatch(sql) Then Throw New InvalidOperationException("STARTUP_MIGRATION_SCHEMA_SCRIPT_GO_UNSUPPORTED")
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 0
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Removes from the first section marker up to, but not including, the TblSecurity marker, so
    ''' that section stays. For example, A--[TblItemGroupAndSheet]X--[TblSecurity]Y becomes
    ''' A--[TblSecurity]Y. A start marker with no end marker after it throws.
    ''' </summary>
    Private Shared Function RemoveObsoleteTaxonomyBootstrap(sql As String) As String
        Dim script = If(sql, "")
        Dim start = script.IndexOf("--[TblItemGroupAndSheet]", StringComparison.OrdinalIgnoreCase)
        If start < 0 Then Return script
        Dim [end] = script.IndexOf("--[TblSecurity]", start + "--[TblItemGroupAndSheet]".Length, StringComparison.OrdinalIgnoreCase)
        If [end] < 0 Then Throw New InvalidOperationException("STARTUP_MIGRATION_OBSOLETE_TAXONOMY_BLOCK_INVALID")
        Return script.Remove(start, [end] - start)
    End Function

    ''' <summary>
    ''' True only for a line whose trimmed text is exactly GO in any letter case; lines such as GO 5
    ''' or go; and a GO inside a longer line do not match.
    ''' </summary>
    Private Shared Function ContainsStandaloneGoBatch(sql As String) As Boolean
        Using reader As New StringReader(sql)
            Dim line As String
            Do
                line = reader.ReadLine()
                If line Is Nothing Then Return False
            Loop While Not String.Equals(line.Trim(), "GO", StringComparison.OrdinalIgnoreCase)
            Return True
        End Using
    End Function

#Region "Validation and diagnostics"

    ''' <summary>
    ''' An empty message means ready; any other text becomes the exception message, and
    ''' TransactionFailure reports it under stage Validation.
    ''' </summary>
    Private Shared Sub ValidateFinalState(connection As SqlConnection, transaction As SqlTransaction)
        Dim message As String = SilaItemLegacyDimensionsMigrationService.ReadinessFailure(connection, transaction)
        If message <> "" Then Throw New InvalidOperationException(message)
    End Sub

    ''' <summary>
    ''' Updates every row of the settings table. Zero affected rows throw, so a database with an
    ''' empty settings table cannot finish the migration.
    ''' </summary>
    Private Shared Sub UpdateApplicationVersion(connection As SqlConnection, transaction As SqlTransaction, applicationVersion As String)
        Using command As New SqlCommand("UPDATE dbo.TblProgSetting SET VerNumber=@ApplicationVersion;", connection, transaction)
            command.CommandTimeout = MigrationCommandTimeoutSeconds
            command.Parameters.Add("@ApplicationVersion", SqlDbType.NVarChar, 100).Value = applicationVersion.Trim()
            If command.ExecuteNonQuery() <= 0 Then
                Throw New InvalidOperationException("STARTUP_MIGRATION_PROGRAM_SETTING_ROW_REQUIRED")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Convert.ToInt32 throws on DBNull, so this suits queries that always return a value, such as
    ''' COUNT(*).
    ''' </summary>
    Private Shared Function ScalarInteger(connection As SqlConnection, transaction As SqlTransaction, sql As String) As Integer
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = MigrationCommandTimeoutSeconds
            Return Convert.ToInt32(command.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' The table and column are checked first, so a database without the marker table returns false
    ''' instead of running a failing statement inside the transaction.
    ''' </summary>
    Private Shared Function MigrationMarkerRowExists(connection As SqlConnection, transaction As SqlTransaction, migrationKey As String) As Boolean
        If ScalarInteger(connection, transaction, "SELECT COUNT(*) FROM sys.tables WHERE schema_id=SCHEMA_ID(N'dbo') AND name=N'TblSchemaMigration'") <> 1 OrElse
           ScalarInteger(connection, transaction, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblSchemaMigration') AND name=N'MigrationKey'") <> 1 Then Return False
        Using command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblSchemaMigration WHERE MigrationKey=@MigrationKey", connection, transaction)
            command.CommandTimeout = MigrationCommandTimeoutSeconds
            command.Parameters.Add("@MigrationKey", SqlDbType.NVarChar, 100).Value = migrationKey
            Return Convert.ToInt32(command.ExecuteScalar()) > 0
        End Using
    End Function

    Private Shared Function Failure(userMessage As String, diagnostic As String, Optional failureException As Exception = Nothing) As SilaItemMasterTransactionResult
        Return New SilaItemMasterTransactionResult With {
            .Succeeded = False,
            .UserMessage = userMessage,
            .FailureException = failureException,
            .Diagnostic = diagnostic}
    End Function

    ''' <summary>
    ''' Each SQL error becomes number/state/class/line, for example 208/1/16/4, and at most 16 are
    ''' kept. The first diagnostic line holds the stage, rollback state, signatures and sanitized
    ''' text; the following lines hold the full technical text and any rollback error.
    ''' </summary>
    Private Shared Function TransactionFailure(stage As String, ex As Exception, rollbackState As String, Optional rollbackException As Exception = Nothing) As SilaItemMasterTransactionResult
        Dim sqlException = TryCast(ex, SqlException)
        Dim sqlSignatures As New List(Of String)
        If sqlException IsNot Nothing Then
            For Each sqlError As SqlError In sqlException.Errors
                If sqlSignatures.Count = 16 Then Exit For
                sqlSignatures.Add(sqlError.Number.ToString(CultureInfo.InvariantCulture) & "/" & sqlError.State.ToString(CultureInfo.InvariantCulture) & "/" & sqlError.Class.ToString(CultureInfo.InvariantCulture) & "/" & sqlError.LineNumber.ToString(CultureInfo.InvariantCulture))
            Next
        End If
        Dim missingFunctionName As String = ""
        If sqlException IsNot Nothing Then
            ' Extracts the name from an unrecognized built-in function error, so a message about
            ' 'STRING_AGG' adds Fn=STRING_AGG. Only this English message wording matches.
            Dim functionMatch = Regex.Match(sqlException.Message, "'([A-Za-z_][A-Za-z0-9_]{0,63})' is not a recognized built-in function name")
            If functionMatch.Success Then
                missingFunctionName = functionMatch.Groups(1).Value
            End If
        End If
        Dim technicalDiagnostic = SilaItemMasterMigrationSqlService.TechnicalDiagnostic(ex)
        ' For a medical readiness failure, the readiness report's details replace the bare type
        ' and message.
        If TypeOf ex Is MedicalSchemaNotReadyException Then
            technicalDiagnostic = MedicalSchemaReadinessService.FromException(ex).TechnicalDetails
        End If
        Dim diagnostic = "MIGRATION Stage=" & stage & " Rollback=" & rollbackState &
            " Sql=" & If(sqlSignatures.Count = 0, "None", String.Join(",", sqlSignatures.ToArray())) &
            If(missingFunctionName = "", "", " Fn=" & missingFunctionName) & " | " & VelratoItemMasterDiagnosticSanitizer.ForLocalLog(technicalDiagnostic)
        diagnostic &= Environment.NewLine & technicalDiagnostic
        If rollbackException IsNot Nothing Then
            diagnostic &= Environment.NewLine & "ROLLBACK_FAILED: " & SilaItemMasterMigrationSqlService.TechnicalDiagnostic(rollbackException)
        End If
        ' ServerAborted chooses the timeout message, a failed rollback chooses the message used
        ' when the outcome is unknown, and every other failure gets the general message.
        Dim failureResult = Failure(
            If(rollbackState = "ServerAborted",
                ServerTimeoutRolledBackMessage,
                If(rollbackException Is Nothing,
                    "تعذر إتمام تحديث قاعدة البيانات. أعد قراءة الشركة قبل إعادة المحاولة.",
                    "تعذر تأكيد نتيجة تحديث قاعدة البيانات. يلزم فحص الشركة قبل إعادة المحاولة.")),
            diagnostic,
            ex)
        ' For example, stage Schema with a successful rollback gives true. Stage Commit gives
        ' false even after a successful rollback, because the commit may already have reached the
        ' server.
        failureResult.RolledBackBeforeCommit = (rollbackState = "Succeeded" OrElse rollbackState = "ServerAborted") AndAlso stage <> "Commit"
        Return failureResult
    End Function

    ''' <summary>
    ''' SqlException number -2 is the client-side command timeout. The inner-exception chain is
    ''' walked, so a wrapper around such a SqlException also counts.
    ''' </summary>
    Friend Shared Function IsServerTimeout(failure As Exception) As Boolean
        Dim current = failure
        Do While current IsNot Nothing
            Dim sqlException = TryCast(current, SqlException)
            If sqlException IsNot Nothing AndAlso sqlException.Number = -2 Then Return True
            If TypeOf current Is TimeoutException Then Return True
            current = current.InnerException
        Loop
        Return False
    End Function

    ' A Rollback on a transaction that SQL Server has already rolled back fails with an
    ' InvalidOperationException or a SqlException.
    Friend Shared Function IsCompletedTransactionFailure(rollbackFailure As Exception) As Boolean
        ' Any exception of either type passes this check; the ServerAborted path also needs the
        ' original failure to be a timeout outside the commit stage.
        Return TypeOf rollbackFailure Is InvalidOperationException OrElse
            TypeOf rollbackFailure Is SqlException
    End Function

    ''' <summary>
    ''' Only the exception type and message are kept; the stack trace and inner exceptions are left
    ''' out.
    ''' </summary>
    Private Shared Function TechnicalDiagnostic(ex As Exception) As String
        Return ex.GetType().FullName & ": " & ex.Message
    End Function

#End Region
End Class
