' Turns requested field keys for invoice reports into SQL Server fragments: select-list
' expressions with Arabic display aliases, and the join clauses those expressions rely on. Each
' incoming key is first mapped from one of several accepted spellings onto a canonical key, and
' that key picks a fixed expression. For invoice movement reports, requested fields are
' normalized, deduplicated and filtered for profit, and the join list is then derived from the
' surviving column keys, so columns must be resolved before joins. The profit-line expressions
' name aliases such as profitLine and h, which the enclosing query must already define.
Partial Public NotInheritable Class SilaSqlSelectBuilder
    Private Shared Function BuildSalesInvoiceProfitColumnExpression(fieldKey As String) As String
        ' Normalizing first lets spelling variants reach the same case below. For example, " Kmia
        ' " becomes "quantity" and yields the ISNULL(h.Kmia, 0) cast.
        Dim key As String = NormalizeSalesInvoiceProfitColumnKey(fieldKey)
        ' These fragments only name profitLine columns. They work only where the query exposes a
        ' profitLine source with SalesBase, CostBase, MarginBase and CommissionBase.
        Dim lineSalesExpression As String = "profitLine.SalesBase"
        Dim lineSaleTotalExpression As String = "CAST((ISNULL(h.CurrSar, 0) * ISNULL(h.CurrSarf, 1)) AS DECIMAL(38,3))"
        Dim lineCostExpression As String = "profitLine.CostBase"
        Dim lineMarginExpression As String = "profitLine.MarginBase"
        Dim lineCommissionExpression As String = "profitLine.CommissionBase"

        Select Case key
            Case "invoice_id"
                Return "a.FatoraID AS [الرقم الآلي]"
            Case "invoice_no"
                ' NULLIF turns an empty DocumentNo into NULL, so the alias falls back to the
                ' FatoraID text. For example, DocumentNo N'' with FatoraID 42 gives "42".
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(100), a.DocumentNo), N''), CONVERT(NVARCHAR(100), a.FatoraID)) AS [رقم الفاتورة]"
            Case "document_date"
                Return "CAST(a.DocumentDate AS date) AS [التاريخ]"
            Case "account_name"
                ' The "number - name" form is tried first. Under SQL Server's default null
                ' concatenation, a NULL TreeNum makes the whole string NULL, so only TreeName is
                ' used, and the column ends as N'' rather than NULL.
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(300), t.TreeNum + N' - ' + t.TreeName), N''), NULLIF(CONVERT(NVARCHAR(300), t.TreeName), N''), N'') AS [العميل]"
            Case "item_id"
                Return "h.ItemID AS [رقم الصنف]"
            Case "item_name"
                ' The name on h is tried before the name on c, and the result ends as N'' rather
                ' than NULL.
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(300), h.ItemName), N''), NULLIF(CONVERT(NVARCHAR(300), c.ItemName), N''), N'') AS [اسم الصنف]"
            Case "unit_name"
                ' The subquery takes the first unit flagged UnitDefult = 1 for the item. If none
                ' exists, d.UnitName is used, then N''.
                Return "COALESCE((SELECT TOP (1) UnitName FROM TblUnity WHERE ItemID = h.ItemID AND UnitDefult = 1), d.UnitName, N'') AS [الوحدة]"
            Case "quantity"
                ' ISNULL then CAST to DECIMAL(38,3) keep numeric columns non-null with three
                ' decimal places.
                Return "CAST(ISNULL(h.Kmia, 0) AS DECIMAL(38,3)) AS [الكمية]"
            Case "sale_price"
                Return lineSaleTotalExpression & " AS [سعر البيع]"
            Case "sale_total"
                Return lineSalesExpression & " AS [إجمالي البيع]"
            Case "unit_cost"
                Return "CAST(ISNULL(h.ItemCost, 0) AS DECIMAL(38,3)) AS [تكلفة الوحدة]"
            Case "quantity_cost"
                Return lineCostExpression & " AS [إجمالي التكلفة]"
            Case "mandob_value"
                Return lineCommissionExpression & " AS [نسبة المبيعات]"
            Case "line_profit"
                Return lineMarginExpression & " AS [هامش الربح]"
            Case "store_name"
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(200), st.StoreName), N''), N'') AS [المخزن]"
            Case "cost_center_name"
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(200), tc.TreeCostName), N''), N'') AS [مركز التكلفة]"
            Case "save_user_name"
                ' When no user name matches, the raw SaveUser value is shown as text instead of an
                ' empty cell.
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(200), u.UserName), N''), CONVERT(NVARCHAR(50), a.SaveUser), N'') AS [المستخدم]"
            Case "mandob_name"
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(300), mandob.TreeNum + N' - ' + mandob.TreeName), N''), NULLIF(CONVERT(NVARCHAR(300), mandob.TreeName), N''), N'') AS [المندوب]"
            Case "item_category"
                ' The category, group and classification columns each build on an expression from
                ' SilaItemMasterQueryHelper for alias c, wrapped so that an empty or NULL result
                ' shows as N''.
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(200), " & SilaItemMasterQueryHelper.CategoryNameExpression("c") & "), N''), N'') AS [الفئة]"
            Case "item_group"
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(200), " & SilaItemMasterQueryHelper.FilterGroupNameExpression("c") & "), N''), N'') AS [المجموعة]"
            Case "item_classification"
                Return "COALESCE(NULLIF(CONVERT(NVARCHAR(200), " & SilaItemMasterQueryHelper.FilterClassificationNameExpression("c") & "), N''), N'') AS [التصنيف]"
            ' Unknown keys yield an empty string, which callers can use to skip the column.
            Case Else
                Return ""
        End Select
    End Function

    Private Shared Function NormalizeSalesInvoiceProfitColumnKey(fieldKey As String) As String
        ' A Nothing key becomes "", which matches no alias and returns "" from Case Else. Keys are
        ' compared after trimming and lowercasing.
        Dim key As String = (If(fieldKey, "")).Trim().ToLowerInvariant()
        Select Case key
            ' Each case folds accepted synonyms into the single canonical key that
            ' BuildSalesInvoiceProfitColumnExpression switches on.
            Case "fatora_id", "invoice_id", "internal_invoice_id"
                Return "invoice_id"
            Case "invoice_no", "document_no", "invoice_number"
                Return "invoice_no"
            Case "document_date", "invoice_date"
                Return "document_date"
            Case "account_name", "tree_name", "customer_name"
                Return "account_name"
            Case "item_id"
                Return "item_id"
            Case "item_name"
                Return "item_name"
            Case "unit_name"
                Return "unit_name"
            Case "quantity", "kmia"
                Return "quantity"
            Case "sale_price", "sar"
                Return "sale_price"
            Case "sale_total", "sum", "line_total"
                Return "sale_total"
            Case "unit_cost", "item_cost"
                Return "unit_cost"
            Case "quantity_cost", "kmia_cost", "cost"
                Return "quantity_cost"
            Case "mandob_value"
                Return "mandob_value"
            Case "line_profit", "profit", "alrebah"
                Return "line_profit"
            Case "store_name"
                Return "store_name"
            Case "cost_center_name", "tree_cost_name"
                Return "cost_center_name"
            Case "save_user_name", "user_name", "save_user"
                Return "save_user_name"
            Case "mandob_name"
                Return "mandob_name"
            Case "item_category"
                Return "item_category"
            Case "item_group"
                Return "item_group"
            Case "item_classification"
                Return "item_classification"
            ' Unrecognized keys pass through in normalized form instead of being rejected.
            Case Else
                Return key
        End Select
    End Function

    Private Shared Function ResolveInvoiceMovementColumns(plan As SilaQueryPlan, includeProfit As Boolean) As List(Of String)
        ' A Nothing plan or a Nothing field list is treated the same as an empty request.
        Dim source As List(Of String) = If(plan Is Nothing OrElse plan.RequestedFields Is Nothing, New List(Of String)(), plan.RequestedFields)
        Dim columns As New List(Of String)()

        ' The ten default columns apply only when nothing was requested. A request whose keys are
        ' all later filtered out gives an empty list, not the defaults.
        If source.Count = 0 Then
            source = New List(Of String) From {
                "invoice_id",
                "invoice_no",
                "document_date",
                "account_name",
                "invoice_total",
                "invoice_discount",
                "invoice_net",
                "invoice_paid",
                "invoice_remaining",
                "invoice_status"
            }
        End If

        For Each fieldKey As String In source
            Dim key As String = NormalizeInvoiceMovementColumnKey(fieldKey)
            ' Keys that normalize to "" are dropped, and so are repeats, so the first occurrence
            ' keeps its position and the requested order is otherwise preserved.
            If key = "" OrElse ContainsIgnoreCase(columns, key) Then Continue For
            ' The profit column is removed here unless profit is enabled, so the caller's
            ' includeProfit flag decides whether it can appear.
            If key = "invoice_profit" AndAlso Not includeProfit Then Continue For
            columns.Add(key)
        Next

        Return columns
    End Function

    Private Shared Function ResolveInvoiceMovementJoins(columns As List(Of String), includeProfit As Boolean) As List(Of String)
        Dim joins As New List(Of String)()
        ' The TblSheet inner join is always added, so rows whose DocumentType has no TblSheet
        ' match are excluded from every result.
        AddJoin(joins, "INNER JOIN TblSheet s ON s.SheetID = a.DocumentType")
        If ContainsIgnoreCase(columns, "account_name") Then AddJoin(joins, "LEFT JOIN TblTree t ON t.TreeID = a.TreeID")
        If ContainsIgnoreCase(columns, "save_user_name") Then AddJoin(joins, "LEFT JOIN TblUser u ON u.UserNo = a.SaveUser")
        If ContainsIgnoreCase(columns, "store_name") Then AddJoin(joins, "LEFT JOIN TblStore st ON st.StoreID = a.StoreID")
        If ContainsIgnoreCase(columns, "cost_center_name") Then AddJoin(joins, "LEFT JOIN TblTreeCost tc ON tc.TreeCostID = a.TreeCostID")
        If ContainsIgnoreCase(columns, "mandob_name") Then AddJoin(joins, "LEFT JOIN TblTree mandob ON mandob.TreeID = a.TreeID_Mandob")
        If ContainsIgnoreCase(columns, "shipping_company_name") Then AddJoin(joins, "LEFT JOIN TblShippingCompany ship ON ship.ShippingComID = a.ShippingComID")
        ' The commission apply is added before the margin apply because BuildInvoiceMarginApply is
        ' given "nativeCommission" as the alias to read.
        If ContainsIgnoreCase(columns, "mandob_value") OrElse ContainsIgnoreCase(columns, "invoice_profit") Then AddJoin(joins, VelratoInvoiceProfitCalculationService.BuildCommissionApply("a", "nativeCommission"))
        ' The margin apply requires both the flag and the column. A list that contains
        ' invoice_profit with includeProfit False still gets the commission apply.
        If includeProfit AndAlso ContainsIgnoreCase(columns, "invoice_profit") Then
            AddJoin(joins, VelratoInvoiceProfitCalculationService.BuildInvoiceMarginApply("a", "nativeMargin", "nativeCommission"))
        End If
        Return joins
    End Function

End Class
