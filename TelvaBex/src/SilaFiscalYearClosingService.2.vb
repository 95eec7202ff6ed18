' Closes a fiscal year in zero-only mode and resumes interrupted closing runs of any mode.
' ExecuteZeroOnly analyses the request and checks eligibility and permission. It then commits a
' run record with its snapshots before any backup or destructive step, takes or accepts two
' verified backups, and finally runs the purge, opening, next-period and completion steps in one
' serializable transaction. Resume loads the stored run row, returns early when it is already
' Completed, and otherwise sends it by stored mode to one of three resume methods. Those methods
' rebuild the request and analysis from the row with RequestFromRun and AnalysisFromRun. On
' failure each path calls TryMarkFailed, so the run can be resumed again.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFiscalYearClosingService

    ''' <summary>
    ''' Returns a failed result instead of throwing; exceptions after the run exists are caught,
    ''' recorded on the run, and reported with the run id.
    ''' </summary>
    Public Shared Function ExecuteZeroOnly(request As SilaFiscalYearClosingRequest) As VelratoFiscalYearClosingResult
        ' The mode is forced on the caller's own request object before Analyze, so the analysis
        ' and the stored run see ZeroOnly whatever the caller set.
        request.Mode = SilaFiscalYearClosingMode.ZeroOnly

        Dim analysis = Analyze(request)
        Dim eligibilityMessage As String = ""
        ' CanProceedWithAnalysis fills eligibilityMessage, which replaces the analysis-failure
        ' text; this exit happens before the permission check and before any database write.
        If Not CanProceedWithAnalysis(request, analysis, eligibilityMessage) Then
            Dim failed = FromAnalysisFailure(analysis)
            failed.Message = eligibilityMessage
            Return failed
        End If

        ' The permission is checked only after eligibility passes; the failure carries run id 0
        ' because nothing has been recorded yet.
        If Not VelratoFinancialStatementsSchemaService.HasPermission("AllowFiscalYearZeroOnly", Nothing) Then
            Return VelratoFiscalYearClosingResult.Fail("لا تملك صلاحية تصفير الحركة وفتح سنة جديدة داخل قاعدة التشغيل.", 0)
        End If

        Dim connectionString As String = ResolveConnection(request)
        ' The catalog name from the connection string is used only to build the generated backup
        ' file names.
        Dim currentDatabaseName = New SqlConnectionStringBuilder(connectionString).InitialCatalog
        Dim runId As Long
        Dim backupPath1 As String = ""
        Dim backupPath2 As String = ""
        Dim backupError1 As String = ""
        Dim backupError2 As String = ""
        Dim openingFallbackMessage As String = ""
        ' Starts as the requested opening mode but is replaced by the mode
        ' CaptureRequestedSnapshots returns, with openingFallbackMessage explaining any change;
        ' the purge step and the result both use the replaced value.
        Dim effectiveOpeningMode = request.OpeningMode

        Try

            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' This first transaction only records the run and its snapshots. It commits before
                ' any backup, so a failure at a later step still leaves a run row for
                ' TryMarkFailed and Resume.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    runId = CreateRun(connection, transaction, request, analysis, Nothing)
                    effectiveOpeningMode = CaptureRequestedSnapshots(connection, transaction, runId, request, analysis, openingFallbackMessage)
                    transaction.Commit()
                End Using
            End Using

            ' Caller-prepared backup values: a Nothing value becomes "" and the paths are trimmed.
            ' For example, a path of "   " and a path of Nothing both end up as "".
            backupPath1 = If(request.PreparedBackupPath1, "").Trim()
            backupPath2 = If(request.PreparedBackupPath2, "").Trim()
            backupError1 = If(request.PreparedBackupError1, "")
            backupError2 = If(request.PreparedBackupError2, "")
            ' Backups are taken here only when both prepared paths are blank; if either is
            ' non-blank, both prepared paths and errors are saved exactly as given.
            If backupPath1 = "" AndAlso backupPath2 = "" Then
                backupPath1 = BuildBackupPath(connectionString, "FiscalZero_A_", currentDatabaseName)
                backupPath2 = BuildBackupPath(connectionString, "FiscalZero_B_", currentDatabaseName)
                TryBackupAndVerify(connectionString, backupPath1, backupError1)
                TryBackupAndVerify(connectionString, backupPath2, backupError2)
            End If
            ' The backup results are saved outside any transaction and before the override check,
            ' so a run rejected at the next step still keeps its paths and errors.
            SaveBackupResults(connectionString, runId, backupPath1, backupPath2, backupError1, backupError2)

            ' Any non-empty error stops the run unless AllowBackupOverride is set; the exception
            ' is caught below, which marks the run failed.
            If backupError1 <> "" OrElse backupError2 <> "" Then
                If Not request.AllowBackupOverride Then
                    Throw New Exception("تعذر التحقق من النسخ الاحتياطية. أقر صراحة بالاستمرار دون نسخة صالحة." & Environment.NewLine & backupError1 & Environment.NewLine & backupError2)
                End If
            End If

            ' BackedUp is set only once the backups have passed or the override has been accepted.
            SetRunStatus(connectionString, runId, SilaFiscalYearClosingRunStatus.BackedUp)

            Dim newPeriodId As Long
            Dim annualNextPeriodId As Long
            Using purgeConnection As New SqlConnection(connectionString)
                purgeConnection.Open()
                ' Every destructive step shares this serializable transaction. If any of them
                ' throws before the commit, none of its changes is kept and the catch marks the
                ' run failed.
                Using purgeTransaction = purgeConnection.BeginTransaction(IsolationLevel.Serializable)
                    ' No archive name is passed because zero-only keeps no archive database; the
                    ' separate-database resume passes its archive name here.
                    PurgeExplicitMovementTables(purgeConnection, purgeTransaction, Nothing)
                    ' Uses the effective mode after any snapshot fallback. The returned id becomes
                    ' OpeningQaidID, and a value of 0 skips the snapshot verification below.
                    newPeriodId = ApplySelectedOpening(purgeConnection, purgeTransaction, runId, effectiveOpeningMode, analysis.NewPeriodFromDate)
                    RelinkCarriedFixedAssetDetails(purgeConnection, purgeTransaction)
                    annualNextPeriodId = CreateNextAnnualPeriod(purgeConnection, purgeTransaction, request, analysis, Nothing)
                    ' The closed period row is flagged as imported with no source database,
                    ' because zero-only leaves no archive to point to.
                    NonQuery(purgeConnection, purgeTransaction,
                        "UPDATE dbo.TblFinancialStatementPeriod SET SourceDatabaseName=NULL,IsImported=1 WHERE PeriodID=@PeriodID",
                        Parameter("@PeriodID", SqlDbType.BigInt, request.PeriodID, 0))
                    UpdateYearStartDate(purgeConnection, purgeTransaction, analysis.NewPeriodFromDate)
                    ' The database state and the run status both move forward inside the same
                    ' transaction, and then the run is set to Completed just before the commit.
                    SetDatabaseState(purgeConnection, purgeTransaction, SilaFiscalDatabaseState.Active, runId, "قاعدة السنة النشطة بعد التصفير")
                    UpdateRunStatus(purgeConnection, purgeTransaction, runId, SilaFiscalYearClosingRunStatus.ActiveInitialized)
                    ' Verification runs inside the transaction, so if it throws, the purge and the
                    ' opening roll back with it.
                    If newPeriodId <> 0 Then VerifyOpeningSnapshot(purgeConnection, purgeTransaction, runId, newPeriodId)
                    ' A PeriodID of 0 skips marking the old period completed.
                    If request.PeriodID <> 0 Then MarkPeriodCompleted(purgeConnection, purgeTransaction, request.PeriodID, runId, request.OldPeriodName)
                    ' The closing journal id is 0 because zero-only posts no closing journal; the
                    ' new annual period id is stored with the run.
                    UpdateRun(purgeConnection, purgeTransaction, runId, SilaFiscalYearClosingRunStatus.Completed, 0, newPeriodId, Nothing, annualNextPeriodId, "")
                    purgeTransaction.Commit()
                End Using
            End Using

            Try
                ' Runs after the commit, and any error is ignored; a later Resume of this
                ' Completed run calls the registry update again.
                UpdateActiveRegistry(connectionString, analysis.NewPeriodFromDate, analysis.NewPeriodToDate, runId)
            Catch
            End Try
            ' Reaching this point with a non-empty backup error implies that AllowBackupOverride
            ' was set, so BackupOverrideUsed just reflects whether either error is non-empty.
            Return New VelratoFiscalYearClosingResult() With {
                .Success = True,
                .RunID = runId,
                .Status = SilaFiscalYearClosingRunStatus.Completed,
                .ClosingQaidID = 0,
                .OpeningQaidID = newPeriodId,
                .BackupPath1 = backupPath1,
                .BackupPath2 = backupPath2,
                .BackupError1 = backupError1,
                .BackupError2 = backupError2,
                .BackupOverrideUsed = backupError1 <> "" OrElse backupError2 <> "",
                .EffectiveOpeningMode = effectiveOpeningMode,
                .OpeningFallbackMessage = openingFallbackMessage,
                .AccountingOverrideUsed = request.AllowAccountingOverride AndAlso analysis.HasAccountingWarnings,
                .PeriodID = request.PeriodID,
                .ApprovedIssueID = analysis.ApprovedIssueID,
                .PeriodFromDate = analysis.PeriodFromDate,
                .PeriodToDate = analysis.PeriodToDate,
                .NewPeriodFromDate = analysis.NewPeriodFromDate,
                .NewPeriodToDate = analysis.NewPeriodToDate,
                .Message = "تم تصفير الحركة وفتح السنة الجديدة بطريقة: " & OpeningModeDescription(effectiveOpeningMode) & ". لم تُنشأ قاعدة أرشيف." &
                           If(openingFallbackMessage = "", "", Environment.NewLine & openingFallbackMessage) &
                           If(backupError1 <> "" OrElse backupError2 <> "",
                              Environment.NewLine & "تم التنفيذ بتجاوز تعذر نسخة احتياطية: " & String.Join(" | ", {backupError1, backupError2}.Where(Function(item) Not String.IsNullOrWhiteSpace(item)).ToArray()),
                              Environment.NewLine & "تم التحقق من النسختين الاحتياطيتين.") &
                           Environment.NewLine & "النسخة الاحتياطية الأولى: " & backupPath1 &
                           Environment.NewLine & "النسخة الاحتياطية الثانية: " & backupPath2
            }
        Catch ex As Exception
            ' runId is still 0 when the failure happens before CreateRun returns, and then there
            ' is no run to mark.
            If runId <> 0 Then TryMarkFailed(connectionString, runId, ex.Message)
            ' The run id is returned even on failure, so the caller can pass it to Resume.
            Return VelratoFiscalYearClosingResult.Fail("توقفت عملية التصفير بأمان ولم تُسجل كمكتملة." & Environment.NewLine & ex.Message, runId)
        End Try
    End Function

    ''' <summary>
    ''' Resumes a stored run by its id, dispatching on the ModeCode saved with the run rather than
    ''' on anything the caller supplies.
    ''' </summary>
    Public Shared Function [Resume](runId As Long) As VelratoFiscalYearClosingResult
        ' A zero or negative id is rejected before any database access.
        If runId <= 0 Then
            Return VelratoFiscalYearClosingResult.Fail("رقم عملية الترحيل غير صحيح.", 0)
        End If

        ' Branch databases are refused before the connection is even resolved.
        If SilaBranchMode.IsBranchDatabase Then
            Return VelratoFiscalYearClosingResult.Fail(BranchDatabaseLine, runId)
        End If

        ' Uses the default resolved connection, since no request is available to choose one.
        Dim connectionString = VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing)
        Try
            Dim run = LoadRun(connectionString, runId)
            If run Is Nothing Then Return VelratoFiscalYearClosingResult.Fail("عملية الترحيل غير موجودة.", runId)

            ' The status and mode are stored as integers and cast back to the enums.
            Dim status = CType(Convert.ToInt32(run("StatusCode")), SilaFiscalYearClosingRunStatus)
            ' A Completed run is returned as a success with its stored ids and paths. No
            ' permission is checked on this path, and the registry update is retried with its
            ' errors ignored.
            If status = SilaFiscalYearClosingRunStatus.Completed Then
                Try
                    UpdateActiveRegistry(connectionString,
                                         Convert.ToDateTime(run("NewPeriodFromDate")).Date,
                                         Convert.ToDateTime(run("NewPeriodToDate")).Date,
                                         runId)
                Catch
                End Try
                Return New VelratoFiscalYearClosingResult() With {
                    .Success = True,
                    .RunID = runId,
                    .Status = status,
                    .ClosingQaidID = ToLong(run("ClosingQaidID")),
                    .OpeningQaidID = ToLong(run("OpeningQaidID")),
                    .ArchiveDatabaseName = ToText(run("ArchiveDatabaseName")),
                    .BackupPath1 = ToText(run("BackupPath1")),
                    .BackupPath2 = ToText(run("BackupPath2")),
                    .AccountingOverrideUsed = ToBoolean(run("HasAccountingOverride")),
                    .Message = "عملية الإقفال والترحيل مكتملة بالفعل."
                }
            End If

            ' Each mode has its own permission. Any ModeCode other than SeparateDatabase or
            ' ZeroOnly falls through to the same-database path.
            Dim mode = CType(Convert.ToInt32(run("ModeCode")), SilaFiscalYearClosingMode)
            If mode = SilaFiscalYearClosingMode.SeparateDatabase Then
                If Not VelratoFinancialStatementsSchemaService.HasPermission("AllowFiscalYearRollover", Nothing) Then
                    Return VelratoFiscalYearClosingResult.Fail("لا تملك صلاحية استكمال ترحيل سنة بقاعدة مستقلة.", runId)
                End If
                Return ResumeSeparateDatabaseRun(connectionString, run)
            End If

            If mode = SilaFiscalYearClosingMode.ZeroOnly Then
                If Not VelratoFinancialStatementsSchemaService.HasPermission("AllowFiscalYearZeroOnly", Nothing) Then
                    Return VelratoFiscalYearClosingResult.Fail("لا تملك صلاحية استكمال تصفير الحركة وفتح سنة جديدة.", runId)
                End If
                Return ResumeZeroOnlyRun(connectionString, run)
            End If

            If Not VelratoFinancialStatementsSchemaService.HasPermission("AllowSameDatabaseClose", Nothing) Then
                Return VelratoFiscalYearClosingResult.Fail("لا تملك صلاحية استكمال إقفال سنة داخل نفس القاعدة.", runId)
            End If
            Return ResumeSameDatabaseRun(connectionString, run)
        Catch ex As Exception
            ' Errors raised here, such as loading the run or converting its columns, are returned
            ' without TryMarkFailed; the resume methods mark their own failures.
            Return VelratoFiscalYearClosingResult.Fail(ex.Message, runId)
        End Try
    End Function

    ''' <summary>
    ''' Redoes the backups and then the zero-only purge transaction for a run that stopped before
    ''' completion.
    ''' </summary>
    Private Shared Function ResumeZeroOnlyRun(connectionString As String, run As DataRow) As VelratoFiscalYearClosingResult
        ' The run id is read from the RolloverID column of the row rather than passed in.
        Dim runId = ToLong(run("RolloverID"))
        Dim currentDatabaseName = New SqlConnectionStringBuilder(connectionString).InitialCatalog
        Dim backupPath1 = ToText(run("BackupPath1"))
        Dim backupPath2 = ToText(run("BackupPath2"))
        Try
            ' Stored backup paths are reused, and a new path is built only for a blank slot.
            If backupPath1 = "" Then backupPath1 = BuildBackupPath(connectionString, "FiscalZero_A_", currentDatabaseName)
            If backupPath2 = "" Then backupPath2 = BuildBackupPath(connectionString, "FiscalZero_B_", currentDatabaseName)
            Dim backupError1 = ""
            Dim backupError2 = ""
            ' Both backups are taken again on every resume with fresh error strings, whatever
            ' errors were stored before.
            TryBackupAndVerify(connectionString, backupPath1, backupError1)
            TryBackupAndVerify(connectionString, backupPath2, backupError2)
            SaveBackupResults(connectionString, runId, backupPath1, backupPath2, backupError1, backupError2)
            If backupError1 <> "" OrElse backupError2 <> "" Then
                ' Unlike ExecuteZeroOnly, which reads the request flag, this path continues past
                ' backup errors only if the original run recorded BackupOverrideUsed.
                If Not ToBoolean(run("BackupOverrideUsed")) Then
                    Throw New Exception("تعذر النسخ الاحتياطي ولم تكن العملية مسجلة بتجاوز النسخ.")
                End If
            End If
            SetRunStatus(connectionString, runId, SilaFiscalYearClosingRunStatus.BackedUp)

            ' The request and analysis are rebuilt from the row. No snapshot capture runs here, so
            ' the stored opening mode is used as it is and no fallback message is produced.
            Dim request = RequestFromRun(run)
            Dim analysis = AnalysisFromRun(run)
            Dim effectiveOpeningMode = request.OpeningMode
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' These steps and their order match ExecuteZeroOnly's purge transaction, so a
                    ' change to one sequence needs the same change in the other.
                    PurgeExplicitMovementTables(connection, transaction, Nothing)
                    Dim newPeriodId = ApplySelectedOpening(connection, transaction, runId, effectiveOpeningMode, analysis.NewPeriodFromDate)
                    RelinkCarriedFixedAssetDetails(connection, transaction)
                    Dim annualNextPeriodId = CreateNextAnnualPeriod(connection, transaction, request, analysis, Nothing)
                    NonQuery(connection, transaction, "UPDATE dbo.TblFinancialStatementPeriod SET SourceDatabaseName=NULL,IsImported=1 WHERE PeriodID=@PeriodID", Parameter("@PeriodID", SqlDbType.BigInt, request.PeriodID, 0))
                    UpdateYearStartDate(connection, transaction, analysis.NewPeriodFromDate)
                    SetDatabaseState(connection, transaction, SilaFiscalDatabaseState.Active, runId, "قاعدة السنة النشطة بعد التصفير")
                    UpdateRunStatus(connection, transaction, runId, SilaFiscalYearClosingRunStatus.ActiveInitialized)
                    If newPeriodId <> 0 Then VerifyOpeningSnapshot(connection, transaction, runId, newPeriodId)
                    If request.PeriodID <> 0 Then MarkPeriodCompleted(connection, transaction, request.PeriodID, runId, request.OldPeriodName)
                    UpdateRun(connection, transaction, runId, SilaFiscalYearClosingRunStatus.Completed, 0, newPeriodId, Nothing, annualNextPeriodId, "")
                    transaction.Commit()
                    ' Runs after the commit. A registry error is ignored, since a later resume of
                    ' the Completed run updates the registry again.
                    Try
                        UpdateActiveRegistry(connectionString, analysis.NewPeriodFromDate, analysis.NewPeriodToDate, runId)
                    Catch
                    End Try
                    ' The result carries the backup paths but no backup errors or override flag.
                    Return New VelratoFiscalYearClosingResult() With {
                        .Success = True,
                        .RunID = runId,
                        .Status = SilaFiscalYearClosingRunStatus.Completed,
                        .OpeningQaidID = newPeriodId,
                        .BackupPath1 = backupPath1,
                        .BackupPath2 = backupPath2,
                        .EffectiveOpeningMode = effectiveOpeningMode,
                        .AccountingOverrideUsed = ToBoolean(run("HasAccountingOverride")),
                        .Message = "تم استكمال التصفير بطريقة: " & OpeningModeDescription(effectiveOpeningMode) &
                                   Environment.NewLine & "النسخة الاحتياطية الأولى: " & backupPath1 &
                                   Environment.NewLine & "النسخة الاحتياطية الثانية: " & backupPath2
                    }
                End Using
            End Using
        Catch ex As Exception
            ' Any error, including a rejected backup, marks the run failed so that it can be
            ' resumed again.
            TryMarkFailed(connectionString, runId, ex.Message)
            Return VelratoFiscalYearClosingResult.Fail(ex.Message, runId)
        End Try
    End Function

    ''' <summary>
    ''' Redoes the whole same-database close in one serializable transaction, using the period dates
    ''' stored on the run.
    ''' </summary>
    Private Shared Function ResumeSameDatabaseRun(connectionString As String, run As DataRow) As VelratoFiscalYearClosingResult
        Dim runId = ToLong(run("RolloverID"))
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' The closing journal covers the old period's stored from and to dates.
                    Dim closingId = CreateClosingJournal(connection, transaction, runId, Convert.ToDateTime(run("PeriodFromDate")).Date, Convert.ToDateTime(run("PeriodToDate")).Date, False)
                    Dim request = RequestFromRun(run)
                    Dim analysis = AnalysisFromRun(run)
                    ' The id returned here is the next annual period. It goes into UpdateRun's
                    ' annual-period argument, while the opening id is passed as 0.
                    Dim newPeriodId = CreateNextAnnualPeriod(connection, transaction, request, analysis, Nothing)
                    UpdateYearStartDate(connection, transaction, analysis.NewPeriodFromDate)
                    ' Unlike the other resume paths, this call is not guarded by a PeriodID check.
                    MarkPeriodCompleted(connection, transaction, request.PeriodID, runId, request.OldPeriodName)
                    UpdateRun(connection, transaction, runId, SilaFiscalYearClosingRunStatus.Completed, closingId, 0, Nothing, newPeriodId, "")
                    transaction.Commit()
                    Return New VelratoFiscalYearClosingResult() With {.Success = True, .RunID = runId, .Status = SilaFiscalYearClosingRunStatus.Completed, .ClosingQaidID = closingId, .Message = "تم استكمال إقفال السنة داخل نفس القاعدة."}
                End Using
            End Using
        Catch ex As Exception
            TryMarkFailed(connectionString, runId, ex.Message)
            Return VelratoFiscalYearClosingResult.Fail(ex.Message, runId)
        End Try
    End Function

    ''' <summary>
    ''' Finishes a separate-database run whose archive database already exists, then initialises the
    ''' active database.
    ''' </summary>
    Private Shared Function ResumeSeparateDatabaseRun(connectionString As String, run As DataRow) As VelratoFiscalYearClosingResult
        Dim runId = ToLong(run("RolloverID"))
        Dim archiveName = ToText(run("ArchiveDatabaseName"))
        ' Without a stored archive name the run cannot continue; this return comes before the Try,
        ' so the run is not marked failed.
        If archiveName = "" Then Return VelratoFiscalYearClosingResult.Fail("لم تصل العملية إلى إنشاء اسم قاعدة الأرشيف؛ ابدأ عملية جديدة بعد التحقق من النسخ الاحتياطية.", runId)
        Try
            ' A missing archive also returns without marking the run failed, since it has to be
            ' restored from one of the two backups first.
            If Not DatabaseExists(connectionString, archiveName) Then
                Return VelratoFiscalYearClosingResult.Fail("قاعدة الأرشيف غير موجودة. لا يمكن الاستكمال الآلي قبل استعادتها من إحدى النسختين الاحتياطيتين.", runId)
            End If
            ' The string built with False is used for the archive writes, while the journal lookup
            ' below uses the string built with True.
            Dim archiveConnection = BuildDatabaseConnectionString(connectionString, archiveName, False)
            Dim request = RequestFromRun(run)
            Dim analysis = AnalysisFromRun(run)
            ' Takes the newest non-deleted last journal for this run; a result of 0 means none was
            ' found. For example, journals 100 and 105 give 105, but if 105 has Del=1 the result
            ' is 100.
            Dim closingId = ToLong(ExecuteScalarValue(BuildDatabaseConnectionString(connectionString, archiveName, True), "SELECT TOP(1) QaidID FROM dbo.TblQaidNo WHERE RolloverID=@RunID AND ISNULL(IsQaidLast,0)=1 AND ISNULL(Del,0)<>1 ORDER BY QaidID DESC", Parameter("@RunID", SqlDbType.BigInt, runId, 0)))
            ' A closing journal is written only when none exists and the run asked for one, so
            ' repeated resumes do not add a second journal.
            If closingId = 0 AndAlso request.CreateArchiveClosingJournal Then
                ' Updateability is switched with False before the archive write and with True
                ' after it, on success as well as on failure.
                SetDatabaseUpdateability(connectionString, archiveName, False)
                Try
                    Using archiveWriteConnection As New SqlConnection(archiveConnection)
                        archiveWriteConnection.Open()
                        Using archiveTransaction = archiveWriteConnection.BeginTransaction(IsolationLevel.Serializable)
                            closingId = CreateClosingJournal(archiveWriteConnection, archiveTransaction, runId, Convert.ToDateTime(run("PeriodFromDate")).Date, Convert.ToDateTime(run("PeriodToDate")).Date, False)
                            SetDatabaseState(archiveWriteConnection, archiveTransaction, SilaFiscalDatabaseState.ArchivedLocked, runId, "أرشيف سنة مقفلة")
                            archiveTransaction.Commit()
                        End Using
                    End Using
                Catch
                    ' A failure while writing the archive closing journal sets the archive's
                    ' updateability back and is raised, so the run is marked failed and can resume.
                    closingId = 0
                    SetDatabaseUpdateability(connectionString, archiveName, True)
                    Throw
                End Try
                ' Runs after a successful write; the catch above sets the archive's
                ' updateability back on failure.
                SetDatabaseUpdateability(connectionString, archiveName, True)
            End If
            ' Registration runs outside, and before, the active transaction, so if that
            ' transaction fails a later resume registers the archive again.
            RegisterArchive(archiveName, archiveName, analysis, runId)
            Using activeWriteConnection As New SqlConnection(connectionString)
                activeWriteConnection.Open()
                Using transaction = activeWriteConnection.BeginTransaction(IsolationLevel.Serializable)
                    ' The archive name is passed here, where the zero-only paths pass Nothing.
                    PurgeExplicitMovementTables(activeWriteConnection, transaction, archiveName)
                    Dim newPeriodId = ApplySelectedOpening(activeWriteConnection, transaction, runId, request.OpeningMode, analysis.NewPeriodFromDate)
                    RelinkCarriedFixedAssetDetails(activeWriteConnection, transaction)
                    Dim annualNextPeriodId = CreateNextAnnualPeriod(activeWriteConnection, transaction, request, analysis, archiveName)
                    ' The closed period row is pointed at the archive database by name, held in a
                    ' parameter of up to 128 characters.
                    NonQuery(activeWriteConnection, transaction, "UPDATE dbo.TblFinancialStatementPeriod SET SourceDatabaseName=@Archive,IsImported=1 WHERE PeriodID=@PeriodID", Parameter("@Archive", SqlDbType.NVarChar, archiveName, 128), Parameter("@PeriodID", SqlDbType.BigInt, request.PeriodID, 0))
                    UpdateYearStartDate(activeWriteConnection, transaction, analysis.NewPeriodFromDate)
                    SetDatabaseState(activeWriteConnection, transaction, SilaFiscalDatabaseState.Active, runId, "قاعدة السنة النشطة")
                    If newPeriodId <> 0 Then VerifyOpeningSnapshot(activeWriteConnection, transaction, runId, newPeriodId)
                    If request.PeriodID <> 0 Then MarkPeriodCompleted(activeWriteConnection, transaction, request.PeriodID, runId, request.OldPeriodName)
                    ' The stored closing id can be 0 when the run did not ask for an archive
                    ' closing journal.
                    UpdateRun(activeWriteConnection, transaction, runId, SilaFiscalYearClosingRunStatus.Completed, closingId, newPeriodId, archiveName, annualNextPeriodId, "")
                    transaction.Commit()
                    Return New VelratoFiscalYearClosingResult() With {
                        .Success = True,
                        .RunID = runId,
                        .Status = SilaFiscalYearClosingRunStatus.Completed,
                        .ClosingQaidID = closingId,
                        .OpeningQaidID = newPeriodId,
                        .ArchiveDatabaseName = archiveName,
                        .EffectiveOpeningMode = request.OpeningMode,
                        .Message = "تم استكمال تهيئة قاعدة السنة النشطة بطريقة: " & OpeningModeDescription(request.OpeningMode)
                    }
                End Using
            End Using
        Catch ex As Exception
            TryMarkFailed(connectionString, runId, ex.Message)
            Return VelratoFiscalYearClosingResult.Fail(ex.Message, runId)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds a request from the stored run; properties not set here keep their defaults.
    ''' </summary>
    Private Shared Function RequestFromRun(run As DataRow) As SilaFiscalYearClosingRequest
        ' AcceptOpeningFallback is always True on resume, and AllowBackupOverride comes from the
        ' stored BackupOverrideUsed column, so the original backup decision carries over.
        Return New SilaFiscalYearClosingRequest() With {
            .PeriodID = ToLong(run("PeriodID")),
            .Mode = CType(Convert.ToInt32(run("ModeCode")), SilaFiscalYearClosingMode),
            .OpeningMode = CType(Convert.ToInt32(run("OpeningModeCode")), SilaFiscalYearOpeningMode),
            .CreateArchiveClosingJournal = ToBoolean(run("CreateArchiveClosingJournal")),
            .ArchiveDatabaseName = ToText(run("ArchiveDatabaseName")),
            .NewPeriodFromDate = Convert.ToDateTime(run("NewPeriodFromDate")).Date,
            .NewPeriodToDate = Convert.ToDateTime(run("NewPeriodToDate")).Date,
            .AllowAccountingOverride = ToBoolean(run("HasAccountingOverride")),
            .OverrideReason = ToText(run("OverrideReason")),
            .AcceptOpeningFallback = True,
            .AllowBackupOverride = ToBoolean(run("BackupOverrideUsed"))
        }
    End Function

    ''' <summary>
    ''' Rebuilds only the analysis fields the resume paths read, so HasAccountingWarnings and other
    ''' unset properties keep their defaults.
    ''' </summary>
    Private Shared Function AnalysisFromRun(run As DataRow) As VelratoFiscalYearClosingAnalysisResult
        ' EffectiveOpeningMode is taken from the stored opening mode code, and the fallback text
        ' is passed through NormalizeHistoricalText before use.
        Return New VelratoFiscalYearClosingAnalysisResult() With {
            .PeriodID = ToLong(run("PeriodID")),
            .ApprovedIssueID = ToLong(run("ApprovedIssueID")),
            .PeriodFromDate = Convert.ToDateTime(run("PeriodFromDate")).Date,
            .PeriodToDate = Convert.ToDateTime(run("PeriodToDate")).Date,
            .NewPeriodFromDate = Convert.ToDateTime(run("NewPeriodFromDate")).Date,
            .NewPeriodToDate = Convert.ToDateTime(run("NewPeriodToDate")).Date,
            .LedgerFingerprint = ToText(run("ApprovedFingerprint")),
            .EffectiveOpeningMode = CType(Convert.ToInt32(run("OpeningModeCode")), SilaFiscalYearOpeningMode),
            .OpeningFallbackMessage = SilaFiscalYearOpeningModeText.NormalizeHistoricalText(ToText(run("OpeningFallbackMessage")))
        }
    End Function
End Class
