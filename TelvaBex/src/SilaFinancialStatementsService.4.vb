' Validates a financial statement package before it is shown, adding each finding to the shared
' result through AddDiagnostic rather than returning anything. ValidateLedgerAndMappings checks
' that the ledger's closing figures net to zero and that every account with activity is mapped to
' the statement its nature expects, then flags conflicting, double, unconfirmed or abnormally
' signed mappings. It resolves each account through ResolveMap with a shared cache and takes its
' message text from BuildMappingConflictMessage and BuildLedgerImbalanceMessage.
' CheckUnflaggedOpeningJournal separately looks early in the period for journals that look like
' opening balances but lack the opening flag. Both database-backed routines swallow every
' exception, so a failed query yields a shorter message or no diagnostic.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFinancialStatementsService

    ''' <summary>
    ''' Works in two passes: per-account checks inside the loop, then at most one summary card each
    ''' for unconfirmed mappings and abnormal balances. Every tolerance is 0.0005, so rounding
    ''' residue below half a thousandth never raises a finding.
    ''' </summary>
    Private Shared Sub ValidateLedgerAndMappings(result As SilaFinancialStatementPackageResult, accounts As Dictionary(Of Long, AccountInfo), mappings As Dictionary(Of Long, MapInfo), resolvedCache As Dictionary(Of Long, ResolvedMap), figures As Dictionary(Of Long, AccountFigures), definitions As Dictionary(Of String, LineDefinition), sourceConnection As String, request As SilaFinancialStatementRequest, scope As SilaFinancialBranchReadScope)
        Dim unconfirmedGroups = New Dictionary(Of String, UnconfirmedMappingGroup)(StringComparer.OrdinalIgnoreCase)
        Dim abnormalPositionAccounts = New List(Of String)()
        Dim abnormalPositionNet As Decimal = 0D
        ' The sum covers every entry in figures, including ids missing from accounts that the loop
        ' later skips. Closings of 1000 and -999.9996 give 0.0004 and pass; a net of 0.001 raises
        ' the error.
        Dim trialBalance = RoundMoney(figures.Values.Sum(Function(item) item.Closing))
        If Math.Abs(trialBalance) > 0.0005D Then
            Dim firstImbalanceJournalID As Long = 0
            ' The journal id comes back ByRef and stays 0 when no unbalanced journal is found or
            ' the query fails.
            Dim imbalanceMessage As String = BuildLedgerImbalanceMessage(sourceConnection, request, scope, trialBalance, firstImbalanceJournalID)
            AddDiagnostic(result, "Error", "TRIAL_BALANCE", "POSITION", imbalanceMessage, 0, "", trialBalance, firstImbalanceJournalID, 0)
        End If
        For Each pair In figures
            Dim closing = pair.Value.Closing
            Dim movement = pair.Value.Movement
            Dim comparativeClosing = pair.Value.ComparativeClosing
            Dim comparativeMovement = pair.Value.ComparativeMovement
            ' Accounts whose four figures all lie within tolerance are dormant and never produce
            ' mapping diagnostics.
            If Math.Abs(closing) <= 0.0005D AndAlso Math.Abs(movement) <= 0.0005D AndAlso Math.Abs(comparativeClosing) <= 0.0005D AndAlso Math.Abs(comparativeMovement) <= 0.0005D Then
                Continue For
            End If
            Dim account As AccountInfo = Nothing
            ' Figures without a matching account are skipped here, though they still counted
            ' toward the trial balance above.
            If Not accounts.TryGetValue(pair.Key, account) Then
                Continue For
            End If
            Dim resolved = ResolveMap(pair.Key, accounts, mappings, resolvedCache)
            Dim expectedSide = ExpectedStatement(account)
            ' A side counts as mapped by an explicit code, or by falling back to the account's own
            ' side; an OCI code alone also makes the performance side mapped.
            Dim positionMapped = resolved.PositionCode <> "" OrElse (resolved.NeedsSideFallback AndAlso resolved.ExpectedSide = "POSITION")
            Dim performanceMapped = resolved.PerformanceCode <> "" OrElse resolved.OciCode <> "" OrElse (resolved.NeedsSideFallback AndAlso resolved.ExpectedSide = "PERFORMANCE")

            If resolved.ConflictSourceTreeID <> 0 Then
                ' الربط المعاكس لم يكن مؤكداً: لا نحذفه، بل نبقي البند المخالف حيث طبيعة
                ' الحساب، وننقل الرصيد إلى القائمة المستحقة، وننبه المستخدم إلى تصحيح الربط.
                Dim conflictAmount = RoundMoney(If(resolved.ExpectedSide = "PERFORMANCE", movement, closing))
                ' Performance amounts use the period movement and position amounts use the closing
                ' balance. This diagnostic is added alongside the checks below, not instead of
                ' them.
                AddDiagnostic(result, "Error", "MAPPING_SIDE_CONFLICT", resolved.ExpectedSide, BuildMappingConflictMessage(account, resolved, accounts, definitions), account.TreeID, account.TreeName, conflictAmount, 0, 0)
            End If

            ' With a known expected side only a mapping on that side satisfies the rule; with an
            ' empty side any mapping does. An asset account mapped only to a performance line
            ' therefore raises this error.
            If (expectedSide = "POSITION" AndAlso Not positionMapped) OrElse (expectedSide = "PERFORMANCE" AndAlso Not performanceMapped) OrElse (expectedSide = "" AndAlso Not positionMapped AndAlso Not performanceMapped) Then
                AddDiagnostic(result, "Error", "UNMAPPED_ACCOUNT", expectedSide, "حساب ذو رصيد أو حركة غير مصنف في القوائم المالية.", account.TreeID, account.TreeName, RoundMoney(If(expectedSide = "PERFORMANCE", movement, closing)), 0, 0)
            ElseIf Not resolved.IsConfirmed AndAlso Not resolved.NeedsSideFallback Then
                ' Unconfirmed mappings are keyed by source group and proposed side, so many child
                ' accounts inheriting one unreviewed group mapping collapse into a single entry;
                ' keys compare case-insensitively.
                Dim proposedSide As String = If(expectedSide <> "", expectedSide, If(positionMapped, "POSITION", "PERFORMANCE"))
                Dim groupID As Long = If(resolved.SourceTreeID <> 0, resolved.SourceTreeID, account.TreeID)
                Dim groupKey As String = String.Concat(groupID.ToString(System.Globalization.CultureInfo.InvariantCulture), "|", proposedSide)
                If Not unconfirmedGroups.ContainsKey(groupKey) Then
                    Dim groupName As String = account.TreeName
                    ' The group name comes from the source group when it is a known account,
                    ' otherwise from the account itself.
                    If accounts.ContainsKey(groupID) Then
                        groupName = accounts(groupID).TreeName
                    End If
                    unconfirmedGroups(groupKey) = New UnconfirmedMappingGroup() With {.SourceTreeID = groupID, .StatementCode = proposedSide, .TreeName = groupName}
                End If
                Dim unconfirmedAmount As Decimal = If(proposedSide = "PERFORMANCE", movement, closing)
                unconfirmedGroups(groupKey).AccountCount += 1
                ' Absolute values stop opposite balances from cancelling: members of 500 and -300
                ' give a gross of 800.
                unconfirmedGroups(groupKey).GrossAmount += Math.Abs(unconfirmedAmount)
            End If
            If positionMapped AndAlso performanceMapped Then
                ' This check is independent of the branches above, so one account can also raise
                ' an unmapped or conflict diagnostic.
                AddDiagnostic(result, "Error", "DOUBLE_MAPPING", "PACKAGE", "الحساب مصنف في المركز المالي وقائمة الأداء معاً.", account.TreeID, account.TreeName, RoundMoney(closing), 0, 0)
            End If
            If resolved.OciCode <> "" AndAlso resolved.PerformanceCode <> "" Then
                ' Reported on movement because both codes sit on the performance side.
                AddDiagnostic(result, "Error", "DOUBLE_PERFORMANCE_MAPPING", "PERFORMANCE", "الحساب مصنف كربح أو خسارة وكدخل شامل آخر معاً.", account.TreeID, account.TreeName, RoundMoney(movement), 0, 0)
            End If

            ' كشف الأرصدة العكسية لطبيعة التصنيف (مثل خصم/دائن في أصل، أو مدين في التزام):
            ' علامة إحصائية خفيفة فقط، لا تمنع حفظ القوائم ولا تُربك المستخدم.
            If resolved.PositionCode <> "" AndAlso SilaFinancialStatementParityCalculator.IsAbnormalPositionBalance(resolved.PositionCode, closing) Then
                ' Only accounts with a position code are tested; the parity calculator judges the
                ' closing sign against that code.
                abnormalPositionAccounts.Add(account.TreeName)
                ' Absolute closings are added, so closings of -200 and -50 contribute 250.
                abnormalPositionNet += Math.Abs(RoundMoney(closing))
            End If
        Next
        ' الربط المقترح غير المراجع يُجمّع في بطاقة واحدة، دون بند توصية واحد لكل رمز.
        If unconfirmedGroups.Count > 0 Then
            Const listSeparator As String = "، "
            ' Names the four groups with the largest gross amount, joined with the Arabic comma
            ' used in the messages.
            Dim sampleList As String = String.Join(listSeparator, unconfirmedGroups.Values.OrderByDescending(Function(item) item.GrossAmount).Take(4).Select(Function(item) item.TreeName).ToArray())
            Dim totalAccounts As Integer = unconfirmedGroups.Values.Sum(Function(item) item.AccountCount)
            ' A single informational card carries the group count, the total account count and the
            ' rounded gross sum across all groups.
            AddDiagnostic(result, "Info", "UNCONFIRMED_MAPPING", "PACKAGE", "ربط مقترح لم يُراجع: " & unconfirmedGroups.Count.ToString() & " مجموعة تضم " & totalAccounts.ToString() & " حساباً صُنّفت تلقائياً ولم يؤكدها أحد بعد (أكبرها: " & sampleList & "). القوائم تعتمد هذا الربط كما هو. راجع شاشة القوائم المالية ← الإعدادات ← تصنيف الحسابات وأكّد الصحيح منه.", 0, "", RoundMoney(unconfirmedGroups.Values.Sum(Function(item) item.GrossAmount)), 0, 0)
        End If
        ' الأرصدة العكسية لطبيعة التصنيف: لا توقف حفظ القوائم، لكن تُنبَّه مرة واحدة لتدقيقها.
        If abnormalPositionAccounts.Count > 0 Then
            ' The count covers every flagged account while the sample shows only the first three
            ' in loop order.
            AddDiagnostic(result, "Info", "ABNORMAL_POSITION_BALANCE", "POSITION", abnormalPositionAccounts.Count.ToString() & " حساباً رصيدها عكسي لطبيعة تصنيفها (مثل: " & String.Join("، ", abnormalPositionAccounts.Take(3).ToArray()) & "). هذا لا يمنع القوائم، لكن راجعها: قد تكون دفعة زائدة أو قيداً على حساب غير مناسب.", 0, "", RoundMoney(abnormalPositionNet), 0, 0)
        End If

    End Sub

    ''' <summary>
    ''' Builds the conflict text: the line label falls back to the raw conflict line code when no
    ''' definition or caption exists, and the account reference uses the trimmed account number or
    ''' else the id. An inheritance note is added only when the conflicting mapping comes from
    ''' another known account. The wording follows ExpectedSide, POSITION meaning a balance sheet
    ''' account tied to an income line.
    ''' </summary>
    Private Shared Function BuildMappingConflictMessage(account As AccountInfo, map As ResolvedMap, accounts As Dictionary(Of Long, AccountInfo), definitions As Dictionary(Of String, LineDefinition)) As String
        Dim lineLabel As String = map.ConflictLineCode
        Dim defInfo As LineDefinition = Nothing
        If definitions.TryGetValue(map.ConflictLineCode, defInfo) AndAlso Not String.IsNullOrWhiteSpace(defInfo.Caption) Then
            lineLabel = defInfo.Caption
        End If
        Dim accountRef As String = If(String.IsNullOrWhiteSpace(account.TreeNum), account.TreeID.ToString(), account.TreeNum.Trim())
        Dim inheritedFrom As String = ""
        Dim source As AccountInfo = Nothing
        If map.ConflictSourceTreeID <> account.TreeID AndAlso accounts.TryGetValue(map.ConflictSourceTreeID, source) Then
            inheritedFrom = " (الربط موروث من المجموعة «" & source.TreeName & "»)"
        End If
        If map.ExpectedSide = "POSITION" Then
            Return "الحساب " & accountRef & " " & account.TreeName & " حساب ميزانية مربوط ببند في قائمة الدخل «" & lineLabel & "»" & inheritedFrom & ". أبقيناه في المركز المالي حسب نوعه إلى أن تصحح ربطه من شاشة القوائم المالية ← الإعدادات ← تصنيف الحسابات."
        End If
        Return "الحساب " & accountRef & " " & account.TreeName & " حساب من قائمة الدخل مربوط ببند في المركز المالي «" & lineLabel & "»" & inheritedFrom & ". أبقيناه في قائمة الدخل حسب نوعه إلى أن تصحح ربطه من شاشة القوائم المالية ← الإعدادات ← تصنيف الحسابات."
    End Function

    Private Shared Function BuildLedgerImbalanceMessage(sourceConnection As String, request As SilaFinancialStatementRequest, scope As SilaFinancialBranchReadScope, trialBalance As Decimal, ByRef firstJournalID As Long) As String
        ' The base message always survives, even when the detail queries below fail.
        Dim message = "ميزان القيود غير متعادل حتى نهاية الفترة بفرق " & trialBalance.ToString("n3") & "."
        Try
            Dim branchParams As List(Of SqlParameter) = Nothing
            ' The branch filter text and parameters are built once and applied to both queries,
            ' which share the same cutoff and reach back through all history up to the period end.
            Dim branchWhere = BuildBranchFilterText(scope, "q.BranchID", "@fsImbalance", branchParams)
            ' Each journal's difference is credit minus debit summed over its lines; only journals
            ' off by more than tolerance are returned, earliest date first.
            Dim unbalanced = ExecuteTable(sourceConnection, "SELECT n.QaidID,ISNULL(n.DocumentNo,N'') DocumentNo,n.DocumentDate,SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) Diff " &
                "FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
                "WHERE n.DocumentDate<=@ToDate " & ActiveJournalFilter("q", "n") & branchWhere & " " &
                "GROUP BY n.QaidID,n.DocumentNo,n.DocumentDate HAVING ABS(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)))>0.0005 " &
                "ORDER BY n.DocumentDate,n.QaidID",
                CombineParameters(New SqlParameter() {New SqlParameter("@ToDate", SqlDbType.[Date]) With {.Value = request.ToDate.Date}}, branchParams))
            ' Counts lines whose account no longer exists in the chart, since their amounts can
            ' explain an imbalance that no single journal shows.
            Dim orphan = ExecuteTable(sourceConnection, "SELECT COUNT(1) LineCount,SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) Diff " &
                "FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
                "WHERE n.DocumentDate<=@ToDate AND NOT EXISTS(SELECT 1 FROM dbo.TblTree t WHERE t.TreeID=q.TreeID) " & ActiveJournalFilter("q", "n") & branchWhere,
                CombineParameters(New SqlParameter() {New SqlParameter("@ToDate", SqlDbType.[Date]) With {.Value = request.ToDate.Date}}, branchParams))
            If unbalanced.Rows.Count > 0 Then
                ' The first journal reported back is the earliest by date, then by id.
                firstJournalID = SafeLong(unbalanced.Rows(0)("QaidID"))
                Dim samples = New List(Of String)()
                ' At most five samples are listed and a trailing ellipsis marks more; the document
                ' number is shown only when present and different from the journal id.
                For Each Row In unbalanced.Rows.Cast(Of DataRow)().Take(5)
                    Dim part As String = "القيد رقم " & SafeLong(Row("QaidID")).ToString()
                    If SafeText(Row("DocumentNo")) <> "" AndAlso SafeText(Row("DocumentNo")) <> SafeLong(Row("QaidID")).ToString() Then
                        part &= " (مستند " & SafeText(Row("DocumentNo")) & ")"
                    End If
                    samples.Add(part & " بتاريخ " & SafeDate(Row("DocumentDate")).ToString("yyyy-MM-dd") & " فرقه " & SafeDecimal(Row("Diff")).ToString("n3"))
                Next
                message &= " قيود غير متوازنة (" & unbalanced.Rows.Count.ToString() & "): " & String.Join("، ", samples.ToArray()) & If(unbalanced.Rows.Count > 5, "، ...", "") & "."
            End If
            ' Orphan lines are mentioned only when they exist and their net exceeds tolerance.
            Dim hasOrphan = orphan.Rows.Count > 0 AndAlso SafeLong(orphan.Rows(0)("LineCount")) > 0 AndAlso Math.Abs(SafeDecimal(orphan.Rows(0)("Diff"))) > 0.0005D
            If hasOrphan Then
                message &= " توجد " & SafeLong(orphan.Rows(0)("LineCount")).ToString() & " سطراً على حسابات محذوفة من الدليل بمجموع " & SafeDecimal(orphan.Rows(0)("Diff")).ToString("n3") & "."
            End If
            ' The correction hint is added only when some cause was actually found.
            If unbalanced.Rows.Count > 0 OrElse hasOrphan Then
                message &= " صحح القيد أو أعد الحساب المحذوف ثم أعد عرض القوائم."
            End If
        Catch
        End Try
        Return message
    End Function

    ''' <summary>
    ''' Runs three steps in order, stopping early: skip when an opening already exists or earlier
    ''' history carries balances, skip after a completed year rollover, otherwise scan the period's
    ''' first days for likely opening journals.
    ''' </summary>
    Private Shared Sub CheckUnflaggedOpeningJournal(result As SilaFinancialStatementPackageResult, request As SilaFinancialStatementRequest, sourceConnection As String, accounts As Dictionary(Of Long, AccountInfo), mappings As Dictionary(Of Long, MapInfo), resolvedCache As Dictionary(Of Long, ResolvedMap), scope As SilaFinancialBranchReadScope)
        Try
            Dim branchParams As List(Of SqlParameter) = Nothing
            Dim branchWhere = BuildBranchFilterText(scope, "q.BranchID", "@fsOpening", branchParams)
            ' The scalar returns 1 for a flagged opening journal dated within the period, 2 for
            ' active journal lines before FromDate, and 0 otherwise; any nonzero result ends the
            ' check. This query carries no branch filter.
            If SafeLong(ExecuteScalar(sourceConnection, "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblQaidNo n WHERE ISNULL(n.IsQaidFirst,0)=1 AND ISNULL(n.IsQaidLast,0)<>1 AND n.DocumentDate BETWEEN @FromDate AND @ToDate AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,0)<>1) THEN 1 WHEN EXISTS(SELECT 1 FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID WHERE n.DocumentDate<@FromDate " & ActiveJournalFilter("q", "n") & ") THEN 2 ELSE 0 END", New SqlParameter() {New SqlParameter("@FromDate", SqlDbType.[Date]) With {.Value = request.FromDate.Date}, New SqlParameter("@ToDate", SqlDbType.[Date]) With {.Value = request.ToDate.Date}})) <> 0 Then Return
            ' A completed rollover whose new period starts on or before FromDate already provides
            ' opening balances, so no warning is needed.
            If TableExists(sourceConnection, "TblFiscalYearRollover") AndAlso SafeLong(ExecuteScalar(sourceConnection, "SELECT COUNT(1) FROM dbo.TblFiscalYearRollover WHERE StatusCode=@Completed AND NewPeriodFromDate<=@FromDate", New SqlParameter() {New SqlParameter("@Completed", SqlDbType.Int) With {.Value = 7}, New SqlParameter("@FromDate", SqlDbType.[Date]) With {.Value = request.FromDate.Date}})) <> 0 Then Return
            ' The window is inclusive from FromDate through thirty days later, capped at ToDate;
            ' with FromDate on the 1st it covers days 1 to 31. Journals flagged as opening or
            ' closing are excluded.
            Dim candidates = ExecuteTable(sourceConnection, "SELECT n.QaidID,ISNULL(n.DocumentNo,N'') DocumentNo,n.DocumentDate,q.TreeID " &
                "FROM dbo.TblQaidNo n " &
                "INNER JOIN dbo.TblQaid q ON q.QaidID=n.QaidID " &
                "INNER JOIN dbo.TblSheet sh ON sh.SheetID=n.DocumentType AND sh.DocumentType=11 " &
                "WHERE n.DocumentDate BETWEEN @FromDate AND DATEADD(day,30,@FromDate) " &
                "AND n.DocumentDate<=@ToDate AND ISNULL(n.IsQaidFirst,0)<>1 AND ISNULL(n.IsQaidLast,0)<>1 " & ActiveJournalFilter("q", "n") & branchWhere & " " &
                "ORDER BY n.DocumentDate,n.QaidID",
                CombineParameters(New SqlParameter() {New SqlParameter("@FromDate", SqlDbType.[Date]) With {.Value = request.FromDate.Date}, New SqlParameter("@ToDate", SqlDbType.[Date]) With {.Value = request.ToDate.Date}}, branchParams))
            Dim inventoryOpening = New List(Of Tuple(Of Long, String, Date))()
            ' Groups keep query order, so each group's first row gives the earliest date and
            ' lowest id for its document number and date.
            For Each group In candidates.AsEnumerable().GroupBy(Function(row) SafeLong(row("QaidID")))
                Dim rows = group.ToList()
                Dim touchesInventory As Boolean = False
                Dim touchesEquity As Boolean = False
                For Each row In rows
                    Dim id As Long = SafeLong(row("TreeID"))
                    ' Lines on accounts missing from accounts cannot be resolved and are ignored.
                    If accounts.ContainsKey(id) Then
                        Dim map = ResolveMap(id, accounts, mappings, resolvedCache)
                        If String.Equals(map.PositionCode, "INVENTORY", StringComparison.OrdinalIgnoreCase) Then touchesInventory = True
                        If map.EquityComponentCode <> "" Then touchesEquity = True
                    End If
                Next
                ' A journal qualifies by touching inventory, or by having at least eight lines and
                ' touching an equity component: a three-line inventory journal qualifies, a
                ' five-line equity-only one does not.
                If touchesInventory OrElse (rows.Count >= 8 AndAlso touchesEquity) Then inventoryOpening.Add(Tuple.Create(group.Key, SafeText(rows(0)("DocumentNo")), SafeDate(rows(0)("DocumentDate"))))
            Next
            If inventoryOpening.Count = 0 Then Return
            ' Groups appear in query order, so the first candidate is the earliest journal.
            Dim first = inventoryOpening(0)
            ' Only the earliest journal is named, with a count of the others; the amount is zero
            ' and its id goes in the journal slot.
            AddDiagnostic(result, "Error", "OPENING_JOURNAL_UNFLAGGED", "EQUITY", "قيد افتتاحي غير معلّم: القيد رقم " & first.Item1.ToString() & " بتاريخ " & first.Item3.ToString("yyyy-MM-dd") & " يبدو قيد أرصدة بداية الفترة (يمس المخزون أو حقوق الملكية في أول أيامها) لكنه غير معلّم «قيد افتتاحي»" & If(inventoryOpening.Count > 1, " (ومعه " & (inventoryOpening.Count - 1).ToString() & " قيد مشابه)", "") & ". لذلك يظهر في قائمة التغيرات في حقوق الملكية كحركة لا كرصيد أول الفترة. افتح القيد في شاشة القيد المالي وعلّم «قيد افتتاحي» ثم أعد عرض القوائم.", 0, "", 0D, first.Item1, 0)
        Catch
        End Try
    End Sub

End Class
