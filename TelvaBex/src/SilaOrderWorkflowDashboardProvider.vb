' Builds the SQL and the metric snapshot for an order-workflow dashboard in one of three modes:
' purchases, sales or inventory. LoadAsync first checks the workflow setting. It then runs the
' texts from BuildQueries into one read-only DataSet, using the date parameters from Parameters.
' Fill turns that DataSet into metrics, a chart, a top-list table and alerts. BuildQueries and
' Fill share a positional contract: Fill reads result tables 0 to 4 in the order the queries are
' returned, and _mode picks both the SQL branch and the labels.
Imports System.Data.SqlClient

Public NotInheritable Class SilaOrderWorkflowDashboardProvider
    Inherits VelratoWorkspaceModuleDashboardProviderBase

    Public Const PurchasesKey As String = "Orders.Purchases"
    Public Const SalesKey As String = "Orders.Sales"
    Public Const InventoryKey As String = "Orders.Inventory"

    ''' <summary>
    ''' Fixed at construction. Every mode-dependent property, BuildQueries and Fill branch on it, so
    ''' one instance serves one dashboard.
    ''' </summary>
    Private ReadOnly _mode As SilaOrderWorkflowDashboardMode

    ''' <summary>
    ''' The Boolean form can only select Purchases or Sales; inventory mode needs the other
    ''' overload.
    ''' </summary>
    Public Sub New(ByVal purchase As Boolean)
        _mode = If(purchase, SilaOrderWorkflowDashboardMode.Purchases, SilaOrderWorkflowDashboardMode.Sales)
    End Sub

    Public Sub New(ByVal mode As SilaOrderWorkflowDashboardMode)
        _mode = mode
    End Sub

    Public Overrides ReadOnly Property ProviderKey As String
        Get
            Dim key As String
            ' Inventory is the Case Else, so any mode value other than Purchases or Sales maps to
            ' InventoryKey.
            Select Case _mode
                Case SilaOrderWorkflowDashboardMode.Purchases
                    key = PurchasesKey
                Case SilaOrderWorkflowDashboardMode.Sales
                    key = SalesKey
                Case Else
                    key = InventoryKey
            End Select
            Return key
        End Get
    End Property

    Private ReadOnly Property Purchase As Boolean
        Get
            Return _mode = SilaOrderWorkflowDashboardMode.Purchases
        End Get
    End Property

    Private ReadOnly Property Inventory As Boolean
        Get
            Return _mode = SilaOrderWorkflowDashboardMode.Inventory
        End Get
    End Property

    ''' <summary>
    ''' Document type of the order books: 18 in purchase mode, 17 otherwise. Inventory mode also
    ''' gets 17, but BuildQueries returns before reading it.
    ''' </summary>
    Private ReadOnly Property OrderType As Integer
        Get
            Return If(Purchase, 18, 17)
        End Get
    End Property

    ''' <summary>
    ''' Document type of the invoice books: 2 in purchase mode, 1 otherwise.
    ''' </summary>
    Private ReadOnly Property InvoiceType As Integer
        Get
            Return If(Purchase, 2, 1)
        End Get
    End Property

    ''' <summary>
    ''' Returns a fragment appended to a WHERE clause. A userNo of 0 gives an empty string, so no
    ''' book restriction applies. Otherwise the column is limited to the SheetIDs linked to the
    ''' user's group; for example, userNo 7 ends the fragment with UserNo=7)). The number uses the
    ''' invariant culture so its digits stay plain SQL.
    ''' </summary>
    Friend Shared Function UserBooks(ByVal column As String, ByVal userNo As Long) As String
        Return If(userNo = 0, String.Empty, " AND " & column &
            " IN (SELECT SheetID FROM dbo.TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM dbo.TblUser WHERE UserNo=" &
            userNo.ToString(System.Globalization.CultureInfo.InvariantCulture) & "))")
    End Function

    Public Function BuildQueries(ByVal userNo As Long) As String()
        ' Inventory mode yields a one-element array. Fill's inventory branch reads only table 0,
        ' so the two must change together.
        If Inventory Then Return {BuildInventoryQuery(userNo)}
        ' Order books of the mode's type, each paired with its billing policy; a null policy
        ' counts as 1.
        Dim byPolicy = "SELECT SheetID,CONVERT(int,ISNULL(BillingPolicy,1)) AS P FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=" &
            OrderType.ToString(System.Globalization.CultureInfo.InvariantCulture) & UserBooks("SheetID", userNo)
        Dim invoiceBooks = "SELECT SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=" &
            InvoiceType.ToString(System.Globalization.CultureInfo.InvariantCulture) & UserBooks("SheetID", userNo)
        ' CTE o holds one row per non-deleted order in those books, with S, F and B defaulted to
        ' 0. E takes the header ExpectedDate and falls back to the earliest line ExpectedDate. If
        ' both are null, E is null and the order never counts as late, because a comparison with
        ' NULL is not true.
        Dim orders = "o AS (SELECT f.DocumentType,f.FatoraID,ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo,ISNULL(f.TreeID,0) AS TreeID,f.DocumentDate," &
            "CONVERT(int,ISNULL(f.OrderState,0)) AS S,CONVERT(int,ISNULL(f.FulfilState,0)) AS F,CONVERT(int,ISNULL(f.BillState,0)) AS B," &
            "COALESCE(f.ExpectedDate,(SELECT MIN(x.ExpectedDate) FROM dbo.TblFatoraHaraka x WHERE x.DocumentType=f.DocumentType AND x.FatoraID=f.FatoraID)) AS E,b.P " &
            "FROM dbo.TblFatora f JOIN (" & byPolicy & ") b ON b.SheetID=f.DocumentType WHERE ISNULL(f.Del,0)<>1)"
        ' CTE inv holds the non-deleted invoices of the invoice books, except those with
        ' DocumentWait=1, with the net amount as Net (null read as 0).
        Dim inv = "inv AS (SELECT f.DocumentType,f.FatoraID,f.DocumentDate,ISNULL(f.TreeID,0) AS TreeID,CONVERT(decimal(18,3),ISNULL(f.FatoraAlsafy,0)) AS Net " &
            "FROM dbo.TblFatora f JOIN (" & invoiceBooks & ") b ON b.SheetID=f.DocumentType WHERE ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1)"
        Dim quoteCounts As String
        If Purchase Then
            ' لا يوجد عرض سعر على المشتريات: نُرجع 0/NULL ليبقى عدد الأعمدة ثابتاً.
            quoteCounts = "CONVERT(int,0) AS OpenQuotes,CONVERT(decimal(9,2),NULL) AS QuoteToOrder,"
        Else
            ' Quote books use document type 5 and the same user filter; this subquery is inlined
            ' twice below.
            Dim quoteBooks = "SELECT SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=5" & UserBooks("SheetID", userNo)
            ' OpenQuotes counts quotes with OrderState 0 or 1, whatever their date. QuoteToOrder
            ' is the percent of quotes dated in the workspace period that are the source of a live
            ' LinkKind 3 link. DISTINCT stops a quote with several such links from counting twice.
            ' Example: 4 quotes with 1 linked gives 25.00; no quotes gives NULL instead of a
            ' division by zero. Both parts end with a comma because ThisMonth follows.
            quoteCounts =
                "(SELECT COUNT(*) FROM dbo.TblFatora q JOIN (" & quoteBooks & ") qb ON qb.SheetID=q.DocumentType WHERE ISNULL(q.Del,0)<>1 AND ISNULL(q.OrderState,0) IN (0,1)) AS OpenQuotes," &
                "(SELECT CONVERT(decimal(9,2),CASE WHEN COUNT(*)=0 THEN NULL ELSE SUM(CASE WHEN c.SourceFatoraID IS NOT NULL THEN 1 ELSE 0 END)*100.0/COUNT(*) END) " &
                    "FROM dbo.TblFatora q JOIN (" & quoteBooks & ") qb ON qb.SheetID=q.DocumentType LEFT JOIN (SELECT DISTINCT SourceDocType,SourceFatoraID " &
                    "FROM dbo.TblDocumentLink WHERE LinkKind=3 AND Del=0) c ON c.SourceDocType=q.DocumentType AND c.SourceFatoraID=q.FatoraID " &
                    "WHERE ISNULL(q.Del,0)<>1 AND q.DocumentDate>=@WorkspaceFromDate AND q.DocumentDate<@WorkspaceToDateExclusive) AS QuoteToOrder,"
        End If
        ' Table 0 is a single row in which every column is a scalar subquery. LateOrders is a
        ' subset of AwaitingFulfil: both need S=1 and F<>2, and a late order also needs E before
        ' today. AwaitingBill takes orders with B<>2 that either have policy 2 or 3 with S=1, or
        ' have S of 1 or 2 with F above 0. OrderToInvoice is the percent of period orders with S
        ' of 1 or 2 that have B>0. ThisMonth sums Net from Month0 onward; LastMonth covers the
        ' half-open month before it.
        Dim counts = "WITH " & orders & ", " & inv & " SELECT " &
            "(SELECT COUNT(*) FROM o WHERE S=1) AS OpenOrders," &
            "(SELECT COUNT(*) FROM o WHERE S=1 AND F<>2 AND E<@OwToday) AS LateOrders," &
            "(SELECT COUNT(*) FROM o WHERE S=0) AS AwaitingApproval," &
            "(SELECT COUNT(*) FROM o WHERE S=1 AND F<>2) AS AwaitingFulfil," &
            "(SELECT COUNT(*) FROM o WHERE B<>2 AND ((P IN (2,3) AND S=1) OR (S IN (1,2) AND F>0))) AS AwaitingBill," &
            "(SELECT CONVERT(decimal(9,2),CASE WHEN COUNT(*)=0 THEN NULL ELSE SUM(CASE WHEN B>0 THEN 1 ELSE 0 END)*100.0/COUNT(*) END) " &
                "FROM o WHERE S IN (1,2) AND DocumentDate>=@WorkspaceFromDate AND DocumentDate<@WorkspaceToDateExclusive) AS OrderToInvoice," &
            quoteCounts &
            "(SELECT ISNULL(SUM(Net),0) FROM inv WHERE DocumentDate>=@OwMonth0) AS ThisMonth," &
            "(SELECT ISNULL(SUM(Net),0) FROM inv WHERE DocumentDate>=@OwMonth1 AND DocumentDate<@OwMonth0) AS LastMonth"
        ' Table 1 gives net per month from Month5 onward. Style 120 begins with the year and
        ' month, so the first seven characters name the month and sort as text in time order.
        ' Months without invoices produce no row.
        Dim six = "WITH " & inv & " SELECT CONVERT(nvarchar(7),CONVERT(char(7),DocumentDate,120)) AS Argument,CONVERT(decimal(18,3),SUM(Net)) AS MetricValue " &
            "FROM inv WHERE DocumentDate>=@OwMonth5 GROUP BY CONVERT(char(7),DocumentDate,120) ORDER BY Argument"
        ' Table 2 lists the eight parties with the highest net in the workspace period. Invoices
        ' with TreeID 0 are left out, and the Kind literal depends on the mode.
        Dim topClients = "WITH " & inv & " SELECT TOP(8) " & If(Purchase, "N'مورد'", "N'عميل'") & " AS Kind,ISNULL(t.TreeName,N'') AS Name," &
            "CONVERT(decimal(18,3),SUM(i.Net)) AS Value,COUNT(*) AS Documents FROM inv i LEFT JOIN dbo.TblTree t ON t.TreeID=i.TreeID " &
            "WHERE i.DocumentDate>=@WorkspaceFromDate AND i.DocumentDate<@WorkspaceToDateExclusive AND i.TreeID<>0 GROUP BY t.TreeName ORDER BY Value DESC"
        ' Table 3 lists the eight items with the highest line value, where value is the product of
        ' the BaseQtySql and PriceSql fragments on alias h. Documents counts distinct type:id
        ' pairs, so an invoice with several lines of one item counts once. Lines with no item, or
        ' with IsEntajRow set, are skipped.
        Dim topItems = "WITH " & inv & " SELECT TOP(8) N'صنف' AS Kind,ISNULL(MAX(it.ItemName),N'') AS Name," &
            "CONVERT(decimal(18,3),SUM(" & SilaOrderFulfilmentService.BaseQtySql("h") & "*" & VelratoPurchaseAnalysisService.PriceSql("h") & ")) AS Value," &
            "COUNT(DISTINCT CONVERT(varchar(20),i.DocumentType)+':'+CONVERT(varchar(20),i.FatoraID)) AS Documents FROM inv i " &
            "JOIN dbo.TblFatoraHaraka h ON h.DocumentType=i.DocumentType AND h.FatoraID=i.FatoraID LEFT JOIN dbo.TblItem it ON it.ItemID=h.ItemID " &
            "WHERE i.DocumentDate>=@WorkspaceFromDate AND i.DocumentDate<@WorkspaceToDateExclusive AND ISNULL(h.ItemID,0)<>0 AND ISNULL(h.IsEntajRow,0)=0 " &
            "GROUP BY h.ItemID ORDER BY Value DESC"
        ' Table 4 uses the same condition as LateOrders. LateDays is whole days from E to today,
        ' so an E two days before today gives 2. Sorting by E, then FatoraID, lists the oldest
        ' first in a fixed order.
        Dim late = "WITH " & orders & " SELECT TOP(8) o.DocumentNo,ISNULL(t.TreeName,N'') AS PartyName,DATEDIFF(day,o.E,@OwToday) AS LateDays " &
            "FROM o LEFT JOIN dbo.TblTree t ON t.TreeID=o.TreeID WHERE o.S=1 AND o.F<>2 AND o.E<@OwToday ORDER BY o.E,o.FatoraID"
        ' Fill reads these tables by position, so this order is part of its contract.
        Return {counts, six, topClients, topItems, late}
    End Function

    ' -- لوحة تبويب المخزون: طابور «بانتظار التسليم والاستلام» -----------------------------------
    ' أذونات الاستلام/الصرف المعلّقة التي تتبع أمر تسليم/شراء في TblDocumentLink.
    Public Function BuildInventoryQuery(ByVal userNo As Long) As String
        ' Books of type 15 or 16 that have OrderWorkflow set, limited by the user filter.
        Dim books = "SELECT SheetID FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType IN (15,16) AND ISNULL(OrderWorkflow,0)=1" &
            UserBooks("SheetID", userNo)
        ' Counts pending (DocumentWait=1) documents in those books that are the target of a live
        ' LinkKind 1 link whose source book has type 17 or 18. EXISTS keeps a document with
        ' several such links to a single count.
        Return "WITH b AS (" & books & ") SELECT " &
            "(SELECT COUNT(*) FROM dbo.TblFatora p JOIN b ON b.SheetID=p.DocumentType WHERE ISNULL(p.Del,0)<>1 AND ISNULL(p.DocumentWait,0)=1 " &
            "AND EXISTS(SELECT 1 FROM dbo.TblDocumentLink k JOIN dbo.TblSheet os ON os.SheetID=k.SourceDocType AND os.DocumentType IN (17,18) " &
            "WHERE k.LinkKind=1 AND k.Del=0 AND k.TargetDocType=p.DocumentType AND k.TargetFatoraID=p.FatoraID)) AS FulfilQueueCount"
    End Function

    Public Shared Function Parameters(ByVal context As VelratoWorkspaceModuleDashboardContext, ByVal today As DateTime) As SqlParameter()
        Dim values As New List(Of SqlParameter)(QueryParameters(context))
        Dim m0 = New DateTime(today.Year, today.Month, 1)
        ' .Date drops any time part, so the late checks compare whole days.
        values.Add(New SqlParameter("@OwToday", SqlDbType.Date) With {.Value = today.Date})
        values.Add(New SqlParameter("@OwMonth0", SqlDbType.Date) With {.Value = m0})
        values.Add(New SqlParameter("@OwMonth1", SqlDbType.Date) With {.Value = m0.AddMonths(-1)})
        values.Add(New SqlParameter("@OwMonth5", SqlDbType.Date) With {.Value = m0.AddMonths(-5)})
        Return values.ToArray
    End Function

    Public Sub Fill(ByVal snapshot As SilaWorkspaceModuleDashboardSnapshot, ByVal dataSet As DataSet, ByVal canViewAmounts As Boolean)
        Dim row As DataRow = Nothing
        Dim metricTable = TableAt(dataSet, 0)
        ' When table 0 has no rows, row stays Nothing and is passed to Number as such.
        If metricTable.Rows.Count > 0 Then row = metricTable.Rows(0)
        ' Inventory mode adds only the queue metric and sets the chart and detail to new empty
        ' tables, so neither is left unset.
        If Inventory Then
            AddMetric(snapshot, "بانتظار التسليم والاستلام", Number(row, "FulfilQueueCount"), VelratoWorkspaceMetricKind.Count, "FulfilQueue", False,
                VelratoWorkspaceMetricAvailability.Available, "", "", "Current", "", "", "")
            ' DetailCommand looks metrics up by key, so it must run after the AddMetric that
            ' creates that key; otherwise it changes nothing.
            DetailCommand(snapshot, "FulfilQueue", "BarOrderQueueFulfil")
            snapshot.ChartRows = New DataTable
            snapshot.DetailRows = New DataTable
            ' The alerts error message is cleared only when there are no alert rows.
            If snapshot.Alerts Is Nothing OrElse snapshot.Alerts.Rows.Count = 0 Then snapshot.AlertsErrorMessage = String.Empty
            Return
        End If
        Dim awaitFulfilLabel = If(Purchase, "بانتظار الاستلام", "بانتظار التسليم")
        AddMetric(snapshot, "أوامر مفتوحة", Number(row, "OpenOrders"), VelratoWorkspaceMetricKind.Count, "OpenOrders", False,
            VelratoWorkspaceMetricAvailability.Available, "", "", "Current", "", "", "")
        AddMetric(snapshot, "أوامر متأخرة", Number(row, "LateOrders"), VelratoWorkspaceMetricKind.Count, "LateOrders", False,
            VelratoWorkspaceMetricAvailability.Available, "", "", "Current", "", "", "")
        AddMetric(snapshot, "بانتظار الاعتماد", Number(row, "AwaitingApproval"), VelratoWorkspaceMetricKind.Count, "AwaitingApproval", False,
            VelratoWorkspaceMetricAvailability.Available, "", "", "Current", "", "", "")
        AddMetric(snapshot, awaitFulfilLabel, Number(row, "AwaitingFulfil"), VelratoWorkspaceMetricKind.Count, "AwaitingFulfil", False,
            VelratoWorkspaceMetricAvailability.Available, "", "", "Current", "", "", "")
        AddMetric(snapshot, "بانتظار الفاتورة", Number(row, "AwaitingBill"), VelratoWorkspaceMetricKind.Count, "AwaitingBill", False,
            VelratoWorkspaceMetricAvailability.Available, "", "", "Current", "", "", "")

        ' -- قيادة: كل مؤشر ينقر إلى شاشته ------------------------
        DetailCommand(snapshot, "AwaitingBill", If(Purchase, "BarOrderQueueBillShra", "BarOrderQueueBillPay"))
        ' Open, late and awaiting-approval metrics all open the same tracking screen for the side,
        ' while the fulfil queue command is shared by both sides.
        DetailCommand(snapshot, "OpenOrders", If(Purchase, "BarOrderTrackingShra", "BarOrderTrackingPay"))
        DetailCommand(snapshot, "LateOrders", If(Purchase, "BarOrderTrackingShra", "BarOrderTrackingPay"))
        DetailCommand(snapshot, "AwaitingApproval", If(Purchase, "BarOrderTrackingShra", "BarOrderTrackingPay"))
        DetailCommand(snapshot, "AwaitingFulfil", "BarOrderQueueFulfil")

        ' Quote metrics exist only in sales mode. In purchase mode, the placeholder columns from
        ' BuildQueries are never read.
        If Not Purchase Then
            AddMetric(snapshot, "عروض أسعار مفتوحة", Number(row, "OpenQuotes"), VelratoWorkspaceMetricKind.Count, "OpenQuotes", False,
                VelratoWorkspaceMetricAvailability.Available, "", "", "Current", "", "", "")
            ' A rate is marked NoData when the row is missing or the SQL returned NULL because the
            ' period had no quotes.
            AddMetric(snapshot, "تحول العروض إلى أوامر", Number(row, "QuoteToOrder"), VelratoWorkspaceMetricKind.Rate, "QuoteToOrder", False,
                If(row IsNot Nothing AndAlso Not IsDBNull(row("QuoteToOrder")), VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.NoData),
                "", "", "CurrentPeriod", "", "", "")
        End If
        AddMetric(snapshot, "تحول الأوامر إلى فواتير", Number(row, "OrderToInvoice"), VelratoWorkspaceMetricKind.Rate, "OrderToInvoice", False,
            If(row IsNot Nothing AndAlso Not IsDBNull(row("OrderToInvoice")), VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.NoData),
            "", "", "CurrentPeriod", "", "", "")

        Dim thisMonth = Number(row, "ThisMonth")
        Dim lastMonth = Number(row, "LastMonth")
        ' بجوار رقم هذا الشهر نسبة الفرق عن الشهر السابق.
        Dim growth = If(lastMonth <> 0D, " (" & If(thisMonth >= lastMonth, "+", "") &
            Decimal.Round((thisMonth - lastMonth) * 100D / lastMonth, 1).ToString("0.0", System.Globalization.CultureInfo.InvariantCulture) & "%)", String.Empty)
        ' The display text is the amount with three decimals, followed by the growth suffix. With
        ' thisMonth 1100 and lastMonth 1000, growth is 100*100/1000 = 10.0, shown as (+10.0%). A
        ' thisMonth of 900 shows (-10.0%), with the minus sign coming from the number itself. A
        ' lastMonth of 0 gives no suffix, which avoids a division by zero. Without canViewAmounts,
        ' the metric is still added but marked PermissionDenied.
        AddMetric(snapshot, If(Purchase, "مشتريات هذا الشهر", "مبيعات هذا الشهر"), thisMonth, VelratoWorkspaceMetricKind.Amount, "ThisMonth", True,
            If(canViewAmounts, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.PermissionDenied), "", "", "CurrentPeriod", "", "",
            thisMonth.ToString("#,##0.000", System.Globalization.CultureInfo.InvariantCulture) & growth)
        AddMetric(snapshot, "الشهر السابق", lastMonth, VelratoWorkspaceMetricKind.Amount, "LastMonth", True,
            If(canViewAmounts, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.PermissionDenied), "", "", "CurrentPeriod", "", "", "")
        ' The chart holds amounts, so a user without amount permission gets an empty table.
        snapshot.ChartRows = If(canViewAmounts, TableAt(dataSet, 1), New DataTable)

        ' Merges tables 2 and 3 into one grid: parties first, then items, each already sorted by
        ' value.
        Dim top As New DataTable("OrderDashboardTop") With {.Locale = System.Globalization.CultureInfo.InvariantCulture}
        top.Columns.Add("Kind", GetType(String))
        top.Columns.Add("Name", GetType(String))
        top.Columns.Add("Value", GetType(Decimal))
        top.Columns.Add("Documents", GetType(Integer))
        For Each tableIndex In {2, 3}
            For Each item As DataRow In TableAt(dataSet, tableIndex).Rows
                ' Without amount permission, Value becomes DBNull, while names and document counts
                ' are kept.
                top.Rows.Add(Convert.ToString(item("Kind"), System.Globalization.CultureInfo.InvariantCulture),
                    Convert.ToString(item("Name"), System.Globalization.CultureInfo.InvariantCulture),
                    If(canViewAmounts, CObj(Number(item, "Value")), System.DBNull.Value),
                    Convert.ToInt32(Number(item, "Documents")))
            Next
        Next
        snapshot.DetailRows = top
        ' Value is shown with three decimals and a Sum summary. The captions below are set by
        ' index, so they depend on the order of this array.
        SetDetailColumns(snapshot, {
            DetailColumn("Kind", "Kind", 0, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("Name", "Name", 1, "", False, True, False, DevExpress.Data.SummaryItemType.None, ""),
            DetailColumn("Value", "Value", 2, "#,##0.000", True, True, True, DevExpress.Data.SummaryItemType.Sum, "SystemCurrency"),
            DetailColumn("Documents", "Documents", 3, "n0", False, True, False, DevExpress.Data.SummaryItemType.None, "")})
        snapshot.DetailColumns(0).Caption = "النوع"
        snapshot.DetailColumns(1).Caption = "الاسم"
        snapshot.DetailColumns(2).Caption = "القيمة"
        snapshot.DetailColumns(3).Caption = "المستندات"

        ' Each late order becomes an alert made of the document number and party name, the day
        ' count, and a category text chosen by mode.
        For Each item As DataRow In TableAt(dataSet, 4).Rows
            AddAlert(snapshot, Convert.ToString(item("DocumentNo"), System.Globalization.CultureInfo.InvariantCulture) & " — " & Convert.ToString(item("PartyName"), System.Globalization.CultureInfo.InvariantCulture),
            "متأخر " & Convert.ToInt32(Number(item, "LateDays")).ToString(System.Globalization.CultureInfo.InvariantCulture) & " يوم",
            If(Purchase, "الاستلام", "التسليم"))
        Next
        If snapshot.Alerts Is Nothing OrElse snapshot.Alerts.Rows.Count = 0 Then snapshot.AlertsErrorMessage = String.Empty
    End Sub

    ''' <summary>
    ''' Keys match case-insensitively and null entries are skipped. If no metric matches, nothing
    ''' changes.
    ''' </summary>
    Private Shared Sub DetailCommand(ByVal snapshot As SilaWorkspaceModuleDashboardSnapshot, ByVal metricKey As String,
                                     ByVal commandName As String)
        Dim metric = snapshot.Metrics.FirstOrDefault(Function(item) item IsNot Nothing AndAlso
            String.Equals(item.Key, metricKey, StringComparison.OrdinalIgnoreCase))
        If metric IsNot Nothing Then
            metric.DetailCommandName = commandName
        End If
    End Sub

    ' تُحمَّل كل الاستعلامات في DataSet واحد، وكلها قراءة فقط.
    Public Overrides Async Function LoadAsync(ByVal context As VelratoWorkspaceModuleDashboardContext,
                                               ByVal cancellationToken As System.Threading.CancellationToken) As System.Threading.Tasks.Task(Of SilaWorkspaceModuleDashboardSnapshot)
        ' Titles and chart kind are set first, so even the disabled case returns a titled
        ' snapshot.
        Dim snapshot As New SilaWorkspaceModuleDashboardSnapshot With {
            .ChartTitle = If(Inventory, "الأذونات المعلّقة", If(Purchase, "صافي المشتريات المعتمدة آخر ستة أشهر", "صافي المبيعات المعتمدة آخر ستة أشهر")),
            .AlertsTitle = If(Inventory, "تنبيهات", If(Purchase, "أوامر شراء متأخرة عن موعد الاستلام", "أوامر بيع متأخرة عن موعد التسليم")),
            .DetailTitle = If(Inventory, "التفصيل", If(Purchase, "أعلى الموردين والأصناف في الفترة", "أعلى العملاء والأصناف في الفترة")),
            .ChartKind = VelratoWorkspaceModuleChartKind.Bar}
        ' Inventory mode checks the general workflow switch, while the other modes check the
        ' switch for their own side. When the switch is off, no SQL runs.
        If Not If(Inventory, VelratoOrderWorkflowSettings.IsEnabled(Nothing), VelratoOrderWorkflowSettings.IsSideEnabled(Purchase, Nothing)) Then
            snapshot.EmptyMessage = "دورة الأوامر غير مفعّلة في «إعدادات النظام»."
            Return snapshot
        End If

        ' All queries run in one call into one DataSet, with 45 and the cancellation token passed
        ' through. ConfigureAwait(False) means Fill need not run on the caller's context.
        Dim dataSet = Await VelratoReadOnlyDataLoader.ExecuteDataSetAsync(
            BuildQueries(CLng(OBJ.ToDec(User, Nothing))), Parameters(context, Date.Today), 45, cancellationToken).ConfigureAwait(False)
        Fill(snapshot, dataSet, CanViewAmounts)
        Return snapshot
    End Function
End Class
