' Runs the startup database update for a login by handing the migration orchestrator a set of
' delegates built from the runtime options. EnsureMigrated packs the package check, database
' inspection, backup, the SQL service's transaction, logging and cache clearing into
' SilaItemMasterMigrationOrchestratorDependencies. The orchestrator decides when each of these is
' called. InspectDatabase and CreateAndVerifyBackup each open their own connection from the
' request's connection string. The package check and the backup report failure as result objects
' carrying a diagnostic code, but any exception other than SqlException during the backup still
' propagates.
Imports System.Data.SqlClient

''' <summary>
''' The login's database update: joins the migration orchestrator to this program's steps (package
''' check, database inspection, verified backup, the transactional SQL service, the diagnostic log).
''' </summary>
Public NotInheritable Class SilaItemMasterMigrationRuntime

    ''' <summary>
    ''' The type has only shared members and cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function EnsureMigrated(request As SilaItemMasterMigrationStartupRequest, options As VelratoItemMasterMigrationRuntimeOptions) As SilaItemMasterMigrationStartupResult
        ' A missing options object becomes a default one, so every lambda below can read options
        ' without a null check.
        If options Is Nothing Then options = New VelratoItemMasterMigrationRuntimeOptions()
        ' The ValidatePackage lambda ignores the request it receives and the lambdas close over
        ' options. A null ClearReadCaches becomes an empty Sub, so the orchestrator can always
        ' invoke it.
        Dim dependencies As New SilaItemMasterMigrationOrchestratorDependencies With {
            .ValidatePackage = Function(r) ValidatePackage(options),
            .InspectDatabase = AddressOf InspectDatabase,
            .CreateAndVerifyBackup = Function(r) CreateAndVerifyBackup(r, options),
            .ExecuteTransaction = AddressOf SilaItemMasterMigrationSqlService.ExecuteTransaction,
            .WriteDiagnostic = Sub(text) WriteDiagnostic(options, text),
            .ClearReadCaches = If(options.ClearReadCaches, Sub()
                                                           End Sub)
        }
        ' A new orchestrator is built on each call, so no orchestrator state carries over between
        ' calls.
        Return New SilaItemMasterMigrationOrchestrator(dependencies).EnsureMigrated(request)
    End Function

    ''' <summary>Every required file of the installed package (and the release manifest, when named) must be present.</summary>
    Private Shared Function ValidatePackage(options As VelratoItemMasterMigrationRuntimeOptions) As SilaItemMasterStartupStepResult
        ' A null list counts as empty, so with no assemblies and no manifest the check succeeds.
        Dim required = If(options.RequiredAssemblyPaths, Enumerable.Empty(Of String)()).ToList()
        If Not String.IsNullOrWhiteSpace(options.ReleaseManifestPath) Then required.Add(options.ReleaseManifestPath)
        ' Only the first missing file is reported, and the diagnostic keeps just its file name: a
        ' missing ...\Core.dll gives PACKAGE_FILE_MISSING_Core.dll.
        Dim missing = required.FirstOrDefault(Function(file) Not IO.File.Exists(file))
        If missing Is Nothing Then Return SilaItemMasterStartupStepResult.Success()
        Return New SilaItemMasterStartupStepResult() With {.UserMessage = "ملفات البرنامج غير مكتملة.", .Diagnostic = "PACKAGE_FILE_MISSING_" & IO.Path.GetFileName(missing)}
    End Function

    ''' <summary>Work is needed when the item master still needs its migration or the database carries another version than the program.</summary>
    Private Shared Function InspectDatabase(request As SilaItemMasterMigrationStartupRequest) As SilaItemMasterMigrationPreflightResult
        Using connection As New SqlConnection(request.ConnectionString)
            connection.Open()
            Dim itemMasterRequired = SilaItemMasterMigrationService.IsMigrationRequired(connection)
            Dim databaseVersion As String
            ' The version comes from the first row with no group (NULL or 0) by IDNumber. With no
            ' row or a NULL value, Convert.ToString yields an empty string, which differs from any
            ' non-empty application version and so makes WorkRequired True.
            Using command As New SqlCommand("SELECT TOP(1) CONVERT(nvarchar(50), VerNumber) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", connection)
                databaseVersion = Convert.ToString(command.ExecuteScalar())
            End Using
            Dim compatibilityLevel As Integer
            Using command As New SqlCommand("SELECT compatibility_level FROM sys.databases WHERE database_id=DB_ID()", connection)
                compatibilityLevel = Convert.ToInt32(command.ExecuteScalar())
            End Using
            ' The version test is ordinal and case-sensitive, so 2.1.0 against 2.1.1 requires work
            ' even when the item master is already migrated. TargetCompatibilityLevel is set equal
            ' to the current level.
            Return New SilaItemMasterMigrationPreflightResult() With {
                .Succeeded = True,
                .ItemMasterMigrationRequired = itemMasterRequired,
                .WorkRequired = itemMasterRequired OrElse Not String.Equals(databaseVersion, request.ApplicationVersion, StringComparison.Ordinal),
                .CurrentSchemaCompatible = Not itemMasterRequired,
                .CompatibilityLevel = compatibilityLevel,
                .TargetCompatibilityLevel = compatibilityLevel
            }
        End Using
    End Function

    ''' <summary>Backs the company database up to the path the options give, then has the server verify the file.</summary>
    Private Shared Function CreateAndVerifyBackup(request As SilaItemMasterMigrationStartupRequest, options As VelratoItemMasterMigrationRuntimeOptions) As SilaItemMasterBackupResult
        ' A missing provider, a failed provider result or a blank path ends the step without a
        ' backup. The provider's own diagnostic takes priority over BACKUP_PATH_UNAVAILABLE.
        If options.BackupPathProvider Is Nothing Then Return New SilaItemMasterBackupResult() With {.Diagnostic = "BACKUP_PATH_PROVIDER_MISSING"}
        Dim target = options.BackupPathProvider.Invoke(request)
        If target Is Nothing OrElse Not target.Succeeded OrElse String.IsNullOrWhiteSpace(target.BackupPath) Then
            Return New SilaItemMasterBackupResult() With {.Diagnostic = If(target?.Diagnostic, "BACKUP_PATH_UNAVAILABLE")}
        End If
        Try
            Using connection As New SqlConnection(request.ConnectionString)
                connection.Open()
                ' Both statements run as one batch on the server, so the disk path is resolved by
                ' the SQL Server service on its own machine. INIT overwrites backup sets already
                ' in that file, and VERIFYONLY rechecks the checksums the backup wrote.
                Using command As New SqlCommand("BACKUP DATABASE @database TO DISK=@path WITH CHECKSUM, INIT; RESTORE VERIFYONLY FROM DISK=@path WITH CHECKSUM;", connection)
                    ' Zero disables the command timeout, since backing up and verifying a large
                    ' database can outlast the default.
                    command.CommandTimeout = 0
                    ' connection.Database is the database the connection string opened, so the
                    ' backup always targets the same database the migration uses.
                    command.Parameters.AddWithValue("@database", connection.Database)
                    command.Parameters.AddWithValue("@path", target.BackupPath)
                    command.ExecuteNonQuery()
                End Using
            End Using
            Return New SilaItemMasterBackupResult() With {.Succeeded = True, .BackupPath = target.BackupPath}
        Catch ex As SqlException
            ' Only SqlException becomes a result, carrying the server error number: error 1234
            ' gives BACKUP_FAILED_1234.
            Return New SilaItemMasterBackupResult() With {.Diagnostic = "BACKUP_FAILED_" & ex.Number.ToString(Globalization.CultureInfo.InvariantCulture), .FailureException = ex}
        End Try
    End Function

    Private Shared Sub WriteDiagnostic(options As VelratoItemMasterMigrationRuntimeOptions, text As String)
        ' Every message goes to Trace first, even when no log file is configured or the file write
        ' fails.
        Trace.TraceInformation("SILA_STARTUP_MIGRATION " & text)
        If options.DiagnosticLogPathProvider Is Nothing Then Return
        Try
            Dim logPath = options.DiagnosticLogPathProvider.Invoke()
            ' CreateDirectory does nothing when the folder exists. Each line starts with a UTC
            ' round-trip ISO 8601 stamp. Only IO and access errors are swallowed, so those
            ' failures do not stop the migration.
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(logPath))
            IO.File.AppendAllText(logPath, DateTime.UtcNow.ToString("o", Globalization.CultureInfo.InvariantCulture) & " " & text & Environment.NewLine)
        Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
        End Try
    End Sub
End Class
