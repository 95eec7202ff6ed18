' Runs the branches check of fiscal year closing and the write-side steps that record a closing
' run, post the closing journal and capture opening balances. AnalyzeBranchesReadOnly builds a
' bare analysis, lets AddBranchesStep classify branch and device rows into one BRANCHES step, and
' hands it to CompleteAnalysis. On the write side, CreateRun inserts the rollover row and returns
' its identity. That run ID then ties the closing journal, its reversal and the balance snapshot
' rows together. Every write method runs on the caller's connection and transaction.
' CaptureRequestedSnapshots uses savepoints on that transaction and reads the shared field
' _openingBalancingNote.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaFiscalYearClosingService

    ''' <summary>
    ''' Classifies each row of BranchesSql by Kind and ends with exactly one BRANCHES step.
    ''' Separated branches, pending open documents and the refresh line go into warnings. Later
    ''' separations, failed documents and silent devices go into waiting. Unrecognised kinds are
    ''' ignored.
    ''' </summary>
    Private Shared Sub AddBranchesStep(result As VelratoFiscalYearClosingAnalysisResult, connectionString As String)
        Dim branches As DataTable = ExecuteTableValue(connectionString, BranchesSql,
            {Parameter("@to", SqlDbType.Date, result.PeriodToDate.Date, 0)})
        Dim warnings As New List(Of String)
        Dim waiting As New List(Of String)
        ' Names are compared case-insensitively, so "A" and "a" count as one unit and are warned
        ' about once.
        Dim active As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Holds, per unit, the earliest separation date that falls after the year end.
        Dim inactive As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)
        Dim hasQueueDatabase = False
        Dim pendingOpenCount As Long = 0
        Dim pendingFailedCount As Long = 0
        Dim silentUnits As New List(Of String)
        For Each row As DataRow In branches.Rows
            Dim kind As String = ToText(row("Kind"))
            Dim name As String = ToText(row("Name"))
            ' The loop still reads the remaining rows, but any branch_db row makes the method
            ' return with BranchDatabaseLine and drop everything else collected.
            If kind = "branch_db" Then
                hasQueueDatabase = True
                Continue For
            ElseIf kind = "copy" OrElse kind = "loan" Then
                ' copy and loan rows without a Since date are skipped entirely.
                If IsDBNull(row("Since")) Then Continue For
                Dim separatedOn As Date = Convert.ToDateTime(row("Since"), CultureInfo.InvariantCulture).Date
                ' An empty name becomes "-", so all unnamed units share one key in both
                ' collections.
                Dim unitName As String = If(name = "", "-", name)
                ' Uses <=, so a unit separated on the year end itself is treated as possibly
                ' missing this year's work, not as one that will only receive waiting documents.
                If separatedOn <= result.PeriodToDate.Date Then
                    If active.Add(unitName) Then warnings.Add("الفرع «" & unitName & "» منفصل منذ " & separatedOn.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " وقد يكون فيه عمل من هذه السنة لم يصل.")
                Else
                    ' Keeps the smaller date when a unit appears more than once with dates after
                    ' the year end.
                    If Not inactive.ContainsKey(unitName) OrElse inactive(unitName) > separatedOn Then inactive(unitName) = separatedOn
                End If
            ElseIf kind = "open" Then
                pendingOpenCount += ToLong(row("N"))
            ElseIf kind = "failed" Then
                pendingFailedCount += ToLong(row("N"))
            ElseIf kind = "silent" Then
                ' Each silent device is listed as "name (yyyy-MM-dd)", or "name (-)" when Since is
                ' null.
                silentUnits.Add(name & " (" & If(Not IsDBNull(row("Since")), Convert.ToDateTime(row("Since"), CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "-") & ")")
            End If
        Next
        ' In a branch database the step fails with BranchDatabaseLine regardless of any other row
        ' read.
        If hasQueueDatabase Then AddStep(result, "BRANCHES", BranchesStepName, False, BranchDatabaseLine, False) : Return
        ' The refresh line is added only when separated-branch warnings exist, so it sits right
        ' after them and before the pending-open count.
        If warnings.Count > 0 Then warnings.Add(BranchRefreshLine)
        If pendingOpenCount > 0 Then warnings.Add(pendingOpenCount.ToString(CultureInfo.InvariantCulture) & " مستندًا من الفروع أو الأجهزة دون اتصال بتاريخ هذه السنة لم يُعالج بعد في الشركة. انتظر حتى يُعالج في «مركز المزامنة» ثم أقفل السنة.")
        For Each pair In inactive
            ' Units already warned as separated on or before the year end are not repeated in the
            ' waiting list.
            If Not active.Contains(pair.Key) Then waiting.Add("الفرع «" & pair.Key & "» منفصل منذ " & pair.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " بعد نهاية السنة؛ مستند يُكتب فيه بتاريخ هذه السنة سيصل منتظرًا.")
        Next
        If pendingFailedCount > 0 Then waiting.Add(pendingFailedCount.ToString(CultureInfo.InvariantCulture) & " مستندًا من الأجهزة بتاريخ هذه السنة لم يُحفظ في الشركة؛ راجعه في «مركز المزامنة».")
        If silentUnits.Count > 0 Then waiting.Add("أجهزة دون اتصال لم ترسل شيئًا منذ نهاية السنة وقد يكون فيها عمل منها: " & String.Join("، ", silentUnits) & ".")
        ' Any warning makes the step fail with warnings followed by waiting lines and a final
        ' False flag. Only waiting lines gives a failed step with the final flag True. With
        ' neither, the step passes.
        If warnings.Count > 0 Then
            AddStep(result, "BRANCHES", BranchesStepName, False, String.Join(Environment.NewLine, warnings.Concat(waiting)), False)
        ElseIf waiting.Count > 0 Then
            AddStep(result, "BRANCHES", BranchesStepName, False, String.Join(Environment.NewLine, waiting), True)
        Else
            AddStep(result, "BRANCHES", BranchesStepName, True, "لا فروع منفصلة ولا مستندات من الأجهزة تنتظر من هذه السنة.", False)
        End If
    End Sub

    ''' <summary>
    ''' Only PeriodToDate is filled before the branch check; all other analysis fields are left for
    ''' CompleteAnalysis.
    ''' </summary>
    Friend Shared Function AnalyzeBranchesReadOnly(connectionString As String, periodToDate As Date) As VelratoFiscalYearClosingAnalysisResult

        Dim analysis As New VelratoFiscalYearClosingAnalysisResult With {.PeriodToDate = periodToDate.Date}

        ' In branch database mode no query is run at all.
        If SilaBranchMode.IsBranchDatabase Then
            AddStep(analysis, "BRANCHES", BranchesStepName, False, BranchDatabaseLine, False)
        Else
            AddBranchesStep(analysis, connectionString)
        End If

        Return CompleteAnalysis(analysis)

    End Function

    ''' <summary>
    ''' Turns a failed analysis into a failed closing result with code 0, carrying its period,
    ''' archive, opening and override fields so the caller still sees what was analysed.
    ''' </summary>
    Private Shared Function FromAnalysisFailure(
                analysis As VelratoFiscalYearClosingAnalysisResult
            ) As VelratoFiscalYearClosingResult

        Dim result = VelratoFiscalYearClosingResult.Fail(analysis.Message, 0)
        result.PeriodID = analysis.PeriodID
        result.ApprovedIssueID = analysis.ApprovedIssueID
        result.PeriodFromDate = analysis.PeriodFromDate
        result.PeriodToDate = analysis.PeriodToDate
        result.NewPeriodFromDate = analysis.NewPeriodFromDate
        result.NewPeriodToDate = analysis.NewPeriodToDate
        result.SuggestedArchiveDatabaseName = analysis.SuggestedArchiveDatabaseName
        result.EffectiveOpeningMode = analysis.EffectiveOpeningMode
        result.OpeningFallbackMessage = analysis.OpeningFallbackMessage
        result.CanExecuteWithOverride = analysis.CanExecuteWithOverride
        result.HasHardBlockers = analysis.HasHardBlockers
        result.HasAccountingWarnings = analysis.HasAccountingWarnings
        ' Copy duplicates the steps table, so later changes to the analysis steps do not show up
        ' in the result.
        result.Steps = analysis.Steps.Copy()
        Return result

    End Function

    ''' <summary>
    ''' Inserts the rollover row with status 1 and returns the new RolloverID from SCOPE_IDENTITY in
    ''' the same batch.
    ''' </summary>
    Private Shared Function CreateRun(connection As SqlConnection,
                                      transaction As SqlTransaction,
                                      request As SilaFiscalYearClosingRequest,
                                      analysis As VelratoFiscalYearClosingAnalysisResult,
                                      Optional archiveName As String = Nothing) As Long

        ' An override is recorded only when the request allows it and there is something to
        ' override. For example, AllowAccountingOverride with no warnings, no backup override and
        ' no accepted fallback stores HasOverride as 0, with NULL user and date and empty reason
        ' and details.
        Dim overrideSaved = request.AllowAccountingOverride AndAlso
            (analysis.HasAccountingWarnings OrElse
             request.AllowBackupOverride OrElse
             request.AcceptOpeningFallback)

        Dim sql =
            "INSERT INTO dbo.TblFiscalYearRollover(" & _
            "PeriodID,ApprovedIssueID,ModeCode,OpeningModeCode,CreateArchiveClosingJournal,StatusCode,ArchiveDatabaseName," & _
            "PeriodFromDate,PeriodToDate,NewPeriodFromDate,NewPeriodToDate,ApprovedFingerprint,HasAccountingOverride," & _
            "OverrideReason,OverrideUser,OverrideDate,OverrideDetails,CreatedUser,CreatedDate" & _
            ") VALUES(" & _
            "@PeriodID,@IssueID,@Mode,@OpeningMode,@CreateArchiveClosing,@Status,@Archive," & _
            "@FromDate,@ToDate,@NewFrom,@NewTo,@Fingerprint,@HasOverride,@OverrideReason," & _
            "@OverrideUser,@OverrideDate,@OverrideDetails,@UserID,SYSDATETIME()" & _
            ");SELECT CAST(SCOPE_IDENTITY() AS bigint);"

        ' A PeriodID or ApprovedIssueID of 0 and a blank fingerprint are stored as NULL rather
        ' than as zero or empty text.
        Dim value = Scalar(connection, transaction, sql,
            {Parameter("@PeriodID", SqlDbType.BigInt,
                       If(request.PeriodID = 0, CObj(DBNull.Value), request.PeriodID), 0),
             Parameter("@IssueID", SqlDbType.BigInt,
                       If(analysis.ApprovedIssueID = 0, CObj(DBNull.Value), analysis.ApprovedIssueID), 0),
             Parameter("@Mode", SqlDbType.Int, CInt(request.Mode), 0),
             Parameter("@OpeningMode", SqlDbType.Int, CInt(request.OpeningMode), 0),
             Parameter("@CreateArchiveClosing", SqlDbType.Bit, request.CreateArchiveClosingJournal, 0),
             Parameter("@Status", SqlDbType.Int, 1, 0),
             NullableTextParameter("@Archive", archiveName, 128),
             Parameter("@FromDate", SqlDbType.Date, analysis.PeriodFromDate, 0),
             Parameter("@ToDate", SqlDbType.Date, analysis.PeriodToDate, 0),
             Parameter("@NewFrom", SqlDbType.Date, analysis.NewPeriodFromDate, 0),
             Parameter("@NewTo", SqlDbType.Date, analysis.NewPeriodToDate, 0),
             Parameter("@Fingerprint", SqlDbType.VarChar,
                       If(String.IsNullOrWhiteSpace(analysis.LedgerFingerprint),
                          CObj(DBNull.Value), analysis.LedgerFingerprint), 64),
             Parameter("@HasOverride", SqlDbType.Bit, overrideSaved, 0),
             NullableTextParameter("@OverrideReason", If(overrideSaved, request.OverrideReason, ""), 1000),
             Parameter("@OverrideUser", SqlDbType.BigInt, If(overrideSaved, CObj(CurrentUserID()), DBNull.Value), 0),
             Parameter("@OverrideDate", SqlDbType.DateTime2, If(overrideSaved, CObj(DateTime.Now), DBNull.Value), 0),
             NullableTextParameter("@OverrideDetails", If(overrideSaved, BuildOverrideDetails(analysis), ""), -1),
             Parameter("@UserID", SqlDbType.BigInt, CurrentUserID(), 0)})

        Return ToLong(value)

    End Function

    ''' <summary>
    ''' Lists every step that is both blocking and overridable as "code | name | details", one per
    ''' line. Returns empty text when there is no analysis or no steps table.
    ''' </summary>
    Private Shared Function BuildOverrideDetails(
                analysis As VelratoFiscalYearClosingAnalysisResult
            ) As String

        If analysis Is Nothing OrElse analysis.Steps Is Nothing Then Return ""

        Dim builder As New StringBuilder()
        For Each row As DataRow In analysis.Steps.Rows
            If ToBoolean(row("CanOverride")) AndAlso ToBoolean(row("IsBlocking")) Then
                ' Writes the line break before every entry except the first, so the text never
                ' ends with a newline.
                If builder.Length > 0 Then builder.AppendLine()
                builder.Append(ToText(row("StepCode"))).Append(" | ").Append(ToText(row("StepName"))).Append(" | ").Append(ToText(row("Details")))
            End If
        Next
        Return builder.ToString()

    End Function

    ''' <summary>
    ''' Builds a journal dated toDate that zeroes each temporary account balance. The offsets go to
    ''' retained earnings, or for OCI items to an equity component account, summed per cost centre,
    ''' currency and rate. Unless forceNewVersion is set, an existing journal of the run is returned
    ''' instead.
    ''' </summary>
    Private Shared Function CreateClosingJournal(
                connection As SqlConnection,
                transaction As SqlTransaction,
                runID As Long,
                fromDate As Date,
                toDate As Date,
                Optional forceNewVersion As Boolean = False
            ) As Long

        ' Reuse the stored last version of this run's closing journal
        ' unless the caller forces a new version.
        If Not forceNewVersion Then
            ' Takes the lowest non-deleted QaidID of this run that is flagged as the last version.
            Dim existing As Long = ToLong(Scalar(connection, transaction,
                "SELECT TOP(1) QaidID FROM dbo.TblQaidNo WHERE RolloverID=@RunID AND ISNULL(IsQaidLast,0)=1 AND ISNULL(Del,0)<>1 ORDER BY QaidID",
                {Parameter("@RunID", SqlDbType.BigInt, runID, 0)}))
            If existing <> 0 Then Return existing
        End If

        ' Throws when there are no lines. The retained earnings account is then required even if
        ' every line turns out to be an OCI item.
        Dim temporary = LoadTemporaryClosingLines(connection, transaction, fromDate, toDate)
        If temporary.Rows.Count = 0 Then
            Throw New Exception("لا توجد أرصدة حسابات مؤقتة مؤكدة لإنشاء القيد الختامي.")
        End If

        Dim retainedEarningsTreeID = LoadRetainedEarningsTree(connection, transaction)
        If retainedEarningsTreeID = 0 Then
            Throw New Exception("حساب الأرباح المرحلة غير مضبوط.")
        End If

        ' Column names match what CreateJournal reads, with "Amount" passed as the amount column.
        Dim lines As New DataTable()
        lines.Columns.Add("TreeID", GetType(Long))
        lines.Columns.Add("TreeCostID", GetType(Long))
        lines.Columns.Add("CurrID", GetType(Long))
        lines.Columns.Add("CurrSarf", GetType(Decimal))
        lines.Columns.Add("Amount", GetType(Decimal))

        ' Plain offsets are keyed by cost, currency and rate, and OCI offsets also by the target
        ' equity account, so each distinct combination yields one offset line.
        Dim plainAggregate As New Dictionary(Of Tuple(Of Long, Long, Decimal), Decimal)()
        Dim splitAggregate As New Dictionary(Of Tuple(Of Long, Long, Long, Decimal), Decimal)()

        For Each row As DataRow In temporary.Rows
            Dim balance = ToDecimal(row("Amount"))
            ' Balances within 0.0005 of zero are treated as already closed and produce no lines.
            If Math.Abs(balance) <= 0.0005D Then Continue For

            Dim accountCostID = ToLong(row("TreeCostID"))
            Dim currencyID = ToLong(row("CurrID"))
            Dim currencyRate = ToDecimal(row("CurrSarf"))
            ' A rate of 0 is stored and grouped as 1, so such lines merge with rate-1 lines of the
            ' same cost and currency.
            If currencyRate = 0 Then currencyRate = 1D

            ' The account line carries the negated balance while the offset bucket gets the
            ' balance itself. A balance of 150 therefore gives -150 on the account and +150 toward
            ' the offset.
            lines.Rows.Add(
                ToLong(row("TreeID")),
                accountCostID,
                currencyID,
                currencyRate,
                -balance)

            ' A non-empty OciCode sends the offset to the account mapped from EquityComponentCode,
            ' looked up per row. A missing mapping aborts the whole journal.
            If ToText(row("OciCode")) <> "" Then
                Dim componentCode = ToText(row("EquityComponentCode"))
                Dim equityTreeID = LoadEquityTargetTree(connection, transaction, componentCode)
                If equityTreeID = 0 Then
                    Throw New Exception("بند دخل شامل آخر غير مربوط بمكون حقوق ملكية مقابل: " & ToText(row("OciCode")))
                End If
                Dim splitKey = Tuple.Create(equityTreeID, accountCostID, currencyID, currencyRate)
                If Not splitAggregate.ContainsKey(splitKey) Then splitAggregate(splitKey) = 0D
                splitAggregate(splitKey) += balance
            Else
                Dim plainKey = Tuple.Create(accountCostID, currencyID, currencyRate)
                If Not plainAggregate.ContainsKey(plainKey) Then plainAggregate(plainKey) = 0D
                plainAggregate(plainKey) += balance
            End If
        Next

        ' Buckets that net out, such as +100 and -100 under one key, produce no retained earnings
        ' line.
        For Each bucket In plainAggregate
            If Math.Abs(bucket.Value) > 0.0005D Then
                lines.Rows.Add(retainedEarningsTreeID, bucket.Key.Item1, bucket.Key.Item2, bucket.Key.Item3, bucket.Value)
            End If
        Next

        For Each bucket In splitAggregate
            If Math.Abs(bucket.Value) > 0.0005D Then
                lines.Rows.Add(bucket.Key.Item1, bucket.Key.Item2, bucket.Key.Item3, bucket.Key.Item4, bucket.Value)
            End If
        Next

        ' Account lines and bucket totals cancel exactly except for buckets dropped as near zero.
        ' The journal is refused if the total still exceeds 0.0005.
        If Math.Abs(lines.AsEnumerable().Sum(Function(row) ToDecimal(row("Amount")))) > 0.0005D Then
            Throw New Exception("تعذر موازنة القيد الختامي.")
        End If

        Return CreateJournal(connection, transaction, toDate,
            "قيد إقفال السنة المالية", False, True, runID, lines, "Amount")

    End Function

    ''' <summary>
    ''' Posts a new journal built from the non-deleted lines of the given journal. Amounts are
    ''' read as credit minus debit, and the journal is dated today, not the closed year's end.
    ''' </summary>
    Private Shared Function ReverseJournal(
                connection As SqlConnection,
                transaction As SqlTransaction,
                qaidID As Long,
                runID As Long,
                reason As String
            ) As Long

        ' Non-deleted lines are reused with their account, cost, currency and rate, and the new
        ' journal is linked to the same run ID.
        Dim oldLines = Table(connection, transaction,
            "SELECT TreeID,TreeCostID,CurrID,CurrSarf,ISNULL(da,0)-ISNULL(ma,0) Amount " &
            "FROM dbo.TblQaid WHERE QaidID=@QaidID AND ISNULL(Del,0)<>1",
            {Parameter("@QaidID", SqlDbType.BigInt, qaidID, 0)})
        Return CreateJournal(connection, transaction, Date.Today,
            "عكس قيد إقفال سنة مؤرشفة: " & reason, False, True, runID, oldLines, "Amount")

    End Function

    ''' <summary>
    ''' Captures the opening snapshot for the requested mode and returns the mode actually used.
    ''' Failures fall back one level only when AcceptOpeningFallback is set, and the final mode and
    ''' messages are written back to the run row.
    ''' </summary>
    Private Shared Function CaptureRequestedSnapshots(
                connection As SqlConnection,
                transaction As SqlTransaction,
                runID As Long,
                request As SilaFiscalYearClosingRequest,
                analysis As VelratoFiscalYearClosingAnalysisResult,
                ByRef fallbackMessage As String
            ) As SilaFiscalYearOpeningMode

        fallbackMessage = ""
        Dim effectiveMode = request.OpeningMode

        If effectiveMode = SilaFiscalYearOpeningMode.LegacyCardBalances Then
            CaptureLegacyAccountSnapshot(connection, transaction, runID)
        Else
            ' The savepoint lets a failed snapshot be undone without losing the run row and
            ' earlier work in the same transaction.
            transaction.Save("BeforeOpeningSnapshot")
            Try
                ' The shared field is cleared first so a note left by an earlier call is not
                ' reported. Whatever CaptureAccountSnapshot leaves in it becomes the fallback
                ' message.
                _openingBalancingNote = ""
                CaptureAccountSnapshot(connection, transaction, runID, analysis.PeriodFromDate, analysis.PeriodToDate)
                If Not String.IsNullOrEmpty(_openingBalancingNote) Then fallbackMessage = _openingBalancingNote
            Catch ex As Exception
                ' Without accepted fallback the exception propagates and the transaction is left
                ' to the caller.
                If request.AcceptOpeningFallback Then
                    transaction.Rollback("BeforeOpeningSnapshot")
                    CaptureLegacyAccountSnapshot(connection, transaction, runID)
                    effectiveMode = SilaFiscalYearOpeningMode.LegacyCardBalances
                    fallbackMessage = "تعذر تكوين قيد افتتاحي متوازن، فتم التحول بموافقة المحاسب إلى ترصيد افتتاحي مباشر (دون مستندات): " & ex.Message
                Else
                    Throw
                End If
            End Try
        End If

        ' Inventory capture runs only for OpeningJournalAndInventory, so after an account fallback
        ' to LegacyCardBalances it is skipped.
        If effectiveMode = SilaFiscalYearOpeningMode.OpeningJournalAndInventory Then
            transaction.Save("BeforeInventorySnapshot")
            Try
                ' A missing TblFatoraFirstNo table, or no non-deleted sheet of DocumentType 6,
                ' throws inside the Try so it can fall back like any capture failure.
                If Not TableExists(connection, transaction, "TblFatoraFirstNo") OrElse
                   ToLong(Scalar(connection, transaction,
                       "SELECT TOP(1) SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=6 ORDER BY SheetID")) = 0 Then
                    Throw New Exception("دفتر مخزون أول المدة أو جدول ترقيمه غير موجود.")
                End If
                CaptureInventorySnapshot(connection, transaction, runID, analysis.PeriodToDate)
            Catch ex As Exception
                If request.AcceptOpeningFallback Then
                    transaction.Rollback("BeforeInventorySnapshot")
                    effectiveMode = SilaFiscalYearOpeningMode.OpeningJournalOnly
                    ' A second fallback message is appended on a new line after the first.
                    If fallbackMessage <> "" Then fallbackMessage &= Environment.NewLine
                    fallbackMessage &= "تعذر تجهيز مخزون أول المدة، فتم التحول بموافقة المحاسب إلى افتتاح بقيد محاسبي: " & ex.Message
                Else
                    Throw
                End If
            End Try
        End If

        ' NULLIF stores an empty fallback message as NULL.
        NonQuery(connection, transaction,
            "UPDATE dbo.TblFiscalYearRollover SET OpeningModeCode=@OpeningMode,OpeningFallbackMessage=NULLIF(@Fallback,N'') WHERE RolloverID=@RunID",
            {Parameter("@OpeningMode", SqlDbType.Int, CInt(effectiveMode), 0),
             Parameter("@Fallback", SqlDbType.NVarChar, fallbackMessage, -1),
             Parameter("@RunID", SqlDbType.BigInt, runID, 0)})
        Return effectiveMode

    End Function

    ''' <summary>
    ''' Rebuilds the run's snapshot from card balances. First come TblTreeMelsavel amounts per
    ''' account, cost, currency and rate, then TblTree card balances for accounts not already
    ''' present. Both are filtered by the legacy predicate and the 0.0005 tolerance, with opening
    ''' equal to closing.
    ''' </summary>
    Private Shared Sub CaptureLegacyAccountSnapshot(connection As SqlConnection, transaction As SqlTransaction, runID As Long)

        Dim predicate = BuildLegacyCarryPredicate(connection, transaction)

        ' The leading DELETE lets the capture be repeated for the same run. Example: two rows for
        ' one account in one currency, rate 0, amounts 10 and 5, give one row with rate 1 and
        ' amount 15.
        NonQuery(connection, transaction,
            "DELETE FROM dbo.TblFiscalYearRolloverBalance WHERE RolloverID=@RunID;" & _
            "INSERT INTO dbo.TblFiscalYearRolloverBalance(RolloverID,TreeID,TreeCostID,CurrID,CurrSarf,ClosingAmount,OpeningAmount,PositionCode,PerformanceCode,OciCode,EquityComponentCode) " & _
            "SELECT @RunID,r.TreeID,ISNULL(r.TreeCostID,0),ISNULL(r.CurrID,0),CASE WHEN ISNULL(r.AvgCurrSarf,0)=0 THEN 1 ELSE r.AvgCurrSarf END,SUM(ISNULL(r.TreeCurrMelsavel,0))*CASE WHEN ISNULL(r.AvgCurrSarf,0)=0 THEN 1 ELSE r.AvgCurrSarf END,SUM(ISNULL(r.TreeCurrMelsavel,0))*CASE WHEN ISNULL(r.AvgCurrSarf,0)=0 THEN 1 ELSE r.AvgCurrSarf END,'LEGACY_CARD','','','' " & _
            "FROM dbo.TblTreeMelsavel r INNER JOIN dbo.ViewTree v ON v.TreeID=r.TreeID " & _
            "WHERE (" & predicate & ") GROUP BY r.TreeID,ISNULL(r.TreeCostID,0),ISNULL(r.CurrID,0),CASE WHEN ISNULL(r.AvgCurrSarf,0)=0 THEN 1 ELSE r.AvgCurrSarf END HAVING ABS(SUM(ISNULL(r.TreeCurrMelsavel,0)))>@Tolerance;" & _
            "INSERT INTO dbo.TblFiscalYearRolloverBalance(RolloverID,TreeID,TreeCostID,CurrID,CurrSarf,ClosingAmount,OpeningAmount,PositionCode,PerformanceCode,OciCode,EquityComponentCode) " & _
            "SELECT @RunID,t.TreeID,0,0,1,ISNULL(t.TreeMelsavel,0),ISNULL(t.TreeMelsavel,0),'LEGACY_CARD','','','' FROM dbo.TblTree t INNER JOIN dbo.ViewTree v ON v.TreeID=t.TreeID " & _
            "WHERE (" & predicate & ") AND ABS(ISNULL(t.TreeMelsavel,0))>@Tolerance AND NOT EXISTS(SELECT 1 FROM dbo.TblFiscalYearRolloverBalance b WHERE b.RolloverID=@RunID AND b.TreeID=t.TreeID);",
            {Parameter("@RunID", SqlDbType.BigInt, runID, 0),
             DecimalParameter("@Tolerance", 0.0005D)})

    End Sub

End Class
