' Builds a pre-execution check report for closing a fiscal year and rolling balances into a new
' one, without changing data beyond the optional schema step. AnalyzeCore first settles the old
' year's range and the new year's range from the request, the linked period row, the configured
' year start and the latest document date. It then runs a fixed sequence of ledger, mapping,
' inventory and history queries over those settled dates, recording each outcome through AddStep
' as a row in result.Steps. CompleteAnalysis reads those rows last to sort them into hard blockers
' and overridable warnings and to set the execution flags and message. Any exception becomes one
' non-overridable TECHNICAL step, so callers always get a completed result rather than a thrown
' error.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaFiscalYearClosingService

    ''' <summary>
    ''' ensureDatabaseSchema lets callers skip EnsureSchema; every query below assumes the closing
    ''' tables it checks already exist.
    ''' </summary>
    Private Shared Function AnalyzeCore(request As SilaFiscalYearClosingRequest,
                                        ensureDatabaseSchema As Boolean) As VelratoFiscalYearClosingAnalysisResult
        Dim result As New VelratoFiscalYearClosingAnalysisResult()
        Try
            ' Throwing inside the Try turns a null request into a TECHNICAL step instead of an
            ' exception escaping to the caller.
            If request Is Nothing Then
                Throw New ArgumentNullException(NameOf(request))
            End If
            result.PeriodID = request.PeriodID
            result.EffectiveOpeningMode = request.OpeningMode

            ' A branch database gets a single non-overridable step and returns before any date
            ' resolution, so its result carries no period dates and CanExecuteWithOverride ends up
            ' False.
            If SilaBranchMode.IsBranchDatabase Then
                AddStep(result, "BRANCHES", BranchesStepName, False, BranchDatabaseLine)
                Return CompleteAnalysis(result)
            End If

            Dim connectionString = ResolveConnection(request)
            If ensureDatabaseSchema Then
                Dim schemaError = EnsureSchema(connectionString)
                ' A non-empty schema message is raised as an exception so the Catch records it as
                ' a hard TECHNICAL blocker.
                If schemaError <> "" Then Throw New Exception(schemaError)
            End If

            ' Period and year-start are read up front because both branches below need them to
            ' derive the closing range.
            Dim period = LoadPeriodDirect(connectionString, request.PeriodID)
            Dim yearStartDate = LoadYearStartDate(connectionString)
            If period Is Nothing Then
                ' An unset request date compares equal to Nothing (Date's default), so the new
                ' year falls back to today when no period exists.
                result.NewPeriodFromDate =
                    If(request.NewPeriodFromDate = Nothing, Date.Today, request.NewPeriodFromDate).Date
                ' A missing or earlier end date yields a one-year window: a start of 1 January of
                ' year Y gives an end of 31 December of Y.
                result.NewPeriodToDate =
                    If(request.NewPeriodToDate < result.NewPeriodFromDate, result.NewPeriodFromDate.AddYears(1).AddDays(-1), request.NewPeriodToDate.Date)
                result.PeriodToDate = result.NewPeriodFromDate.AddDays(-1)
                ' The configured year start is used only if it is not after the old year's last
                ' day; otherwise the old year is taken as exactly one year before the new start.
                result.PeriodFromDate = If(yearStartDate.HasValue AndAlso yearStartDate.Value.Date <= result.PeriodToDate,
                                           yearStartDate.Value.Date,
                                           result.NewPeriodFromDate.AddYears(-1))
                AddStep(result, "PERIOD", "الفترة السنوية", False, "لا توجد فترة مالية مرتبطة. سيستخدم المحرك تاريخ بداية السنة الجديدة المدخل، ويعتبر اليوم السابق نهاية السنة القديمة.", True)
            Else
                ' With a linked period, its own FromDate and ToDate define the old year, and the
                ' new year defaults to the day after ToDate.
                result.PeriodFromDate = Convert.ToDateTime(period("FromDate")).Date
                result.PeriodToDate = Convert.ToDateTime(period("ToDate")).Date
                result.NewPeriodFromDate =
                    If(request.NewPeriodFromDate = Nothing, result.PeriodToDate.AddDays(1), request.NewPeriodFromDate.Date)
                result.NewPeriodToDate =
                    If(request.NewPeriodToDate < result.NewPeriodFromDate, result.NewPeriodFromDate.AddYears(1).AddDays(-1), request.NewPeriodToDate.Date)
                ' The PERIOD step passes only when PeriodKind is 1; any other kind is an
                ' overridable warning rather than a blocker.
                Dim annualPeriod = ToLong(period("PeriodKind")) = 1
                AddStep(result, "PERIOD", "الفترة السنوية", annualPeriod,
                        If(Not annualPeriod, "الفترة المحددة مؤقتة؛ يمكن للمحاسب الاستمرار بعد الإقرار.",
                           "الفترة " & result.PeriodFromDate.ToString("yyyy-MM-dd") & " إلى " & result.PeriodToDate.ToString("yyyy-MM-dd")),
                        True)
            End If

            ' Documents dated on or after the new start would fall inside the new year, so the new
            ' start is pushed past the year of the last document.
            Dim lastDocument = LoadLastDocumentDate(connectionString)
            If lastDocument.HasValue AndAlso lastDocument.Value >= result.NewPeriodFromDate Then
                Dim requestedNewStart = result.NewPeriodFromDate
                ' A last document in year Y moves the new year to 1 January through 31 December of
                ' Y+1 and makes 31 December of Y the old year's last day.
                result.NewPeriodFromDate = New Date(lastDocument.Value.Year + 1, 1, 1)
                result.NewPeriodToDate = result.NewPeriodFromDate.AddYears(1).AddDays(-1)
                result.PeriodToDate = result.NewPeriodFromDate.AddDays(-1)
                ' If the old start now lies after its end, it is reset to 1 January of the last
                ' document's year so the range is never inverted.
                If result.PeriodFromDate > result.PeriodToDate Then
                    result.PeriodFromDate = New Date(lastDocument.Value.Year, 1, 1)
                End If
                ' Recorded as passed, this step only informs the accountant that the dates were
                ' moved; it never blocks.
                AddStep(result, "PERIOD_DOCUMENTS", "سنة آخر المستندات", True,
                        "في الشركة مستندات حتى " & lastDocument.Value.ToString("yyyy-MM-dd") &
                        "، فلا تبدأ السنة الجديدة في " & requestedNewStart.ToString("yyyy-MM-dd") &
                        " (كانت مستندات ما بعدها ستُمسح من السنة الجديدة). صُحّحت: تُقفل حتى " &
                        result.PeriodToDate.ToString("yyyy-MM-dd") & " وتبدأ السنة الجديدة في " &
                        result.NewPeriodFromDate.ToString("yyyy-MM-dd") & ".", False)
            End If
            ' Keeps the two years contiguous: a period ending 30 June with a requested new start
            ' of 1 September stretches the old year to 31 August.
            If result.NewPeriodFromDate > Date.MinValue AndAlso
                    result.PeriodToDate <> result.NewPeriodFromDate.AddDays(-1) Then
                result.PeriodToDate = result.NewPeriodFromDate.AddDays(-1)
                If result.PeriodFromDate > result.PeriodToDate Then
                    ' An inverted range becomes a one-year window ending on PeriodToDate, e.g. an
                    ' end of 31 August of Y gives a start of 1 September of Y-1.
                    result.PeriodFromDate = result.PeriodToDate.AddYears(-1).AddDays(1)
                End If
            End If
            ' The suggested archive name is the current catalog, an underscore and the old year's
            ' closing calendar year, passed through NormalizeDatabaseName.
            result.SuggestedArchiveDatabaseName = NormalizeDatabaseName(
                New SqlConnectionStringBuilder(connectionString).InitialCatalog & "_" & result.PeriodToDate.Year.ToString(CultureInfo.InvariantCulture))

            ' Compared against the final, possibly adjusted PeriodFromDate, so a date correction
            ' above can turn a matching year start into a warning.
            Dim yearStartMatches = yearStartDate.HasValue AndAlso yearStartDate.Value.Date = result.PeriodFromDate
            AddStep(result,
                    "YEAR_START",
                    "بداية السنة في إعدادات الشركة",
                    yearStartMatches,
                    If(Not yearStartMatches,
                       "YearStartDate لا يطابق بداية الفترة السنوية. سيعتمد المحرك تاريخ الفترة المحددة عند التجاوز.",
                       yearStartDate.Value.ToString("yyyy-MM-dd")),
                    True)

            ' Approved statements are advisory: a missing or stale approved issue is an
            ' overridable warning, not a hard block.
            Dim approved = LoadApprovedIssue(connectionString, request.PeriodID)
            If approved Is Nothing Then
                AddStep(result, "APPROVED", "القوائم المالية المعتمدة", False,
                        "لا توجد نسخة معتمدة لهذه الفترة. القوائم المالية أداة رقابية ولا تمنع التصفير أو الترحيل.", True)
                ' The fingerprint is computed up to the old year's last day in both branches so
                ' the result always carries it, even with no approved issue.
                result.LedgerFingerprint = CalculateOperationalFingerprint(connectionString, result.PeriodToDate)
            Else
                result.ApprovedIssueID = ToLong(approved("IssueID"))
                result.LedgerFingerprint = CalculateOperationalFingerprint(connectionString, result.PeriodToDate)
                ' The stored fingerprint is matched case-insensitively; any ledger change since
                ' approval makes the texts differ.
                Dim unchanged =
                    String.Equals(ToText(approved("LedgerFingerprint")),
                                  result.LedgerFingerprint, StringComparison.OrdinalIgnoreCase)
                ' ValidateTarheelReady is called only when the fingerprint still matches;
                ' otherwise a fixed failure message asks for a new approved version.
                Dim check = If(unchanged,
                               SilaFinancialStatementsService.ValidateTarheelReady(request.PeriodID),
                               SilaFinancialOperationResult.Fail(
                                   "تغيرت القيود بعد الاعتماد. أنشئ واعتمد إصداراً جديداً من شاشة القوائم المالية."))
                AddStep(result, "APPROVED", "القوائم المالية المعتمدة", unchanged AndAlso check.Success,
                        If(unchanged AndAlso check.Success,
                           "الإصدار المعتمد رقم " & ToText(approved("VersionNo")) &
                           " مطابق للقيود والتصنيفات والإيضاحات الحالية.",
                           check.Message), True)
                ' Exceptions recorded at approval time always add a separate overridable warning,
                ' even when the fingerprint matches.
                If ToBoolean(approved("HasAccountingExceptions")) Then
                    AddStep(result, "APPROVED_EXCEPTIONS", "ملاحظات الإصدار المعتمد", False,
                            "الإصدار معتمد بتجاوز محاسبي" &
                            If(ToText(approved("ExceptionReason")) = "", ". راجع تشخيصات الإصدار قبل التنفيذ.",
                               ". سبب الاعتماد: " & ToText(approved("ExceptionReason"))), True)
                End If
            End If

            ' Sums debit and credit of active entries in the old year, leaving out entries flagged
            ' IsQaidLast so earlier closing entries do not distort the balance check.
            Dim trial = ExecuteTableValue(connectionString,
                "SELECT ISNULL(SUM(ISNULL(q.ma,0)),0) Debit,ISNULL(SUM(ISNULL(q.da,0)),0) Credit " &
                "FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
                "WHERE n.DocumentDate BETWEEN @FromDate AND @ToDate " & ActiveFilter("q", "n") & " AND ISNULL(n.IsQaidLast,0)<>1",
                Parameter("@FromDate", SqlDbType.Date, result.PeriodFromDate, 0),
                Parameter("@ToDate", SqlDbType.Date, result.PeriodToDate, 0))
            ' An empty result counts as zero on both sides, which passes the balance test.
            Dim debit = If(trial.Rows.Count = 0, 0D, ToDecimal(trial.Rows(0)("Debit")))
            Dim credit = If(trial.Rows.Count = 0, 0D, ToDecimal(trial.Rows(0)("Credit")))
            ' Debit and credit pass when they differ by no more than Tolerance, absorbing rounding
            ' in the stored amounts.
            AddStep(result, "TRIAL", "ميزان القيود", Math.Abs(debit - credit) <= Tolerance,
                    "المدين " & debit.ToString("n3") & " — الدائن " & credit.ToString("n3"), True)

            ' Counts saved account classifications that are not deleted and not yet confirmed; any
            ' such row fails MAPPING.
            Dim unmapped = ToLong(ExecuteScalarValue(connectionString,
                "SELECT COUNT(1) FROM dbo.TblFinancialStatementAccountMap " &
                "WHERE ISNULL(Del,0)<>1 AND ISNULL(IsConfirmed,0)<>1"))
            AddStep(result, "MAPPING", "تصنيفات الحسابات", unmapped = 0,
                    If(unmapped = 0, "كل التصنيفات المحفوظة مؤكدة.",
                       unmapped.ToString() & " تصنيفاً ما زال مقترحاً. القوائم المالية ← الإعدادات ← تصنيف الحسابات."), True)

            ' UNION ALL keeps each table's count as its own row, so the outer SUM adds waiting
            ' journal entries, invoices and receipts dated in the old year.
            Dim pending = ToLong(ExecuteScalarValue(connectionString,
                "SELECT SUM(ItemCount) FROM(" &
                "SELECT COUNT(1) ItemCount FROM dbo.TblQaidNo WHERE DocumentDate BETWEEN @FromDate AND @ToDate AND ISNULL(Del,0)<>1 AND ISNULL(DocumentWait,0)=1 " &
                "UNION ALL SELECT COUNT(1) FROM dbo.TblFatora WHERE DocumentDate BETWEEN @FromDate AND @ToDate AND ISNULL(Del,0)<>1 AND ISNULL(DocumentWait,0)=1 " &
                "UNION ALL SELECT COUNT(1) FROM dbo.TblEsal WHERE DocumentDate BETWEEN @FromDate AND @ToDate AND ISNULL(Del,0)<>1 AND ISNULL(DocumentWait,0)=1) pending",
                Parameter("@FromDate", SqlDbType.Date, result.PeriodFromDate, 0),
                Parameter("@ToDate", SqlDbType.Date, result.PeriodToDate, 0)))
            AddStep(result, "WAITING", "المستندات والقيود المنتظرة", pending = 0,
                    If(pending = 0, "لا توجد قيود منتظرة.",
                       pending.ToString() & " مستنداً أو قيداً ما زال منتظراً؛ عند التجاوز سيبقى في النسخ الاحتياطية ولن ينتقل إلى السنة النشطة."), True)

            ' Branch checks are delegated so their rows join the same Steps table and take part in
            ' CompleteAnalysis.
            AddBranchesStep(result, connectionString)

            ' A duplicate means a completed rollover already exists for the same closing day and
            ' mode; it is overridable, so a year can be rolled again deliberately.
            Dim duplicate = ToLong(ExecuteScalarValue(connectionString,
                "SELECT COUNT(1) FROM dbo.TblFiscalYearRollover WHERE PeriodToDate=@PeriodToDate AND ModeCode=@ModeCode AND StatusCode=@CompletedStatus",
                Parameter("@PeriodToDate", SqlDbType.Date, result.PeriodToDate, 0),
                Parameter("@ModeCode", SqlDbType.Int, CInt(request.Mode), 0),
                Parameter("@CompletedStatus", SqlDbType.Int, 7, 0)))
            AddStep(result, "DUPLICATE", "عدم تكرار الإقفال", duplicate = 0,
                    If(duplicate = 0, "لم تُرحَّل هذه السنة من قبل.",
                       "رُحّلت هذه السنة من قبل حتى " & result.PeriodToDate.ToString("yyyy-MM-dd") & "؛ عند المتابعة تُرحَّل مرة أخرى."), True)
            ' Passed with canOverride False, so an unset opening mode is a hard blocker while any
            ' set mode passes.
            AddStep(result, "OPENING_MODE", "أسلوب إثبات الأرصدة الافتتاحية", request.OpeningMode <> Nothing,
                    OpeningModeDescription(request.OpeningMode), False)

            ' Only confirmed mappings that resolve a PerformanceCode count; zero is an overridable
            ' warning because execution can fall back to direct opening balances.
            Dim performance = ToLong(ExecuteScalarValue(connectionString,
                ResolvedMappingCountSql("PerformanceCode") & " AND ISNULL(m.IsConfirmed,0)=1"))
            AddStep(result, "PERFORMANCE", "حسابات الأداء والدخل الشامل", performance > 0,
                    If(performance > 0, "تم التعرف على " & performance.ToString() & " حساباً مؤقتاً.",
                       "لا توجد حسابات أداء مؤكدة؛ سيترك المحرك قيد الإقفال الاختياري أو يستخدم ترصيد افتتاحي مباشر (دون مستندات)."), True)

            ' LoadRetainedEarningsTree's return value is treated as configured only when above
            ' zero.
            Dim retained = LoadRetainedEarningsTree(connectionString)
            AddStep(result, "RETAINED", "حساب الأرباح المرحلة", retained > 0,
                    If(retained > 0, "رقم الحساب: " & retained.ToString(),
                       "حساب الأرباح المرحلة غير مضبوط؛ لن ينشئ النظام قيد فرق، ويمكن استخدام ترصيد افتتاحي مباشر (دون مستندات)."), True)

            ' Counts confirmed OCI accounts with no confirmed equity-position account carrying the
            ' same non-empty equity component and no performance or OCI code of its own.
            Dim missingOciEquity = ToLong(ExecuteScalarValue(connectionString,
                ResolvedAccountMapCte() &
                " SELECT COUNT(1) FROM ResolvedMap o WHERE o.IsConfirmed=1 AND ISNULL(o.OciCode,'')<>'' " &
                "AND NOT EXISTS(SELECT 1 FROM ResolvedMap e WHERE e.IsConfirmed=1 AND ISNULL(e.EquityComponentCode,'')=ISNULL(o.EquityComponentCode,'') " &
                "AND ISNULL(e.EquityComponentCode,'')<>'' AND ISNULL(e.PositionCode,'') LIKE 'EQUITY%' AND ISNULL(e.PerformanceCode,'')='' " &
                "AND ISNULL(e.OciCode,'')='')"))
            AddStep(result, "OCI", "ربط الدخل الشامل الآخر", missingOciEquity = 0,
                    If(missingOciEquity = 0, "بنود OCI مرتبطة بمكونات حقوق الملكية.", missingOciEquity.ToString() & " حساب OCI بلا حساب حقوق ملكية مقابل."), True)

            ' The cash flow build uses the same settled range; its own validation message is shown
            ' when present, otherwise a generic prompt.
            Dim cash = VelratoCashFlowService.Build(result.PeriodFromDate, result.PeriodToDate, connectionString)
            AddStep(result, "CASH", "التدفقات النقدية", cash.CanPrint,
                    If(cash.CanPrint, "رصيد النقد وحركته وتصنيفاته مطابقة.",
                       If(String.IsNullOrWhiteSpace(cash.ValidationMessage), "راجع حسابات النقد وتصنيف التدفقات.", cash.ValidationMessage) &
                       " المسار: القوائم المالية ← التدفقات النقدية ← تصنيف التدفقات."), True)

            ' Nets purchased minus issued quantity per item and store up to the old year's end,
            ' taking the line's store, then the invoice's, then 0, and counts groups below minus
            ' Tolerance.
            Dim negativeStock = ToLong(ExecuteScalarValue(connectionString,
                "SELECT COUNT(1) FROM(SELECT h.ItemID,ISNULL(h.StoreID,ISNULL(f.StoreID,0)) StoreID,SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)) Quantity " &
                "FROM dbo.TblFatoraHaraka h INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
                "INNER JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.DocumentDate<=@ToDate AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1 " &
                "AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18) " &
                "GROUP BY h.ItemID,ISNULL(h.StoreID,ISNULL(f.StoreID,0)) HAVING SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0))<-@Tolerance) negative",
                Parameter("@ToDate", SqlDbType.Date, result.PeriodToDate, 0),
                DecimalParameter("@Tolerance", Tolerance)))
            ' Negative stock is overridable; the message states that such balances carry into the
            ' opening unchanged.
            AddStep(result, "INVENTORY_NEGATIVE", "أرصدة المخزون السالبة", negativeStock = 0,
                    If(negativeStock = 0, "لا توجد أصناف برصيد سالب.",
                       negativeStock.ToString() & " صنفاً برصيد سالب سيفتح بنفس الرصيد عند التجاوز."), True)

            ' On databases without the depreciation-run table, no FIXED_ASSETS step is added at
            ' all, so the check neither passes nor blocks.
            If TableExists(connectionString, "TblFixedAssetDepRun") Then
                Dim pendingDepreciation = ToLong(ExecuteScalarValue(connectionString,
                    "SELECT COUNT(1) FROM dbo.TblFixedAssetDepRun WHERE ISNULL(Del,0)<>1 AND PeriodEnd<=@ToDate AND ISNULL(DocumentWait,0)=1",
                    Parameter("@ToDate", SqlDbType.Date, result.PeriodToDate, 0)))
                AddStep(result, "FIXED_ASSETS", "إهلاك الأصول الثابتة", pendingDepreciation = 0,
                        If(pendingDepreciation = 0, "لا توجد تشغيلات إهلاك منتظرة حتى نهاية الفترة.",
                           pendingDepreciation.ToString() & " تشغيل إهلاك ما زال منتظراً."), True)
            End If

            ' The inventory-store, snapshot and backup steps apply only to modes that build a
            ' new-year database state; other modes get the OPENING notice instead.
            If request.Mode = SilaFiscalYearClosingMode.SeparateDatabase OrElse request.Mode = SilaFiscalYearClosingMode.ZeroOnly Then
                ' Counts live items with a stock balance beyond Tolerance but no qualifying
                ' invoice movement by the closing day, so no store can be inferred for them.
                Dim noStore = ToLong(ExecuteScalarValue(connectionString,
                    "SELECT COUNT(1) FROM dbo.TblItem i WHERE ISNULL(i.Del,0)<>1 AND ABS(ISNULL(i.ItemMelsavel,0))>@Tolerance " &
                    "AND NOT EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
                    "INNER JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE h.ItemID=i.ItemID AND f.DocumentDate<=@ToDate AND ISNULL(f.Del,0)<>1 " &
                    "AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18))",
                    Parameter("@ToDate", SqlDbType.Date, result.PeriodToDate, 0),
                    DecimalParameter("@Tolerance", Tolerance)))
                AddStep(result, "INVENTORY_STORE", "توزيع المخزون على المخازن", noStore = 0,
                        If(noStore = 0, "كل أرصدة الأصناف قابلة للتوزيع على مخازنها من حركة الفواتير.",
                           noStore.ToString() & " صنفاً له رصيد دون حركة تحدد المخزن؛ عند التجاوز سيستخدم المحرك المخزن غير المحدد."), True)

                ' The snapshot value multiplies current ItemMelsavel by ItemCost across all live
                ' items, with no date filter.
                Dim stockValue = ToDecimal(ExecuteScalarValue(connectionString,
                    "SELECT ISNULL(SUM(ISNULL(ItemMelsavel,0)*ISNULL(ItemCost,0)),0) FROM dbo.TblItem WHERE ISNULL(Del,0)<>1"))
                ' Snapshot, backup and mode notices are always passed; they describe what
                ' execution will do and never affect the flags.
                AddStep(result, "INVENTORY", "لقطة المخزون", True, "قيمة المخزون الجاري حفظها " & stockValue.ToString("n3") & ".", False)
                AddStep(result, "BACKUP", "النسخ الاحتياطية", True, "سينشئ المحرك نسختين ويتحقق منهما قبل تهيئة قاعدة السنة الجديدة.", False)
                If request.Mode = SilaFiscalYearClosingMode.ZeroOnly Then
                    AddStep(result, "ZERO_ONLY", "طريقة التنفيذ", True, "سيتم تصفير حركة قاعدة التشغيل وإنشاء الافتتاح دون إنشاء قاعدة أرشيف.", False)
                End If
            Else
                ' In the remaining modes balances stay in the same ledger, so this informational
                ' step replaces the inventory and backup checks.
                AddStep(result, "OPENING", "القيد الافتتاحي", True, "لن يُنشأ قيد افتتاحي؛ أرصدة المركز المالي مستمرة في نفس الأستاذ.", False)
            End If
        Catch ex As Exception
            ' Steps added before the failure stay in the table, and this one uses the default
            ' canOverride False, so any exception forces a hard block.
            AddStep(result, "TECHNICAL", "الفحص التقني", False, ex.Message)
        End Try
        ' Runs after both normal completion and the Catch, so the flags always reflect every step
        ' recorded up to that point.
        Return CompleteAnalysis(result)
    End Function

    Private Shared Function CompleteAnalysis(result As VelratoFiscalYearClosingAnalysisResult) As VelratoFiscalYearClosingAnalysisResult
        ' Relies on the IsBlocking and CanOverride columns that AddStep fills, so both must stay
        ' in that column order for this to read the right values.
        Dim blockers = result.Steps.AsEnumerable().
            Where(Function(row) Convert.ToBoolean(row("IsBlocking"))).ToList()

        ' A blocker without override permission is hard; the rest are warnings the accountant may
        ' accept with a recorded reason.
        Dim hard = blockers.Where(Function(row) Not Convert.ToBoolean(row("CanOverride"))).ToList()
        Dim warning = blockers.Where(Function(row) Convert.ToBoolean(row("CanOverride"))).ToList()
        result.HasHardBlockers = hard.Count > 0
        result.HasAccountingWarnings = warning.Count > 0
        ' CanExecute needs zero blockers of either kind, while CanExecuteWithOverride tolerates
        ' warnings but not hard blockers.
        result.CanExecute = blockers.Count = 0
        result.CanExecuteWithOverride = hard.Count = 0
        ' Success mirrors CanExecute, so a report containing only warnings still reports failure.
        result.Success = result.CanExecute

        ' The message follows the same three-way split: clean, override possible, or blocked.
        If result.CanExecute Then
            result.Message = "اكتمل الفحص ويمكن تنفيذ العملية."
        ElseIf result.CanExecuteWithOverride Then
            result.Message = "توجد ملاحظات محاسبية قابلة للتجاوز بقرار من المحاسب وسبب مسجل."
        Else
            result.Message = "لا يمكن التنفيذ بسبب بنود فنية أو محاسبية لازمة لتكوين افتتاح متوازن."
        End If
        Return result
    End Function

    Private Shared Function OpeningModeDescription(mode As SilaFiscalYearOpeningMode) As String
        Return SilaFiscalYearOpeningModeText.Description(mode)
    End Function

    ''' <summary>
    ''' canOverride defaults to False, so any failed step added without it becomes a hard blocker.
    ''' </summary>
    Private Shared Sub AddStep(result As VelratoFiscalYearClosingAnalysisResult, code As String,
                               name As String, passed As Boolean, details As String,
                               Optional canOverride As Boolean = False)
        ' A passed step is always Passed; a failed one is Warning when overridable and Error
        ' otherwise.
        Dim kind = If(passed, SilaFiscalYearClosingStepKind.Passed,
                      If(canOverride, SilaFiscalYearClosingStepKind.Warning, SilaFiscalYearClosingStepKind.Error))
        Dim status = If(passed, "سليم", If(canOverride, "قرار المحاسب", "مانع"))
        ' Values go in positionally as code, name, status text, IsBlocking (not passed), kind
        ' number, effective CanOverride and details, so a passed step never reports CanOverride
        ' even when called with True.
        result.Steps.Rows.Add(code, name, status, Not passed, CInt(kind), canOverride AndAlso Not passed, details)
    End Sub

End Class
