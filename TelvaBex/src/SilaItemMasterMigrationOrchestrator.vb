''' <summary>
''' Request object for the startup item master migration package. The caller owns UI and shell execution; this type
''' carries only plain data needed to apply and explain a migration.
''' </summary>
Public NotInheritable Class SilaItemMasterMigrationStartupRequest
    ''' <summary>
    ''' EnsureMigrated reads only EnableDestructiveItemMasterMigration from the request; every other
    ''' property here is handed unchanged to the injected delegates, which decide how to use it.
    ''' </summary>
    Public Property ConnectionString As String = ""
    Public Property RecoveryRegistryConnectionString As String = ""
    Public Property ApplicationVersion As String = ""
    Public Property AppliedUser As Long
    Public Property UpdateScriptPath As String = ""
    Public Property NormalSchemaUpdateRequired As Boolean
    ''' <summary>
    ''' When this is false and preflight reports ItemMasterMigrationRequired, EnsureMigrated returns
    ''' Failed before any backup, compatibility change or transaction is attempted.
    ''' </summary>
    Public Property EnableDestructiveItemMasterMigration As Boolean
    ''' <summary>
    ''' Defaults to 15000 ms; the orchestrator never reads it, so its meaning rests with the
    ''' delegates that receive the request.
    ''' </summary>
    Public Property LockTimeoutMilliseconds As Integer = 15000
End Class

''' <summary>
''' Outcome of one EnsureMigrated call. Every return path passes through Finish, so Elapsed is
''' always set, and ShouldContinue turns Status into the go or stop decision.
''' </summary>
Public NotInheritable Class SilaItemMasterMigrationStartupResult
    Public Property Status As SilaItemMasterMigrationStartupStatus
    Public Property UserMessage As String = ""
    Public Property Diagnostic As String = ""
    Public Property DatabaseVersion As String = ""
    Public Property DatabaseNewerThanApplication As Boolean
    Public Property FailureException As Exception
    ''' <summary>
    ''' Holds the trimmed path of a verified backup, or stays empty when no backup was verified;
    ''' failure results carry it too, so a caller can point to the backup after a failed apply.
    ''' </summary>
    Public Property BackupPath As String = ""
    ''' <summary>
    ''' Set on success results when the backup step failed or returned a blank path; the apply still
    ''' went ahead without a backup.
    ''' </summary>
    Public Property BackupUnavailable As Boolean
    Public Property ItemCount As Integer
    Public Property GroupCount As Integer
    Public Property ClassificationCount As Integer
    Public Property Elapsed As TimeSpan
End Class

''' <summary>
''' Base outcome shared by every delegate step; the orchestrator reads Succeeded, then falls back to
''' its own message and diagnostic text when UserMessage or Diagnostic is blank.
''' </summary>
Public Class SilaItemMasterStartupStepResult
    Public Property Succeeded As Boolean
    Public Property UserMessage As String = ""
    Public Property Diagnostic As String = ""
    Public Property FailureException As Exception

    ''' <summary>
    ''' Leaves UserMessage and Diagnostic empty and FailureException Nothing, so the orchestrator's
    ''' fallback texts apply if this result is ever reported.
    ''' </summary>
    Public Shared Function Success() As SilaItemMasterStartupStepResult
        Return New SilaItemMasterStartupStepResult() With {.Succeeded = True}
    End Function
End Class

Public NotInheritable Class SilaItemMasterMigrationPreflightResult
    Inherits SilaItemMasterStartupStepResult

    ''' <summary>
    ''' EnsureMigrated returns AlreadyApplied straight away only when this and
    ''' CompatibilityUpgradeRequired are both false.
    ''' </summary>
    Public Property WorkRequired As Boolean
    Public Property ItemMasterMigrationRequired As Boolean
    ''' <summary>
    ''' Read only when package validation fails: a compatible schema with no pending level upgrade
    ''' lets startup continue with validation deferred.
    ''' </summary>
    Public Property CurrentSchemaCompatible As Boolean
    Public Property ItemCount As Integer
    Public Property GroupCount As Integer
    Public Property ClassificationCount As Integer
    ''' <summary>
    ''' These two levels appear only in diagnostic text; for example, levels 1 and 2 produce
    ''' "STARTUP_COMPATIBILITY_LEVEL_REQUESTED_1_TO_2".
    ''' </summary>
    Public Property CompatibilityLevel As Integer
    Public Property TargetCompatibilityLevel As Integer
    Public Property CompatibilityUpgradeRequired As Boolean
