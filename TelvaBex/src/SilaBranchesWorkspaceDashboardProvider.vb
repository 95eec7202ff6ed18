' Builds the branches dashboard snapshot and its paged detail grid from four branch queries. The
' queries run in parallel, and their results are cached for one minute per period, user and branch
' scope. LoadAsync and LoadMovementPageAsync first check that the branch feature is enabled and
' that the session has an active branch. Both then get a BranchDashboardData from GetDataAsync,
' which works out the current period and an equal-length previous period and calls LoadData.
' LoadAsync turns that data into metrics, previous-period comparisons, a bar chart and alerts.
' LoadMovementPageAsync builds the detail table, filters it by search text and drilldown, and
' returns one page; whether the caller may see amounts decides the chart dimension, which metrics
' are visible and which detail columns exist.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' مزود داشبورد قسم «الفروع» في سطح المكتب: مقارنة فروع الشركة (المستندات والمبيعات والمشتريات والربح) لفترة التشغيل ومطابقة حسابات الجاري بينها.
''' الربح والرسم البياني وأكبر فرع تظهر فقط لمن يملك صلاحية رؤية المبالغ؛ غيره يرى المستندات والمطابقة فقط.
''' </summary>
Public NotInheritable Class SilaBranchesWorkspaceDashboardProvider
    Inherits VelratoWorkspaceModuleDashboardProviderBase
    Implements ISilaWorkspacePagedModuleDashboardProvider

    ''' <summary>
    ''' Dimension keys for the chart. ResolveDimension matches the context key against these
    ''' case-insensitively and returns these exact values, so the plain equality checks elsewhere
    ''' always compare against this spelling.
    ''' </summary>
    Public Const DimensionProfit As String = "Profit"
    Public Const DimensionRevenue As String = "Revenue"
    Public Const DimensionShare As String = "Share"
    Public Const DimensionDocuments As String = "Documents"

    ''' <summary>
    ''' LoadAsync uses the first title and hint when the branch feature is disabled for the company.
    ''' It uses the second pair when the feature is enabled but the session has no active branch.
    ''' Each pair becomes the single alert built by FeatureOffSnapshot.
    ''' </summary>
    Private Const FeatureOffTitle As String = "ميزة الفروع غير مفعّلة بعد"
    Private Const FeatureOffHint As String = "أنشئ أول فرع من «الفروع» في الإعدادات؛ تظهر مقارنة الفروع ومطابقة جاريها هنا بعد ذلك."
    Private Const SessionOffTitle As String = "الجلسة الحالية بلا فرع"
    Private Const SessionOffHint As String = "الفروع مفعّلة للشركة؛ أعد تسجيل الدخول لتبدأ الجلسة بفرعك ثم افتح هذا التطبيق."

    ''' <summary>
    ''' Guards the three cache fields below: the last loaded data, the key describing its period,
    ''' branch, user and scope, and the UTC time it was stored. GetDataAsync reuses the data for
    ''' under 60 seconds when the key matches.
    ''' </summary>
    Private ReadOnly _dataSync As New Object()
    Private _cachedKey As String = String.Empty
    Private _cachedData As BranchDashboardData
    Private _cachedAt As Date

    Public Overrides ReadOnly Property ProviderKey As String
        Get
            Return "Branches"
        End Get
    End Property

    ''' <summary>البيانات الخام للوحة، كلها محصورة في الفروع المسموحة للمستخدم.</summary>
    Friend NotInheritable Class BranchDashboardData
        ''' <summary>نتيجة CompareBranches للفترة الحالية (إجماليات لكل فرع ضمن الفترة).</summary>
        Public Property Current As DataTable

        ''' <summary>نتيجة CompareBranches لفترة المقارنة السابقة (إجماليات فقط).</summary>
        Public Property Previous As DataTable

        ''' <summary>نتيجة ReconcileInterBranch حتى نهاية الفترة.</summary>
        Public Property Reconcile As DataTable

        ''' <summary>جدول TblBranch (مع خصائص الفرع الرئيسي/المخفي).</summary>
        Public Property Setup As DataTable

        ''' <summary>نشاط الفروع في الفترة: BranchKey, LastDate, InterBranchDocs.</summary>
        Public Property Activity As DataTable
    End Class

    ''' <summary>
    ''' Amounts count as allowed when no context is given. The feature check runs before the session
    ''' check, so a disabled feature always decides the message. A failed load, other than
    ''' cancellation by this caller, returns the snapshot with only titles, chart binding and detail
    ''' columns, plus an error message on metrics and chart.
    ''' </summary>
    Public Overrides Async Function LoadAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        Dim amountsAllowed As Boolean = context Is Nothing OrElse context.CanViewAmounts
        Dim dimension As String = ResolveDimension(context, amountsAllowed)
        If Not Await VelratoBranchSettings.IsEnabledCachedAsync(cancellationToken) Then
            Return FeatureOffSnapshot(FeatureOffTitle, FeatureOffHint)
        End If
        If Not SilaBranchSession.Active() Then
            Return FeatureOffSnapshot(SessionOffTitle, SessionOffHint)
        End If

        Dim snapshot = New SilaWorkspaceModuleDashboardSnapshot With {
            .AccentColor = AccentColor(),
            .DetailRows = New DataTable(),
            .ChartTitle = ChartTitle(dimension)
        }
        ' ArgumentMember and ValueMember must match the Argument and MetricValue columns created
        ' by BuildChart. Document counts show no decimals, shares one decimal and money two.
        snapshot.ChartBinding = New SilaWorkspaceChartBindingDefinition With {
            .ArgumentMember = "Argument",
            .ValueMember = "MetricValue",
            .ArgumentCaption = "الفرع",
            .ValueCaption = ChartValueCaption(dimension),
            .ArgumentFormatString = "{A}",
            .ValueFormatString = If(dimension = DimensionDocuments, "{V:N0}", If(dimension = DimensionShare, "{V:N1}", "{V:N2}"))
        }
        snapshot.AlertsTitle = "تنبيهات الفروع"
        snapshot.DetailTitle = "مقارنة الفروع في الفترة"
        snapshot.ChartKind = VelratoWorkspaceModuleChartKind.Bar
        snapshot.EmptyMessage = "لا توجد فروع مطابقة."
        SetDetailColumns(snapshot, DetailColumns())

        Dim data As BranchDashboardData
        Try
            data = Await GetDataAsync(context, cancellationToken)
        Catch ex As OperationCanceledException When cancellationToken.IsCancellationRequested
            Throw
        Catch ex As Exception
            snapshot.MetricsErrorMessage = "تعذر تحميل مؤشرات الفروع."
            snapshot.ChartErrorMessage = snapshot.MetricsErrorMessage
            Return snapshot
        End Try

        Dim currentRows As List(Of DataRow) = data.Current.Rows.Cast(Of DataRow)().ToList()
        Dim previousRows As List(Of DataRow) = data.Previous.Rows.Cast(Of DataRow)().ToList()
        Dim amountsVisibility As VelratoWorkspaceMetricAvailability =
            If(amountsAllowed, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.Hidden)

        ' Counts setup rows whose HideBranch is zero. LoadData has already narrowed the setup
        ' table to the allowed branches when a scope exists.
        Dim visibleBranches As Integer = data.Setup.Rows.Cast(Of DataRow)().Count(Function(row) Number(row, "HideBranch") = 0D)
        ' A reconcile pair counts as a mismatch when its absolute difference is at least 0.0005:
        ' 0.0004 is treated as matched, while -0.0005 is counted. BuildAlerts and MatchesDrilldown
        ' use the same threshold, so the count here agrees with their rows.
        Dim mismatchRows As List(Of DataRow) = data.Reconcile.Rows.Cast(Of DataRow)() _
            .Where(Function(row) Math.Abs(Number(row, "Difference")) >= 0.0005D) _
            .ToList()
        Dim activity As IEnumerable(Of DataRow) = data.Activity.Rows.Cast(Of DataRow)()
        ' Sums the per-branch inter-branch counts from the activity query, so the metric covers
        ' both invoices and receipts that touch any branch current account.
        Dim interBranchDocs As Decimal = activity.Sum(Function(row) Number(row, "InterBranchDocs"))

        Dim totalNetRevenue As Decimal = currentRows.Sum(Function(row) Number(row, "NetRevenue"))
        Dim totalNetProfit As Decimal = currentRows.Sum(Function(row) Number(row, "NetProfit"))
        ' Count metrics stay Available without amount permission, while revenue and profit take
        ' amountsVisibility. The BranchFlag drilldown values given to later metrics (InterBranch,
        ' Unmatched) are the ones MatchesDrilldown recognises.
        AddMetric(snapshot, "الفروع", visibleBranches, VelratoWorkspaceMetricKind.Count, "BranchCount", False, VelratoWorkspaceMetricAvailability.Available,
            "", "", "CurrentState", "COUNT(TblBranch) WHERE Del=0 AND HideBranch=0 within allowed branches",
            "Branch", "")
        AddMetric(snapshot, "صافي الإيرادات", totalNetRevenue, VelratoWorkspaceMetricKind.Amount, "NetRevenue", True, amountsVisibility,
            "", "", "CurrentPeriod", "SilaBranchReportsService.CompareBranches NetRevenue, inter-branch excluded",
            "Branch", "")
        AddMetric(snapshot, "صافي الربح", totalNetProfit, VelratoWorkspaceMetricKind.Amount, "NetProfit", True, amountsVisibility,
            "", "", "CurrentPeriod", "SilaBranchReportsService.CompareBranches NetProfit, inter-branch excluded",
            "Branch", "")
        ' Branches with both zero revenue and zero profit are skipped before taking the highest
        ' NetProfit, so an idle branch never outranks a loss-making one. With active branches at
        ' -50 and -200, the top branch is the one at -50.
        Dim topBranch As DataRow = currentRows.Where(Function(row) Number(row, "NetRevenue") <> 0D OrElse Number(row, "NetProfit") <> 0D) _
            .OrderByDescending(Function(row) Number(row, "NetProfit")) _
            .FirstOrDefault()
        ' Availability is Available when amounts are allowed and a top branch exists, NoData when
        ' amounts are allowed but every branch was idle, and Hidden otherwise. The drilldown key,
        ' value and branch name are blank when there is no top branch.
        AddMetric(snapshot, "الفرع الأعلى ربحًا",
                  If(topBranch Is Nothing, 0D, Number(topBranch, "NetProfit")),
                  VelratoWorkspaceMetricKind.Amount, "TopBranch", True,
                  If(amountsAllowed AndAlso topBranch IsNot Nothing, VelratoWorkspaceMetricAvailability.Available,
                      If(amountsAllowed, VelratoWorkspaceMetricAvailability.NoData, VelratoWorkspaceMetricAvailability.Hidden)),
                  If(topBranch Is Nothing, String.Empty, "BranchID"),
                  If(topBranch Is Nothing, String.Empty, Convert.ToString(topBranch("BranchID"), System.Globalization.CultureInfo.InvariantCulture)),
                  "CurrentPeriod", "MAX(CompareBranches.NetProfit)", "Branch",
                  If(topBranch Is Nothing, String.Empty, Convert.ToString(topBranch("BranchName"), System.Globalization.CultureInfo.CurrentCulture)))
        AddMetric(snapshot, "حركات بين الفروع", interBranchDocs, VelratoWorkspaceMetricKind.Count, "InterBranchDocs", False, VelratoWorkspaceMetricAvailability.Available,
            "BranchFlag", "InterBranch",
            "CurrentPeriod", "Invoices and receipts whose account is a branch current account (TblBranch.InterBranchTreeID)",
            "Document", "")
        AddMetric(snapshot, "فروق مطابقة الجاري", mismatchRows.Count, VelratoWorkspaceMetricKind.Count, "ReconcileDifferences", False, VelratoWorkspaceMetricAvailability.Available,
            "BranchFlag", "Unmatched",
            "AsOfPeriodEnd", "SilaBranchReportsService.ReconcileInterBranch pairs with a difference",
            "BranchPair", "")

        ' Comparisons are added only to the two amount metrics and only when amounts are visible.
        ' ApplyComparison finds the metrics by the keys passed to AddMetric above, so those keys
        ' must stay in step.
        If amountsAllowed Then
            ApplyComparison(snapshot, "NetRevenue", previousRows.Sum(Function(row) Number(row, "NetRevenue")))
            ApplyComparison(snapshot, "NetProfit", previousRows.Sum(Function(row) Number(row, "NetProfit")))
        End If

        ' Chart and alerts come from the current-period rows and the full data. DetailRows stays
        ' empty here, because LoadMovementPageAsync fills the grid page by page.
        snapshot.ChartRows = BuildChart(currentRows, dimension)
        snapshot.Alerts = BuildAlerts(data, amountsAllowed)
        Return snapshot
    End Function

    ''' <summary>
    ''' Runs three report-service calls and one direct SQL task concurrently on the thread pool,
    ''' then waits for them in a fixed order, checking the token between waits. A Nothing allowed
    ''' set means no branch restriction: it is passed through to the report service and skips the
    ''' filtering at the end.
    ''' </summary>
    Friend Shared Function LoadData(cs As String,
                                    fromDate As Date,
                                    toDate As Date,
                                    previousFrom As Date,
                                    previousTo As Date,
                                    allowed As HashSet(Of Long),
                                    cancellationToken As CancellationToken) As BranchDashboardData
        Dim data As New BranchDashboardData()
        ' Both period comparisons pass the same flag and the same allowed set, so current and
        ' previous totals are built on the same basis.
        Dim currentTask As Task(Of DataTable) = Task.Run(Function() SilaBranchReportsService.CompareBranches(cs, fromDate, toDate, True, allowed))
        Dim previousTask = Task.Run(Function() SilaBranchReportsService.CompareBranches(cs, previousFrom, previousTo, True, allowed))
        ' Reconciliation is taken as of the end of the current period only, not over a date range.
        Dim reconcileTask = Task.Run(Function() SilaBranchReportsService.ReconcileInterBranch(cs, toDate, allowed))
        ' Setup and activity share one connection inside one task. The two queries therefore run
        ' one after the other there, while the other three tasks proceed.
        Dim activityTask = Task.Run(Of BranchDashboardData)(
            Function()
                Dim subData As New BranchDashboardData()
                Using connection As New SqlConnection(cs)
                    connection.Open()
                    ' Drops deleted branches and lists the main branch first, then the rest by id.
                    ' Missing current-account, store and cash-account ids become 0, which
                    ' BuildAlerts reads as not configured. ReadTable adds @from and @toNext to
                    ' every command; this query does not refer to them.
                    subData.Setup = ReadTable(connection,
                        "SELECT b.BranchID,b.BranchName,b.IsMainBranch,b.HideBranch," &
                        "ISNULL(b.InterBranchTreeID,0) AS InterBranchTreeID," &
                        "ISNULL(b.DefaultStoreID,0) AS DefaultStoreID," &
                        "ISNULL(b.DefaultKhazenaTreeID,0) AS DefaultKhazenaTreeID " &
                        "FROM dbo.TblBranch b WHERE b.Del=0 ORDER BY b.IsMainBranch DESC,b.BranchID", fromDate, toDate)
                    ' Per-branch activity for the period. Documents without a BranchID are
                    ' attributed to the main branch: the lowest id among main branches, or 0 when
                    ' there is none. An invoice is inter-branch when its account is any branch
                    ' current account, and a receipt when either of its two accounts is one.
                    ' Invoices and receipts are grouped separately, then regrouped by branch, so
                    ' LastDate is the later of both and InterBranchDocs is their sum.
                    subData.Activity = ReadTable(connection,
                        "DECLARE @main bigint=ISNULL((SELECT TOP(1) BranchID FROM dbo.TblBranch " &
                        "WHERE Del=0 AND IsMainBranch<>0 ORDER BY BranchID),0); " &
                        "WITH InterBranchAccounts AS (SELECT DISTINCT InterBranchTreeID AS TreeID " &
                        "FROM dbo.TblBranch WHERE Del=0 AND InterBranchTreeID>0) " &
                        "SELECT d.BranchKey,MAX(d.LastDate) AS LastDate,SUM(d.InterBranchDocs) AS InterBranchDocs " &
                        "FROM (" &
                        " SELECT COALESCE(f.BranchID,@main) AS BranchKey,MAX(f.DocumentDate) AS LastDate," &
                        " SUM(CASE WHEN ia.TreeID IS NULL THEN 0 ELSE 1 END) AS InterBranchDocs" &
                        " FROM dbo.TblFatora f LEFT JOIN InterBranchAccounts ia ON ia.TreeID=f.TreeID" &
                        " WHERE ISNULL(f.Del,0)=0 AND f.DocumentDate>=@from AND f.DocumentDate<@toNext" &
                        " GROUP BY COALESCE(f.BranchID,@main)" &
                        " UNION ALL" &
                        " SELECT COALESCE(e.BranchID,@main),MAX(e.DocumentDate)," &
                        " SUM(CASE WHEN ma.TreeID IS NULL AND da.TreeID IS NULL THEN 0 ELSE 1 END)" &
                        " FROM dbo.TblEsal e" &
                        " LEFT JOIN InterBranchAccounts ma ON ma.TreeID=e.TreeID_ma" &
                        " LEFT JOIN InterBranchAccounts da ON da.TreeID=e.TreeID_da" &
                        " WHERE ISNULL(e.Del,0)=0 AND e.DocumentDate>=@from AND e.DocumentDate<@toNext" &
                        " GROUP BY COALESCE(e.BranchID,@main)" &
                        ") d GROUP BY d.BranchKey", fromDate, toDate)
                End Using
                Return subData
            End Function)

        ' GetAwaiter().GetResult() blocks and rethrows a task's own exception rather than an
        ' AggregateException. The token is checked only after each result has arrived.
        data.Current = currentTask.GetAwaiter().GetResult()
        cancellationToken.ThrowIfCancellationRequested()
        data.Previous = previousTask.GetAwaiter().GetResult()
        cancellationToken.ThrowIfCancellationRequested()
        data.Reconcile = reconcileTask.GetAwaiter().GetResult()
        cancellationToken.ThrowIfCancellationRequested()
        Dim secondary = activityTask.GetAwaiter().GetResult()
        data.Setup = secondary.Setup
        data.Activity = secondary.Activity

        ' Only Setup and Activity are filtered here, because the report-service tables already
        ' received the allowed set. Rows are copied to a list first, since removing from a
        ' DataRowCollection while enumerating it directly would throw.
        If allowed IsNot Nothing Then
            For Each table In {data.Setup}
                For Each row As DataRow In table.Rows.Cast(Of DataRow)().ToList()
                    If Not allowed.Contains(Convert.ToInt64(Number(row, "BranchID"))) Then
                        table.Rows.Remove(row)
                    End If
                Next
            Next
            ' Activity rows keyed to branch 0 (documents with no branch when no main branch
            ' exists) are removed here unless 0 is in the allowed set.
            For Each row As DataRow In data.Activity.Rows.Cast(Of DataRow)().ToList()
                If Not allowed.Contains(Convert.ToInt64(Number(row, "BranchKey"))) Then
                    data.Activity.Rows.Remove(row)
                End If
            Next
            ' Commits the removals so neither table carries pending row states into later reads.
            data.Setup.AcceptChanges()
            data.Activity.AcceptChanges()
        End If

        Return data
    End Function

    Private Shared Function ReadTable(connection As SqlConnection, sql As String, fromDate As Date, toDate As Date) As DataTable
        Using command As New SqlCommand(sql, connection)
            command.CommandTimeout = 120
            command.Parameters.Add("@from", SqlDbType.Date).Value = fromDate.Date
            command.Parameters.Add("@toNext", SqlDbType.Date).Value = toDate.Date.AddDays(1.0)
            Dim table As New DataTable()
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(table)
            End Using
            Return table
        End Using
    End Function

    ''' <summary>
    ''' Without amount permission the dimension is always Documents, whatever was requested.
    ''' Otherwise a trimmed, case-insensitive match returns the canonical constant, so " share "
    ''' becomes Share. An empty or unknown key falls back to Profit.
    ''' </summary>
    Private Shared Function ResolveDimension(context As VelratoWorkspaceModuleDashboardContext, amountsAllowed As Boolean) As String
        Dim dimension As String = If(context?.AnalysisDimensionKey, String.Empty).Trim()
        If Not amountsAllowed Then
            Return DimensionDocuments
        End If
        For Each item In {DimensionProfit, DimensionRevenue, DimensionShare, DimensionDocuments}
            If String.Equals(dimension, item, StringComparison.OrdinalIgnoreCase) Then Return item
        Next
        Return DimensionProfit
    End Function

    ''' <summary>
    ''' Any dimension other than the three named ones gets the profit title, mirroring
    ''' ResolveDimension's fallback.
    ''' </summary>
    Private Shared Function ChartTitle(dimension As String) As String
        Select Case dimension
            Case DimensionRevenue
                Return "صافي الإيرادات لكل فرع"
            Case DimensionShare
                Return "حصة كل فرع من صافي الإيرادات %"
            Case DimensionDocuments
                Return "عدد المستندات لكل فرع"
            Case Else
                Return "صافي الربح لكل فرع"
        End Select
    End Function

    ''' <summary>
    ''' Uses the same fallback as ChartTitle, so caption and title always describe the same
    ''' dimension.
    ''' </summary>
    Private Shared Function ChartValueCaption(dimension As String) As String
        Select Case dimension
            Case DimensionRevenue
                Return "صافي الإيرادات"
            Case DimensionShare
                Return "الحصة %"
            Case DimensionDocuments
                Return "المستندات"
            Case Else
                Return "صافي الربح"
        End Select
    End Function

    ''' <summary>
    ''' The same accent is used by both the normal snapshot and the feature-off snapshot.
    ''' </summary>
    Private Shared Function AccentColor() As Color
        Return Color.FromArgb(14, 116, 144)
    End Function

    ''' <summary>
    ''' Captions here must equal the column names BuildDetailTable creates, because values are
    ''' matched to columns by name. The second argument records each column's source. The first flag
    ''' is set on exactly the eight columns that BuildDetailTable adds only when amounts are
    ''' allowed.
    ''' </summary>
    Private Shared Function DetailColumns() As SilaWorkspaceGridColumnDefinition()
        Return {
            DetailColumn("BranchID", "TblBranch.BranchID", -1, "", False, False, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("الفرع", "TblBranch.BranchName", 0, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("المستندات", "CompareBranches.DocumentCount", 1, "N0", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("صافي الإيرادات", "CompareBranches.NetRevenue", 2, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("التكلفة", "CompareBranches.CostOfSales + Materials", 3, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("المصروفات", "CompareBranches.Expenses", 4, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("صافي الربح", "CompareBranches.NetProfit", 5, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("الهامش %", "CompareBranches.Margin", 6, "N1", True, True, False, DevExpress.Data.SummaryItemType.None, "Percent"),
            DetailColumn("المقبوضات", "CompareBranches.Receipts", 7, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("حصة الإيرادات %", "Branch net revenue / total net revenue", 8, "N1", True, True, False, DevExpress.Data.SummaryItemType.None, "Percent"),
            DetailColumn("حصة الربح %", "Branch net profit / total net profit", 9, "N1", True, True, False, DevExpress.Data.SummaryItemType.None, "Percent"),
            DetailColumn("الترتيب", "Rank by net profit (documents without amounts)", 10, "N0", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("آخر مستند", "MAX(TblFatora/TblEsal.DocumentDate) within period", 11, "dd/MM/yyyy", False, True, False, DevExpress.Data.SummaryItemType.None, "")
        }
    End Function

    ''' <summary>
    ''' Builds one row per branch of the current comparison; the eight amount columns exist only
    ''' when amounts are allowed. Rank follows the sort order, so ties still get distinct
    ''' consecutive ranks, decided by branch name.
    ''' </summary>
    Friend Shared Function BuildDetailTable(data As BranchDashboardData, amountsAllowed As Boolean) As DataTable
        Dim table As New DataTable("BranchesDetails")
        table.Columns.Add("BranchID", GetType(Long))
        table.Columns.Add("الفرع", GetType(String))
        table.Columns.Add("المستندات", GetType(Integer))
        If amountsAllowed Then
            For Each name In {"صافي الإيرادات", "التكلفة", "المصروفات", "صافي الربح", "الهامش %",
                              "المقبوضات", "حصة الإيرادات %", "حصة الربح %"}
                table.Columns.Add(name, GetType(Decimal))
            Next
        End If
        table.Columns.Add("الترتيب", GetType(Integer))
        table.Columns.Add("آخر مستند", GetType(Date))

        ' Totals are taken over every current row, loss-making branches included, before any
        ' ordering.
        Dim currentRows As List(Of DataRow) = data.Current.Rows.Cast(Of DataRow)().ToList()
        Dim totalNetRevenue As Decimal = currentRows.Sum(Function(row) Number(row, "NetRevenue"))
        Dim totalNetProfit As Decimal = currentRows.Sum(Function(row) Number(row, "NetProfit"))
        ' في وضع المستندات فقط (لا صافٍ معناه) يُرتّب حسب عدد المستندات.
        Dim ordered As List(Of DataRow) =
            If(amountsAllowed,
               currentRows.OrderByDescending(Function(row) Number(row, "NetProfit")).ThenBy(Function(row) Convert.ToString(row("BranchName"), System.Globalization.CultureInfo.CurrentCulture)).ToList(),
               currentRows.OrderByDescending(Function(row) Number(row, "DocumentCount")).ThenBy(Function(row) Convert.ToString(row("BranchName"), System.Globalization.CultureInfo.CurrentCulture)).ToList())

        Dim rank As Integer = 0
        For Each branch As DataRow In ordered
            rank += 1
            Dim row As DataRow = table.NewRow()
            Dim branchId As Long = Convert.ToInt64(Number(branch, "BranchID"))
            row("BranchID") = branchId
            row("الفرع") = Convert.ToString(branch("BranchName"), System.Globalization.CultureInfo.CurrentCulture)
            row("المستندات") = Convert.ToInt32(Number(branch, "DocumentCount"))
            If amountsAllowed Then
                row("صافي الإيرادات") = Number(branch, "NetRevenue")
                row("التكلفة") = Number(branch, "CostOfSales") + Number(branch, "Materials")
                row("المصروفات") = Number(branch, "Expenses")
                row("صافي الربح") = Number(branch, "NetProfit")
                ' A null margin stays null instead of turning into 0.
                row("الهامش %") = If(IsDBNull(branch("Margin")), DBNull.Value, CObj(Number(branch, "Margin")))
                row("المقبوضات") = Number(branch, "Receipts")
                ' Shares stay null when the total is zero or negative. With a total of 1000 and a
                ' branch at 250 the share is 25.0; a branch at one third of the total gives 33.3
                ' after rounding half away from zero.
                row("حصة الإيرادات %") = If(totalNetRevenue > 0D,
                    CObj(Decimal.Round(Number(branch, "NetRevenue") / totalNetRevenue * 100D, 1, MidpointRounding.AwayFromZero)),
                    DBNull.Value)
                row("حصة الربح %") = If(totalNetProfit > 0D,
                    CObj(Decimal.Round(Number(branch, "NetProfit") / totalNetProfit * 100D, 1, MidpointRounding.AwayFromZero)),
                    DBNull.Value)
            End If
            row("الترتيب") = rank
            ' Takes the last document date from the activity row whose BranchKey equals this
            ' branch, with the time part dropped. If there is no such row, or its date is null,
            ' the cell stays null.
            Dim activity As DataRow = data.Activity.Rows.Cast(Of DataRow)() _
                .FirstOrDefault(Function(value) Convert.ToInt64(Number(value, "BranchKey")) = branchId)
            row("آخر مستند") = If(activity Is Nothing OrElse IsDBNull(activity("LastDate")),
                                  DBNull.Value, CObj(CDate(activity("LastDate")).Date))
            table.Rows.Add(row)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Decides whether a detail row survives the current drilldown. Key and flag are compared after
    ''' trimming and upper-casing, so "branchId" also works. A Nothing context, an unknown key or an
    ''' unknown flag lets every row through.
    ''' </summary>
    Private Shared Function MatchesDrilldown(row As DataRow,
                                             context As VelratoWorkspaceModuleDashboardContext,
                                             dimension As String,
                                             data As BranchDashboardData) As Boolean
        If context Is Nothing Then Return True
        Dim value As String = If(context.DrilldownValue, String.Empty).Trim()
        Dim branchId As Long = Convert.ToInt64(Number(row, "BranchID"))
        Select Case (If(context.DrilldownKey, String.Empty)).Trim().ToUpperInvariant()
            Case "CHARTARGUMENT"
                ' A chart click supplies the branch name, which is compared case-sensitively in
                ' the current culture against the detail table's name column.
                Return String.Equals(Convert.ToString(row("الفرع"), System.Globalization.CultureInfo.CurrentCulture), value, StringComparison.CurrentCulture)
            Case "BRANCHID"
                Return String.Equals(branchId.ToString(System.Globalization.CultureInfo.InvariantCulture), value, StringComparison.Ordinal)
            Case "BRANCHFLAG"
                Select Case value.ToUpperInvariant()
                    Case "UNMATCHED"
                        ' A branch is unmatched when it sits on either side of a reconcile pair
                        ' whose absolute difference is at least 0.0005.
                        Return data.Reconcile.Rows.Cast(Of DataRow)() _
                            .Any(Function(pair) Math.Abs(Number(pair, "Difference")) >= 0.0005D AndAlso
                                 (Convert.ToInt64(Number(pair, "BranchAID")) = branchId OrElse
                                  Convert.ToInt64(Number(pair, "BranchBID")) = branchId))
                    Case "INTERBRANCH"
                        Return data.Activity.Rows.Cast(Of DataRow)() _
                            .Any(Function(activity) Convert.ToInt64(Number(activity, "BranchKey")) = branchId AndAlso
                                                    Number(activity, "InterBranchDocs") > 0D)
                End Select
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Builds at most 20 bars, sorted from largest to smallest. Share is branch revenue over total
    ''' revenue times 100, rounded to one decimal, or 0 when total revenue is not positive. Zero
    ''' bars are dropped for Revenue and Share but kept for Profit and Documents. For Profit,
    ''' negative values sort last, so with more than 20 branches the biggest losses are the bars cut
    ''' off.
    ''' </summary>
    Private Shared Function BuildChart(rows As List(Of DataRow), dimension As String) As DataTable
        Dim table As New DataTable("BranchesChart")
        table.Columns.Add("Argument", GetType(String))
        table.Columns.Add("MetricValue", GetType(Decimal))
        Dim totalNetRevenue As Decimal = rows.Sum(Function(row) Number(row, "NetRevenue"))
        Dim values As IEnumerable(Of KeyValuePair(Of String, Decimal)) = rows _
            .Select(Function(row) New KeyValuePair(Of String, Decimal)(
                Convert.ToString(row("BranchName"), System.Globalization.CultureInfo.CurrentCulture),
                If(dimension = DimensionRevenue, Number(row, "NetRevenue"),
                If(dimension = DimensionDocuments, Number(row, "DocumentCount"),
                If(dimension = DimensionShare,
                   If(totalNetRevenue > 0D, Decimal.Round(Number(row, "NetRevenue") / totalNetRevenue * 100D, 1, MidpointRounding.AwayFromZero), 0D),
                   Number(row, "NetProfit")))))) _
            .Where(Function(item) item.Value <> 0D OrElse dimension = DimensionProfit OrElse dimension = DimensionDocuments)
        For Each item In values.OrderByDescending(Function(value) value.Value).Take(20)
            table.Rows.Add(item.Key, item.Value)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Rows.Add calls in BuildAlerts and FeatureOffSnapshot fill these columns by position, so this
    ''' order must stay as it is.
    ''' </summary>
    Private Shared Function NewAlertsTable() As DataTable
        Dim table As New DataTable("WorkspaceAlerts")
        table.Columns.Add("Title", GetType(String))
        table.Columns.Add("AlertText", GetType(String))
        table.Columns.Add("CategoryName", GetType(String))
        table.Columns.Add("DrilldownKey", GetType(String))
        table.Columns.Add("DrilldownValue", GetType(String))
        Return table
    End Function

    ''' <summary>تنبيهات الفروع: اختلافات مطابقة الجاري الأكبر، ونواقص بطاقات الفروع، والفروع بلا مستندات أو الخاسرة.</summary>
    Friend Shared Function BuildAlerts(data As BranchDashboardData, amountsAllowed As Boolean) As DataTable
        Dim table As DataTable = NewAlertsTable()

        ' Takes up to ten mismatched pairs, largest absolute difference first, each drilling down
        ' to the first branch of the pair. Without amount permission the text leaves out the
        ' figure.
        For Each pair As DataRow In data.Reconcile.Rows.Cast(Of DataRow)() _
                .Where(Function(row) Math.Abs(Number(row, "Difference")) >= 0.0005D) _
                .OrderByDescending(Function(row) Math.Abs(Number(row, "Difference"))) _
                .Take(10)
            table.Rows.Add(Convert.ToString(pair("BranchAName"), System.Globalization.CultureInfo.CurrentCulture) & " ↔ " &
                           Convert.ToString(pair("BranchBName"), System.Globalization.CultureInfo.CurrentCulture),
                          If(amountsAllowed,
                          $"فرق مطابقة الجاري {Number(pair, "Difference").ToString("N2", System.Globalization.CultureInfo.CurrentCulture)} حتى نهاية الفترة: حركة في الطريق أو خطأ تسجيل.",
                          "رصيدا الجاري غير متطابقين حتى نهاية الفترة."),
                          "مطابقة جاري الفروع",
                          "BranchID",
                          Convert.ToString(pair("BranchAID"), System.Globalization.CultureInfo.InvariantCulture))
        Next

        ' Only visible branches are checked, both for incomplete setup and, further down, for
        ' inactivity or losses.
        Dim setupRows As List(Of DataRow) =
            data.Setup.Rows.Cast(Of DataRow)() _
                .Where(Function(row) Number(row, "HideBranch") = 0D) _
                .ToList()
        For Each branch As DataRow In setupRows
            Dim missing As New List(Of String)
            ' A current account is required only when more than one visible branch exists, so a
            ' single branch is checked only for default store and cash account. Ids of 0 or below
            ' count as missing, matching the ISNULL(...,0) defaults in the setup query.
            If setupRows.Count > 1 AndAlso Number(branch, "InterBranchTreeID") <= 0D Then missing.Add("الحساب الجاري")
            If Number(branch, "DefaultStoreID") <= 0D Then missing.Add("المخزن الافتراضي")
            If Number(branch, "DefaultKhazenaTreeID") <= 0D Then missing.Add("الخزينة الافتراضية")
            If missing.Count > 0 Then
                table.Rows.Add(Convert.ToString(branch("BranchName"), System.Globalization.CultureInfo.CurrentCulture),
                              "ينقص بطاقة الفرع: " & String.Join("، ", missing) & ". أكملها من «الفروع».",
                              "إعداد الفروع",
                              "BranchID",
                              Convert.ToString(branch("BranchID"), System.Globalization.CultureInfo.InvariantCulture))
            End If
        Next

        ' Comparison rows for hidden branches, or for branches absent from the filtered setup,
        ' produce no alert.
        For Each branch As DataRow In data.Current.Rows.Cast(Of DataRow)()
            Dim branchId As Long = Convert.ToInt64(Number(branch, "BranchID"))
            If Not setupRows.Any(Function(row) Convert.ToInt64(Number(row, "BranchID")) = branchId) Then Continue For
            ' The no-documents check comes first, so a branch with zero documents never also
            ' receives a loss alert. Losses are reported only when amounts are visible.
            If Number(branch, "DocumentCount") = 0D Then
                table.Rows.Add(Convert.ToString(branch("BranchName"), System.Globalization.CultureInfo.CurrentCulture),
                              "لا مستندات في الفترة المحددة.",
                              "فروع بلا حركة",
                              "BranchID",
                              branchId.ToString(System.Globalization.CultureInfo.InvariantCulture))
            ElseIf amountsAllowed AndAlso Number(branch, "NetProfit") < 0D Then
                table.Rows.Add(Convert.ToString(branch("BranchName"), System.Globalization.CultureInfo.CurrentCulture),
                              $"صافي الربح {Number(branch, "NetProfit").ToString("N2", System.Globalization.CultureInfo.CurrentCulture)} في الفترة.",
                              "فروع بخسارة",
                              "BranchID",
                              branchId.ToString(System.Globalization.CultureInfo.InvariantCulture))
            End If
        Next

        Return table
    End Function

    ''' <summary>
    ''' Adds previous value, change and percentage to a visible metric found by key; a missing or
    ''' hidden metric is left untouched. Change is current minus previous, and the percentage
    ''' divides by the absolute previous value so its sign follows the direction of change. For
    ''' example, 1200 against -400 gives a change of 1600 and 400%. A previous value of 0 yields 0%
    ''' instead of dividing by zero.
    ''' </summary>
    Private Shared Sub ApplyComparison(snapshot As SilaWorkspaceModuleDashboardSnapshot,
                                       metricKey As String,
                                       previousValue As Decimal)
        Dim metric As VelratoWorkspaceMetric =
            snapshot.Metrics.FirstOrDefault(Function(candidate) String.Equals(candidate.Key, metricKey, StringComparison.OrdinalIgnoreCase))
        If metric Is Nothing OrElse Not metric.IsVisible Then Return
        metric.HasComparison = True
        metric.PreviousValue = previousValue
        metric.ChangeValue = metric.Value - previousValue
        metric.ChangePercent = If(previousValue = 0D, 0D, metric.ChangeValue / Math.Abs(previousValue) * 100D)
    End Sub

    ''' <summary>
    ''' Returns a snapshot with no metrics, empty chart and detail tables, and one setup alert with
    ''' blank drilldown key and value. The title also serves as chart error and empty-grid message.
    ''' </summary>
    Private Shared Function FeatureOffSnapshot(title As String, hint As String) As SilaWorkspaceModuleDashboardSnapshot
        Dim alerts As DataTable = NewAlertsTable()
        alerts.Rows.Add(title, hint, "إعداد الفروع", String.Empty, String.Empty)
        Return New SilaWorkspaceModuleDashboardSnapshot With {
            .AccentColor = AccentColor(),
            .ChartRows = New DataTable(),
            .DetailRows = New DataTable(),
            .Alerts = alerts,
            .ChartTitle = "الفروع",
            .ChartErrorMessage = title & ". تظهر الأرقام بعد التفعيل.",
            .AlertsTitle = "تنبيهات الفروع",
            .DetailTitle = "مقارنة الفروع في الفترة",
            .EmptyMessage = title & "."
        }
    End Function

    ''' <summary>
    ''' PageIndex and PageSize are clamped to at least 1, defaulting to 1 and 100 without a context.
    ''' With the feature off or no active branch, the page comes back with only index and size set.
    ''' Unlike LoadAsync, load errors here propagate to the caller.
    ''' </summary>
    Public Async Function LoadMovementPageAsync(context As VelratoWorkspaceModuleDashboardContext,
                                                cancellationToken As CancellationToken) _
        As Task(Of VelratoWorkspaceMovementPage) Implements ISilaWorkspacePagedModuleDashboardProvider.LoadMovementPageAsync
        Dim amountsAllowed As Boolean = context Is Nothing OrElse context.CanViewAmounts
        Dim dimension As String = ResolveDimension(context, amountsAllowed)
        Dim page As New VelratoWorkspaceMovementPage With {
            .PageIndex = Math.Max(1, If(context Is Nothing, 1, context.PageIndex)),
            .PageSize = Math.Max(1, If(context Is Nothing, 100, context.PageSize))
        }
        If Not Await VelratoBranchSettings.IsEnabledCachedAsync(cancellationToken) OrElse Not SilaBranchSession.Active() Then
            Return page
        End If
        Dim data As BranchDashboardData = Await GetDataAsync(context, cancellationToken)

        Dim detail As DataTable = BuildDetailTable(data, amountsAllowed)
        Dim searchText As String = If(context Is Nothing, String.Empty, If(context.SearchText, String.Empty).Trim())
        ' Search is a case-insensitive substring match on the branch name; an empty search keeps
        ' every row for the drilldown filter.
        Dim totalRows As List(Of DataRow) = detail.Rows.Cast(Of DataRow)() _
            .Where(Function(row) searchText.Length = 0 OrElse
                Convert.ToString(row("الفرع"), System.Globalization.CultureInfo.CurrentCulture).IndexOf(searchText, StringComparison.CurrentCultureIgnoreCase) >= 0) _
            .Where(Function(row) MatchesDrilldown(row, context, dimension, data)) _
            .ToList()
        ' Clone copies the detail schema without its rows, and RowNo is added as an extra column
        ' for the page only.
        Dim pageTable As DataTable = detail.Clone()
        pageTable.Columns.Add("RowNo", GetType(Integer))
        ' Copies the zero-based range from start to start+PageSize-1, capped by the row count:
        ' page 3 of size 100 copies indexes 200 to 299, numbered 201 to 300. A page past the end
        ' copies nothing, yet TotalRows still reports the full filtered count.
        Dim start As Integer = (page.PageIndex - 1) * page.PageSize
        For index As Integer = start To Math.Min(totalRows.Count, start + page.PageSize) - 1
            Dim row As DataRow = pageTable.NewRow()
            For Each column As DataColumn In detail.Columns
                row(column.ColumnName) = totalRows(index)(column.ColumnName)
            Next
            row("RowNo") = index + 1
            pageTable.Rows.Add(row)
        Next
        page.TotalRows = totalRows.Count
        page.Rows = pageTable
        Return page
    End Function

    ''' <summary>
    ''' Resolves the period, branch scope and cache key, then returns cached data or loads it on the
    ''' thread pool through LoadData.
    ''' </summary>
    Private Async Function GetDataAsync(context As VelratoWorkspaceModuleDashboardContext,
                                        cancellationToken As CancellationToken) As Task(Of BranchDashboardData)
        ' Without a context the period runs from the first of the current month to today. An end
        ' date before the start is raised to the start, giving a one-day period.
        Dim currentFrom As Date = If(context IsNot Nothing, context.FromDate.Date, New Date(Today.Year, Today.Month, 1))
        Dim currentTo As Date = If(context IsNot Nothing, context.ToDate.Date, Today)
        If currentTo < currentFrom Then currentTo = currentFrom
        ' The previous period has the same length and ends the day before the current start: a
        ' 10-day period starting on day D is compared with D-10 through D-1.
        Dim days As Integer = CInt((currentTo - currentFrom).TotalDays) + 1
        Dim previousFrom As Date = currentFrom.AddDays(-days)
        Dim previousTo As Date = currentFrom.AddDays(-1.0)
        Dim cs As String = VelratoFinancialStatementsSchemaService.ResolveConnectionString("")
        Dim allowed As HashSet(Of Long) = VelratoBranchScope.AllowedForPicker()
        ' The key combines both period bounds, the session branch, the user and the sorted allowed
        ' ids (or * when unrestricted), so a change in any of them forces a reload. The previous
        ' period needs no place in the key, because it follows from the current bounds.
        Dim key As String = String.Join("|", currentFrom.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture),
            currentTo.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture), TelvaBexModule.CurrentBranchID.ToString(System.Globalization.CultureInfo.InvariantCulture), Convert.ToString(TelvaBexModule.User, System.Globalization.CultureInfo.InvariantCulture), If(allowed Is Nothing, "*", String.Join(",", allowed.OrderBy(Function(id) id))))

        ' The lock is held only for this check and for the later store, never during the load
        ' itself.
        SyncLock _dataSync
            If _cachedData IsNot Nothing AndAlso _cachedKey = key AndAlso
                (DateTime.UtcNow - _cachedAt).TotalSeconds < 60D Then
                Return _cachedData
            End If
        End SyncLock

        Dim data As BranchDashboardData = Await Task.Run(Of BranchDashboardData)(
            Function() LoadData(cs, currentFrom, currentTo, previousFrom, previousTo, allowed, cancellationToken), cancellationToken)
        ' Data that finished loading after cancellation was requested is not cached.
        cancellationToken.ThrowIfCancellationRequested()

        SyncLock _dataSync
            _cachedKey = key
            _cachedData = data
            _cachedAt = DateTime.UtcNow
        End SyncLock
        Return data
    End Function

End Class
