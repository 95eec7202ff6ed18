''' <summary>
''' Builds a comparison between a period's sales and sales-return invoices and the journal lines
''' posted to one chosen account, returned as a DataSet with three capped detail tables and a
''' one-row summary. Read first validates the arguments, the user's permissions and any cost-center
''' lock, then opens a captured read. Inside it, the method checks the privacy setup and the
''' selected records, and rejects the run if any invoice or ledger line in scope is incomplete. Only
''' then does it run the total and detail queries and check that the privacy level has not changed.
''' SQL fragments are built once as strings and reused across the queries, so every query sees the
''' same filters and the same parameter list. TrimToCap and CheckedAmount post-process the detail
''' tables and the aggregate values.
''' </summary>
Friend NotInheritable Class SilaNativeSalesAccountComparison
    ''' <summary>
    ''' Maximum detail rows kept per table. The queries fetch DetailCap + 1 rows so that TrimToCap
    ''' can tell when the real population is larger.
    ''' </summary>
    Private Const DetailCap As Integer = 5000
    ''' <summary>
    ''' Private constructor; the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Zero for cost, project, branch or currency means no filter on that dimension (branch may
    ''' later be forced to the work branch). The account must be positive. Every failure is reported
    ''' by throwing, never by returning a partial DataSet.
    ''' </summary>
    Friend Shared Function Read(context As VelratoReportStudioContext, fromDate As Date, toDate As Date, account As Long, cost As Long, project As Long, branch As Long, currency As Long, cancellation As Threading.CancellationToken) As System.Data.DataSet
        If account <= 0 Then Throw New ArgumentException("مقارنة المبيعات تتطلب حسابًا محددًا.")
        ' Year 9999 is rejected because every period test uses DATEADD(day,1,@to) as an exclusive
        ' upper bound, which would go past the largest SQL Server date on 9999-12-31.
        If fromDate.Date > toDate.Date OrElse toDate.Year = 9999 OrElse
           cost < 0 OrElse project < 0 OrElse branch < 0 OrElse currency < 0 Then Throw New ArgumentException("فترة أو اختيار غير صالح.")
        Dim result As New Data.DataSet With {.DataSetName = "NativeSalesAccountComparison"}
        ' Everything up to the final Demand runs under the actor scope entered for this context.
        ' Both the authorization checks and all data reads happen inside it.
        Using SilaReportStudioService.EnterActor(context)
            SilaReportStudioService.Demand(context)
            ' Both the invoice-movement and journal-movement reports must be allowed, plus
            ' permission to view amounts, because the output exposes both populations with their
            ' values.
            If Not context.ReportAllowed("BarFatoraHaraka") OrElse
               Not context.ReportAllowed("BarQaidHaraka") OrElse
               Not VelratoWorkspaceAuthorizationService.CanCurrentUserViewAmounts() Then Throw New UnauthorizedAccessException(
                "مقارنة فواتير المبيعات مع الحساب غير متاحة لهذا المستخدم.")
            ' A cost-center-locked user may pass 0 or their own cost center. Either way, cost is
            ' overwritten with the locked value, so the filters below always apply it. For
            ' example, a lock of 12 with a cost of 0 becomes 12, and a cost of 7 throws.
            If SilaReportDimensions.UserLockedToCostCenter() Then
                Dim lockedCost = Convert.ToInt64(context.UserRow("TreeCostID"), Globalization.CultureInfo.InvariantCulture)
                If cost <> 0 AndAlso cost <> lockedCost Then Throw New UnauthorizedAccessException(
                    "اختر مركز التكلفة المحدد للمستخدم.")
                cost = lockedCost
            ElseIf cost > 0 AndAlso Not SilaReportDimensions.CostCentersVisible() Then
                Throw New UnauthorizedAccessException("مراكز التكلفة غير متاحة.")
            End If
            If project > 0 AndAlso Not SilaReportDimensions.ProjectsVisible() Then Throw New UnauthorizedAccessException(
                "المشاريع غير متاحة.")
            If currency > 0 AndAlso Not context.CurrencyAccess Then Throw New UnauthorizedAccessException(
                "اختيار العملة غير متاح.")
            ' Dimension values of zero are passed as Nothing so that only real selections are
            ' validated.
            SilaReportStudioDimensionValidation.Demand(context, If(cost > 0, New Long?(cost), Nothing),
                                                        If(project > 0, New Long?(project), Nothing))
            ' Users who cannot see all branches are narrowed to their work branch before either
            ' branch filter is built.
            If branch = 0 AndAlso Not context.SeeAllBranches Then branch = context.WorkBranch
            Dim branchFilter = SilaReportStudioScope.BranchFilter(context, "f.BranchID", branch)
            ' Invoices use the report-studio branch filter on f.BranchID, while journal lines use
            ' the financial-statement scope filter on q.BranchID. The two populations can
            ' therefore differ in scope. A denied scope becomes an authorization error, and any
            ' other unavailable reason becomes an operation error.
            Dim financialScope = SilaFinancialStatementsScopedRead.CaptureScope(context.Source, branch)
            If financialScope.Denied Then Throw New UnauthorizedAccessException(financialScope.UnavailableReason)
            If financialScope.UnavailableReason <> "" Then Throw New InvalidOperationException(financialScope.UnavailableReason)
            Dim journalParameters As List(Of Data.SqlClient.SqlParameter) = Nothing
            ' BuildFilter returns the SQL fragment and fills journalParameters with the matching
            ' parameters. These are appended to the shared list so every later query can reference
            ' them.
            Dim journalBranchFilter = financialScope.BuildFilter("q.BranchID", "@journalBranch", journalParameters)
            ' One shared parameter list serves every query, including ones that ignore some
            ' parameters.
            Dim params = New List(Of Data.SqlClient.SqlParameter) From {
                New Data.SqlClient.SqlParameter("@account", SqlDbType.BigInt) With {.Value = account},
                New Data.SqlClient.SqlParameter("@cost", SqlDbType.BigInt) With {.Value = cost},
                New Data.SqlClient.SqlParameter("@project", SqlDbType.BigInt) With {.Value = project},
                New Data.SqlClient.SqlParameter("@currency", SqlDbType.BigInt) With {.Value = currency},
                New Data.SqlClient.SqlParameter("@from", SqlDbType.Date) With {.Value = fromDate.Date},
                New Data.SqlClient.SqlParameter("@to", SqlDbType.Date) With {.Value = toDate.Date},
                New Data.SqlClient.SqlParameter("@InvoiceCap", SqlDbType.Int) With {.Value = DetailCap + 1},
                New Data.SqlClient.SqlParameter("@LedgerCap", SqlDbType.Int) With {.Value = DetailCap + 1}}
            params.AddRange(journalParameters)
            ' With currency 0, the base-currency columns are used; otherwise the Curr-prefixed
            ' foreign-currency columns are used. The same choice is applied to invoice totals and
            ' ledger lines so the two sides stay comparable.
            Dim debitExpression = If(currency = 0, "q.ma", "q.Currma")
            Dim creditExpression = If(currency = 0, "q.da", "q.Currda")
            Dim invoiceTotalExpression = If(currency = 0, "f.FatoraTotal", "f.CurrFatoraTotal")
            ' Credit minus debit, so a sale credited to the account compares as positive. For
            ' example, credit 250 and debit 0 gives a movement of 250, which matches a sale
            ' invoice of 250.
            Dim movement = "(" & creditExpression & " - " & debitExpression & ")"
            ' Sheets whose DocumentType is 3 are the ones labelled as returns in the invoice
            ' detail query. Their totals are negated, so a return of 40 contributes -40 to the
            ' signed invoice total.
            Dim invoiceAmount = "(CASE WHEN s.DocumentType=3 THEN -1 ELSE 1 END)*" & invoiceTotalExpression
            ' All reads, checks and totals run inside this single captured read, so counts and
            ' totals come from the same read.
            Using capturedRead = SilaCapturedFinancialRead.Begin(context)
                cancellation.ThrowIfCancellationRequested()
                ' A negative level means no document-classification filtering. Zero or above
                ' enables the privacy filters and the setup checks below.
                Dim privacyLevel = SilaNativeJournalAnalysis.DemandPrivacySession(context)
                Dim invoicePrivacyFilter = ""
                Dim ledgerPrivacyFilter = ""
                Dim requireLinksForPrivacy As String = ""
                If privacyLevel >= 0 Then
                    ' With privacy active, exactly one enabled filter predicate must target
                    ' TblQaidNo; otherwise the report refuses to run rather than relying on
                    ' incomplete row-level security.
                    If Convert.ToInt32(SilaCapturedFinancialRead.Scalar(context.Source,
                        "SELECT COUNT(DISTINCT p.target_object_id) FROM sys.security_predicates p " &
                        "JOIN sys.security_policies s ON s.object_id=p.object_id " &
                        "WHERE s.is_enabled=1 AND p.predicate_type=0 AND p.target_object_id=OBJECT_ID(N'dbo.TblQaidNo')",
                        New Data.SqlClient.SqlParameter() {}, False),
                        Globalization.CultureInfo.InvariantCulture) <> 1 Then _
                        Throw New InvalidOperationException("لم يكتمل إعداد حماية المستندات.")
                    ' Under privacy, the ledger integrity check counts only lines that have a
                    ' header row. Without a header there is no classification to filter on.
                    requireLinksForPrivacy = " AND n.QaidID IS NOT NULL"
                    ' Same requirement for the invoice table: exactly one enabled filter predicate
                    ' on TblFatora.
                    If Convert.ToInt32(SilaCapturedFinancialRead.Scalar(context.Source,
                        "SELECT COUNT(DISTINCT p.target_object_id) FROM sys.security_predicates p " &
                        "JOIN sys.security_policies s ON s.object_id=p.object_id " &
                        "WHERE s.is_enabled=1 AND p.predicate_type=0 AND p.target_object_id=OBJECT_ID(N'dbo.TblFatora')",
                        New Data.SqlClient.SqlParameter() {}, False),
                        Globalization.CultureInfo.InvariantCulture) <> 1 Then _
                        Throw New InvalidOperationException("لم يكتمل إعداد حماية مستندات الفواتير.")
                    ' Null classifications are treated as 0, so unclassified documents pass any
                    ' privacy level of 0 or above.
                    invoicePrivacyFilter =
                        " AND ISNULL(f.DocumentClassification,0)<=@privacyLevel"
                    ledgerPrivacyFilter =
                        " AND ISNULL(n.DocumentClassification,0)<=@privacyLevel"
                    params.Add(New Data.SqlClient.SqlParameter("@privacyLevel", SqlDbType.Int) _
                        With {.Value = privacyLevel})
                End If
                ' Hidden accounts are found only when the user may see hidden tree entries.
                ' Deleted accounts are never found, and anything other than exactly one row is
                ' rejected.
                Dim account_row = SilaCapturedFinancialRead.Table(context.Source,
                    "SELECT TreeNum,TreeName FROM dbo.TblTree WHERE TreeID=@account AND ISNULL(Del,0)<>1" &
                    If(context.ReportAllowed("ShowHideTree"), "", " AND ISNULL(HideTree,0)=0"), params.ToArray, False)
                If account_row.Rows.Count <> 1 Then Throw New InvalidOperationException("الحساب المختار غير موجود.")
                Dim accountLabel = Convert.ToString(account_row.Rows(0)("TreeNum"),
                    Globalization.CultureInfo.InvariantCulture) & " - " & Convert.ToString(account_row.Rows(0)("TreeName"),
                    Globalization.CultureInfo.InvariantCulture)
                ' A selected cost center must exist, be undeleted, and be visible unless the user
                ' may view hidden cost centers; the count must be exactly 1.
                If cost > 0 AndAlso Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                        "SELECT COUNT_BIG(*) FROM dbo.TblTreeCost WHERE TreeCostID=@cost AND ISNULL(Del,0)<>1" &
                        If(context.ReportAllowed("ShowHideTreeCost"), "", " AND ISNULL(HideTreeCost,0)=0"),
                        params.ToArray, False), Globalization.CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException(
                    "مركز التكلفة المختار غير متاح.")
                If project > 0 AndAlso Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                   "SELECT COUNT_BIG(*) FROM dbo.TblProject WHERE ProjectID=@project AND ISNULL(Del,0)<>1",
                    params.ToArray, False), Globalization.CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException(
                        "المشروع المختار غير متاح.")
                ' For currency 0, the base currency is read from the first TblProgSetting row with
                ' group 0 (lowest IDNumber). That currency must exist and not be deleted, even
                ' though the label shown is generic.
                Dim currency_row = SilaCapturedFinancialRead.Table(context.Source,
                    "SELECT CurrID,CurrName FROM dbo.TblCurrency WHERE CurrID=CASE WHEN @currency=0 THEN " &
                    "(SELECT TOP(1) CurrID FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber)" &
                    " ELSE @currency END AND ISNULL(Del,0)<>1", params.ToArray, False)
                If currency_row.Rows.Count <> 1 Then Throw New InvalidOperationException("عملة التقرير غير متاحة.")
                Dim currencyLabel = If(currency = 0, "العملة الأساسية للشركة",
                    Convert.ToString(currency_row.Rows(0)("CurrName"), Globalization.CultureInfo.InvariantCulture))
                ' TblSheet supplies the sale or return classification through s.DocumentType,
                ' which defines the invoice population together with the filters below.
                Dim invoiceFrom = " FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType"
                ' invoiceCommon has no date bound. It is used on its own only by the completeness
                ' check, so undated invoices anywhere in scope can be detected.
                Dim invoiceCommon = " WHERE ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1" &
                    " AND s.DocumentType IN (1,3)" &
                    SilaInventoryReportQueryPolicy.MovementAccessFilterCaptured(
                        "f", "f", context.Subject, context.UserRow) & branchFilter &
                    " AND (@cost=0 OR ISNULL(f.TreeCostID,0)=@cost)" &
                    " AND (@project=0 OR ISNULL(f.ProjectID,0)=@project)" &
                    " AND (@currency=0 OR f.CurrID=@currency)" & invoicePrivacyFilter
                ' Period bounds are the inclusive start date and the exclusive day after the end
                ' date, so the whole last day is included whatever the stored time part.
                Dim invoicePeriod = invoiceCommon &
                    " AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)"
                ' Blocks the run if any in-scope invoice has no date (whatever its period), or if
                ' any in-period invoice has a missing or non-positive id, document type or
                ' currency, or a negative declared journal id.
                If Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                    "SELECT COUNT_BIG(*)" & invoiceFrom & invoiceCommon &
                    " AND (f.DocumentDate IS NULL OR ((f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)) AND " &
                    "(f.FatoraID IS NULL OR f.FatoraID<=0 OR f.DocumentType<=0 OR ISNULL(f.QaidID,0)<0 OR f.CurrID IS NULL OR f.CurrID<=0)))",
                    params.ToArray, False), Globalization.CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException(
                        "هوية أو تاريخ أو عملة إحدى الفواتير غير مكتملة؛ تعذر تحديد مجتمع المقارنة.")
                ' Counts in-period invoices whose (FatoraID, DocumentType) pair occurs more than
                ' once in the whole table. Any such pair would be counted twice by the joins, so a
                ' single one blocks the totals.
                If Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                    "SELECT COUNT_BIG(*)" & invoiceFrom & invoicePeriod &
                    " AND (SELECT COUNT_BIG(*) FROM dbo.TblFatora duplicateInvoice" &
                    " WHERE duplicateInvoice.FatoraID=f.FatoraID AND duplicateInvoice.DocumentType=f.DocumentType)>1",
                    params.ToArray, False), Globalization.CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException(
                    "توجد هوية فاتورة مكررة في الدفتر نفسه؛ لا يمكن احتساب الإجمالي دون تكرار.")
                ' The ledger population is journal lines for @account with their header row
                ' (TblQaidNo), filtered by the journal branch scope. Dates come from the header.
                Dim ledgerFrom = " FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID"
                Dim ledgerBody = " WHERE ISNULL(q.Del,0)<>1 AND ISNULL(q.DocumentWait,0)<>1" &
                    " AND q.TreeID=@account" &
                    " AND (@cost=0 OR ISNULL(q.TreeCostID,0)=@cost)" &
                    " AND (@project=0 OR ISNULL(q.ProjectID,0)=@project)" &
                    " AND (@currency=0 OR q.CurrID=@currency)" & journalBranchFilter
                Dim ledgerPeriod = ledgerBody &
                    " AND n.DocumentDate>=@from AND n.DocumentDate<DATEADD(day,1,@to)" &
                    ledgerPrivacyFilter
                ' A ledger line is linked only when an in-scope, in-period invoice has the same
                ' document id and type and declares the same positive journal id. Lines matching
                ' on document but not journal id count as other.
                Dim linkedPredicate =
                    " EXISTS (SELECT 1" & invoiceFrom & invoicePeriod &
                    " AND f.FatoraID=q.DocumentID AND f.DocumentType=q.DocumentType" &
                    " AND f.QaidID=q.QaidID AND f.QaidID>0)"
                ' This is the reverse link, written relative to an outer invoice row f. Unlike
                ' linkedPredicate, it carries no ledger date bound of its own, so the two
                ' predicates below can test for matching lines with and without the period.
                Dim matchingLedgerBody =
                    " FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID" &
                    " WHERE ISNULL(q.Del,0)<>1 AND ISNULL(q.DocumentWait,0)<>1" &
                    " AND q.TreeID=@account AND q.DocumentID=f.FatoraID" &
                    " AND q.DocumentType=f.DocumentType AND q.QaidID=f.QaidID AND f.QaidID>0" &
                    " AND (@cost=0 OR ISNULL(q.TreeCostID,0)=@cost)" &
                    " AND (@project=0 OR ISNULL(q.ProjectID,0)=@project)" &
                    " AND (@currency=0 OR q.CurrID=@currency)" & journalBranchFilter &
                    ledgerPrivacyFilter
                Dim selectedMatchingPredicate = " EXISTS (SELECT 1" & matchingLedgerBody & ")"
                Dim selectedMatchingPeriodPredicate =
                    " EXISTS (SELECT 1" & matchingLedgerBody &
                    " AND n.DocumentDate>=@from AND n.DocumentDate<DATEADD(day,1,@to))"
                cancellation.ThrowIfCancellationRequested()
                ' Scans every in-scope line for the account at any date, using a LEFT JOIN so that
                ' missing headers appear. Lines that are headerless, undated, in period or linked
                ' to a period invoice must have complete ids, matching header and line document
                ' identity, a currency, and non-null amounts. A single defect blocks the report.
                If Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                    "SELECT COUNT_BIG(*) FROM dbo.TblQaid q LEFT JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID" &
                    ledgerBody & ledgerPrivacyFilter & requireLinksForPrivacy &
                    " AND (n.QaidID IS NULL OR n.DocumentDate IS NULL OR " &
                    "(n.DocumentDate>=@from AND n.DocumentDate<DATEADD(day,1,@to)) OR " & linkedPredicate & ")" &
                    " AND (n.QaidID IS NULL OR n.DocumentDate IS NULL OR ISNULL(q.QaidID,0)<=0 OR ISNULL(n.Del,0)=1 OR ISNULL(n.DocumentWait,0)=1 OR ISNULL(n.DocumentType,0)<=0 OR ISNULL(n.DocumentID,0)<=0 OR ISNULL(q.DocumentType,0)<=0 OR ISNULL(q.DocumentID,0)<=0 OR q.DocumentType<>n.DocumentType OR q.DocumentID<>n.DocumentID OR ISNULL(q.CurrID,0)<=0 OR " &
                    debitExpression & " IS NULL OR " & creditExpression & " IS NULL)", params.ToArray, False),
                    Globalization.CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException(
                        "توجد حركة قيد للحساب المختار بهوية أو تاريخ أو مبلغ غير مكتمل؛ يلزم مراجعتها قبل إصدار المقارنة.")
                ' An in-period invoice that declares a journal id must have an undeleted,
                ' non-waiting, dated header with the same document type and id. Otherwise the
                ' report stops.
                If Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                    "SELECT COUNT_BIG(*)" & invoiceFrom & invoicePeriod &
                    " AND ISNULL(f.QaidID,0)>0 AND NOT EXISTS (SELECT 1 FROM dbo.TblQaidNo n" &
                    " WHERE n.QaidID=f.QaidID AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,0)<>1" &
                    " AND n.DocumentType=f.DocumentType AND n.DocumentID=f.FatoraID AND n.DocumentDate IS NOT NULL)",
                    params.ToArray, False), Globalization.CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException(
                    "توجد فاتورة تعلن قيدًا مفقودًا أو لا يطابق هويتها؛ يلزم مراجعتها قبل إصدار المقارنة.")
                ' A null total for the chosen currency basis is rejected rather than summed as
                ' zero.
                If Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                    "SELECT COUNT_BIG(*)" & invoiceFrom & invoicePeriod &
                    " AND " & invoiceTotalExpression & " IS NULL", params.ToArray, False),
                    Globalization.CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException(
                    "توجد فاتورة بقيمة إجمالية غير محفوظة؛ لا تُستبدل بصفر ولا بالأرصدة الحالية.")
                cancellation.ThrowIfCancellationRequested()
                ' Returns one row even when no invoices match. In that case SUM is null, which
                ' CheckedAmount turns into 0 because the count is 0.
                Dim invoiceTotals = SilaCapturedFinancialRead.Table(context.Source,
                    "SELECT COUNT_BIG(*) AS InvoiceCount, SUM(" & invoiceAmount & ") AS InvoiceSignedTotal" & invoiceFrom & invoicePeriod, params.ToArray, False)
                ' Each in-period line is classified once as linked or other. The selected total
                ' therefore equals the linked total plus the other total, and the line counts add
                ' up the same way.
                Dim ledgerTotals = SilaCapturedFinancialRead.Table(context.Source,
                    ";WITH classified AS (SELECT " & debitExpression & " AS Debit," &
                    creditExpression & " AS Credit, CASE WHEN " & linkedPredicate &
                    " THEN 1 ELSE 0 END AS IsLinked" & ledgerFrom & ledgerPeriod & ")" &
                    " SELECT COUNT_BIG(*) AS SelectedLineCount,SUM(Credit-Debit) AS SelectedTotal," &
                    " SUM(CASE WHEN IsLinked=1 THEN Credit-Debit ELSE 0 END) AS LinkedTotal," &
                    " COUNT_BIG(CASE WHEN IsLinked=1 THEN 1 END) AS LinkedLineCount," &
                    " SUM(CASE WHEN IsLinked=0 THEN Credit-Debit ELSE 0 END) AS OtherTotal," &
                    " COUNT_BIG(CASE WHEN IsLinked=0 THEN 1 END) AS OtherLineCount" &
                    " FROM classified", params.ToArray, False)
                ' In-period invoices with no matching ledger line for the account at any date.
                Dim noLinkedMovementInvoices = Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                    "SELECT COUNT_BIG(*)" & invoiceFrom & invoicePeriod &
                    " AND NOT " & selectedMatchingPredicate, params.ToArray, False),
                    Globalization.CultureInfo.InvariantCulture)
                ' In-period invoices whose matching ledger lines all fall outside the period. They
                ' have a match at some date but none inside the window.
                Dim linkOutsideInvoices = Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                    "SELECT COUNT_BIG(*)" & invoiceFrom & invoicePeriod &
                    " AND " & selectedMatchingPredicate & " AND NOT " &
                    selectedMatchingPeriodPredicate, params.ToArray, False),
                    Globalization.CultureInfo.InvariantCulture)
                cancellation.ThrowIfCancellationRequested()
                ' LinkedJournalAmount sums only in-period matching lines and is null when there
                ' are none. The detail rows are ordered by date and then by key, so the cap cuts
                ' off the latest rows.
                Dim invoices = SilaCapturedFinancialRead.Table(context.Source,
                    "SELECT TOP(@InvoiceCap) CONVERT(varchar(20),f.DocumentType)+':'+CONVERT(varchar(20),f.FatoraID) AS DocumentKey," &
                    " f.DocumentType AS SheetID, s.SheetName AS SheetName," &
                    " CASE s.DocumentType WHEN 1 THEN N'بيع' ELSE N'مرتجع بيع' END AS Kind," &
                    " f.FatoraID AS FatoraID, ISNULL(f.DocumentNo,N'') AS DocumentNo," &
                    " CONVERT(varchar(10),f.DocumentDate,23) AS DocumentDate, f.CurrID AS CurrencyID," &
                    " ISNULL(f.QaidID,0) AS DeclaredQaidID, " & invoiceAmount &
                    " AS InvoiceAmount,(SELECT SUM(" & movement & ")" &
                    matchingLedgerBody & " AND n.DocumentDate>=@from AND n.DocumentDate<DATEADD(day,1,@to))" &
                    " AS LinkedJournalAmount" &
                    invoiceFrom & invoicePeriod & " ORDER BY f.DocumentDate,f.DocumentType,f.FatoraID", params.ToArray, False)
                ' Shares ledgerPeriod and linkedPredicate with the totals query, so these detail
                ' rows are a capped subset of exactly the lines counted as linked.
                Dim linkedLedger = SilaCapturedFinancialRead.Table(context.Source,
                    "SELECT TOP(@LedgerCap) q.QaidID AS QaidID, q.IDNumber AS IDNumber," &
                    " ISNULL(n.DocumentNo,N'') AS DocumentNo," &
                    " CONVERT(varchar(10),n.DocumentDate,23) AS DocumentDate," &
                    " ISNULL(n.QaidNote,N'') AS JournalNote," &
                    " CONVERT(varchar(20),q.DocumentType)+':'+CONVERT(varchar(20),q.DocumentID) AS LinkedDocumentKey," &
                    debitExpression & " AS Debit, " & creditExpression &
                    " AS Credit, " & movement & " AS Movement" & ledgerFrom & ledgerPeriod &
                    " AND " & linkedPredicate &
                    " ORDER BY n.DocumentDate,q.QaidID,q.IDNumber", params.ToArray, False)
                ' The complement of the linked detail, using the same NOT linkedPredicate logic as
                ' the IsLinked=0 branch of the totals.
                Dim otherLedger = SilaCapturedFinancialRead.Table(context.Source,
                    "SELECT TOP(@LedgerCap) q.QaidID AS QaidID, q.IDNumber AS IDNumber," &
                    " ISNULL(n.DocumentNo,N'') AS DocumentNo," &
                    " CONVERT(varchar(10),n.DocumentDate,23) AS DocumentDate," &
                    " ISNULL(n.QaidNote,N'') AS JournalNote," &
                    " q.DocumentType AS DocumentType, q.DocumentID AS DocumentID," &
                    debitExpression & " AS Debit, " & creditExpression &
                    " AS Credit, " & movement & " AS Movement" & ledgerFrom & ledgerPeriod &
                    " AND NOT " & linkedPredicate &
                    " ORDER BY n.DocumentDate,q.QaidID,q.IDNumber", params.ToArray, False)
                ' The privacy level is read again after all queries. If it changed during the
                ' read, the results may mix visibility levels and are discarded.
                If SilaNativeJournalAnalysis.DemandPrivacySession(context) <> privacyLevel Then _
                    Throw New UnauthorizedAccessException(
                    "تغير نطاق قراءة المستندات؛ أعد فتح التقرير.")
                ' Reached only after every query and check has succeeded. The work after this
                ' point only reshapes data already read.
                capturedRead.CompleteRead()
                ' Each detail table is trimmed back to the cap. The flag records whether the extra
                ' sentinel row was present.
                Dim invoiceTruncated = TrimToCap(invoices, DetailCap)
                invoices.TableName = "SalesInvoices"
                Dim linkedTruncated = TrimToCap(linkedLedger, DetailCap)
                linkedLedger.TableName = "LinkedAccountLedger"
                Dim otherTruncated = TrimToCap(otherLedger, DetailCap)
                otherLedger.TableName = "OtherAccountLedger"
                result.Tables.Add(invoices)
                result.Tables.Add(linkedLedger)
                result.Tables.Add(otherLedger)
                ' Counts are converted as-is, while totals go through CheckedAmount, which allows
                ' a null sum only for an empty population.
                Dim invoiceCount = Convert.ToInt64(invoiceTotals.Rows(0)("InvoiceCount"), Globalization.CultureInfo.InvariantCulture)
                Dim invoiceTotal = CheckedAmount(invoiceTotals.Rows(0)("InvoiceSignedTotal"), invoiceCount)
                Dim selectedLines = Convert.ToInt64(ledgerTotals.Rows(0)("SelectedLineCount"), Globalization.CultureInfo.InvariantCulture)
                Dim selectedTotal = CheckedAmount(ledgerTotals.Rows(0)("SelectedTotal"), selectedLines)
                Dim linkedCount = Convert.ToInt64(ledgerTotals.Rows(0)("LinkedLineCount"), Globalization.CultureInfo.InvariantCulture)
                ' The linked and other sums use CASE ... ELSE 0, so they are null only when no
                ' lines are selected at all. That is why the selected line count is the population
                ' count passed here.
                Dim linkedTotal = CheckedAmount(ledgerTotals.Rows(0)("LinkedTotal"), selectedLines)
                Dim otherCount = Convert.ToInt64(ledgerTotals.Rows(0)("OtherLineCount"), Globalization.CultureInfo.InvariantCulture)
                Dim otherTotal = CheckedAmount(ledgerTotals.Rows(0)("OtherTotal"), selectedLines)
                Dim summary = New Data.DataTable("ComparisonSummary")
                summary.Columns.Add("AccountLabel", GetType(String))
                summary.Columns.Add("BasisLabel", GetType(String))
                summary.Columns.Add("ScopeLabel", GetType(String))
                summary.Columns.Add("PeriodLabel", GetType(String))
                summary.Columns.Add("InvoiceCount", GetType(Long))
                summary.Columns.Add("InvoiceSignedTotal", GetType(Decimal))
                summary.Columns.Add("LinkedLineCount", GetType(Long))
                summary.Columns.Add("LinkedTotal", GetType(Decimal))
                summary.Columns.Add("OtherLineCount", GetType(Long))
                summary.Columns.Add("OtherTotal", GetType(Decimal))
                summary.Columns.Add("SelectedLineCount", GetType(Long))
                summary.Columns.Add("SelectedTotal", GetType(Decimal))
                ' Computed as invoice total minus linked total. For example, invoices of 1,000
                ' against linked credits of 950 give a difference of 50; lines outside the link do
                ' not enter it.
                summary.Columns.Add("ComparisonDifference", GetType(Decimal))
                summary.Columns.Add("NoLinkedMovementInvoiceCount", GetType(Long))
                summary.Columns.Add("LinkOutsideJournalWindowInvoiceCount", GetType(Long))
                summary.Columns.Add("InvoicesTruncated", GetType(Boolean))
                summary.Columns.Add("LinkedTruncated", GetType(Boolean))
                summary.Columns.Add("OtherTruncated", GetType(Boolean))
                ' Values are added in the column order declared above. The period label uses
                ' invariant yyyy-MM-dd dates, taken from the arguments rather than from the
                ' database.
                summary.Rows.Add(accountLabel, currencyLabel, financialScope.Label,
                    fromDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & " إلى " &
                    toDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture),
                    invoiceCount, invoiceTotal, linkedCount, linkedTotal, otherCount, otherTotal,
                    selectedLines, selectedTotal, invoiceTotal - linkedTotal,
                    noLinkedMovementInvoices, linkOutsideInvoices,
                    invoiceTruncated, linkedTruncated, otherTruncated)
                result.Tables.Add(summary)
                result.ExtendedProperties("ScopeLabel") = financialScope.Label
                result.ExtendedProperties("BasisLabel") = currencyLabel
                ' The notes repeat in the DataSet the scope and basis labels from the summary.
                ' They state that a difference reflects two differently scoped populations and is
                ' not a posting error.
                result.ExtendedProperties("ComparisonNote") = "الفرق مقارنة واقعية بين مجتمعين مختلفين وليس حكمًا بخطأ ترحيل؛ " &
                    "الحساب اختيار المستخدم ولا يُدَّعى أنه حساب الإيراد التاريخي المقصود."
                result.ExtendedProperties("PopulationNote") = "مجتمع الفواتير يتبع نطاق تقارير حركة الفواتير، " &
                    "ومجتمع دفتر الحساب يتبع نطاق تقرير حركة القيود للحساب المحدد؛ لذلك قد يختلف المجتمعان بحكم النطاق لا بخطأ."
                ' Totals and counts come from full aggregates, so truncation affects only the
                ' detail tables. The note reports the cap when any table was cut.
                result.ExtendedProperties("CoverageNote") = If(invoiceTruncated OrElse linkedTruncated OrElse otherTruncated,
                    "تفاصيل المجتمع المرئي المصرح مقتطعة عند " & DetailCap.ToString(Globalization.CultureInfo.InvariantCulture) &
                    " صفًا؛ الإجماليات والأعداد من تجميع كامل داخل القراءة نفسها، ولا يُدَّعى اكتمال عرض كل صف.",
                    "تغطية تفاصيل المجتمع المرئي المصرح كاملة؛ الإجماليات لهذا المجتمع فقط من القراءة نفسها وليست إثباتًا لشمول المستندات المخفية.")
            End Using
        End Using
        ' Authorization is demanded again after leaving the actor and read scopes, before any data
        ' is returned.
        SilaReportStudioService.Demand(context)
        Return result
    End Function

    ''' <summary>
    ''' Relies on the query fetching at most cap + 1 rows. Removing one row then restores the cap
    ''' exactly: 5,001 rows become 5,000 and the function returns True. AcceptChanges commits the
    ''' removal so the row does not remain as a deleted row.
    ''' </summary>
    Private Shared Function TrimToCap(table As Data.DataTable, cap As Integer) As Boolean
        If table.Rows.Count <= cap Then Return False
        table.Rows.RemoveAt(table.Rows.Count - 1)
        table.AcceptChanges()
        Return True
    End Function

    ''' <summary>
    ''' SQL SUM returns null over an empty set. A null is therefore accepted as 0 only when the
    ''' related count is 0; a null for a non-empty population throws. Non-decimal values are
    ''' rejected instead of converted.
    ''' </summary>
    Private Shared Function CheckedAmount(value As Object, populationCount As Long) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then
            If populationCount = 0 Then Return 0D
            Throw New InvalidOperationException("إجمالي مجتمع غير فارغ مفقود؛ تعذر إصدار المقارنة.")
        End If
        If TypeOf value IsNot Decimal Then _
            Throw New InvalidOperationException("نوع القيمة المالية لا يطابق القيم العشرية المحفوظة.")
        Return DirectCast(value, Decimal)
    End Function

End Class