End Class

Public NotInheritable Class SilaItemMasterSessionCheckResult
    Inherits SilaItemMasterStartupStepResult

    Public Property HasOtherSessions As Boolean
End Class

Public NotInheritable Class SilaItemMasterBackupResult
    Inherits SilaItemMasterStartupStepResult

    Public Property BackupPath As String = ""
End Class

Public NotInheritable Class SilaItemMasterTransactionResult
    Inherits SilaItemMasterStartupStepResult

    Public Property RolledBackBeforeCommit As Boolean
    ''' <summary>
    ''' After a successful transaction this chooses AlreadyApplied over Updated, along with the
    ''' matching user message; read caches are cleared in both cases.
    ''' </summary>
    Public Property AlreadyApplied As Boolean
    Public Property ItemCount As Integer
    Public Property GroupCount As Integer
    Public Property ClassificationCount As Integer
End Class

''' <summary>
''' Injectable orchestration dependencies. Keeping this boundary explicit prevents a large UI/shell class (or its
''' Designer file) from becoming the service implementation.
''' </summary>
Public NotInheritable Class SilaItemMasterMigrationOrchestratorDependencies
    ''' <summary>
    ''' The constructor requires every delegate except DetectOtherSessions and UpgradeCompatibility;
    ''' a missing UpgradeCompatibility turns into a Failed result only when preflight asks for a
    ''' compatibility upgrade.
    ''' </summary>
    Public Property ValidatePackage As Func(Of SilaItemMasterMigrationStartupRequest, SilaItemMasterStartupStepResult)
    Public Property InspectDatabase As Func(Of SilaItemMasterMigrationStartupRequest, SilaItemMasterMigrationPreflightResult)
    Public Property DetectOtherSessions As Func(Of SilaItemMasterMigrationStartupRequest, SilaItemMasterSessionCheckResult)
    Public Property CreateAndVerifyBackup As Func(Of SilaItemMasterMigrationStartupRequest, SilaItemMasterBackupResult)
    ''' <summary>
    ''' The string argument is the trimmed verified backup path, or empty when no backup could be
    ''' verified.
    ''' </summary>
    Public Property ExecuteTransaction As Func(Of SilaItemMasterMigrationStartupRequest, String, SilaItemMasterTransactionResult)
    Public Property UpgradeCompatibility As Func(Of SilaItemMasterMigrationStartupRequest, SilaItemMasterMigrationPreflightResult, SilaItemMasterStartupStepResult)
    Public Property WriteDiagnostic As Action(Of String)
    Public Property ClearReadCaches As Action
End Class

''' <summary>
''' Orchestrates first-start migration, optional verified backup, transactional apply, cache invalidation, and concise
''' outcome classification.
''' </summary>
Public NotInheritable Class SilaItemMasterMigrationOrchestrator
    Private ReadOnly _dependencies As SilaItemMasterMigrationOrchestratorDependencies

    ''' <summary>
    ''' All required delegates are checked here, so EnsureMigrated can call them without null
    ''' checks; ArgumentException names the first one that is missing.
    ''' </summary>
    Public Sub New(dependencies As SilaItemMasterMigrationOrchestratorDependencies)
        If dependencies Is Nothing Then Throw New ArgumentNullException(NameOf(dependencies))
        If dependencies.ValidatePackage Is Nothing Then Throw New ArgumentException("ValidatePackage is required.", NameOf(dependencies))
        If dependencies.InspectDatabase Is Nothing Then Throw New ArgumentException("InspectDatabase is required.", NameOf(dependencies))
        If dependencies.CreateAndVerifyBackup Is Nothing Then Throw New ArgumentException("CreateAndVerifyBackup is required.", NameOf(dependencies))
        If dependencies.ExecuteTransaction Is Nothing Then Throw New ArgumentException("ExecuteTransaction is required.", NameOf(dependencies))
        If dependencies.WriteDiagnostic Is Nothing Then Throw New ArgumentException("WriteDiagnostic is required.", NameOf(dependencies))
        If dependencies.ClearReadCaches Is Nothing Then Throw New ArgumentException("ClearReadCaches is required.", NameOf(dependencies))
        _dependencies = dependencies
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: inspect, validate package, destructive-migration guard, optional
    ''' backup, compatibility upgrade, transaction, cache clear. Each step's failure returns at
    ''' once, and any exception thrown by a delegate is caught below and reported as Failed.
    ''' </summary>
    Public Function EnsureMigrated(request As SilaItemMasterMigrationStartupRequest) As SilaItemMasterMigrationStartupResult
        Dim timer As Stopwatch = Stopwatch.StartNew()
        Try
            If request Is Nothing Then
                Return Finish(Failed("تعذر بدء تحديث قاعدة البيانات.", "STARTUP_MIGRATION_REQUEST_REQUIRED"), timer)
            End If

            ' Preflight runs before package validation, so a database that needs no work starts up
            ' even if the package is broken.
            Dim preflight As SilaItemMasterMigrationPreflightResult = _dependencies.InspectDatabase(request)
            If preflight Is Nothing OrElse Not preflight.Succeeded Then
                ' A null preflight result is treated as failure; SafeMessage and Diagnostic supply
                ' fallback texts and the exception is taken only when a result exists.
                Return Finish(Failed(SafeMessage(preflight, "تعذر فحص قاعدة البيانات قبل التحديث."), Diagnostic(preflight, "DATABASE_PREFLIGHT_FAILED"), failureException:=If(preflight Is Nothing, Nothing, preflight.FailureException)), timer)
            End If

            If Not preflight.WorkRequired AndAlso Not preflight.CompatibilityUpgradeRequired Then
                Return Finish(New SilaItemMasterMigrationStartupResult() With {
                    .Status = SilaItemMasterMigrationStartupStatus.AlreadyApplied,
                    .UserMessage = "قاعدة البيانات محدثة.",
                    .ItemCount = preflight.ItemCount,
                    .GroupCount = preflight.GroupCount,
                    .ClassificationCount = preflight.ClassificationCount
                }, timer)
            End If

            Dim packageValidation As SilaItemMasterStartupStepResult = _dependencies.ValidatePackage(request)
            If packageValidation Is Nothing OrElse Not packageValidation.Succeeded Then
                ' Validation failure is fatal when the current schema cannot run the application
                ' or the compatibility level must still be raised.
                If Not preflight.CurrentSchemaCompatible OrElse preflight.CompatibilityUpgradeRequired Then
                    Return Finish(Failed(
                        "قاعدة بيانات الشركة تحتاج إلى تحديث أساسي موثوق قبل التشغيل.",
                        Diagnostic(packageValidation, "PACKAGE_VALIDATION_FAILED"),
                        failureException:=If(packageValidation Is Nothing, Nothing, packageValidation.FailureException)), timer)
                End If

                ' Deferred path: the diagnostic is logged here by hand because Failed, which
                ' normally logs it, is not used, and the Status still lets ShouldContinue proceed.
                Dim deferredDiagnostic As String = Diagnostic(packageValidation, "PACKAGE_VALIDATION_FAILED")
                _dependencies.WriteDiagnostic.Invoke(deferredDiagnostic)
                Return Finish(New SilaItemMasterMigrationStartupResult() With {
                    .Status = SilaItemMasterMigrationStartupStatus.DeferredPackageValidation,
                    .Diagnostic = deferredDiagnostic,
                    .FailureException = If(packageValidation Is Nothing, Nothing, packageValidation.FailureException),
                    .ItemCount = preflight.ItemCount,
                    .GroupCount = preflight.GroupCount,
                    .ClassificationCount = preflight.ClassificationCount
                }, timer)
            End If

            ' This refusal sets no Diagnostic and logs nothing, and it returns before the backup
            ' is created.
            If preflight.ItemMasterMigrationRequired AndAlso Not request.EnableDestructiveItemMasterMigration Then
                Return Finish(New SilaItemMasterMigrationStartupResult() With {
                    .Status = SilaItemMasterMigrationStartupStatus.Failed,
                    .UserMessage = "تحديث تعريفات الأصناف متوقف حتى اكتمال فحص التوافق."
                }, timer)
            End If

            Dim verifiedBackupPath As String = ""
            Dim backupUnavailable As Boolean = False
            ' The backup is best effort: a null result, a failure or a blank path only sets
            ' backupUnavailable and logs the diagnostic, defaulting to OPTIONAL_BACKUP_SKIPPED,
            ' and migration carries on.
            Dim backup As SilaItemMasterBackupResult = _dependencies.CreateAndVerifyBackup(request)
            If backup IsNot Nothing AndAlso backup.Succeeded AndAlso Not String.IsNullOrWhiteSpace(backup.BackupPath) Then
                verifiedBackupPath = backup.BackupPath.Trim()
            Else
                backupUnavailable = True
                _dependencies.WriteDiagnostic.Invoke(Diagnostic(backup, "OPTIONAL_BACKUP_SKIPPED"))
            End If

            ' The compatibility level is raised after the backup and before the transaction, so a
            ' failure here still reports any verified backup path.
            If preflight.CompatibilityUpgradeRequired Then
                If _dependencies.UpgradeCompatibility Is Nothing Then
                    Return Finish(Failed("تعذر رفع مستوى توافق قاعدة البيانات.", "STARTUP_COMPATIBILITY_HANDLER_REQUIRED", verifiedBackupPath), timer)
                End If

                ' Requested and raised diagnostics bracket the call, so a log with only the first
                ' shows that the upgrade failed or threw.
                _dependencies.WriteDiagnostic.Invoke("STARTUP_COMPATIBILITY_LEVEL_REQUESTED_" & preflight.CompatibilityLevel & "_TO_" & preflight.TargetCompatibilityLevel)
                Dim compatibilityResult As SilaItemMasterStartupStepResult = _dependencies.UpgradeCompatibility(request, preflight)
                If compatibilityResult Is Nothing OrElse Not compatibilityResult.Succeeded Then
                    Return Finish(Failed(
                        SafeMessage(compatibilityResult, "تعذر رفع مستوى توافق قاعدة البيانات قبل التحديث."),
                        Diagnostic(compatibilityResult, "COMPATIBILITY_UPGRADE_FAILED"),
                        verifiedBackupPath,
                        If(compatibilityResult Is Nothing, Nothing, compatibilityResult.FailureException)), timer)
                End If

                _dependencies.WriteDiagnostic.Invoke("STARTUP_COMPATIBILITY_LEVEL_RAISED_" & preflight.CompatibilityLevel & "_TO_" & preflight.TargetCompatibilityLevel)
            End If

            ' Reached when only the compatibility level needed raising; the transaction and cache
            ' clear are skipped, and backup details are still reported.
            If Not preflight.WorkRequired Then
                Return Finish(New SilaItemMasterMigrationStartupResult() With {
                    .Status = SilaItemMasterMigrationStartupStatus.AlreadyApplied,
                    .UserMessage = "قاعدة البيانات محدثة.",
                    .BackupPath = verifiedBackupPath,
                    .BackupUnavailable = backupUnavailable,
                    .ItemCount = preflight.ItemCount,
                    .GroupCount = preflight.GroupCount,
                    .ClassificationCount = preflight.ClassificationCount
                }, timer)
            End If

            Dim result As SilaItemMasterTransactionResult = _dependencies.ExecuteTransaction(request, verifiedBackupPath)
            If result Is Nothing OrElse Not result.Succeeded Then
                Return Finish(Failed(
                    SafeMessage(result, "تعذر إتمام تحديث قاعدة البيانات."),
                    Diagnostic(result, "TRANSACTIONAL_MIGRATION_FAILED"),
                    verifiedBackupPath,
                    If(result Is Nothing, Nothing, result.FailureException)), timer)
            End If

            ' Caches are cleared only after a successful transaction, so readers reload data that
            ' may have changed; failed or earlier exits leave them as they are.
            _dependencies.ClearReadCaches.Invoke()
            Return Finish(New SilaItemMasterMigrationStartupResult() With {
                .Status = If(result.AlreadyApplied,
                    SilaItemMasterMigrationStartupStatus.AlreadyApplied,
                    SilaItemMasterMigrationStartupStatus.Updated),
                .UserMessage = If(result.AlreadyApplied, "قاعدة البيانات محدثة.", "تم تحديث قاعدة البيانات بنجاح."),
                .BackupPath = verifiedBackupPath,
                .BackupUnavailable = backupUnavailable,
                .ItemCount = result.ItemCount,
                .GroupCount = result.GroupCount,
                .ClassificationCount = result.ClassificationCount
            }, timer)
        Catch ex As Exception
            ' Exceptions from any delegate land here; the diagnostic combines the exception's full
            ' type name and message, for example "System.TimeoutException: ...".
            Return Finish(Failed("تعذر إتمام تحديث قاعدة البيانات.", ex.GetType().FullName & ": " & ex.Message, failureException:=ex), timer)
        End Try
    End Function

    ''' <summary>
    ''' Builds every Failed outcome and logs its non-blank diagnostic at the moment it is built, so
    ''' each failure path logs once without its own WriteDiagnostic call.
    ''' </summary>
    Private Function Failed(userMessage As String,
                            diagnostic As String,
                            Optional verifiedBackupPath As String = "",
                            Optional failureException As Exception = Nothing) As SilaItemMasterMigrationStartupResult
        ' Null turns into an empty string, and a blank diagnostic is stored empty and not logged.
        Dim safeDiagnostic As String = If(diagnostic, "").Trim()
        If safeDiagnostic <> "" Then _dependencies.WriteDiagnostic.Invoke(safeDiagnostic)
        Return New SilaItemMasterMigrationStartupResult() With {
            .Status = SilaItemMasterMigrationStartupStatus.Failed,
            .UserMessage = If(userMessage, "").Trim(),
            .Diagnostic = safeDiagnostic,
            .FailureException = failureException,
            .BackupPath = If(verifiedBackupPath, "").Trim()
        }
    End Function

    ''' <summary>
    ''' Prefers the step's own trimmed user message; a null step or a whitespace-only message yields
    ''' the fallback.
    ''' </summary>
    Private Shared Function SafeMessage(stepResult As SilaItemMasterStartupStepResult,
                                        fallback As String) As String
        If stepResult Is Nothing OrElse String.IsNullOrWhiteSpace(stepResult.UserMessage) Then Return fallback
        Return stepResult.UserMessage.Trim()
    End Function

    ''' <summary>
    ''' Same rule as SafeMessage applied to Diagnostic, so the fixed fallback codes appear only when
    ''' a step gives no detail of its own.
    ''' </summary>
    Private Shared Function Diagnostic(stepResult As SilaItemMasterStartupStepResult,
                                       fallback As String) As String
        If stepResult Is Nothing OrElse String.IsNullOrWhiteSpace(stepResult.Diagnostic) Then Return fallback
        Return stepResult.Diagnostic.Trim()
    End Function

    ''' <summary>
    ''' Stops the shared stopwatch and stamps Elapsed; each exit calls it exactly once, so the time
    ''' covers the whole EnsureMigrated call up to that exit.
    ''' </summary>
    Private Shared Function Finish(result As SilaItemMasterMigrationStartupResult,
                                   timer As Stopwatch) As SilaItemMasterMigrationStartupResult
        timer.Stop()
        result.Elapsed = timer.Elapsed
        Return result
    End Function
End Class

Public NotInheritable Class SilaItemMasterStartupDecision
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Startup continues for Updated, AlreadyApplied and DeferredPackageValidation; Failed, any
    ''' other status and a null result stop it.
    ''' </summary>
    Public Shared Function ShouldContinue(result As SilaItemMasterMigrationStartupResult) As Boolean
        If result Is Nothing Then Return False
        Return result.Status = SilaItemMasterMigrationStartupStatus.Updated OrElse
               result.Status = SilaItemMasterMigrationStartupStatus.AlreadyApplied OrElse
               result.Status = SilaItemMasterMigrationStartupStatus.DeferredPackageValidation
    End Function
End Class
