' Handles correcting a fiscal year that has already been archived into its own database, in three
' steps that must run in order. ReopenArchivedYear takes a verified backup, reverses the archive's
' closing journal and moves it from state 2 to the reopened state. BuildPriorYearAdjustment then
' requires that reopened state, checks a corrected approved issue against the live ledger and
' rebuilds the closing journal. It relocks the archive and saves each account's opening-balance
' difference as a pending adjustment in the company database. PostPriorYearAdjustment turns a
' pending adjustment into a journal, and the shared Tolerance decides which amounts count as zero
' throughout.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFiscalYearClosingService
    ''' <summary>
    ''' Amounts whose absolute value is 0.0005 or less are treated as zero, both when dropping a
    ''' line and when judging balance; a difference of 0.0004 is dropped while 0.0006 is kept.
    ''' </summary>
    Private Const Tolerance As Decimal = 0.0005D

#Region "Reopen archived year and approved correction"
    ''' <summary>
    ''' Never throws to the caller: every failure, including ones raised inside the try block, comes
    ''' back as a failed result carrying the exception message and run ID 0.
    ''' </summary>
    Public Shared Function ReopenArchivedYear(databaseName As String, reason As String) As VelratoFiscalYearClosingResult
        If SilaBranchMode.IsBranchDatabase Then
            Return VelratoFiscalYearClosingResult.Fail(BranchDatabaseLine, 0L)
        End If

        If Not VelratoFinancialStatementsSchemaService.HasPermission("AllowReopenFiscalYear", Nothing) Then
            Return VelratoFiscalYearClosingResult.Fail("لا تملك صلاحية إعادة فتح سنة مؤرشفة.", 0L)
        End If

        If String.IsNullOrWhiteSpace(reason) Then Return VelratoFiscalYearClosingResult.Fail("سبب إعادة فتح السنة إلزامي.", 0L)

        Dim companyConnection = VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing)
        Dim archive = NormalizeDatabaseName(databaseName)
        Dim archiveConnection = BuildDatabaseConnectionString(companyConnection, archive, False)
        ' Records that the updateability flag was switched to False, so the catch block undoes
        ' only a switch that actually happened; failures during the state check or backup leave
        ' nothing to undo.
        Dim reopenedUpdatability = False
        Try
            ' The state is read through a connection built with the last flag True, while all
            ' later work on the archive uses the one built with False.
            Dim archiveState = ToLong(ExecuteScalarValue(BuildDatabaseConnectionString(companyConnection, archive, True), "SELECT TOP(1) StateCode FROM dbo.TblFiscalYearDatabaseState WHERE StateID=1"))
            ' Only an archive in state 2 may be reopened; once reopened it is in state 3, so a
            ' second call fails here instead of reversing the closing journal twice.
            If archiveState <> 2 Then Throw New Exception("قاعدة الأرشيف ليست في حالة مؤرشفة مقفلة، أو سبق فتحها للتصحيح.")
            ' The backup is taken and verified before anything in the archive changes, so a failed
            ' backup aborts with the archive untouched.
            Dim backupPath = BuildBackupPath(archiveConnection, "BeforeArchiveReopen_", archive)
            BackupAndVerify(archiveConnection, backupPath)
            SetDatabaseUpdateability(companyConnection, archive, False)
            reopenedUpdatability = True

            Using connection As New SqlConnection(archiveConnection)
                connection.Open()
                ' Serializable isolation keeps the rollover lookup, the reversal and the state
                ' change consistent with each other until commit.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' When several rollover runs name the same archive, the highest RolloverID
                    ' wins.
                    Dim runID = ToLong(Scalar(connection, transaction, "SELECT TOP(1) RolloverID FROM dbo.TblFiscalYearRollover WHERE ArchiveDatabaseName=@DatabaseName ORDER BY RolloverID DESC", Parameter("@DatabaseName", SqlDbType.NVarChar, archive, 128)))
                    If runID = 0L Then Throw New Exception("لا توجد عملية ترحيل مرتبطة بقاعدة الأرشيف.")
                    Dim closingId = ToLong(Scalar(connection, transaction, "SELECT TOP(1) ClosingQaidID FROM dbo.TblFiscalYearRollover WHERE RolloverID=@RunID", Parameter("@RunID", SqlDbType.BigInt, runID, 0)))
                    If closingId = 0L Then Throw New Exception("القيد الختامي المرتبط بالأرشيف غير موجود.")
                    ' The reversing journal's ID, not the original closing journal's, is what the
                    ' caller receives as ClosingQaidID.
                    Dim reversalId = ReverseJournal(connection, transaction, closingId, runID, reason)
                    SetDatabaseState(connection, transaction, SilaFiscalDatabaseState.ArchivedReopened, runID, reason)
                    transaction.Commit()
                    ' The registry is updated only after the archive transaction commits, so a
                    ' rollback never leaves the registry at state 3.
                    UpdateArchiveRegistryState(archive, 3)
                    Return New VelratoFiscalYearClosingResult With {.Success = True, .RunID = runID, .Status = SilaFiscalYearClosingRunStatus.ArchiveClosed, .ClosingQaidID = reversalId, .ArchiveDatabaseName = archive, .Message = "تم أخذ نسخة احتياطية وعكس القيد الختامي وفتح الأرشيف للتصحيح."}
                End Using
            End Using
        Catch ex As Exception
            ' Restoring updateability is best effort; any error it raises is swallowed so the
            ' original failure message is the one returned.
            If reopenedUpdatability Then
                Try
                    SetDatabaseUpdateability(companyConnection, archive, True)
                Catch
                End Try
            End If
            Return VelratoFiscalYearClosingResult.Fail(ex.Message, 0L)
        End Try
    End Function

    ''' <summary>
    ''' Success stays False on every early exit and on any exception; only the message explains why.
    ''' </summary>
    Public Shared Function BuildPriorYearAdjustment(runId As Long, approvedIssueId As Long) As VelratoPriorYearAdjustmentResult
        Dim result As New VelratoPriorYearAdjustmentResult()
        If SilaBranchMode.IsBranchDatabase Then
            result.Message = BranchDatabaseLine
            Return result
        End If

        ' Both IDs must be positive; zero or negative values stop before any database access.
        If runId <= 0L OrElse approvedIssueId <= 0L Then
            result.Message = "حدد عملية الترحيل والإصدار المعتمد المصحح."
            Return result
        End If

        If Not VelratoFinancialStatementsSchemaService.HasPermission("AllowReopenFiscalYear", Nothing) Then
            result.Message = "لا تملك صلاحية تجهيز فروق سنة مؤرشفة معاد فتحها."
            Return result
        End If

        Dim companyConnection = VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing)
        Try
            ' The company-side run row supplies the archive name, the period bounds and
            ' NewPeriodID used further down.
            Dim run = LoadRun(companyConnection, runId)
            If run Is Nothing Then Throw New Exception("عملية الترحيل غير موجودة.")
            Dim archive = ToText(run("ArchiveDatabaseName"))
            Dim archiveConnection = BuildDatabaseConnectionString(companyConnection, archive, False)
            Dim periodTo = Convert.ToDateTime(run("PeriodToDate")).Date
            Dim periodFrom = Convert.ToDateTime(run("PeriodFromDate")).Date

            ' The issue must exist in the archive with StatusCode 2; any other status counts as
            ' not approved.
            Dim issue = ExecuteTableValue(archiveConnection, "SELECT TOP(1) LedgerFingerprint FROM dbo.TblFinancialStatementIssue WHERE IssueID=@IssueID AND StatusCode=2", Parameter("@IssueID", SqlDbType.BigInt, approvedIssueId, 0))
            If issue.Rows.Count = 0 Then Throw New Exception("الإصدار المصحح غير معتمد داخل قاعدة الأرشيف.")
            ' The archive's ledger fingerprint up to periodTo is recomputed and compared
            ' case-insensitively with the one stored on the issue, so any posting made after
            ' approval forces a new approved issue.
            Dim currentFingerprint = CalculateOperationalFingerprint(archiveConnection, periodTo)
            If Not String.Equals(ToText(issue.Rows(0)("LedgerFingerprint")), currentFingerprint, StringComparison.OrdinalIgnoreCase) Then
                Throw New Exception("الإصدار المصحح لا يطابق القيود الحالية في الأرشيف. حدّث القوائم ثم أنشئ واعتمد إصداراً جديداً.")
            End If

            ' Despite its name, archiveTransaction holds the archive connection; the transaction
            ' itself is the inner variable.
            Using archiveTransaction As New SqlConnection(archiveConnection)
                archiveTransaction.Open()
                Using transaction = archiveTransaction.BeginTransaction(IsolationLevel.Serializable)
                    ' Checking state 3 inside the serializable transaction makes the check, the
                    ' new closing journal and the relock one atomic unit.
                    If ToLong(Scalar(archiveTransaction, transaction, "SELECT TOP(1) StateCode FROM dbo.TblFiscalYearDatabaseState WHERE StateID=1")) <> 3 Then Throw New Exception("يجب إعادة فتح قاعدة الأرشيف قبل تجهيز فرق السنة السابقة.")
                    Dim closingId = CreateClosingJournal(archiveTransaction, transaction, runId, periodFrom, periodTo, True)
                    ' The archive's rollover row is repointed at the rebuilt closing journal and
                    ' given status 4.
                    NonQuery(archiveTransaction, transaction, "UPDATE dbo.TblFiscalYearRollover SET ClosingQaidID=@QaidID,StatusCode=@Status WHERE RolloverID=@RunID", Parameter("@QaidID", SqlDbType.BigInt, closingId, 0), Parameter("@Status", SqlDbType.Int, 4, 0), Parameter("@RunID", SqlDbType.BigInt, runId, 0))
                    SetDatabaseState(archiveTransaction, transaction, SilaFiscalDatabaseState.ArchivedLocked, runId, "أعيد إقفال الأرشيف بعد اعتماد التصحيح")
                    transaction.Commit()
                End Using
            End Using
            ' Mirrors the reopen in reverse: updateability back to True and registry back to 2,
            ' done only after the archive commit.
            SetDatabaseUpdateability(companyConnection, archive, True)
            UpdateArchiveRegistryState(archive, 2)

            ' Corrected balances come from the relocked archive and old ones from the company's
            ' opening snapshot; the union of both key sets makes an account missing on one side
            ' count as 0 there.
            Dim openingBalances = LoadConceptualOpeningBalances(BuildDatabaseConnectionString(companyConnection, archive, True), periodFrom, periodTo)
            Dim openedBalances = LoadSnapshotOpeningBalances(companyConnection, runId)
            Dim treeIds As New HashSet(Of Long)(openedBalances.Keys)
            treeIds.UnionWith(openingBalances.Keys)

            For Each treeId In treeIds.OrderBy(Function(value) value)
                Dim oldAmount = If(openedBalances.ContainsKey(treeId), openedBalances(treeId), 0D)
                Dim correctedAmount = If(openingBalances.ContainsKey(treeId), openingBalances(treeId), 0D)
                ' Example: snapshot 1,000 and corrected 1,250 give +250; an account with snapshot
                ' 500 and no corrected balance gives -500.
                Dim difference = correctedAmount - oldAmount
                If Math.Abs(difference) > Tolerance Then
                    Dim identity = LoadTreeIdentity(companyConnection, treeId)
                    result.Lines.Rows.Add(treeId, identity.Item1, identity.Item2, oldAmount, correctedAmount, difference)
                End If
            Next

            ' Differences must net to zero within Tolerance; by this point the archive is already
            ' relocked, so a failure here leaves it locked with no adjustment saved.
            If Math.Abs(result.Lines.AsEnumerable().Sum(Function(row) Convert.ToDecimal(row("DifferenceAmount")))) > Tolerance Then
                Throw New Exception("قيد فرق السنة السابقة غير متوازن؛ راجع ربط حسابات حقوق الملكية.")
            End If

            Dim adjustmentId As Long
            Using connection As New SqlConnection(companyConnection)
                connection.Open()
                Using transaction = connection.BeginTransaction()
                    ' The header starts at status 1, the pending state PostPriorYearAdjustment
                    ' requires, and the same batch returns its new identity value.
                    adjustmentId = ToLong(Scalar(connection, transaction, "INSERT INTO dbo.TblFiscalYearAdjustment(RolloverID,ApprovedIssueID,StatusCode,Reason,CreatedUser,CreatedDate) VALUES(@RunID,@IssueID,1,N'تصحيح أرصدة افتتاحية لسنة سابقة',@UserID,SYSDATETIME());SELECT CAST(SCOPE_IDENTITY() AS bigint);", Parameter("@RunID", SqlDbType.BigInt, runId, 0), Parameter("@IssueID", SqlDbType.BigInt, approvedIssueId, 0), Parameter("@UserID", SqlDbType.BigInt, CurrentUserID(), 0)))
                    ' With no differing accounts the header is still saved, just without lines.
                    For Each row As DataRow In result.Lines.Rows
                        NonQuery(connection, transaction, "INSERT INTO dbo.TblFiscalYearAdjustmentLine(AdjustmentID,TreeID,OldAmount,CorrectedAmount,DifferenceAmount) VALUES(@AdjustmentID,@TreeID,@Old,@Corrected,@Difference)", Parameter("@AdjustmentID", SqlDbType.BigInt, adjustmentId, 0), Parameter("@TreeID", SqlDbType.BigInt, row("TreeID"), 0), DecimalParameter("@Old", row("OldAmount")), DecimalParameter("@Corrected", row("CorrectedAmount")), DecimalParameter("@Difference", row("DifferenceAmount")))
                    Next
                    transaction.Commit()
                    result.AdjustmentID = adjustmentId
                End Using
            End Using

            ' A failed comparative refresh does not fail the operation; its message is appended as
            ' a warning to the success text.
            Dim comparativeWarning = ""
            Dim newPeriodId = ToLong(run("NewPeriodID"))
            If newPeriodId > 0L Then
                Dim comparativeResult = SilaFinancialStatementsService.ImportComparative(archive, periodFrom, periodTo, newPeriodId)
                If Not comparativeResult.Success Then
                    comparativeWarning = Environment.NewLine & "تنبيه: تعذر تحديث لقطة المقارنة تلقائياً. افتح القوائم المالية ← استيراد المقارنة، واختر قاعدة الأرشيف المصححة. " & comparativeResult.Message
                End If
            End If

            result.Success = True
            ' The message depends on whether any differing lines were found, with any comparative
            ' warning added at the end.
            result.Message = If(result.Lines.Rows.Count = 0, "لا توجد فروق تستلزم قيد تصحيح.", "تم تجهيز فروق السنة السابقة للمراجعة والاعتماد.") & comparativeWarning
        Catch ex As Exception
            result.Message = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Posts a pending adjustment once; any failure rolls back the journal, the status change and
    ''' the note together.
    ''' </summary>
    Public Shared Function PostPriorYearAdjustment(adjustmentId As Long) As VelratoPriorYearAdjustmentResult
        Dim result As New VelratoPriorYearAdjustmentResult()
        If SilaBranchMode.IsBranchDatabase Then
            result.Message = BranchDatabaseLine
            Return result
        End If

        If Not VelratoFinancialStatementsSchemaService.HasPermission("AllowPostPriorYearAdjustment", Nothing) Then
            result.Message = "لا تملك صلاحية اعتماد قيد تصحيح سنة سابقة."
            Return result
        End If

        Dim companyConnection = VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing)
        Try
            Using connection As New SqlConnection(companyConnection)
                connection.Open()
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    ' UPDLOCK and HOLDLOCK under serializable isolation hold the header row, so
                    ' two concurrent posts cannot both read status 1; a missing row reads as 0 and
                    ' is reported as not found.
                    Dim status = ToLong(Scalar(connection, transaction, "SELECT StatusCode FROM dbo.TblFiscalYearAdjustment WITH(UPDLOCK,HOLDLOCK) WHERE AdjustmentID=@AdjustmentID", Parameter("@AdjustmentID", SqlDbType.BigInt, adjustmentId, 0)))
                    If status = 0L Then Throw New Exception("تسوية السنة السابقة غير موجودة.")
                    If status <> 1L Then Throw New Exception("تم ترحيل هذه التسوية سابقاً.")
                    ' Lines at or below Tolerance are left out of the journal, and the remaining
                    ' lines must still net to zero.
                    Dim lines = Table(connection, transaction, "SELECT TreeID,DifferenceAmount FROM dbo.TblFiscalYearAdjustmentLine WHERE AdjustmentID=@AdjustmentID AND ABS(DifferenceAmount)>@Tolerance", Parameter("@AdjustmentID", SqlDbType.BigInt, adjustmentId, 0), DecimalParameter("@Tolerance", Tolerance))
                    If Math.Abs(lines.AsEnumerable().Sum(Function(row) Convert.ToDecimal(row("DifferenceAmount")))) > Tolerance Then Throw New Exception("قيد التصحيح غير متوازن.")
                    Dim rolloverId = ToLong(Scalar(connection, transaction, "SELECT RolloverID FROM dbo.TblFiscalYearAdjustment WHERE AdjustmentID=@AdjustmentID", Parameter("@AdjustmentID", SqlDbType.BigInt, adjustmentId, 0)))
                    Dim date0 = Scalar(connection, transaction, "SELECT TOP(1) YearStartDate FROM dbo.TblProgSetting")
                    ' The journal is dated at YearStartDate from settings, falling back to today
                    ' when that value is missing or null.
                    Dim adjustmentDate = If(date0 Is Nothing OrElse date0 Is DBNull.Value, Date.Today, Convert.ToDateTime(date0).Date)
                    ' Each selected line's DifferenceAmount column supplies the amount per tree
                    ' ID, and the rollover ID is passed along with them.
                    Dim journalId = CreateJournal(connection, transaction, adjustmentDate, "تعديل أرصدة افتتاحية لسنة سابقة", False, False, rolloverId, lines, "DifferenceAmount")
                    NonQuery(connection, transaction, "UPDATE dbo.TblFiscalYearAdjustment SET StatusCode=2,PostedQaidID=@QaidID,ApprovedUser=@UserID,ApprovedDate=SYSDATETIME() WHERE AdjustmentID=@AdjustmentID", Parameter("@QaidID", SqlDbType.BigInt, journalId, 0), Parameter("@UserID", SqlDbType.BigInt, CurrentUserID(), 0), Parameter("@AdjustmentID", SqlDbType.BigInt, adjustmentId, 0))
                    ' Finds the newest non-deleted period of kind 1 whose range contains the
                    ' adjustment date; if one exists, note 34 for that period is reopened when
                    ' present or inserted with placeholder text, and with no such period this step
                    ' does nothing.
                    NonQuery(connection, transaction, "DECLARE @PeriodID bigint=(SELECT TOP(1) PeriodID FROM dbo.TblFinancialStatementPeriod WHERE PeriodKind=1 AND ISNULL(Del,0)<>1 AND @AdjustmentDate BETWEEN FromDate AND ToDate ORDER BY PeriodID DESC);IF @PeriodID IS NOT NULL MERGE dbo.TblFinancialStatementPeriodNote AS target USING(SELECT @PeriodID PeriodID,N'34' NoteCode) source ON target.PeriodID=source.PeriodID AND target.NoteCode=source.NoteCode WHEN MATCHED THEN UPDATE SET IsCompleted=0,IsNotApplicable=0,NotApplicableReason=N'',Del=0,EditUser=@UserID,EditDate=CAST(GETDATE() AS date),EditTime=CAST(GETDATE() AS time) WHEN NOT MATCHED THEN INSERT(PeriodID,NoteCode,NoteText,IsCompleted,IsNotApplicable,NotApplicableReason,SaveUser,SaveDate,SaveTime,Del) VALUES(@PeriodID,N'34',N'تم تسجيل قيد تعديل أرصدة افتتاحية لسنة سابقة. يجب استكمال طبيعة الخطأ وقيمة التصحيح وأثره في المقارنة.',0,0,N'',@UserID,CAST(GETDATE() AS date),CAST(GETDATE() AS time),0);", Parameter("@AdjustmentDate", SqlDbType.Date, adjustmentDate, 0), Parameter("@UserID", SqlDbType.BigInt, CurrentUserID(), 0))
                    transaction.Commit()
                    result.Success = True
                    result.AdjustmentID = adjustmentId
                    result.QaidID = journalId
                    result.Message = "تم اعتماد وترحيل قيد تعديل أرصدة السنة السابقة."
                End Using
            End Using
        Catch ex As Exception
            result.Message = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Lists every rollover run, newest first; a null connection string is passed to
    ''' ResolveConnectionString like everywhere else in this class.
    ''' </summary>
    Public Shared Function LoadRuns(Optional connectionString As String = Nothing) As DataTable
        Return ExecuteTableValue(VelratoFinancialStatementsSchemaService.ResolveConnectionString(connectionString), "SELECT RolloverID,PeriodID,ModeCode,StatusCode,ArchiveDatabaseName,PeriodFromDate,PeriodToDate,NewPeriodFromDate,NewPeriodToDate,ClosingQaidID,OpeningQaidID,HasAccountingOverride,OverrideReason,OverrideUser,OverrideDate,LastError,CreatedDate,CompletedDate FROM dbo.TblFiscalYearRollover ORDER BY RolloverID DESC")
    End Function
#End Region

End Class
