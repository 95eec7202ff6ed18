''' <summary>
''' Builds the fixed-asset dashboard and its paged list of asset movements from two tables: assets
''' and their movements. LoadAsync runs a summary query and a status chart query at the same time,
''' then turns the summary row into metric tiles and an alert for unapproved movements.
''' LoadMovementPageAsync applies the same date, search and drilldown filters, then pages the
''' movement list with a row count. Both methods hide money columns when the context disallows
''' amounts, and a Nothing context counts as allowed.
''' </summary>
Public NotInheritable Class FendaTraedAssetsWorkspaceDashboardProvider
    Inherits VelratoWorkspaceModuleDashboardProviderBase
    Implements ISilaWorkspacePagedModuleDashboardProvider

    Public Overrides ReadOnly Property ProviderKey As String
        Get
            Return "FixedAssets"
        End Get
    End Property

    Public Overrides Async Function LoadAsync(ByVal context As VelratoWorkspaceModuleDashboardContext, ByVal cancellationToken As Threading.CancellationToken) As Threading.Tasks.Task(Of SilaWorkspaceModuleDashboardSnapshot)
        ' A Nothing context shows amounts, and so does a context whose CanViewAmounts is true.
        Dim amountsVisible = context Is Nothing OrElse context.CanViewAmounts
        ' The leading space matters because the text is appended directly after "WHERE" in the
        ' queries. DateFilter then adds its own conditions on the movement date.
        Dim movementWhere = " ISNULL(m.Del,0)<>1" & DateFilter("m.MovementDate", context)
        Dim searchWhere = SearchFilter(context, {"a.AssetCode", "a.AssetName", "m.MovementType", "m.MovementNote"})
        ' When amounts are hidden, the column is still selected as a typed NULL. The result keeps
        ' the same column names, so the metric code below reads the same fields either way.
        Dim costSumSql As String = If(amountsVisible, "CAST(SUM(ISNULL(a.CapitalizedCost,0)-ISNULL(a.DisposedCost,0)) AS decimal(38,3))", "CAST(NULL AS decimal(38,3))")
        Dim accumulatedSumSql As String = If(amountsVisible, "CAST(SUM(ISNULL(a.AccumulatedDepreciation,0)) AS decimal(38,3))", "CAST(NULL AS decimal(38,3))")
        Dim bookValueSumSql As String = If(amountsVisible, "CAST(SUM(ISNULL(a.CurrentBookValue,0)) AS decimal(38,3))", "CAST(NULL AS decimal(38,3))")
        ' Asset counts and sums cover every non-deleted asset regardless of period. Only the two
        ' movement subqueries use the date filter, and neither is correlated to the outer asset
        ' alias. PendingMovementCount counts movements whose IsApproved is not 1, including NULL.
        Dim summarySql = "SELECT COUNT(1) AS AssetCount, " &
            "SUM(CASE WHEN a.AssetStatus=N'Active' THEN 1 ELSE 0 END) AS ActiveCount, " & costSumSql & " AS CapitalizedCost, " & accumulatedSumSql & " AS AccumulatedDepreciation, " & bookValueSumSql & " AS BookValue, " &
            "(SELECT COUNT(1) FROM TblFixedAssetMovement m WHERE" & movementWhere & ") AS MovementCount, " &
            "(SELECT COUNT(1) FROM TblFixedAssetMovement m WHERE" & movementWhere & " AND ISNULL(m.IsApproved,0)<>1) AS PendingMovementCount " &
            "FROM TblFixedAsset a WHERE ISNULL(a.Del,0)<>1"
        ' A NULL or empty status is grouped as Draft, and every unlisted status also falls to the
        ' Draft caption. Rows are ordered by count descending, then by caption, so equal counts
        ' have a stable order.
        Dim chartSql = "SELECT CASE ISNULL(NULLIF(a.AssetStatus,N''),N'Draft') WHEN N'Active' THEN N'عاملة' WHEN N'InStoreNotInUse' THEN N'بالمخزن' WHEN N'Suspended' THEN N'موقوفة' WHEN N'HeldForSale' THEN N'معدة للبيع' WHEN N'Sold' THEN N'مباعة' WHEN N'Disposed' THEN N'مستبعدة' WHEN N'TransferredToInventory' THEN N'محولة للمخزون' ELSE N'مسودة' END AS Argument, COUNT(1) AS MetricValue FROM TblFixedAsset a WHERE ISNULL(a.Del,0)<>1 GROUP BY ISNULL(NULLIF(a.AssetStatus,N''),N'Draft') ORDER BY MetricValue DESC,Argument"
        Dim chartDrillFilter = String.Empty
        ' A chart drilldown arrives as the displayed caption, so it is mapped back to the stored
        ' status code to filter rows.
        If context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "ChartArgument", StringComparison.OrdinalIgnoreCase) Then
            Dim statusByText As New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase) From {
                {"عاملة", "Active"}, {"بالمخزن", "InStoreNotInUse"}, {"موقوفة", "Suspended"}, {"معدة للبيع", "HeldForSale"}, {"مباعة", "Sold"}, {"مستبعدة", "Disposed"}, {"محولة للمخزون", "TransferredToInventory"}, {"مسودة", "Draft"}}
            Dim statusValue As String = Nothing
            ' Appending "" turns a Nothing DrilldownValue into an empty string, because
            ' TryGetValue throws on a null key. An unknown caption leaves the filter empty, so all
            ' movements show. For example, "مباعة" maps to Sold and adds "AND ...=N'Sold'". The
            ' Draft caption also matches NULL or empty statuses because the same ISNULL/NULLIF
            ' expression is used.
            If statusByText.TryGetValue(context.DrilldownValue & "", statusValue) Then chartDrillFilter = " AND ISNULL(NULLIF(a.AssetStatus,N''),N'Draft')=N'" & SqlText(statusValue) & "'"
        ElseIf context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) Then
            ' A date drilldown narrows movements by movement date on top of the period filter
            ' already in movementWhere.
            chartDrillFilter = DrilldownDateFilter("m.MovementDate", context)
        End If
        Dim financialColumns = If(amountsVisible, ",CAST(ISNULL(m.CostAmount,0) AS decimal(38,3)) AS [التكلفة],CAST(ISNULL(m.BookValueAmount,0) AS decimal(38,3)) AS [القيمة الدفترية],CAST(ISNULL(m.ProceedsAmount,0) AS decimal(38,3)) AS [المتحصلات]", String.Empty)
        Dim detailSql = "SELECT TOP(100) m.FixedAssetID,a.AssetCode AS [كود الأصل],a.AssetName AS [الأصل], m.MovementDate AS [التاريخ],m.MovementType AS [نوع الحركة]" & financialColumns & ", CASE WHEN ISNULL(m.IsApproved,0)=1 THEN N'معتمدة' ELSE N'معلقة' END AS [الحالة], ISNULL(m.MovementNote,N'') AS [البيان] FROM TblFixedAssetMovement m LEFT JOIN TblFixedAsset a ON a.FixedAssetID=m.FixedAssetID WHERE" & movementWhere & chartDrillFilter & searchWhere & " ORDER BY m.MovementDate DESC,m.MovementID DESC"
        ' Both queries get the same parameters and start before either is awaited, so they run
        ' concurrently. Each has its own error message, which is reported separately on the
        ' snapshot.
        Dim metricsTask = SilaWorkspaceSectionDataLoader.LoadAsync("FixedAssets.Metrics", summarySql, QueryParameters(context), "تعذر تحميل مؤشرات الأصول الثابتة.", cancellationToken)
        Dim chartTask = SilaWorkspaceSectionDataLoader.LoadAsync("FixedAssets.Chart", chartSql, QueryParameters(context), "تعذر تحميل تحليل الأصول الثابتة.", cancellationToken)
        ' WhenAll returns results in argument order, which is why index 0 is metrics and index 1
        ' is chart.
        Dim results = Await Task.WhenAll(metricsTask, chartTask)
        Dim metrics = results(0)
        Dim chart = results(1)
        Dim summary = metrics.Rows
        ' With no summary row, summaryRow is Nothing and is passed to Number as is.
        Dim summaryRow = If(summary.Rows.Count = 0, Nothing, summary.Rows(0))
        ' Detail rows start as an empty table. The chart binds its Argument and MetricValue
        ' columns, which match the aliases in chartSql.
        Dim snapshot = New SilaWorkspaceModuleDashboardSnapshot With {.AccentColor = Drawing.Color.FromArgb(36, 111, 168), .ChartRows = chart.Rows, .MetricsErrorMessage = metrics.ErrorMessage, .ChartErrorMessage = chart.ErrorMessage, .DetailRows = New DataTable(), .ChartTitle = "حالة الأصول الثابتة", .ChartBinding = New SilaWorkspaceChartBindingDefinition With {.ArgumentMember = "Argument", .ValueMember = "MetricValue", .ArgumentCaption = "حالة الأصل", .ValueCaption = "عدد الأصول", .ArgumentFormatString = "{A}", .ValueFormatString = "{V:N0}"}, .DetailTitle = "أحدث حركات الأصول", .ChartKind = VelratoWorkspaceModuleChartKind.Pie, .EmptyMessage = "لا توجد حركات أصول ضمن الفترة المحددة."}
        SetDetailColumns(snapshot, {
            DetailColumn("FixedAssetID", "TblFixedAssetMovement.FixedAssetID", -1, "", False, False, False, DevExpress.Data.SummaryItemType.None, ""), DetailColumn("كود الأصل", "TblFixedAsset.AssetCode", 0, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""), DetailColumn("الأصل", "TblFixedAsset.AssetName", 1, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""), DetailColumn("التاريخ", "TblFixedAssetMovement.MovementDate", 2, "dd/MM/yyyy", False, True, False, DevExpress.Data.SummaryItemType.None, ""), DetailColumn("نوع الحركة", "TblFixedAssetMovement.MovementType", 3, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""), DetailColumn("التكلفة", "TblFixedAssetMovement.CostAmount", 4, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"), DetailColumn("القيمة الدفترية", "TblFixedAssetMovement.BookValueAmount", 5, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"), DetailColumn("المتحصلات", "TblFixedAssetMovement.ProceedsAmount", 6, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"), DetailColumn("الحالة", "TblFixedAssetMovement.IsApproved", 7, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""), DetailColumn("البيان", "TblFixedAssetMovement.MovementNote", 8, "", False, True, False, DevExpress.Data.SummaryItemType.None, "")})
        ' The metric keys repeat the summary column aliases, so renaming an alias in summarySql
        ' means updating the matching Number call and key here.
        AddMetric(snapshot, "إجمالي الأصول", Number(summaryRow, "AssetCount"), VelratoWorkspaceMetricKind.Count, "AssetCount", False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentState", "COUNT(TblFixedAsset) WHERE Del<>1", "FixedAsset", "")
        AddMetric(snapshot, "الأصول العاملة", Number(summaryRow, "ActiveCount"), VelratoWorkspaceMetricKind.Count, "ActiveCount", False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentState", "COUNT(TblFixedAsset) WHERE status is active", "FixedAsset", "")
        ' The three amount metrics are marked Restricted instead of Available when amounts are
        ' hidden. Their source columns hold NULL in that case.
        AddMetric(snapshot, "التكلفة الرأسمالية", Number(summaryRow, "CapitalizedCost"), VelratoWorkspaceMetricKind.Amount, "CapitalizedCost", True, If(amountsVisible, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.Restricted), "", "", "CurrentState", "SUM(TblFixedAsset.CapitalizedCost)", "FixedAsset", "")
        AddMetric(snapshot, "مجمع الإهلاك", Number(summaryRow, "AccumulatedDepreciation"), VelratoWorkspaceMetricKind.Amount, "AccumulatedDepreciation", True, If(amountsVisible, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.Restricted), "", "", "CurrentState", "SUM(TblFixedAsset.AccumulatedDepreciation)", "FixedAsset", "")
        AddMetric(snapshot, "القيمة الدفترية", Number(summaryRow, "BookValue"), VelratoWorkspaceMetricKind.Amount, "BookValue", True, If(amountsVisible, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.Restricted), "", "", "CurrentState", "CapitalizedCost - AccumulatedDepreciation", "FixedAsset", "")
        ' This is the only period-scoped metric, matching the date-filtered subquery. The asset
        ' metrics above are tagged CurrentState.
        AddMetric(snapshot, "حركات الفترة", Number(summaryRow, "MovementCount"), VelratoWorkspaceMetricKind.Count, "MovementCount", False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentPeriod", "COUNT(TblFixedAssetMovement) within period", "FixedAssetMovement", "")
        ' An alert is added only for a positive pending count. The count is formatted with N0 in
        ' the current culture, so 1200 shows as "1,200" under an English culture.
        If Number(summaryRow, "PendingMovementCount") > 0 Then AddAlert(snapshot, "حركات أصول غير معتمدة", Number(summaryRow, "PendingMovementCount").ToString("N0", Globalization.CultureInfo.CurrentCulture) & " حركة أصول ضمن الفترة ما زالت معلقة.", "الأصول الثابتة")
        Return snapshot
    End Function

    ''' <summary>
    ''' The filters are rebuilt exactly as in LoadAsync so that the paged list matches what the
    ''' dashboard drilldown selected.
    ''' </summary>
    Public Async Function LoadMovementPageAsync(ByVal context As VelratoWorkspaceModuleDashboardContext, ByVal cancellationToken As Threading.CancellationToken) As Threading.Tasks.Task(Of VelratoWorkspaceMovementPage) Implements ISilaWorkspacePagedModuleDashboardProvider.LoadMovementPageAsync
        Dim amountsVisible = context Is Nothing OrElse context.CanViewAmounts
        Dim movementWhere = " ISNULL(m.Del,0)<>1" & DateFilter("m.MovementDate", context)
        Dim searchWhere = SearchFilter(context, {"a.AssetCode", "a.AssetName", "m.MovementType", "m.MovementNote"})
        Dim chartDrillFilter = String.Empty
        If context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "ChartArgument", StringComparison.OrdinalIgnoreCase) Then
            Dim statusByText As New Dictionary(Of String, String)(StringComparer.CurrentCultureIgnoreCase) From {
                {"عاملة", "Active"}, {"بالمخزن", "InStoreNotInUse"}, {"موقوفة", "Suspended"}, {"معدة للبيع", "HeldForSale"}, {"مباعة", "Sold"}, {"مستبعدة", "Disposed"}, {"محولة للمخزون", "TransferredToInventory"}, {"مسودة", "Draft"}}
            Dim statusValue As String = Nothing
            If statusByText.TryGetValue(context.DrilldownValue & "", statusValue) Then chartDrillFilter = " AND ISNULL(NULLIF(a.AssetStatus,N''),N'Draft')=N'" & SqlText(statusValue) & "'"
        ElseIf context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) Then
            chartDrillFilter = DrilldownDateFilter("m.MovementDate", context)
        End If
        ' When amounts are hidden, the three money columns are left out of the select list
        ' entirely, not returned as NULL.
        Dim financialColumns = If(amountsVisible, ",CAST(ISNULL(m.CostAmount,0) AS decimal(38,3)) AS [التكلفة],CAST(ISNULL(m.BookValueAmount,0) AS decimal(38,3)) AS [القيمة الدفترية],CAST(ISNULL(m.ProceedsAmount,0) AS decimal(38,3)) AS [المتحصلات]", String.Empty)
        ' One FROM/WHERE string is shared by the count and page queries, so TotalRows always
        ' counts the same filtered set that is paged. The LEFT JOIN keeps movements whose asset
        ' row is missing, and the asset fields come back NULL for those.
        Dim fromWhere = " FROM TblFixedAssetMovement m LEFT JOIN TblFixedAsset a ON a.FixedAssetID=m.FixedAssetID WHERE" & movementWhere & chartDrillFilter & searchWhere
        ' The count query has no ORDER BY or paging, so it returns the full number of rows that
        ' match the filters.
        Dim countSql = "SELECT COUNT(1) AS TotalRows" & fromWhere
        ' The leading semicolon ends any prior statement, which T-SQL requires before WITH.
        ' ROW_NUMBER starts at 1 and BETWEEN is inclusive, so bounds 51 and 100 return 50 rows.
        ' MovementID breaks ties on equal dates, so page contents are deterministic. The bounds
        ' are written with invariant culture so no group separators enter the SQL.
        Dim pageSql = ";WITH WorkspaceRows AS (SELECT m.FixedAssetID,a.AssetCode AS [كود الأصل],a.AssetName AS [الأصل], m.MovementDate AS [التاريخ],m.MovementType AS [نوع الحركة]" & financialColumns & ", CASE WHEN ISNULL(m.IsApproved,0)=1 THEN N'معتمدة' ELSE N'معلقة' END AS [الحالة], ISNULL(m.MovementNote,N'') AS [البيان], ROW_NUMBER() OVER(ORDER BY m.MovementDate DESC,m.MovementID DESC) AS RowNo" & fromWhere & ") SELECT * FROM WorkspaceRows WHERE RowNo BETWEEN " & PageStart(context).ToString(Globalization.CultureInfo.InvariantCulture) & " AND " & PageEnd(context).ToString(Globalization.CultureInfo.InvariantCulture) & " ORDER BY RowNo"
        ' Both SQL strings and the context are handed to the base class helper, which produces the
        ' page result.
        Return Await ExecuteMovementPageAsync(context, countSql, pageSql, cancellationToken)
    End Function
End Class
