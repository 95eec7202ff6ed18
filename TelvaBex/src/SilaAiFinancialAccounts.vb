' Answers financial-account questions for the assistant tool layer in three ways: it produces an
' account statement PDF through the catalog report, reads the balances under a single root for
' other callers, and reports balance or debtor measures as a text table with an optional PDF.
' Statement and Run both turn free-text arguments into a resolved tree id. ResolveDimension maps
' branch, currency and cost-center names to single database rows for both. ReadRoot and Run each
' load the user's legacy permission row and a permission snapshot, require both to match the
' session user, and evaluate ShowHideTree to decide whether hidden accounts are included. Every
' path needs a non-empty turn web session and returns an unverified result (Nothing in ReadRoot)
' rather than partial data.
Option Strict On
Option Infer On

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class SilaAiFinancialAccounts
    ''' <summary>
    ''' The private constructor prevents instances; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Matching is exact and case-sensitive, so callers must pass an already lowercased measure, as
    ''' Run does before it tests the debtor subset of this list.
    ''' </summary>
    Friend Shared Function HandlesMetric(measure As String) As Boolean
        Return {"debtor_customers", "debtor_customers_count", "debtor_customers_total_balance",
                "top_debtors", "account_group_balance_report", "account_balance"}.Contains(measure)
    End Function

    ''' <summary>
    ''' Validates the session, rejects unrelated filters, resolves the account text to a tree id,
    ''' and derives the period and optional dimensions. It then hands an account_statement request
    ''' in PDF format to SilaAiCatalogReports.Execute.
    ''' </summary>
    Friend Shared Function Statement(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        If ctx Is Nothing OrElse ctx.Session Is Nothing OrElse VelratoAiEngine.TurnWebSession = Guid.Empty Then _
            Return SilaAiFinancialReadPolicy.Unverified("جلسة كشف الحساب غير متاحة.")
        ' These filters have no meaning on a financial statement, so the call returns an
        ' unverified result rather than silently answering over a wider scope than the one asked
        ' for.
        For Each inapplicableFilter In {"item", "store", "salesperson"}
            If SilaAgentText.Str(args, inapplicableFilter) <> "" Then _
                Return SilaAiFinancialReadPolicy.Unverified(
                    "فلتر «" & inapplicableFilter & "» لا يخص كشف الحساب المالي؛ لم يتم تجاهله.")
        Next
        ' Account text goes through the legacy conversion before tree resolution. The result must
        ' be resolved and carry an id, otherwise the user is asked to name the account precisely.
        Dim accountText = SilaAgentCoreTools.AccountTextForLegacy(SilaAgentText.Str(args, "account"), ctx)
        Dim account As SilaEntityResolutionResult =
            SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = accountText}, "account", ctx.LogContext)
        If account Is Nothing OrElse Not account.IsResolved OrElse account.ResolvedEntity Is Nothing _
                OrElse Not account.ResolvedEntity.Id.HasValue Then _
            Return SilaAiFinancialReadPolicy.Unverified(
                "حدد الحساب بدقة قبل إصدار الكشف.")
        Dim fromDate As Date
        Dim toDate As Date
        ' Without a period argument the range defaults to this_year. PeriodDates fills both dates
        ' by reference, and both are sent as invariant yyyy-MM-dd strings so the request does not
        ' depend on the server culture.
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), fromDate, toDate, True)
        Dim catalogArguments As New JObject(New JProperty("tree_id", account.ResolvedEntity.Id.Value),
                                            New JProperty("from", fromDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)),
                                            New JProperty("to", toDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)))
        ' ResolveDimension may throw ArgumentException for an explicit id or an ambiguous name,
        ' and Statement does not catch it. A resolved 0 (all, or base currency) is still sent,
        ' because only Nothing is skipped.
        Dim costCenterId = ResolveDimension(ctx, args, "cost_center", "cost_center_id")
        Dim branchId = ResolveDimension(ctx, args, "branch", "branch_id")
        Dim currencyId = ResolveDimension(ctx, args, "currency", "currency_id")
        ' Catalog parameter names differ from the argument names: cost_center becomes tree_cost_id
        ' and currency becomes curr_id.
        If costCenterId.HasValue Then catalogArguments("tree_cost_id") = CType(costCenterId.Value, JToken)
        If branchId.HasValue Then catalogArguments("branch_id") = CType(branchId.Value, JToken)
        If currencyId.HasValue Then catalogArguments("curr_id") = CType(currencyId.Value, JToken)
        Return SilaAiCatalogReports.Execute(ctx, VelratoAiEngine.TurnWebSession,
                                            New JObject(New JProperty("report_key", "account_statement"),
                                                        New JProperty("params", catalogArguments),
                                                        New JProperty("format", "pdf")))
    End Function

    ''' <summary>
    ''' Returns the balance report for the level directly below one tree node. It returns Nothing,
    ''' with no reason given, when the session, permissions, level or result freshness cannot be
    ''' confirmed.
    ''' </summary>
    Friend Shared Function ReadRoot(ctx As SilaAgentToolContext, root As Long) As SilaAccountBalanceReportResult
        If ctx Is Nothing OrElse ctx.Session Is Nothing OrElse root <= 0 _
                OrElse VelratoAiEngine.TurnWebSession = Guid.Empty Then Return Nothing
        Dim connectionString = ctx.ConnectionString
        ' The legacy row and the snapshot are loaded separately. A failed or unavailable
        ' permission store, or a snapshot whose UserNo differs from the session user, aborts the
        ' read.
        Dim row = SilaPermissionDiagnostics.LoadLegacyRow(ctx.Session.UserNo, connectionString)
        Dim permission = SilaPermissionEvaluator.SnapshotForSource(
            ctx.Session.UserNo, connectionString, SilaPermissionEvaluator.GenerationForReader(connectionString, ctx.Session.UserNo))
        If row Is Nothing OrElse permission Is Nothing OrElse permission.LoadFailed OrElse permission.StoreUnavailable _
                OrElse permission.UserNo <> ctx.Session.UserNo Then Return Nothing
        Dim subject = SilaPermissionSubject.ForUser(ctx.Session.UserNo, row, permission)
        Dim level As Integer
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            ' Deleted nodes (Del = 1) are excluded. Adding one to the stored TreeLevel selects the
            ' level below the root; for example, a root stored at level 2 gives 3 as both the
            ' first and last level of the selection.
            Dim value = VelratoStoreRepository.Scalar(connection, Nothing, "SELECT TreeLevel FROM dbo.TblTree WHERE TreeID=@id AND ISNULL(Del,0)<>1", "@id", root)
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            level = Convert.ToInt32(value, CultureInfo.InvariantCulture) + 1
        End Using
        ' Only levels 1 to 10 pass, so a root stored at level 10 or deeper yields Nothing.
        If level < 1 OrElse level > 10 Then Return Nothing
        ' The selection covers only the computed level and uses today's date in both date
        ' positions. The ShowHideTree evaluation for this subject decides whether hidden accounts
        ' are read.
        Dim selection As New SilaAccountBalanceReportSelection(
            root, level, level, False,
            SilaPermissionEvaluator.EvaluateLegacyPermissionFor(subject, "ShowHideTree", False).ExecuteAllowed,
            "", "العملة الأساسية", False, Date.Today, Date.Today, 0, True)
        Dim result = SilaScopedAccountBalance.ReadWebAccountReport(
            connectionString, VelratoAiEngine.TurnWebSession, ctx.Session.UserNo, selection, "accounting.balances", root,
            Nothing, Nothing)
        ' The report is returned only when it is ready, complete and still current according to
        ' IsAccountReportCurrent, so callers never get a partial or stale read.
        If Not result.Ready OrElse Not result.AllComplete OrElse Not SilaScopedAccountBalance.IsAccountReportCurrent(result) Then Return Nothing
        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing when no name is given, 0 for the "all" words (or the base-currency words for
    ''' currency), and otherwise the id of the one non-deleted row whose name matches exactly. A
    ''' non-empty id argument is refused with ArgumentException, because ids must come from a
    ''' verified UI choice.
    ''' </summary>
    Private Shared Function ResolveDimension(ctx As SilaAgentToolContext, args As JObject,
                                              name As String, idKey As String) As Long?
        Dim explicitId = SilaAgentText.Str(args, idKey)
        Dim rawName = SilaAgentText.Str(args, name).Trim()
        If explicitId <> "" Then _
            Throw New ArgumentException("معرف البعد يحتاج اختياراً موثقاً من الواجهة؛ استخدم اسم البعد كاملاً في أداة المساعد.")
        If rawName = "" Then Return Nothing
        ' Currency does not accept the "all" words and other dimensions do not accept "base". For
        ' example, a branch named "base" falls through to a normal name lookup.
        If name = "currency" AndAlso (rawName.Equals("base", StringComparison.OrdinalIgnoreCase) OrElse rawName = "العملة الأساسية") Then Return 0L
        If name <> "currency" AndAlso (rawName.Equals("all", StringComparison.OrdinalIgnoreCase) OrElse rawName = "الكل") Then Return 0L
        Dim table As String
        Dim idColumn As String
        Dim nameColumn As String
        ' An unknown dimension name throws before any connection is opened.
        Select Case name
            Case "branch" : table = "TblBranch" : idColumn = "BranchID" : nameColumn = "BranchName"
            Case "currency" : table = "TblCurrency" : idColumn = "CurrID" : nameColumn = "CurrName"
            Case "cost_center" : table = "TblTreeCost" : idColumn = "TreeCostID" : nameColumn = "TreeCostName"
            Case Else : Throw New ArgumentException("Unknown financial dimension.")
        End Select
        Using connection As New SqlClient.SqlConnection(ctx.ConnectionString)
            connection.Open()
            ' TOP(2) is enough to tell a unique match from an ambiguous one: both zero and two
            ' rows raise an error, so the first of several matches is never picked. Table and
            ' column names come only from the Select Case above, and the user text is bound as
            ' @name.
            Dim matches = VelratoStoreRepository.Table(
                connection, Nothing,
                "SELECT TOP(2) " & idColumn & " FROM dbo." & table & " WHERE " & nameColumn & "=@name AND ISNULL(Del,0)=0 ORDER BY " & idColumn,
                "@name", rawName)
            If matches.Rows.Count <> 1 Then _
                Throw New ArgumentException("اسم «" & name & "» غير محدد بدقة؛ لم يختر النظام أول تطابق.")
            Return Convert.ToInt64(matches.Rows(0)(idColumn), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>
    ''' Picks the root tree, checks permissions and level, and reads the scoped balance report. It
    ''' then filters and totals the rows and formats them as text plus an optional PDF. The root is
    ''' the configured customer root for debtor measures, a resolved account for other measures, or
    ''' 0 for account_balances_all when no account is given.
    ''' </summary>
    Friend Shared Function Run(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        Dim webSessionId = VelratoAiEngine.TurnWebSession
        If webSessionId = Guid.Empty Then _
            Return SilaAiFinancialReadPolicy.Unverified("هذا المسار يحتاج جلسة حسابات موثقة.")
        Dim measure = SilaAgentText.Str(args, "measure").ToLowerInvariant()
        ' The measure is lowercased first, so debtor matching ignores case. Debtor measures always
        ' read under the customer root and refuse an account filter.
        Dim debtorsMeasure = {"debtor_customers", "debtor_customers_count", "debtor_customers_total_balance", "top_debtors"}.Contains(measure)
        For Each unsupportedFilter In {"item", "store", "salesperson"}
            If SilaAgentText.Str(args, unsupportedFilter) <> "" Then _
                Return SilaAiFinancialReadPolicy.Unverified(
                    "فلتر «" & unsupportedFilter & "» غير مدعوم في مسار الأرصدة هذا؛ لم يتم تجاهله أو تغيير نطاقه.")
        Next
        If debtorsMeasure AndAlso SilaAgentText.Str(args, "account") <> "" Then _
            Return SilaAiFinancialReadPolicy.Unverified(
                "فلتر حساب محدد لا ينتمي إلى قائمة العملاء العامة؛ اطلب رصيد الحساب أو كشفه بالاسم.")
        Dim connectionString = ctx.ConnectionString
        Dim tree As Long
        If debtorsMeasure Then
            Using c0 As New SqlClient.SqlConnection(connectionString)
                c0.Open()
                ' The customer root comes from the TblTreeStatic row with the lowest IDNumber; a
                ' missing or NULL value stops the read.
                Dim r0 = VelratoStoreRepository.Scalar(
                    c0, Nothing, "SELECT TOP(1) TreeID_Customer FROM dbo.TblTreeStatic ORDER BY IDNumber")
                If r0 Is Nothing OrElse IsDBNull(r0) Then _
                    Return SilaAiFinancialReadPolicy.Unverified(
                        "حساب العملاء الرئيسي غير مضبوط.")
                tree = Convert.ToInt64(r0, CultureInfo.InvariantCulture)
            End Using
        ElseIf measure <> "account_balances_all" OrElse SilaAgentText.Str(args, "account") <> "" Then
            Dim accountText = SilaAgentText.Str(args, "account")
            If String.IsNullOrWhiteSpace(accountText) Then _
                Return SilaAiFinancialReadPolicy.Unverified(
                    "حدد مجموعة الحسابات المطلوبة.")
            accountText = SilaAgentCoreTools.AccountTextForLegacy(accountText, ctx)
            Dim account =
                SilaTreeResolver.Resolve(
                    New VelratoEntityRef("account") With {.Text = accountText}, "account", ctx.LogContext)
            If account Is Nothing OrElse Not account.IsResolved OrElse Not account.ResolvedEntity.Id.HasValue Then _
                Return SilaAiFinancialReadPolicy.Unverified(
                    "مجموعة الحسابات غير محددة بدقة.")
            tree = account.ResolvedEntity.Id.Value
        End If
        ' Negative ids are always rejected, and 0 passes only for account_balances_all.
        If tree < 0 OrElse (tree = 0 AndAlso measure <> "account_balances_all") Then _
            Return SilaAiFinancialReadPolicy.Unverified(
                "الحساب الرئيسي غير صالح.")
        Dim row = SilaPermissionDiagnostics.LoadLegacyRow(ctx.Session.UserNo, connectionString)
        ' The legacy row must have a ShowHideTree column because that permission is evaluated
        ' below to set showHidden.
        If row Is Nothing OrElse Not row.Table.Columns.Contains("ShowHideTree") Then _
            Return SilaAiFinancialReadPolicy.Unverified(
                "تعذر قراءة صلاحية الحسابات المخفية.")
        Dim permission = SilaPermissionEvaluator.SnapshotForSource(
            ctx.Session.UserNo, connectionString, SilaPermissionEvaluator.GenerationForReader(connectionString, ctx.Session.UserNo))
        If permission Is Nothing OrElse permission.LoadFailed OrElse permission.StoreUnavailable _
                OrElse permission.UserNo <> ctx.Session.UserNo Then _
            Return SilaAiFinancialReadPolicy.Unverified(
                "تعذر تثبيت صلاحيات الحسابات.")
        Dim showHidden = SilaPermissionEvaluator.EvaluateLegacyPermissionFor(
            SilaPermissionSubject.ForUser(ctx.Session.UserNo, row, permission), "ShowHideTree", False).ExecuteAllowed
        ' familyLevel stays 0 for debtor measures and for the whole-tree case. Otherwise it is the
        ' level below the resolved account, with the same 1 to 10 bound as ReadRoot.
        Dim familyLevel = 0
        If Not debtorsMeasure AndAlso tree > 0 Then
            Using c As New SqlClient.SqlConnection(connectionString)
                c.Open()
                Dim lv = VelratoStoreRepository.Scalar(
                    c, Nothing, "SELECT TreeLevel FROM dbo.TblTree WHERE TreeID=@id AND ISNULL(Del,0)<>1", "@id", tree)
                If lv Is Nothing OrElse IsDBNull(lv) Then _
                    Return SilaAiFinancialReadPolicy.Unverified("مستوى الحساب غير متاح.")
                familyLevel = Convert.ToInt32(lv, CultureInfo.InvariantCulture) + 1
            End Using
            If familyLevel < 1 OrElse familyLevel > 10 Then _
                Return SilaAiFinancialReadPolicy.Unverified(
                    "مستوى الحساب خارج عرض الشجرة الأصلي.")
        End If
        ' When a specific account root exists, the selection is rooted at that tree and its child
        ' level. Otherwise it is rooted at 0 with the fourth flag set, and the eleventh argument
        ' is 1 only for debtor measures.
        Dim allFamiliesView = Not debtorsMeasure AndAlso tree > 0
        Dim selection As New SilaAccountBalanceReportSelection(
            If(allFamiliesView, tree, 0L), familyLevel, familyLevel, Not allFamiliesView, showHidden,
            "", "العملة الأساسية", False, Date.Today, Date.Today,
            If(debtorsMeasure, 1, 0), True)
        Dim from As Date? = Nothing
        Dim toExclusive As Date? = Nothing
        ' Dates apply only when period, from or to was supplied; otherwise both stay Nothing and
        ' the report is not date-limited. The end is made exclusive by adding one day to the
        ' inclusive last day.
        If SilaAgentText.Str(args, "period") <> "" OrElse SilaAgentText.Str(args, "from") <> "" _
                OrElse SilaAgentText.Str(args, "to") <> "" Then
            Dim p1 As Date
            Dim p2 As Date
            SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), p1, p2, True)
            from = p1.Date
            toExclusive = p2.Date.AddDays(1)
        End If
        Dim branchId = ResolveDimension(ctx, args, "branch", "branch_id")
        Dim costCenterId = ResolveDimension(ctx, args, "cost_center", "cost_center_id")
        ' A missing currency is passed as 0, the same value as base currency. Branch and cost
        ' center stay Nothing when not given.
        Dim currencyId = ResolveDimension(ctx, args, "currency", "currency_id")
        Dim result = SilaScopedAccountBalance.ReadWebAccountReportScoped(
            connectionString, webSessionId, ctx.Session.UserNo, selection,
            If(debtorsMeasure, "accounting.customerdebts", "accounting.balances"), tree,
            from, toExclusive, branchId, If(currencyId, 0L), costCenterId, Nothing)
        If Not result.Ready OrElse Not result.AllComplete Then _
            Return SilaAiFinancialReadPolicy.Unverified(
                "الرصيد الأصلي غير مكتمل أو تغيرت صلاحياته.")
        ' Debtor measures keep only rows with a positive TreeMelsavel. The total and count are
        ' taken before any top_debtors trimming, so they cover every matching account.
        Dim rows As List(Of DataRow) = result.Rows.AsEnumerable.ToList()
        If debtorsMeasure Then rows =
            rows.Where(Function(r) Convert.ToDecimal(r("TreeMelsavel"), CultureInfo.InvariantCulture) > 0D).ToList()
        Dim total = rows.Sum(Function(r) Convert.ToDecimal(r("TreeMelsavel"), CultureInfo.InvariantCulture))
        Dim count As Integer = rows.Count
        ' The limit defaults to 10 and is clamped to 1 to 200; for example, a limit of 500 shows
        ' 200 rows and a limit of 0 shows 1.
        If measure = "top_debtors" Then rows = rows.OrderByDescending(
            Function(r) Convert.ToDecimal(r("TreeMelsavel"), CultureInfo.InvariantCulture)).Take(
            CInt(Math.Max(1, Math.Min(200, SilaAgentText.Int(args, "limit", 10))))).ToList()
        ' Clone copies only the schema, so displayed holds just the kept rows with the original
        ' columns. The text table, the commitment registration and the PDF all use this one table.
        Dim displayed As DataTable = result.Rows.Clone()
        For Each r In rows
            displayed.ImportRow(r)
        Next
        ' Freshness is checked again after the rows are processed, so a scope change during the
        ' read discards the answer instead of reporting it.
        If Not SilaScopedAccountBalance.IsAccountReportCurrent(result) Then _
            Return SilaAiFinancialReadPolicy.Unverified(
                "تغير نطاق الرصيد أثناء القراءة.")
        Dim sb As New StringBuilder()
        ' The currency name comes from the first unfiltered result row when one exists. With no
        ' rows it is a fixed label that depends on whether currencyId is 0 or Nothing, or a
        ' specific id.
        Dim currencyName = If(result.Rows.Rows.Count = 0,
                              If(currencyId.GetValueOrDefault() = 0, "العملة الأساسية", "العملة المحددة"),
                              Convert.ToString(result.Rows.Rows(0)("CurrName"), CultureInfo.InvariantCulture))
        sb.AppendLine(result.ScopeLabel & "، العملة: " & currencyName & "، من خدمة أرصدة الحسابات الأصلية.")
        ' The cost-center line uses the request recorded in the result, not the argument, so it
        ' shows the id actually applied.
        If result.Request.CostCenterID.HasValue Then
            sb.AppendLine("مركز التكلفة المطبق: " & result.Request.CostCenterID.Value.ToString(CultureInfo.InvariantCulture) & ".")
        Else
            sb.AppendLine("جميع مراكز التكلفة المصرح بها.")
        End If
        If debtorsMeasure Then
            sb.AppendLine("المجموع لأرصدة حسابات العملاء الظاهرة في التقرير الأصلي؛ القيود المباشرة على الحسابات الرئيسية تحتاج تقرير المجموعة ولا توزع على العملاء.")
        End If
        ' Subtracting the day added earlier prints the inclusive last day of the period.
        If from.HasValue Then _
            sb.AppendLine("الفترة: " & from.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " إلى " & _
                          toExclusive.Value.AddDays(-1).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        ' The format prints up to 28 decimals without trailing zeros; for example, 1250.50 prints
        ' as 1250.5.
        sb.AppendLine("عدد الحسابات " & count.ToString(CultureInfo.InvariantCulture) &
                       "، إجمالي الأرصدة " & total.ToString("0.############################", CultureInfo.InvariantCulture) & ".")
        If measure = "top_debtors" Then sb.AppendLine(
            "الجدول يعرض أكبر " & displayed.Rows.Count.ToString(CultureInfo.InvariantCulture) & " حسابات؛ الإجمالي أعلاه يشمل كل الحسابات المطابقة.")
        sb.Append(SilaAgentText.TableForModel(displayed, 40, 6000))
        ' The row count attached to the result is that of displayed, not count, so for top_debtors
        ' it reflects the trimmed table.
        Dim commitmentResult = SilaAgentToolResult.Text(sb.ToString(), displayed.Rows.Count)
        ' When a commitment scope is active, the registered report data is the same table shown in
        ' the text and the PDF.
        If SilaAgentCommitments.Current IsNot Nothing Then _
            SilaAgentCommitments.Current.RegisterReportData(displayed)
        ' A PDF is built only on request and when rows exist. It reuses displayed and the same
        ' scope label, and it replaces the user-facing part of the text result.
        If SilaAgentText.Str(args, "output") = "pdf" AndAlso displayed.Rows.Count > 0 Then
            Dim headers As New Dictionary(Of String, String) From {
                {"TreeNum", "رقم الحساب"}, {"TreeName", "اسم الحساب"},
                {"TreeParentName", "الحساب الرئيسي"}, {"TreeMelsavel", "الرصيد"},
                {"HarakaMa", "حركة مدين"}, {"HarakaDa", "حركة دائن"},
                {"MelsavelMa", "مدين مستحق"}, {"MelsavelDa", "دائن مستحق"},
                {"CurrName", "العملة"}, {"BalanceStatus", "حالة الرصيد"},
                {"MobileNo", "الهاتف"}, {"TreeNote", "ملاحظات"}}
            Dim pdf = SilaAgentText.TableToPdf(If(debtorsMeasure, "أرصدة العملاء المدينين", "أرصدة الحسابات"),
                                               result.ScopeLabel, displayed, headers, displayed.Rows.Count, ctx.LogContext)
            commitmentResult.UserFacing = SilaAgentText.PdfResult(
                pdf, "تقرير أرصدة الحسابات من نفس نتيجة القراءة.", displayed.Rows.Count)
        End If
        Return commitmentResult
    End Function
End Class
