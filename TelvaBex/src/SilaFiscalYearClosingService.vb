' Closes a fiscal year in a SQL Server company database in one of two ways. The first writes a
' closing journal and the next annual period inside the same database. The second clones the live
' database into a locked archive from a verified backup, then purges movements and applies opening
' balances in the live database. Both execute paths run the analysis themselves and stop at the
' CanProceedWithAnalysis gate before writing anything. Progress is recorded against one run ID,
' and any exception hands that ID to TryMarkFailed. Registry updates run only after the main
' commit, so their failures become warnings rather than undoing the close.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaFiscalYearClosingService

    Friend Const BranchesStepName As String = "الفروع والأجهزة دون اتصال"

    ''' <summary>
    ''' PrepareBackups throws this message when SilaBranchMode.IsBranchDatabase is true, before any
    ''' permission check or backup, so a branch copy never starts a year-end backup.
    ''' </summary>
    Friend Const BranchDatabaseLine As String =
        "هذه قاعدة فرع. إقفال السنة وترحيلها يكون في الشركة."

    Friend Const BranchRefreshLine As String =
        "حدّث الفرع من الشركة ثم أقفل السنة."

    Private Const BranchesSql As String =
        "SET NOCOUNT ON; " &
        "DECLARE @r TABLE(Kind varchar(12) NOT NULL,Name nvarchar(200) NULL," &
        "Since date NULL,N int NOT NULL); " &
        "DECLARE @off int=DATEDIFF(minute,SYSUTCDATETIME(),SYSDATETIME()); " &
        "IF OBJECT_ID(N'dbo.TblSilaBranchServer',N'U') IS NOT NULL " &
        " INSERT @r EXEC sys.sp_executesql N'SELECT ''branch_db'',CAST(NULL AS nvarchar(200)),CAST(NULL AS date),COUNT(*)" &
        " FROM dbo.TblSilaBranchServer HAVING COUNT(*)>0'; " &
        "IF OBJECT_ID(N'dbo.TblSilaBranchSeedLog',N'U') IS NOT NULL " &
        " INSERT @r EXEC sys.sp_executesql N'SELECT ''copy'',MAX(BranchName)," &
        "MAX(CONVERT(date,DATEADD(minute,UtcOffsetMinutes,ISNULL(BackupFinishedUtc,RequestedUtc)))),COUNT(*)" &
        " FROM dbo.TblSilaBranchSeedLog WHERE State=N''done'' AND ReturnedUtc IS NULL" &
        " GROUP BY BranchID'; " &
        "IF COL_LENGTH(N'dbo.TblSheet',N'LoanTo') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet',N'LoanUtc') IS NOT NULL " &
        " INSERT @r EXEC sys.sp_executesql N'SELECT ''loan'',LTRIM(RTRIM(LoanTo))," &
        "MAX(CONVERT(date,DATEADD(minute,@off,ISNULL(LoanUtc,CONVERT(datetime2(0),''19000101''))))),COUNT(*)" &
        " FROM dbo.TblSheet WHERE LEN(LTRIM(RTRIM(ISNULL(LoanTo,N''''))))>0" &
        " GROUP BY LTRIM(RTRIM(LoanTo))',N'@off int',@off=@off; " &
        "IF OBJECT_ID(N'sila_web.Request',N'U') IS NOT NULL AND COL_LENGTH(N'sila_web.Request',N'Origin') IS NOT NULL " &
        "AND COL_LENGTH(N'sila_web.Request',N'LocalDate') IS NOT NULL " &
        " INSERT @r EXEC sys.sp_executesql N'SELECT CASE WHEN State=''failed'' THEN ''failed'' ELSE ''open'' END," &
        "CAST(NULL AS nvarchar(200)),CAST(NULL AS date),COUNT(*)" &
        " FROM sila_web.Request WHERE Origin=''desktop'' AND LocalDate<=@to" &
        " AND State IN(''pending'',''processing'',''failed'')" &
        " GROUP BY CASE WHEN State=''failed'' THEN ''failed'' ELSE ''open'' END',N'@to date',@to=@to; " &
        "IF CONVERT(date,SYSDATETIME())>@to AND OBJECT_ID(N'sila_web.PosDevice',N'U') IS NOT NULL " &
        "AND COL_LENGTH(N'sila_web.PosDevice',N'Kind') IS NOT NULL AND COL_LENGTH(N'sila_web.PosDevice',N'Stopped') IS NOT NULL " &
        " INSERT @r EXEC sys.sp_executesql N'SELECT ''silent'',RIGHT(''0''+CONVERT(varchar(3),DeviceCode),2)," &
        "CONVERT(date,DATEADD(minute,@off,LastSeenUtc)),1" &
        " FROM sila_web.PosDevice WHERE Kind=''desktop'' AND ISNULL(Released,0)=0" &
        " AND ISNULL(Stopped,0)=0 AND CONVERT(date,DATEADD(minute,@off,LastSeenUtc))<=@to',N'@off int,@to date',@off=@off,@to=@to; " &
        "SELECT Kind,Name,Since,N FROM @r ORDER BY Kind,Since,Name;"

    ''' <summary>
    ''' ThreadStatic gives each thread its own copy, so it starts as Nothing on every thread and
    ''' must not carry an initializer.
    ''' </summary>
    <ThreadStatic>
    Private Shared _openingBalancingNote As String

    ''' <summary>
    ''' The private constructor and the NotInheritable class mean the type is only used through its
    ''' Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Never throws; it returns an empty string on success or a user-facing message with the
    ''' formatted error. The local schema script gets a 240-second timeout because it can alter
    ''' large tables. The security columns are checked on the same open connection afterwards.
    ''' </summary>
    Public Shared Function EnsureSchema(Optional ByVal connectionString As String = Nothing) As String
        Try
            Dim cs = VelratoFinancialStatementsSchemaService.ResolveConnectionString(connectionString)
            Dim securityChanged As Boolean
            Using cn As New SqlConnection(cs)
                cn.Open()
                Using cmd As New SqlCommand(LocalSchemaSql(), cn)
                    cmd.CommandTimeout = 240
                    cmd.ExecuteNonQuery()
                End Using
                securityChanged = EnsureSecurityColumns(cn)
            End Using
            ' The current user's cached security is refreshed only when columns changed and no
            ' explicit connection string was given. That is the case when the resolved database is
            ' the one the user is working in.
            If securityChanged AndAlso String.IsNullOrWhiteSpace(connectionString) Then
                VelratoFinancialStatementsSchemaService.RefreshCurrentUserSecurity(cs)
            End If
            EnsureCompanyRegistry()
            Return ""
        Catch ex As Exception
            Return "تعذر تجهيز مخطط إقفال وترحيل السنة." & Environment.NewLine & SilaDatabaseSchemaUpdateService.FormatSchemaErrorForUser(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Lists every company with a non-empty database name from the central database, together with
    ''' its fiscal-year registry row when one exists.
    ''' </summary>
    Public Shared Function LoadCompanyYearDatabases() As DataTable
        Dim table As New DataTable()
        Using cn As New SqlConnection(BuildCentralConnectionString())
            cn.Open()
            Dim hasRegistry As Boolean
            ' Older central databases may lack the registry table. In that case the second query
            ' returns the same six columns filled with NULLs, so callers can bind either result
            ' the same way.
            Using cmd As New SqlCommand(
                "SELECT CASE WHEN OBJECT_ID(N'dbo.TblCompanyFinancialYearRegistry',N'U') IS NULL THEN 0 ELSE 1 END", cn)
                hasRegistry = Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
            End Using
            Dim sql As String
            If hasRegistry Then
                ' Sorts state 2 first, then state 3, then everything else, including companies
                ' with no registry row, whose NULL state counts as 1. Within each group the newest
                ' fiscal year comes first; for example, states 3, 2 and NULL come out as 2, 3,
                ' NULL.
                sql = "SELECT c.databasename DatabaseName,c.COMPANY CompanyName," &
                    "r.FiscalYear,r.StateCode,r.PeriodFromDate,r.PeriodToDate FROM dbo.COMPANY c " &
                    "LEFT JOIN dbo.TblCompanyFinancialYearRegistry r ON r.DatabaseName=c.databasename " &
                    "WHERE ISNULL(c.databasename,N'')<>N'' " &
                    "ORDER BY CASE ISNULL(r.StateCode,1) WHEN 2 THEN 0 WHEN 3 THEN 1 ELSE 2 END," &
                    "ISNULL(r.FiscalYear,0) DESC,c.COMPANY"
            Else
                sql = "SELECT databasename DatabaseName,COMPANY CompanyName,CAST(NULL AS int) FiscalYear," &
                    "CAST(NULL AS int) StateCode,CAST(NULL AS date) PeriodFromDate,CAST(NULL AS date) PeriodToDate" &
                    " FROM dbo.COMPANY WHERE ISNULL(databasename,N'')<>N'' ORDER BY COMPANY"
            End If
            Using da As New SqlDataAdapter(sql, cn)
                da.Fill(table)
            End Using
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Analyze and AnalyzeReadOnly differ only in the Boolean they pass to AnalyzeCore; the execute
    ''' methods below use Analyze.
    ''' </summary>
    Public Shared Function Analyze(ByVal request As SilaFiscalYearClosingRequest) As VelratoFiscalYearClosingAnalysisResult
        Return AnalyzeCore(request, True)
    End Function

    Friend Shared Function AnalyzeReadOnly(ByVal request As SilaFiscalYearClosingRequest) As VelratoFiscalYearClosingAnalysisResult
        Return AnalyzeCore(request, False)
    End Function

    ''' <summary>
    ''' Takes two verified backups ahead of execution and reports per-file errors in the result
    ''' instead of throwing. ExecuteSeparateDatabaseRollover reuses them through the request's
    ''' PreparedBackup fields. Only the SeparateDatabase and ZeroOnly modes have a permission check
    ''' here.
    ''' </summary>
    Public Shared Function PrepareBackups(ByVal request As SilaFiscalYearClosingRequest) As SilaFiscalYearBackupPreparationResult
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        If SilaBranchMode.IsBranchDatabase Then Throw New InvalidOperationException(BranchDatabaseLine)
        If request.Mode = SilaFiscalYearClosingMode.SeparateDatabase _
           AndAlso Not VelratoFinancialStatementsSchemaService.HasPermission("AllowFiscalYearRollover", Nothing) Then
            Throw New UnauthorizedAccessException("لا تملك صلاحية ترحيل السنة.")
        End If
        If request.Mode = SilaFiscalYearClosingMode.ZeroOnly _
           AndAlso Not VelratoFinancialStatementsSchemaService.HasPermission("AllowFiscalYearZeroOnly", Nothing) Then
            Throw New UnauthorizedAccessException("لا تملك صلاحية تصفير السنة.")
        End If

        Dim connectionString = ResolveConnection(request)
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        ' For a rollover without an archive name, catalog "Shop" in the current year gives "Shop_"
        ' plus that year, which is then normalized. Other modes use the catalog name as is. The A
        ' and B prefixes keep the two files of one label apart.
        Dim labelBase = If(request.Mode = SilaFiscalYearClosingMode.SeparateDatabase,
                           If(Not String.IsNullOrWhiteSpace(request.ArchiveDatabaseName),
                              request.ArchiveDatabaseName,
                              builder.InitialCatalog & "_" & DateTime.Today.Year.ToString()),
                           builder.InitialCatalog)
        Dim label = If(request.Mode = SilaFiscalYearClosingMode.SeparateDatabase,
                       NormalizeDatabaseName(labelBase),
                       labelBase)
        Dim prefix = If(request.Mode = SilaFiscalYearClosingMode.SeparateDatabase,
                        "FiscalClose_",
                        "FiscalZero_")
        Dim result As New SilaFiscalYearBackupPreparationResult() With {
            .BackupPath1 = BuildBackupPath(connectionString, prefix & "A_", label),
            .BackupPath2 = BuildBackupPath(connectionString, prefix & "B_", label)
        }
        ' The return values are ignored here; callers read success from the path and error fields,
        ' where a non-empty error marks that copy unusable.
        TryBackupAndVerify(connectionString, result.BackupPath1, result.BackupError1)
        TryBackupAndVerify(connectionString, result.BackupPath2, result.BackupError2)
        Return result
    End Function

    ''' <summary>
    ''' Returns True with an empty message only when every gate passes, and the checks run in a
    ''' fixed order. Hard blockers and a missing override capability come first and reuse the
    ''' analysis message. Next, an opening mode must be chosen, even for a same-database close.
    ''' Finally, accounting warnings need both an explicit override and a non-blank reason.
    ''' </summary>
    Private Shared Function CanProceedWithAnalysis(ByVal request As SilaFiscalYearClosingRequest,
                                                   ByVal analysis As VelratoFiscalYearClosingAnalysisResult,
                                                   ByRef message As String) As Boolean
        message = ""
        If analysis Is Nothing Then
            message = "تعذر تنفيذ فحص الإقفال والترحيل."
            Return False
        End If
        If analysis.HasHardBlockers OrElse Not analysis.CanExecuteWithOverride Then
            message = analysis.Message
            Return False
        End If
        If request Is Nothing OrElse request.OpeningMode = SilaFiscalYearOpeningMode.Unspecified Then
            message = "حدد أسلوب إثبات الأرصدة الافتتاحية قبل التنفيذ."
            Return False
        End If
        If Not analysis.HasAccountingWarnings Then Return True
        If request Is Nothing OrElse Not request.AllowAccountingOverride Then
            message = "توجد ملاحظات محاسبية قابلة للتجاوز. أكد قرار المحاسب وأدخل السبب من المعالج."
            Return False
        End If
        If String.IsNullOrWhiteSpace(request.OverrideReason) Then
            message = "سبب تجاوز الملاحظات المحاسبية إلزامي."
            Return False
        End If
        Return True
    End Function

    Public Shared Function ExecuteSameDatabaseClose(
        ByVal request As SilaFiscalYearClosingRequest) As VelratoFiscalYearClosingResult

        ' The mode is forced before analysis so that Analyze judges the request as a same-database
        ' close, whatever the caller set.
        request.Mode = SilaFiscalYearClosingMode.SameDatabase
        Dim analysis = Analyze(request)
        Dim gateMessage As String = ""
        If Not CanProceedWithAnalysis(request, analysis, gateMessage) Then
            Dim gated = FromAnalysisFailure(analysis)
            gated.Message = gateMessage
            Return gated
        End If
        ' Permission is checked after the gate, so a blocked analysis reports its own reason even
        ' to a user without this permission.
        If Not VelratoFinancialStatementsSchemaService.HasPermission("AllowSameDatabaseClose", Nothing) Then
            Return VelratoFiscalYearClosingResult.Fail("لا تملك صلاحية إقفال سنة داخل نفس قاعدة البيانات.", 0)
        End If

        Dim connectionString = ResolveConnection(request)
        Dim runId As Long
        Try
            Using cn As New SqlConnection(connectionString)
                cn.Open()
                ' Serializable isolation keeps the run row, closing journal, next period, year
                ' start date and period status in one unit: either all commit or none do. The
                ' closing journal covers the old period's from and to dates.
                Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                    runId = CreateRun(cn, tx, request, analysis, Nothing)
                    Dim closingId = CreateClosingJournal(
                        cn, tx, runId, analysis.PeriodFromDate, analysis.PeriodToDate, False)
                    Dim openingId = CreateNextAnnualPeriod(cn, tx, request, analysis, Nothing)
                    UpdateYearStartDate(cn, tx, analysis.NewPeriodFromDate)
                    UpdateRun(cn, tx, runId, SilaFiscalYearClosingRunStatus.Completed,
                              closingId, 0, Nothing, openingId, "")
                    MarkPeriodCompleted(cn, tx, request.PeriodID, runId, request.OldPeriodName)
                    tx.Commit()
                    ' The active-year registry is updated on its own connection after the commit,
                    ' so a failure there cannot roll back the close and is only appended to the
                    ' success message.
                    Dim registryWarning = ""
                    Try
                        UpdateActiveRegistry(
                            connectionString, analysis.NewPeriodFromDate, analysis.NewPeriodToDate, runId)
                    Catch regEx As Exception
                        registryWarning = "اكتمل الإقفال، لكن تعذر تحديث سجل السنة النشطة: " & regEx.Message
                    End Try
                    Return New VelratoFiscalYearClosingResult() With {
                        .Success = True,
                        .CanExecute = False,
                        .RunID = runId,
                        .Status = SilaFiscalYearClosingRunStatus.Completed,
                        .ClosingQaidID = closingId,
                        .OpeningQaidID = 0,
                        .PeriodID = request.PeriodID,
                        .ApprovedIssueID = analysis.ApprovedIssueID,
                        .PeriodFromDate = analysis.PeriodFromDate,
                        .PeriodToDate = analysis.PeriodToDate,
                        .NewPeriodFromDate = analysis.NewPeriodFromDate,
                        .NewPeriodToDate = analysis.NewPeriodToDate,
                        .AccountingOverrideUsed = request.AllowAccountingOverride AndAlso analysis.HasAccountingWarnings,
                        .Message = "تم إنشاء قيد إقفال الحسابات المؤقتة وإنشاء الفترة التالية دون إنشاء قيد افتتاحي." &
                                   If(registryWarning = "", "", Environment.NewLine & registryWarning)
                    }
                End Using
            End Using
        Catch ex As Exception
            ' runId stays 0 until CreateRun returns, so a failure before that point is reported
            ' without marking any run.
            If runId <> 0 Then TryMarkFailed(connectionString, runId, ex.Message)
            Return VelratoFiscalYearClosingResult.Fail(ex.Message, runId)
        End Try
    End Function

    Public Shared Function ExecuteSeparateDatabaseRollover(
        ByVal request As SilaFiscalYearClosingRequest) As VelratoFiscalYearClosingResult

        ' As in the same-database path, the mode is fixed first so that the analysis and its
        ' suggested archive name match a rollover.
        request.Mode = SilaFiscalYearClosingMode.SeparateDatabase
        Dim analysis = Analyze(request)
        Dim gateMessage As String = ""
        If Not CanProceedWithAnalysis(request, analysis, gateMessage) Then
            Dim gated = FromAnalysisFailure(analysis)
            gated.Message = gateMessage
            Return gated
        End If
        If Not VelratoFinancialStatementsSchemaService.HasPermission("AllowFiscalYearRollover", Nothing) Then
            Return VelratoFiscalYearClosingResult.Fail(
                "لا تملك صلاحية ترحيل سنة وفتحها بقاعدة مستقلة.", 0)
        End If

        Dim primaryConnectionString = ResolveConnection(request)
        ' An explicit archive name wins over the analysis suggestion. Either one is normalized and
        ' then passed through FreeArchiveName against the primary server before any run row
        ' records it.
        Dim archiveName = NormalizeDatabaseName(
            If(String.IsNullOrWhiteSpace(request.ArchiveDatabaseName),
               analysis.SuggestedArchiveDatabaseName,
               request.ArchiveDatabaseName))
        Dim runId As Long
        Dim backupPath1 As String = ""
        Dim backupPath2 As String = ""
        Dim backupError1 As String = ""
        Dim backupError2 As String = ""
        Dim openingMessage As String = ""
        Dim effectiveOpeningMode = request.OpeningMode
        Try
            archiveName = FreeArchiveName(primaryConnectionString, archiveName)
            ' استكمال تلقائي: كل محاولة غير مكتملة لنفس الفترة تُعلَّم مهجورةً
            ' فيتاح للمعالج أن يبدأ سنة مكتملة جديدة بلا عوائق.
            AbandonUnfinishedRuns(primaryConnectionString, request.PeriodID, analysis.PeriodToDate)

            Using cn As New SqlConnection(primaryConnectionString)
                cn.Open()
                ' This first short transaction commits the run row and the requested snapshots
                ' before any backup starts. CaptureRequestedSnapshots may return a different
                ' opening mode than requested and explain the change in openingMessage; both are
                ' reported in the result.
                Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                    runId = CreateRun(cn, tx, request, analysis, archiveName)
                    effectiveOpeningMode = CaptureRequestedSnapshots(
                        cn, tx, runId, request, analysis, openingMessage)
                    tx.Commit()
                End Using
            End Using

            ' A prepared copy counts as ready only when its path is non-empty and its error is
            ' empty. New backups are taken only when both prepared paths are blank. For example,
            ' path A set without an error and path B blank means no new backup, and the clone uses
            ' A.
            backupPath1 = If(request.PreparedBackupPath1, "").Trim()
            backupPath2 = If(request.PreparedBackupPath2, "").Trim()
            backupError1 = If(request.PreparedBackupError1, "")
            backupError2 = If(request.PreparedBackupError2, "")
            Dim firstReady = backupPath1 <> "" AndAlso backupError1 = ""
            Dim secondReady = backupPath2 <> "" AndAlso backupError2 = ""
            If backupPath1 = "" AndAlso backupPath2 = "" Then
                backupPath1 = BuildBackupPath(primaryConnectionString, "FiscalClose_A_", archiveName)
                backupPath2 = BuildBackupPath(primaryConnectionString, "FiscalClose_B_", archiveName)
                firstReady = TryBackupAndVerify(primaryConnectionString, backupPath1, backupError1)
                secondReady = TryBackupAndVerify(primaryConnectionString, backupPath2, backupError2)
            End If
            ' Backup outcomes are saved on the run before the readiness check, so even a failed
            ' attempt leaves its paths and errors on record.
            SaveBackupResults(primaryConnectionString, runId, backupPath1, backupPath2, backupError1, backupError2)
            ' At least one good backup is required before anything is cloned or purged; otherwise
            ' the primary database is left as it was.
            If Not firstReady AndAlso Not secondReady Then
                Throw New Exception("تعذر إنشاء مصدر صالح لنسخ قاعدة الأرشيف. لم تُمسح قاعدة التشغيل." &
                                    Environment.NewLine & backupError1 & Environment.NewLine & backupError2)
            End If
            SetRunStatus(primaryConnectionString, runId, SilaFiscalYearClosingRunStatus.BackedUp)

            ' The first backup is preferred, and the second is used only when the first is not
            ' ready.
            CloneDatabaseFromBackup(primaryConnectionString, If(firstReady, backupPath1, backupPath2), archiveName)
            SetRunStatus(primaryConnectionString, runId, SilaFiscalYearClosingRunStatus.ArchiveCreated)
            Dim archiveConnectionString = BuildDatabaseConnectionString(primaryConnectionString, archiveName, False)

            Dim archiveClosingId As Long
            Dim closingWarning As String = ""
            ' The archive closing journal is optional. If it fails, the archive transaction rolls
            ' back, the ID is reset to 0, and the reason is kept as a warning instead of aborting
            ' the rollover.
            If request.CreateArchiveClosingJournal Then
                Try
                    Using archiveCn As New SqlConnection(archiveConnectionString)
                        archiveCn.Open()
                        Using tx = archiveCn.BeginTransaction(IsolationLevel.Serializable)
                            archiveClosingId = CreateClosingJournal(
                                archiveCn, tx, runId, analysis.PeriodFromDate, analysis.PeriodToDate, False)
                            SetDatabaseState(
                                archiveCn, tx, SilaFiscalDatabaseState.ArchivedLocked, runId, "أرشيف سنة مقفلة")
                            UpdateRun(archiveCn, tx, runId, SilaFiscalYearClosingRunStatus.ArchiveClosed,
                                  archiveClosingId, 0, archiveName, 0, "")
                            tx.Commit()
                        End Using
                    End Using
                Catch closingEx As Exception
                    archiveClosingId = 0
                    closingWarning = "تعذر إنشاء القيد الختامي الاختياري داخل الأرشيف وتم إكمال الترحيل بدونه: " &
                                     closingEx.Message
                End Try
            End If
            ' This runs both when no closing journal was requested and when it failed. Either way
            ' the archive ends up locked and the run reaches ArchiveClosed, with the warning
            ' stored on the run.
            If archiveClosingId = 0 Then
                Using archiveCn As New SqlConnection(archiveConnectionString)
                    archiveCn.Open()
                    Using tx = archiveCn.BeginTransaction(IsolationLevel.Serializable)
                        SetDatabaseState(
                            archiveCn, tx, SilaFiscalDatabaseState.ArchivedLocked, runId, "أرشيف سنة محفوظ بلا قيد ختامي مولد")
                        UpdateRun(archiveCn, tx, runId, SilaFiscalYearClosingRunStatus.ArchiveClosed,
                                  0, 0, archiveName, 0, closingWarning)
                        tx.Commit()
                    End Using
                End Using
            End If
            SetDatabaseUpdateability(primaryConnectionString, archiveName, True)

            Dim newOpeningId As Long
            ' The main transaction on the primary database purges movements, applies the chosen
            ' opening, opens the next period and marks the old one. A failure rolls all of this
            ' back, while the archive already created and locked stays in place.
            Using cn As New SqlConnection(primaryConnectionString)
                cn.Open()
                Using tx = cn.BeginTransaction(IsolationLevel.Serializable)
                    PurgeExplicitMovementTables(cn, tx, archiveName)
                    newOpeningId = ApplySelectedOpening(
                        cn, tx, runId, effectiveOpeningMode, analysis.NewPeriodFromDate)
                    RelinkCarriedFixedAssetDetails(cn, tx)
                    Dim nextPeriodId = CreateNextAnnualPeriod(
                        cn, tx, request, analysis, archiveName)
                    ' The old period row is pointed at the archive and flagged as imported, so its
                    ' data is now read from the archive database.
                    NonQuery(
                        cn, tx,
                        "UPDATE dbo.TblFinancialStatementPeriod SET SourceDatabaseName=@Archive,IsImported=1 WHERE PeriodID=@PeriodID",
                        Parameter("@Archive", SqlDbType.NVarChar, archiveName, 128),
                        Parameter("@PeriodID", SqlDbType.BigInt, request.PeriodID, 0))
                    UpdateYearStartDate(cn, tx, analysis.NewPeriodFromDate)
                    SetDatabaseState(
                        cn, tx, SilaFiscalDatabaseState.Active, runId, "قاعدة السنة النشطة")
                    ' An opening ID of 0 means no opening journal was created, so there is no
                    ' snapshot to verify against.
                    If newOpeningId <> 0 Then
                        VerifyOpeningSnapshot(cn, tx, runId, newOpeningId)
                    End If
                    ' A PeriodID of 0 means there is no period row to mark, so completion marking
                    ' is skipped.
                    If request.PeriodID <> 0 Then
                        MarkPeriodCompleted(cn, tx, request.PeriodID, runId, request.OldPeriodName)
                    End If
                    UpdateRun(cn, tx, runId, SilaFiscalYearClosingRunStatus.Completed,
                              archiveClosingId, newOpeningId, archiveName,
                              nextPeriodId, closingWarning)
                    tx.Commit()
                End Using
            End Using

            ' Both registrations run after the commit, and each is attempted even if the other
            ' fails. Their warnings are joined with a newline and appended to the success message.
            Dim registrationWarning = ""
            Try
                RegisterArchive(archiveName, request.ArchiveCompanyName, analysis, runId)
            Catch regEx As Exception
                registrationWarning = "اكتمل الترحيل، لكن تعذر إضافة الأرشيف إلى قائمة الشركات: " & regEx.Message
            End Try
            Try
                UpdateActiveRegistry(
                    primaryConnectionString, analysis.NewPeriodFromDate, analysis.NewPeriodToDate, runId)
            Catch regEx As Exception
                registrationWarning &= If(registrationWarning = "", "", Environment.NewLine) &
                    "اكتمل الترحيل، لكن تعذر تحديث سجل السنة النشطة: " & regEx.Message
            End Try
            ' The backup paths and errors are returned with the result so the user sees which
            ' restore points exist for the archived year.
            Return New VelratoFiscalYearClosingResult() With {
                .Success = True,
                .RunID = runId,
                .Status = SilaFiscalYearClosingRunStatus.Completed,
                .ClosingQaidID = archiveClosingId,
                .OpeningQaidID = newOpeningId,
                .ArchiveDatabaseName = archiveName,
                .PeriodID = request.PeriodID,
                .ApprovedIssueID = analysis.ApprovedIssueID,
                .PeriodFromDate = analysis.PeriodFromDate,
                .PeriodToDate = analysis.PeriodToDate,
                .NewPeriodFromDate = analysis.NewPeriodFromDate,
                .NewPeriodToDate = analysis.NewPeriodToDate,
                .BackupPath1 = backupPath1,
                .BackupPath2 = backupPath2,
                .BackupError1 = backupError1,
                .BackupError2 = backupError2,
                .EffectiveOpeningMode = effectiveOpeningMode,
                .OpeningFallbackMessage = openingMessage,
                .AccountingOverrideUsed = request.AllowAccountingOverride AndAlso analysis.HasAccountingWarnings,
                .Message = "تم إنشاء أرشيف السنة، ثم تهيئة السنة الجديدة بطريقة: " &
                           OpeningModeDescription(effectiveOpeningMode) &
                           If(openingMessage = "", "", Environment.NewLine & openingMessage) &
                           If(closingWarning = "", "", Environment.NewLine & closingWarning) &
                           If(registrationWarning = "", "", Environment.NewLine & registrationWarning) &
                           Environment.NewLine & "النسخة الاحتياطية الأولى: " & backupPath1 &
                           Environment.NewLine & "النسخة الاحتياطية الثانية: " & backupPath2
            }
        Catch ex As Exception
            ' The run is marked failed only when one was created. The user message states that the
            ' rollover did not complete and can be resumed from the wizard, followed by the
            ' exception text.
            If runId <> 0 Then TryMarkFailed(primaryConnectionString, runId, ex.Message)
            Return VelratoFiscalYearClosingResult.Fail(
                "توقفت عملية الترحيل بأمان. لم تُسجل كمكتملة ويمكن استكمالها من المعالج." &
                Environment.NewLine & ex.Message, runId)
        End Try
    End Function

End Class
