' Builds two module dashboards for the workspace: a payroll dashboard read from TblPayrollRun, and
' a static placeholder dashboard for modules that have no data source. The payroll provider first
' fills a snapshot with titles, chart binding and grid columns. It then checks that the payroll
' table exists, and stops there if it does not. Otherwise it runs the latest-run and chart queries
' in parallel and turns the latest run into metrics and an alert. The paged grid is loaded
' separately through LoadMovementPageAsync, which rebuilds the same date and search filters so
' that both paths select the same runs.
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Data

Public NotInheritable Class SilaPayrollWorkspaceDashboardProvider
    Inherits VelratoWorkspaceModuleDashboardProviderBase
    Implements ISilaWorkspacePagedModuleDashboardProvider

    Public Overrides ReadOnly Property ProviderKey As String
        Get
            Return "Payroll"
        End Get
    End Property

    Private Shared Function PayrollChartValueCaption(ByVal context As VelratoWorkspaceModuleDashboardContext) As String
        ' A Nothing context is treated as full amount access here and in every other permission
        ' check in this class. Without amount rights the chart plots employee counts instead of
        ' net pay, so the caption has to follow the same choice as the chart expression.
        Return If(context Is Nothing OrElse context.CanViewAmounts, "صافي المرتبات", "عدد الموظفين")
    End Function

    Public Overrides Async Function LoadAsync(ByVal context As VelratoWorkspaceModuleDashboardContext, ByVal cancellationToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        ' The presentation settings are filled in before the schema check, so even the early
        ' return for a missing payroll table carries titles, columns and a chart binding.
        Dim snapshot As New SilaWorkspaceModuleDashboardSnapshot With {.AccentColor = Drawing.Color.FromArgb(126, 84, 153), .ChartTitle = "اتجاه كشوف المرتبات"}
        snapshot.ChartBinding = New SilaWorkspaceChartBindingDefinition With {
            .ArgumentMember = "Argument",
            .ValueMember = "MetricValue",
            .ArgumentCaption = "تاريخ الكشف",
            .ValueCaption = PayrollChartValueCaption(context),
            .ArgumentFormatString = "{A:dd/MM}",
            .ValueFormatString = If(context Is Nothing OrElse context.CanViewAmounts, "{V:N2}", "{V:N0}")
        }
        snapshot.DetailTitle = "أحدث كشوف المرتبات"
        snapshot.ChartKind = VelratoWorkspaceModuleChartKind.Line
        snapshot.EmptyMessage = "لا توجد كشوف مرتبات ضمن الفترة المحددة."
        ' The fifth argument is True only for the four amount columns, which are the same columns
        ' that amountSelect drops when amounts are hidden.
        SetDetailColumns(snapshot, {
            DetailColumn("RecordID", "TblPayrollRun.PayrollRunID", -1, "", False, False, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("رقم الكشف", "TblPayrollRun.RunNo", 0, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("من", "TblPayrollRun.PeriodStart", 1, "dd/MM/yyyy", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("إلى", "TblPayrollRun.PeriodEnd", 2, "dd/MM/yyyy", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("المجموعة", "TblPayrollRun.PayrollGroup", 3, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("الموظفون", "TblPayrollRun.EmployeeCount", 4, "N0", False, True, False, DevExpress.Data.SummaryItemType.None, "Count"),
            DetailColumn("الأساسي", "TblPayrollRun.TotalBaseSalary", 5, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("الإضافات", "TblPayrollRun.TotalManualIncrease", 6, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("الاستقطاعات", "TblPayrollRun.TotalManualDeduction", 7, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("الصافي", "TblPayrollRun.TotalFinalNet", 8, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
            DetailColumn("المشكلات", "TblPayrollRun.ProblemCount", 9, "N0", False, True, False, DevExpress.Data.SummaryItemType.None, "Count"),
            DetailColumn("الحالة", "TblPayrollRun.RunStatus", 10, "", False, True, False, DevExpress.Data.SummaryItemType.None, "")
        })

        ' Probing for PayrollRunID keeps any query away from a company database where the payroll
        ' table was never created. Date range, search, paging and drilldown are all switched off,
        ' and the not-configured message replaces the empty-period one.
        If Not SilaRuntimeSchemaInspector.HasDatabaseColumn("TblPayrollRun", "PayrollRunID") Then
            snapshot.Capabilities = New SilaWorkspaceDashboardCapabilities With {
                .SupportsDateRange = False,
                .SupportsSearch = False,
                .SupportsPaging = False,
                .SupportsDrilldown = False
            }
            snapshot.EmptyMessage = "جداول المرتبات غير مهيأة في هذه الشركة."
            Return snapshot
        End If

        ' The date filter is on PeriodEnd, so a run belongs to the period in which it closes. The
        ' search clause is only joined to the detail and page queries, never to the metrics or
        ' chart queries.
        Dim dateFilter = VelratoWorkspaceModuleDashboardProviderBase.DateFilter("r.PeriodEnd", context)
        Dim search = SearchFilter(context, New String() {"r.RunNo", "r.PayrollGroup", "r.RunStatus", "r.RunNote"})
        ' The fragment ends with a comma because it is spliced straight before the ProblemCount
        ' column. When it is empty, the amount columns are missing from the result rather than
        ' returned as zero.
        Dim amountSelect = If(context Is Nothing OrElse context.CanViewAmounts, "CAST(ISNULL(r.TotalBaseSalary,0) AS decimal(38,3)) AS [الأساسي],CAST(ISNULL(r.TotalManualIncrease,0) AS decimal(38,3)) AS [الإضافات],CAST(ISNULL(r.TotalManualDeduction,0) AS decimal(38,3)) AS [الاستقطاعات],CAST(ISNULL(r.TotalFinalNet,0) AS decimal(38,3)) AS [الصافي],", String.Empty)
        Dim chartMetricExpression = If(context Is Nothing OrElse context.CanViewAmounts, "ISNULL(r.TotalFinalNet,0)", "ISNULL(r.EmployeeCount,0)")
        ' Without amount rights the four aliases are still selected, as NULLs. This keeps the
        ' result shape identical for both permission cases, so the Number lookups below find the
        ' same column names either way.
        Dim latestMetricSelect = If(context Is Nothing OrElse context.CanViewAmounts,
            "CAST(ISNULL(r.TotalBaseSalary,0) AS decimal(38,3)) AS TotalBaseSalary, CAST(ISNULL(r.TotalManualIncrease,0) AS decimal(38,3)) AS TotalIncrease, CAST(ISNULL(r.TotalManualDeduction,0) AS decimal(38,3)) AS TotalDeduction, CAST(ISNULL(r.TotalFinalNet,0) AS decimal(38,3)) AS TotalNet,",
            "CAST(NULL AS decimal(38,3)) AS TotalBaseSalary, CAST(NULL AS decimal(38,3)) AS TotalIncrease, CAST(NULL AS decimal(38,3)) AS TotalDeduction, CAST(NULL AS decimal(38,3)) AS TotalNet,")
        ' Sorting by PeriodEnd descending, then PayrollRunID descending, picks the newest run.
        ' When two runs close on the same day, the higher ID wins.
        Dim latestSql = "SELECT TOP(1) ISNULL(r.EmployeeCount,0) AS EmployeeCount, " & latestMetricSelect & " ISNULL(r.ProblemCount,0) AS ProblemCount FROM TblPayrollRun r WHERE ISNULL(r.Del,0)<>1" & dateFilter & " ORDER BY r.PeriodEnd DESC,r.PayrollRunID DESC"
        ' The chart rows run in ascending date order so the line is drawn left to right through
        ' time. The metric is cast to decimal(38,3) in both permission cases, so MetricValue keeps
        ' one type.
        Dim chartSql = "SELECT r.PeriodEnd AS Argument,CAST(" & chartMetricExpression & " AS decimal(38,3)) AS MetricValue FROM TblPayrollRun r WHERE ISNULL(r.Del,0)<>1" & dateFilter & " ORDER BY r.PeriodEnd,r.PayrollRunID"
        Dim detailSql = "SELECT TOP(100) r.PayrollRunID AS RecordID,r.RunNo AS [رقم الكشف],r.PeriodStart AS [من],r.PeriodEnd AS [إلى],ISNULL(r.PayrollGroup,N'') AS [المجموعة],ISNULL(r.EmployeeCount,0) AS [الموظفون]," & amountSelect & "ISNULL(r.ProblemCount,0) AS [المشكلات],ISNULL(r.RunStatus,N'') AS [الحالة] FROM TblPayrollRun r WHERE ISNULL(r.Del,0)<>1" & dateFilter & search & " ORDER BY r.PeriodEnd DESC,r.PayrollRunID DESC"

        ' Each load gets its own section key and error text. A failure in one section is reported
        ' through that section's ErrorMessage, and the other section still fills in.
        Dim metricsTask = SilaWorkspaceSectionDataLoader.LoadAsync("Payroll.Metrics", latestSql, QueryParameters(context), "تعذر تحميل مؤشرات المرتبات.", cancellationToken)
        Dim chartTask = SilaWorkspaceSectionDataLoader.LoadAsync("Payroll.Chart", chartSql, QueryParameters(context), "تعذر تحميل اتجاه كشوف المرتبات.", cancellationToken)
        ' The results come back in the order of the task array: index 0 is the metrics result and
        ' index 1 is the chart result.
        Dim results = Await Task.WhenAll({metricsTask, chartTask})
        Dim latestResults = results(0)
        Dim chartResult = results(1)
        ' If no run falls within the filter, latestRows stays Nothing, and every Number call below
        ' receives Nothing as its row.
        Dim latestRows = If(latestResults.Rows.Rows.Count = 0, Nothing, latestResults.Rows.Rows(0))
        snapshot.ChartRows = chartResult.Rows
        snapshot.MetricsErrorMessage = latestResults.ErrorMessage
        snapshot.ChartErrorMessage = chartResult.ErrorMessage
        snapshot.DetailRows = New DataTable()

        ' The value is computed once here and then decides the availability of each amount metric.
        ' Without permission, those metrics are marked PermissionDenied while reading the NULL
        ' columns from latestMetricSelect.
        Dim canViewAmounts = context Is Nothing OrElse context.CanViewAmounts
        AddMetric(snapshot, "الموظفون في آخر كشف", Number(latestRows, "EmployeeCount"), VelratoWorkspaceMetricKind.Count, "EmployeeCount", False, VelratoWorkspaceMetricAvailability.Available, "", "", "LatestRecord", "TblPayrollRun.EmployeeCount for latest run", "PayrollRun", "")
        AddMetric(snapshot, "الأساسي", Number(latestRows, "TotalBaseSalary"), VelratoWorkspaceMetricKind.Amount, "BaseSalary", True, If(canViewAmounts, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.PermissionDenied), "", "", "LatestRecord", "TblPayrollRun.TotalBaseSalary for latest run", "PayrollRun", "")
        AddMetric(snapshot, "الإضافات", Number(latestRows, "TotalIncrease"), VelratoWorkspaceMetricKind.Amount, "Increase", True, If(canViewAmounts, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.PermissionDenied), "", "", "LatestRecord", "TblPayrollRun.TotalManualIncrease for latest run", "PayrollRun", "")
        AddMetric(snapshot, "الاستقطاعات", Number(latestRows, "TotalDeduction"), VelratoWorkspaceMetricKind.Amount, "Deduction", True, If(canViewAmounts, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.PermissionDenied), "", "", "LatestRecord", "TblPayrollRun.TotalManualDeduction for latest run", "PayrollRun", "")
        AddMetric(snapshot, "الصافي", Number(latestRows, "TotalNet"), VelratoWorkspaceMetricKind.Amount, "Net", True, If(canViewAmounts, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.PermissionDenied), "", "", "LatestRecord", "TblPayrollRun.TotalFinalNet for latest run", "PayrollRun", "")
        ' The PayrollState/Problems drilldown pair set here is the same pair that
        ' LoadMovementPageAsync turns into a ProblemCount>0 filter.
        AddMetric(snapshot, "المشكلات", Number(latestRows, "ProblemCount"), VelratoWorkspaceMetricKind.Count, "Problems", False, VelratoWorkspaceMetricAvailability.Available, "PayrollState", "Problems", "LatestRecord", "TblPayrollRun.ProblemCount for latest run", "PayrollRun", "")
        ' The alert is only added when the latest run has a positive problem count. The count is
        ' written with the N0 format in the current culture, so a count of 1234 reads "1,234"
        ' under an English culture.
        If Number(latestRows, "ProblemCount") > 0 Then AddAlert(snapshot, "مشكلات في آخر كشف", Number(latestRows, "ProblemCount").ToString("N0", System.Globalization.CultureInfo.CurrentCulture) & " مشكلة تحتاج مراجعة قبل الاعتماد.", "المرتبات")

        Return snapshot
    End Function

    ''' <summary>
    ''' When the payroll table is missing, an empty page is returned without querying. Otherwise one
    ''' shared WHERE clause feeds both a count query and a page query.
    ''' </summary>
    Public Async Function LoadMovementPageAsync(ByVal context As VelratoWorkspaceModuleDashboardContext, ByVal cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage) Implements ISilaWorkspacePagedModuleDashboardProvider.LoadMovementPageAsync
        If Not SilaRuntimeSchemaInspector.HasDatabaseColumn("TblPayrollRun", "PayrollRunID") Then Return New VelratoWorkspaceMovementPage()
        Dim dateFilter = VelratoWorkspaceModuleDashboardProviderBase.DateFilter("r.PeriodEnd", context)
        Dim search = SearchFilter(context, New String() {"r.RunNo", "r.PayrollGroup", "r.RunStatus", "r.RunNote"})
        Dim drilldownFilter As String = String.Empty
        ' Only two drilldowns narrow the rows. PayrollState/Problems keeps runs with problems, and
        ' DocumentDate applies a date filter on PeriodEnd. Any other key is ignored, and drilldown
        ' keys and values are matched without regard to case.
        If context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "PayrollState", StringComparison.OrdinalIgnoreCase) _
            AndAlso String.Equals(context.DrilldownValue, "Problems", StringComparison.OrdinalIgnoreCase) Then
            drilldownFilter = " AND ISNULL(r.ProblemCount,0)>0"
        ElseIf context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) Then
            drilldownFilter = DrilldownDateFilter("r.PeriodEnd", context)
        End If
        Dim amountSelect = If(context Is Nothing OrElse context.CanViewAmounts, "CAST(ISNULL(r.TotalBaseSalary,0) AS decimal(38,3)) AS [الأساسي],CAST(ISNULL(r.TotalManualIncrease,0) AS decimal(38,3)) AS [الإضافات],CAST(ISNULL(r.TotalManualDeduction,0) AS decimal(38,3)) AS [الاستقطاعات],CAST(ISNULL(r.TotalFinalNet,0) AS decimal(38,3)) AS [الصافي],", String.Empty)
        ' The count and the page share this clause, so TotalRows counts exactly the rows that the
        ' page numbering runs over.
        Dim baseSql = " FROM TblPayrollRun r WHERE ISNULL(r.Del,0)<>1" & dateFilter & drilldownFilter & search
        Dim countSql = "SELECT COUNT(1) AS TotalRows" & baseSql
        ' ROW_NUMBER uses the same newest-first order as the latest-run query, and RowNo is then
        ' sliced with an inclusive BETWEEN. For example, PageStart 51 and PageEnd 100 return the
        ' 50 rows numbered 51 to 100. The leading semicolon ends any statement placed before the
        ' WITH.
        Dim pageSql = ";WITH WorkspaceRows AS (" &
            "SELECT r.PayrollRunID AS RecordID,r.RunNo AS [رقم الكشف],r.PeriodStart AS [من],r.PeriodEnd AS [إلى], " &
            "ISNULL(r.PayrollGroup,N'') AS [المجموعة],ISNULL(r.EmployeeCount,0) AS [الموظفون]," & amountSelect &
            " ISNULL(r.ProblemCount,0) AS [المشكلات],ISNULL(r.RunStatus,N'') AS [الحالة], " &
            "ROW_NUMBER() OVER(ORDER BY r.PeriodEnd DESC,r.PayrollRunID DESC) AS RowNo" &
            baseSql & ") SELECT * FROM WorkspaceRows WHERE RowNo BETWEEN " & PageStart(context).ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND " & PageEnd(context).ToString(System.Globalization.CultureInfo.InvariantCulture) & " ORDER BY RowNo"
        Return Await ExecuteMovementPageAsync(context, countSql, pageSql, cancellationToken)
    End Function
End Class

''' <summary>
''' Returns a fixed, data-free snapshot for a module definition. Its message points users to the
''' module's operations, and every dashboard capability is switched off.
''' </summary>
Public NotInheritable Class SilaWorkspaceActivityDashboardProvider
    Inherits VelratoWorkspaceModuleDashboardProviderBase

    Private ReadOnly _moduleDefinition As VelratoWorkspaceModuleDefinition

    Public Sub New(ByVal moduleDefinition As VelratoWorkspaceModuleDefinition)
        _moduleDefinition = moduleDefinition
    End Sub

    Public Overrides ReadOnly Property ProviderKey As String
        Get
            ' The key is resolved in order: "Activity" when there is no definition, then the
            ' definition's DashboardProviderKey if it has one, and otherwise the module's own Key.
            Return If(_moduleDefinition Is Nothing, "Activity", If(String.IsNullOrWhiteSpace(_moduleDefinition.DashboardProviderKey), _moduleDefinition.Key, _moduleDefinition.DashboardProviderKey))
        End Get
    End Property

    Public Overrides Function LoadAsync(ByVal context As VelratoWorkspaceModuleDashboardContext, ByVal cancellationToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        ' This method is not Async, so a cancelled token throws straight to the caller instead of
        ' coming back as a faulted task.
        cancellationToken.ThrowIfCancellationRequested()
        Return Task.FromResult(New SilaWorkspaceModuleDashboardSnapshot With {
            .AccentColor = Drawing.Color.FromArgb(80, 101, 134),
            .ChartTitle = String.Empty,
            .DetailTitle = String.Empty,
            .EmptyMessage = "تعرض عمليات هذا التطبيق من الريبون الأصلي. ستظهر لوحة البيانات عند توفر مصدر موثق لها.",
            .Capabilities = New SilaWorkspaceDashboardCapabilities With {
                .SupportsDateRange = False,
                .SupportsSearch = False,
                .SupportsPaging = False,
                .SupportsDrilldown = False
            }
        })
    End Function
End Class
