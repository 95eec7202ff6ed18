''' <summary>
''' Builds the foreign-currency dashboard for a workspace module from purchase (sheet type 19) and
''' sale (type 20) movements in TblEsal, joined to their sheet and currency. LoadAsync builds the
''' metrics query and the per-currency chart query over one shared FROM/WHERE fragment, runs them
''' concurrently, and turns the results into metric tiles, a bar chart, column definitions and
''' alerts. LoadMovementPageAsync rebuilds the same fragment, adds drilldown and search filters, and
''' returns one numbered page of movements plus a total count. The drilldown keys attached to the
''' metrics in LoadAsync are the ones LoadMovementPageAsync parses, so their filters and expressions
''' must stay in step. When the context forbids amounts, both methods leave out or null every
''' monetary column.
''' </summary>
Public NotInheritable Class VelratoForeignCurrencyWorkspaceDashboardProvider
    Inherits VelratoWorkspaceModuleDashboardProviderBase
    Implements ISilaWorkspacePagedModuleDashboardProvider

    Public Overrides ReadOnly Property ProviderKey As String
        Get
            Return "Receipts.ForeignCurrency"
        End Get
    End Property

    Public Overrides Async Function LoadAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As System.Threading.CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        ' A missing context is treated as permitted to see amounts, so only an explicit
        ' CanViewAmounts = False hides them.
        Dim canViewAmounts As Boolean = context Is Nothing OrElse context.CanViewAmounts
        ' Soft-deleted rows are excluded on both the movement and its sheet. The date and access
        ' filters come from the base class, so both methods apply the same period and permission
        ' rules.
        Dim baseWhere = " ISNULL(e.Del,0)<>1 AND ISNULL(s.Del,0)<>1 AND s.DocumentType IN (19,20)" &
                        DateFilter("e.DocumentDate", context) &
                        ReceiptAccessFilter("e")
        ' Type 19 rows read the _ma columns and every other row reads the _da columns. A NULL id
        ' becomes 0, so the currency join and the distinct count see one consistent value.
        Dim currencyIdExpression = "CASE WHEN s.DocumentType=19 THEN ISNULL(e.CurrID_ma,0) ELSE ISNULL(e.CurrID_da,0) END"
        Dim valueExpression = "CASE WHEN s.DocumentType=19 THEN ISNULL(e.CurrEsalAlQema_ma,0) ELSE ISNULL(e.CurrEsalAlQema_da,0) END"
        Dim rateExpression = "CASE WHEN s.DocumentType=19 THEN ISNULL(e.CurrSarf_ma,0) ELSE ISNULL(e.CurrSarf_da,0) END"
        Dim baseExpression = "CASE WHEN s.DocumentType=19 THEN ISNULL(e.EsalAlQema_ma,0) ELSE ISNULL(e.EsalAlQema_da,0) END"
        ' The LEFT JOIN keeps movements whose currency id finds no TblCurrency row. For those rows
        ' the c columns are NULL, and the name falls back to the fixed label used in the chart and
        ' detail columns.
        Dim fromSql = " FROM TblEsal e JOIN TblSheet s ON s.SheetID=e.DocumentType LEFT JOIN TblCurrency c ON c.CurrID=" & currencyIdExpression & " WHERE" & baseWhere
        ' When amounts are hidden, a typed NULL is selected instead of dropping the column. The
        ' metrics row then always has the same columns, and the amount tiles are still added
        ' below.
        Dim purchaseBaseSql = If(canViewAmounts, "CAST(SUM(CASE WHEN s.DocumentType=19 AND ISNULL(e.DocumentWait,0)<>1 THEN " & baseExpression & " ELSE 0 END) AS decimal(38,3))", "CAST(NULL AS decimal(38,3))")
        Dim saleBaseSql = If(canViewAmounts, "CAST(SUM(CASE WHEN s.DocumentType=20 AND ISNULL(e.DocumentWait,0)<>1 THEN " & baseExpression & " ELSE 0 END) AS decimal(38,3))", "CAST(NULL AS decimal(38,3))")
        ' Pending rows (DocumentWait = 1) are left out of every count and value except
        ' WaitingCount. NULLIF turns id 0 into NULL, which COUNT DISTINCT ignores. For example,
        ' approved rows with currency ids 3, 3, 0 and 5 give a CurrencyCount of 2.
        Dim metricsSql = "SELECT SUM(CASE WHEN s.DocumentType=19 AND ISNULL(e.DocumentWait,0)<>1 THEN 1 ELSE 0 END) AS PurchaseCount, SUM(CASE WHEN s.DocumentType=20 AND ISNULL(e.DocumentWait,0)<>1 THEN 1 ELSE 0 END) AS SaleCount, " & purchaseBaseSql & " AS PurchaseBaseValue, " & saleBaseSql & " AS SaleBaseValue, COUNT(DISTINCT CASE WHEN ISNULL(e.DocumentWait,0)<>1 THEN NULLIF(" & currencyIdExpression & ",0) END) AS CurrencyCount, SUM(CASE WHEN ISNULL(e.DocumentWait,0)=1 THEN 1 ELSE 0 END) AS WaitingCount" & fromSql
        ' Within one currency group CurrMelsavel and CurrSarf are the same on every row; MAX only
        ' satisfies the GROUP BY. When amounts are hidden both columns are left out entirely,
        ' which the check before the balance alerts relies on.
        Dim currentBalanceSql = If(canViewAmounts, ",CAST(MAX(ISNULL(c.CurrMelsavel,0)) AS decimal(38,3)) AS CurrentBalance, CAST(MAX(ISNULL(c.CurrSarf,0)) AS decimal(38,4)) AS CurrentRate", String.Empty)
        ' Groups are keyed on c.CurrID, so every unmatched currency falls into one NULL group with
        ' the fallback name. A currency with only pending movements still appears, with a
        ' MetricValue of 0. Bars are sorted by count descending, then by name.
        Dim chartSql = "SELECT ISNULL(NULLIF(c.CurrName,N''),N'غير محددة') AS Argument, SUM(CASE WHEN ISNULL(e.DocumentWait,0)<>1 THEN 1 ELSE 0 END) AS MetricValue" & currentBalanceSql & fromSql & " GROUP BY c.CurrID,c.CurrName ORDER BY MetricValue DESC,Argument"
        Dim searchWhere = SearchFilter(context, "e.DocumentNo", "s.SheetName", "c.CurrName", "e.EsalNote")
        Dim drilldownWhere As String = String.Empty
        If context IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(context.DrilldownKey) Then
            Select Case context.DrilldownKey.Trim().ToUpperInvariant()
                Case "BASEDOCUMENTTYPE"
                    Dim documentType As Integer
                    If Integer.TryParse(context.DrilldownValue, documentType) AndAlso (documentType = 19 OrElse documentType = 20) Then
                        drilldownWhere = " AND s.DocumentType=" & documentType.ToString(Globalization.CultureInfo.InvariantCulture)
                    End If
                Case "STATUS"
                    drilldownWhere = If(String.Equals(context.DrilldownValue, "Waiting", StringComparison.OrdinalIgnoreCase), " AND ISNULL(e.DocumentWait,0)=1", " AND ISNULL(e.DocumentWait,0)<>1")
                Case "CHARTARGUMENT"
                    drilldownWhere = " AND ISNULL(NULLIF(c.CurrName,N''),N'غير محددة')=@WorkspaceDrilldownValue"
                Case "DOCUMENTDATE"
                    drilldownWhere = DrilldownDateFilter("e.DocumentDate", context)
            End Select
        End If
        Dim detailCurrencyColumns = If(canViewAmounts,
            ",CAST(" & valueExpression & " AS decimal(38,3)) AS [قيمة العملة],CAST(" & rateExpression & " AS decimal(38,4)) AS [سعر الصرف],CAST(" & baseExpression & " AS decimal(38,3)) AS [القيمة المقابلة],CAST(ISNULL(c.CurrMelsavel,0) AS decimal(38,3)) AS [الرصيد الحالي]",
            String.Empty)
        Dim detailSql = "SELECT TOP(100) e.EsalID AS RecordID,e.DocumentType AS SheetID,s.DocumentType AS BaseDocumentType, CASE WHEN s.DocumentType=19 THEN N'شراء عملة' ELSE N'بيع عملة' END AS [نوع الحركة], e.DocumentNo AS [الرقم],e.DocumentDate AS [التاريخ],s.SheetName AS [الدفتر], ISNULL(NULLIF(c.CurrName,N''),N'غير محددة') AS [العملة]" & detailCurrencyColumns & ", CASE WHEN ISNULL(e.DocumentWait,0)=1 THEN N'معلق' ELSE N'معتمد' END AS [الحالة]" & fromSql & drilldownWhere & searchWhere & " ORDER BY e.DocumentDate DESC,e.EsalID DESC"

        ' Each query gets its own parameter collection. Task.WhenAll returns results in the order
        ' the tasks are passed, which is why index 0 below is the metrics result and index 1 is
        ' the chart result.
        Dim metricsTask = SilaWorkspaceSectionDataLoader.LoadAsync("ForeignCurrency.Metrics", metricsSql, QueryParameters(context), "تعذر تحميل مؤشرات العملات الأجنبية.", cancellationToken)
        Dim chartTask = SilaWorkspaceSectionDataLoader.LoadAsync("ForeignCurrency.Chart", chartSql, QueryParameters(context), "تعذر تحميل تحليل العملات الأجنبية.", cancellationToken)
        Dim loadResults = Await Task.WhenAll(metricsTask, chartTask)

        Dim metricsResult = loadResults(0)
        Dim chartResult = loadResults(1)
        Dim metricsRows = metricsResult.Rows
        ' The summary stays Nothing when the metrics result has no row, and that Nothing is passed
        ' on to Number for every tile.
        Dim summary = If(metricsRows.Rows.Count = 0, Nothing, metricsRows.Rows(0))
        ' Detail rows start as an empty table here, and the chart rows are the raw grouped result,
        ' including any balance and rate columns.
        Dim snapshot = New SilaWorkspaceModuleDashboardSnapshot With {
            .AccentColor = Drawing.Color.FromArgb(20, 139, 156),
            .ChartRows = chartResult.Rows,
            .MetricsErrorMessage = metricsResult.ErrorMessage,
            .ChartErrorMessage = chartResult.ErrorMessage,
            .DetailRows = New Data.DataTable(),
            .ChartTitle = "عدد عمليات كل عملة",
            .ChartBinding = New SilaWorkspaceChartBindingDefinition With {.ArgumentMember = "Argument", .ValueMember = "MetricValue", .ArgumentCaption = "العملة", .ValueCaption = "عدد العمليات", .ArgumentFormatString = "{A}", .ValueFormatString = "{V:N0}"},
            .DetailTitle = "أحدث حركات شراء وبيع العملات",
            .ChartKind = VelratoWorkspaceModuleChartKind.Bar,
            .EmptyMessage = "لا توجد حركات عملات ضمن الفترة المحددة."
        }
        ' The three key columns sit at negative positions ahead of the visible columns numbered 0
        ' to 9. The amount columns are declared even when the page query leaves them out because
        ' amounts are hidden.
        SetDetailColumns(snapshot,
                         DetailColumn("RecordID", "TblEsal.EsalID", -3, "", False, False, False, DevExpress.Data.SummaryItemType.None, ""),
                         DetailColumn("SheetID", "TblEsal.DocumentType", -2, "", False, False, False, DevExpress.Data.SummaryItemType.None, ""),
                         DetailColumn("BaseDocumentType", "TblSheet.DocumentType", -1, "", False, False, False, DevExpress.Data.SummaryItemType.None, ""),
                         DetailColumn("نوع الحركة", "CASE TblSheet.DocumentType WHEN 19/20", 0, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
                         DetailColumn("الرقم", "TblEsal.DocumentNo", 1, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
                         DetailColumn("التاريخ", "TblEsal.DocumentDate", 2, "dd/MM/yyyy", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
                         DetailColumn("الدفتر", "TblSheet.SheetName", 3, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
                         DetailColumn("العملة", "TblCurrency.CurrName", 4, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
                         DetailColumn("قيمة العملة", "TblEsal.CurrEsalAlQema_ma/da", 5, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "ForeignCurrency"),
                         DetailColumn("سعر الصرف", "TblEsal.CurrSarf_ma/da", 6, "N4", True, True, False, DevExpress.Data.SummaryItemType.None, "ExchangeRate"),
                         DetailColumn("القيمة المقابلة", "TblEsal.EsalAlQema_ma/da", 7, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "SystemCurrency"),
                         DetailColumn("الرصيد الحالي", "TblCurrency.CurrMelsavel", 8, "N3", True, True, False, DevExpress.Data.SummaryItemType.None, "ForeignCurrency"),
                         DetailColumn("الحالة", "TblEsal.DocumentWait", 9, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""))
        ' Each tile's drilldown key and value ("BaseDocumentType"/"19" here) must match a case
        ' that LoadMovementPageAsync parses, or clicking the tile applies no filter.
        AddMetric(snapshot, "عمليات الشراء المعتمدة", Number(summary, "PurchaseCount"), VelratoWorkspaceMetricKind.Count, "PurchaseCount", False, VelratoWorkspaceMetricAvailability.Available, "BaseDocumentType", "19", "CurrentPeriod", "COUNT(TblEsal) WHERE TblSheet.DocumentType=19 AND DocumentWait<>1", "CurrencyReceipt", "")
        AddMetric(snapshot, "عمليات البيع المعتمدة", Number(summary, "SaleCount"), VelratoWorkspaceMetricKind.Count, "SaleCount", False, VelratoWorkspaceMetricAvailability.Available, "BaseDocumentType", "20", "CurrentPeriod", "COUNT(TblEsal) WHERE TblSheet.DocumentType=20 AND DocumentWait<>1", "CurrencyReceipt", "")
        ' Amount tiles are still added when amounts are hidden, but they are marked Restricted and
        ' their value comes from the NULL column selected above.
        AddMetric(snapshot, "مقابل المشتريات", Number(summary, "PurchaseBaseValue"), VelratoWorkspaceMetricKind.Amount, "PurchaseBaseValue", True, If(canViewAmounts, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.Restricted), "BaseDocumentType", "19", "CurrentPeriod", "SUM(TblEsal.EsalAlQema_ma) for type 19 approved movements", "CurrencyReceipt", "")
        AddMetric(snapshot, "مقابل المبيعات", Number(summary, "SaleBaseValue"), VelratoWorkspaceMetricKind.Amount, "SaleBaseValue", True, If(canViewAmounts, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.Restricted), "BaseDocumentType", "20", "CurrentPeriod", "SUM(TblEsal.EsalAlQema_da) for type 20 approved movements", "CurrencyReceipt", "")
        ' No drilldown key is given, so this tile does not filter the movement list.
        AddMetric(snapshot, "العملات المتداولة", Number(summary, "CurrencyCount"), VelratoWorkspaceMetricKind.Count, "CurrencyCount", False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentPeriod", "COUNT(DISTINCT TblEsal.CurrID) within period", "Currency", "")
        ' Drilldown value "Waiting" selects pending rows in the STATUS case. Any other value
        ' selects approved rows instead.
        AddMetric(snapshot, "الحركات المعلقة", Number(summary, "WaitingCount"), VelratoWorkspaceMetricKind.Count, "WaitingCount", False, VelratoWorkspaceMetricAvailability.Available, "Status", "Waiting", "CurrentPeriod", "COUNT(TblEsal) WHERE DocumentWait=1 for types 19/20", "CurrencyReceipt", "")
        ' The pending-movements alert is added only when at least one pending movement exists in
        ' the period.
        If Number(summary, "WaitingCount") > 0D Then
            AddAlert(snapshot, "حركات عملات معلقة", Number(summary, "WaitingCount").ToString("N0", Globalization.CultureInfo.CurrentCulture) & " حركة تحتاج مراجعة أو اعتماد.", "العملات الأجنبية")
        End If
        ' One balance alert is added per chart row, titled with the row's Argument. This includes
        ' the fallback group for unmatched currencies, whose balance and rate come from
        ' ISNULL(…,0) over NULL c columns.
        If canViewAmounts AndAlso snapshot.ChartRows IsNot Nothing AndAlso snapshot.ChartRows.Columns.Contains("CurrentBalance") AndAlso snapshot.ChartRows.Columns.Contains("CurrentRate") Then
            For Each currencyRow As Data.DataRow In snapshot.ChartRows.Rows
                AddAlert(snapshot, Convert.ToString(currencyRow("Argument"), Globalization.CultureInfo.CurrentCulture), "الرصيد الحالي: " & Number(currencyRow, "CurrentBalance").ToString("N3", Globalization.CultureInfo.CurrentCulture) & " | سعر الصرف: " & Number(currencyRow, "CurrentRate").ToString("N4", Globalization.CultureInfo.CurrentCulture), "أرصدة العملات")
            Next
        End If
        Return snapshot
    End Function

    ''' <summary>
    ''' Rebuilds the same base fragment as LoadAsync, then narrows it by search and drilldown. The
    ''' count and the page query share one filtered FROM, so TotalRows always describes the rows
    ''' being paged.
    ''' </summary>
    Public Async Function LoadMovementPageAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As System.Threading.CancellationToken) As Task(Of VelratoWorkspaceMovementPage) Implements ISilaWorkspacePagedModuleDashboardProvider.LoadMovementPageAsync
        Dim canViewAmounts As Boolean = context Is Nothing OrElse context.CanViewAmounts
        Dim baseWhere = " ISNULL(e.Del,0)<>1 AND ISNULL(s.Del,0)<>1 AND s.DocumentType IN (19,20)" &
                        DateFilter("e.DocumentDate", context) &
                        ReceiptAccessFilter("e")
        Dim currencyIdExpression = "CASE WHEN s.DocumentType=19 THEN ISNULL(e.CurrID_ma,0) ELSE ISNULL(e.CurrID_da,0) END"
        Dim valueExpression = "CASE WHEN s.DocumentType=19 THEN ISNULL(e.CurrEsalAlQema_ma,0) ELSE ISNULL(e.CurrEsalAlQema_da,0) END"
        Dim rateExpression = "CASE WHEN s.DocumentType=19 THEN ISNULL(e.CurrSarf_ma,0) ELSE ISNULL(e.CurrSarf_da,0) END"
        Dim baseExpression = "CASE WHEN s.DocumentType=19 THEN ISNULL(e.EsalAlQema_ma,0) ELSE ISNULL(e.EsalAlQema_da,0) END"
        Dim fromSql = " FROM TblEsal e JOIN TblSheet s ON s.SheetID=e.DocumentType LEFT JOIN TblCurrency c ON c.CurrID=" & currencyIdExpression & " WHERE" & baseWhere
        Dim searchWhere = SearchFilter(context, "e.DocumentNo", "s.SheetName", "c.CurrName", "e.EsalNote")
        Dim drilldownWhere As String = String.Empty
        If context IsNot Nothing Then
            ' A NULL key is replaced by an empty string, which matches no case and leaves
            ' drilldownWhere empty. Keys are compared trimmed and upper-cased, so "status" and "
            ' Status " both match.
            Select Case (If(context.DrilldownKey, String.Empty)).Trim().ToUpperInvariant()
                Case "BASEDOCUMENTTYPE"
                    Dim documentType As Integer
                    ' Only 19 or 20 is accepted. Any other value, or text that fails to parse,
                    ' adds no type filter and leaves both types visible. The number is formatted
                    ' invariantly before it is put into the SQL.
                    If Integer.TryParse(context.DrilldownValue, documentType) AndAlso (documentType = 19 OrElse documentType = 20) Then
                        drilldownWhere = " AND s.DocumentType=" & documentType.ToString(Globalization.CultureInfo.InvariantCulture)
                    End If
                Case "STATUS"
                    drilldownWhere = If(String.Equals(context.DrilldownValue, "Waiting", StringComparison.OrdinalIgnoreCase), " AND ISNULL(e.DocumentWait,0)=1", " AND ISNULL(e.DocumentWait,0)<>1")
                Case "CHARTARGUMENT"
                    ' The expression matches the chart's Argument column exactly, so a clicked
                    ' bar's label selects its rows, including the fallback group. The value
                    ' arrives as a parameter rather than as concatenated text.
                    drilldownWhere = " AND ISNULL(NULLIF(c.CurrName,N''),N'غير محددة')=@WorkspaceDrilldownValue"
                Case "DOCUMENTDATE"
                    ' Date drilldown is delegated to the base class, which builds the filter on
                    ' e.DocumentDate from the context.
                    drilldownWhere = DrilldownDateFilter("e.DocumentDate", context)
            End Select
        End If
        ' The four amount columns are added only when amounts may be viewed. They use the same
        ' decimal scales as the chart: three places for amounts and four for rates.
        Dim detailCurrencyColumns = If(canViewAmounts,
            ",CAST(" & valueExpression & " AS decimal(38,3)) AS [قيمة العملة],CAST(" & rateExpression & " AS decimal(38,4)) AS [سعر الصرف],CAST(" & baseExpression & " AS decimal(38,3)) AS [القيمة المقابلة],CAST(ISNULL(c.CurrMelsavel,0) AS decimal(38,3)) AS [الرصيد الحالي]",
            String.Empty)
        Dim filteredFrom = fromSql & drilldownWhere & searchWhere
        Dim countSql = "SELECT COUNT(1) AS TotalRows" & filteredFrom
        ' ROW_NUMBER sorts newest first, with EsalID as a tiebreak, so rows sharing a date keep a
        ' stable order across pages. RowNo starts at 1, and BETWEEN includes both ends: a
        ' PageStart of 51 and a PageEnd of 100 return 50 rows. The leading semicolon ends any
        ' statement before the WITH.
        Dim pageSql = ";WITH WorkspaceRows AS (SELECT e.EsalID AS RecordID,e.DocumentType AS SheetID,s.DocumentType AS BaseDocumentType, CASE WHEN s.DocumentType=19 THEN N'شراء عملة' ELSE N'بيع عملة' END AS [نوع الحركة], e.DocumentNo AS [الرقم],e.DocumentDate AS [التاريخ],s.SheetName AS [الدفتر], ISNULL(NULLIF(c.CurrName,N''),N'غير محددة') AS [العملة]" & detailCurrencyColumns & ", CASE WHEN ISNULL(e.DocumentWait,0)=1 THEN N'معلق' ELSE N'معتمد' END AS [الحالة], ROW_NUMBER() OVER(ORDER BY e.DocumentDate DESC,e.EsalID DESC) AS RowNo" & filteredFrom & ") SELECT * FROM WorkspaceRows WHERE RowNo BETWEEN " & PageStart(context).ToString(Globalization.CultureInfo.InvariantCulture) & " AND " & PageEnd(context).ToString(Globalization.CultureInfo.InvariantCulture) & " ORDER BY RowNo"
        ' Running both statements and pairing the total with the page rows is left to the base
        ' class.
        Return Await ExecuteMovementPageAsync(context, countSql, pageSql, cancellationToken)
    End Function

End Class
