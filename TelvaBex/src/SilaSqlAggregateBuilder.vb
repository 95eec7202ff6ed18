' Turns a SilaQueryPlan into T-SQL text for sales, purchase, item, inventory and account
' aggregates and reports, choosing a query shape from the plan's measure, query shape and action.
' The public Build methods dispatch to private builders that assemble the SQL with a
' StringBuilder, taking WHERE conditions from SilaSqlFilterBuilder, joins from SilaSqlJoinBuilder
' and SELECT prefixes from SilaReportOutputPolicy. The account builders share a two-stage CTE
' (AccountBase, then AccountSummary), so their filters, columns and ordering all refer to the
' summary alias s. Plan filter values are written into the SQL as literals: numbers are reparsed
' with the invariant culture, and text goes inside N'...' with single quotes doubled. Every member
' is Shared, and no state is kept between calls.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaSqlAggregateBuilder
    ''' <summary>
    ''' The private constructor stops instances from being created, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The measure is trimmed and lowercased before matching. "sales_invoice_count" gives a header
    ''' count, and any other value, including an empty or null measure, gives the total sales value.
    ''' plan itself is read without a null check.
    ''' </summary>
    Public Shared Function BuildSales(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Select Case (If(plan.Measure, "")).Trim().ToLowerInvariant()
            Case "sales_invoice_count"
                Return BuildSalesInvoiceCount(plan)
            Case Else
                Return BuildTotalSalesValue(plan, logContext)
        End Select
    End Function

    ''' <summary>
    ''' Unlike BuildSales, this has no default branch: any measure other than "item_count" throws
    ''' NotSupportedException.
    ''' </summary>
    Public Shared Function BuildItems(plan As SilaQueryPlan) As String
        Select Case (If(plan.Measure, "")).Trim().ToLowerInvariant()
            Case "item_count"
                Return BuildItemCount(plan)
            Case Else
                Throw New NotSupportedException("The requested items aggregate metric is not supported.")
        End Select
    End Function

    ''' <summary>
    ''' Sums FatoraTotal over the DISTINCT rows of the inner query, so a total repeated on several
    ''' ViewFatora rows with the same invoice id and document type is counted once. For example, an
    ''' invoice with total 100 that appears on three view rows adds 100, not 300.
    ''' </summary>
    Public Shared Function BuildPurchases(plan As SilaQueryPlan) As String
        ' The conditions use alias v, so they are rendered inside the inner subquery and filter
        ' rows before DISTINCT is applied.
        Dim conditions = SilaSqlFilterBuilder.BuildViewFatoraWhere(plan, "v")
        ' The id and document type expressions come from the schema catalog rather than fixed
        ' column names, so the inner SELECT follows whatever the catalog maps for alias v.
        Dim fatoraIdExpression = SilaSchemaCatalog.GetViewFatoraExpression("v", "fatora_id")
        Dim documentTypeExpression = SilaSchemaCatalog.GetViewFatoraExpression("v", "document_type")
        Dim sql As New StringBuilder()
        sql.AppendLine("SELECT")
        ' The outer ISNULL makes the result 0 instead of NULL when no invoice matches the filters.
        sql.AppendLine("  CAST(ISNULL(SUM(ISNULL(x.FatoraTotal, 0)), 0) AS DECIMAL(38,4)) AS [إجمالي المشتريات]")
        sql.AppendLine("FROM (")
        sql.AppendLine("  SELECT DISTINCT")
        sql.AppendLine("    " & fatoraIdExpression & " AS FatoraID,")
        sql.AppendLine("    " & documentTypeExpression & " AS DocumentType,")
        sql.AppendLine("    v.FatoraTotal")
        sql.AppendLine("  FROM ViewFatora v")
        sql.AppendLine("  " & SilaSqlFilterBuilder.RenderWhereClause(conditions))
        sql.AppendLine(") x")
        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' Checks run in a fixed order. customer_contacts and account_group_balance_report win over any
    ''' query shape; then "aggregate"; then "list_report" or "ranking"; then a count action or
    ''' either debtor measure; then the single-account rule. For example, QueryShape "ranking" with
    ''' Action "count" builds a multi-row report, because the shape is tested before the action. A
    ''' null plan is tolerated here through ?. operators.
    ''' </summary>
    Public Shared Function BuildAccounts(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim queryShape = (If(plan?.QueryShape, "")).Trim().ToLowerInvariant()
        Dim measure = (If(plan?.Measure, "")).Trim().ToLowerInvariant()
        Dim action = (If(plan?.Action, "")).Trim().ToLowerInvariant()
        Dim sql As String = ""

        If measure = "customer_contacts" Then
            sql = BuildCustomerContactReport(plan, logContext)
            Return sql
        End If

        If measure = "account_group_balance_report" Then
            sql = BuildAccountGroupBalanceReport(plan, logContext)
            Return sql
        End If

        If queryShape = "aggregate" Then
            sql = BuildAccountAggregate(plan, logContext)
        ElseIf queryShape = "list_report" OrElse queryShape = "ranking" Then
            sql = BuildAccountSummaryReport(plan, False, logContext)
        ElseIf action = "count" OrElse measure = "debtor_customers_count" OrElse measure = "debtor_customers_total_balance" Then
            sql = BuildAccountAggregate(plan, logContext)
        ElseIf SilaBusinessRules.RequiresSingleAccount(plan) Then
            sql = BuildAccountSummaryReport(plan, True, logContext)
        Else
            sql = BuildAccountSummaryReport(plan, False, logContext)
        End If

        Return sql
    End Function

    ''' <summary>
    ''' The permission check runs before any SQL is built, so a caller without cost rights gets an
    ''' InvalidOperationException with a localized message rather than a query.
    ''' </summary>
    Public Shared Function BuildInventoryValue(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        If Not SilaPermissionService.CanViewCostAndProfit(logContext) Then
            Throw New InvalidOperationException("لا تتوفر صلاحية عرض قيمة المخزون بالتكلفة.")
        End If
        Dim conditions = SilaSqlFilterBuilder.BuildItemMasterWhere(plan, "i")
        ' The stock scope combines the log context with the inventory store selected in the plan,
        ' and is applied to the si.StoreID column inside the stock subquery.
        Dim stockScope = SilaAiFinancialReadPolicy.CurrentStockScope(logContext, "si.StoreID", SilaSqlSelectBuilder.SelectedInventoryStore(plan))
        Return BuildInventoryValueData(conditions, stockScope)
    End Function

    ''' <summary>
    ''' The value is SUM(scoped quantity × ItemCost) over TblItem. The LEFT JOIN keeps items that
    ''' have no stock row; they pass through the filters with quantity 0 and add nothing. For
    ''' example, quantity 5 at cost 2.5 adds 12.5.
    ''' </summary>
    Friend Shared Function BuildInventoryValueData(conditions As List(Of String), stockScope As String) As String
        ' Filters written against i.ItemMelsavel are rewritten to use the scoped stock quantity. For
        ' example, "i.ItemMelsavel > 0" becomes "ISNULL(nativeStock.Qty,0) > 0". The word boundaries
        ' leave longer names such as i.ItemMelsavelX untouched.
        conditions = conditions.Select(Function(condition) Regex.Replace(condition, "\bi\.ItemMelsavel\b", "ISNULL(nativeStock.Qty,0)", RegexOptions.IgnoreCase)).ToList()
        Dim sql As New StringBuilder()
        sql.AppendLine("SELECT")
        sql.AppendLine("  CAST(ISNULL(SUM(ISNULL(nativeStock.Qty, 0) * ISNULL(i.ItemCost, 0)), 0) AS DECIMAL(38,4)) AS [قيمة المخزون]")
        sql.AppendLine("FROM TblItem i")
        ' The per-item stock subquery comes from StockByItemSql and is joined on ItemID under the
        ' alias nativeStock, the same alias the rewritten conditions refer to.
        sql.AppendLine("LEFT JOIN (" & SilaAiFinancialReadPolicy.StockByItemSql(stockScope) & ") nativeStock ON nativeStock.ItemID=i.ItemID")
        ' Append rather than AppendLine, together with the final TrimEnd, keeps trailing line
        ' breaks out of the returned SQL, including when the WHERE clause is empty.
        sql.Append(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' The opening balance is the sum of KmiaShra minus KmiaPay over the movement lines, each null
    ''' read as 0. For example, lines with 10 and 4 give 6. The aliases passed to the filter builder
    ''' must match the aliases used by the three joins below, because the conditions refer to them.
    ''' </summary>
    Public Shared Function BuildItemMovementOpeningBalance(plan As SilaQueryPlan) As String
        Dim conditions = SilaSqlFilterBuilder.BuildItemMovementOpeningBalanceWhere(plan, "f", "h", "i", "s")
        Dim balanceExpression = "ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)"
        Dim sql As New StringBuilder()
        sql.AppendLine("SELECT")
        ' This total is cast to DECIMAL(28,6), unlike the DECIMAL(38,4) totals in the other
        ' builders.
        sql.AppendLine("  CAST(ISNULL(SUM(" & balanceExpression & "), 0) AS DECIMAL(28,6)) AS OpeningBalance")
        sql.AppendLine("FROM TblFatoraHaraka h")
        sql.AppendLine(SilaSqlJoinBuilder.BuildFatoraHarakaJoin("f", "h"))
        sql.AppendLine(SilaSqlJoinBuilder.BuildItemJoin("h", "i"))
        sql.AppendLine(SilaSqlJoinBuilder.BuildSheetJoin("f", "s"))
        sql.Append(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        Return sql.ToString().TrimEnd()
    End Function

    Private Shared Function BuildTotalSalesValue(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        ' Header conditions are built with line alias h, which matches the line join added by
        ' BuildSalesFatoraHarakaJoin below.
        Dim conditions = SilaSqlFilterBuilder.BuildFatoraHeaderWhere(plan, "f", "h")

        ' Check if grouping by customer is requested
        If plan.GroupBy IsNot Nothing AndAlso plan.GroupBy.Contains("customer") Then
            ' Grouped variant: one row per customer, with its sales total. BuildSelectPrefix is
            ' given 10 here, where the account reports pass 50.
            Dim sql2 As New StringBuilder()
            sql2.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 10))
            sql2.AppendLine("  ISNULL(t.TreeName, N'غير محدد') AS [العميل],")
            sql2.AppendLine("  CAST(ISNULL(SUM(profitLine.SalesBase), 0) AS DECIMAL(38,4)) AS [إجمالي المبيعات قبل الخصم]")
            sql2.AppendLine("FROM TblFatora f")
            sql2.AppendLine(SilaSqlJoinBuilder.BuildSalesFatoraHarakaJoin(logContext))
            ' The APPLY adds the per-line allocation under the alias profitLine, and both variants
            ' sum its SalesBase column.
            sql2.AppendLine(VelratoInvoiceProfitCalculationService.BuildSalesLineAllocationApply("f", "h", "profitLine"))
            ' The LEFT JOIN keeps invoices that have no matching tree row; they group under a NULL
            ' TreeID and show the placeholder name.
            sql2.AppendLine("LEFT JOIN TblTree t ON f.TreeID = t.TreeID")
            sql2.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(conditions))
            ' Grouping on TreeID as well as TreeName keeps two customers who share a name in
            ' separate rows.
            sql2.AppendLine("GROUP BY f.TreeID, t.TreeName")
            ' The highest totals come first, and ties are ordered by customer name.
            sql2.Append("ORDER BY [إجمالي المبيعات قبل الخصم] DESC, [العميل] ASC")

            Return sql2.ToString().TrimEnd()
        End If

        Dim sql As New StringBuilder()
        sql.AppendLine("SELECT")
        sql.AppendLine("  CAST(ISNULL(SUM(profitLine.SalesBase), 0) AS DECIMAL(38,4)) AS [إجمالي المبيعات قبل الخصم]")
        sql.AppendLine("FROM TblFatora f")
        sql.AppendLine(SilaSqlJoinBuilder.BuildSalesFatoraHarakaJoin(logContext))
        sql.AppendLine(VelratoInvoiceProfitCalculationService.BuildSalesLineAllocationApply("f", "h", "profitLine"))
        sql.Append(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' Counts TblFatora header rows only. With no line join, each matching invoice counts once. The
    ''' empty line alias tells the filter builder that no line table is available, and COUNT_BIG
    ''' returns a bigint.
    ''' </summary>
    Private Shared Function BuildSalesInvoiceCount(plan As SilaQueryPlan) As String
        Dim conditions = SilaSqlFilterBuilder.BuildFatoraHeaderWhere(plan, "f", "")
        Dim sql As New StringBuilder()
        sql.AppendLine("SELECT")
        sql.AppendLine("  COUNT_BIG(*) AS [عدد فواتير المبيعات]")
        sql.AppendLine("FROM TblFatora f")
        sql.Append(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' Counts TblItem rows that pass the item master filters; with no matching rows the result is
    ''' 0.
    ''' </summary>
    Private Shared Function BuildItemCount(plan As SilaQueryPlan) As String
        Dim conditions = SilaSqlFilterBuilder.BuildItemMasterWhere(plan, "i")
        Dim sql As New StringBuilder()
        sql.AppendLine("SELECT")
        sql.AppendLine("  COUNT(1) AS [عدد الأصناف]")
        sql.AppendLine("FROM TblItem i")
        sql.Append(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' RequireAccountsBinding runs first, so an incomplete binding throws before anything is built.
    ''' In single-row mode the result is TOP 1, ordered by highest balance, and the plan's ordering
    ''' and row prefix are ignored.
    ''' </summary>
    Private Shared Function BuildAccountSummaryReport(plan As SilaQueryPlan, forceSingleRow As Boolean, logContext As SilaAiLogContext) As String
        Dim binding = RequireAccountsBinding()
        Dim columns = BuildAccountSummaryColumns(plan, forceSingleRow, logContext)
        Dim filters = BuildAccountSummaryFilters(plan, "s")
        Dim selectPrefix As String = If(forceSingleRow, "SELECT TOP 1", SilaReportOutputPolicy.BuildSelectPrefix(plan, 50))
        Dim sql As New StringBuilder()

        sql.AppendLine(BuildAccountSummaryCteBlock(plan, binding, logContext))
        sql.AppendLine(selectPrefix)
        sql.AppendLine(String.Join("," & vbCrLf, columns.ToArray()))
        sql.AppendLine("FROM AccountSummary s")

        ' These filters apply to the grouped AccountSummary totals, not to movement lines. For
        ' example, lines of 60 and 50 give a balance of 110, which passes "> 100" even though
        ' neither line does on its own.
        Dim whereClause = RenderClause("WHERE", filters)
        If whereClause <> "" Then sql.AppendLine(whereClause)

        If forceSingleRow Then
            sql.Append("ORDER BY s.AccountBalance DESC, s.AccountName ASC")
        Else
            sql.Append(BuildAccountSummaryOrderClause(plan))
        End If

        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' Columns come from the requested fields, or the defaults when none were requested; field
    ''' names that do not map are dropped. customer_phone and customer_mobile both read MobileNo,
    ''' each under its own caption. Rows are limited to tree rows that are not hidden and fall
    ''' within the customer scope, ordered by name.
    ''' </summary>
    Private Shared Function BuildCustomerContactReport(plan As SilaQueryPlan, logContext As SilaAiLogContext) As String
        Dim fields = SilaBusinessRules.GetRequestedAccountFields(plan)
        If fields.Count = 0 Then fields = SilaBusinessRules.GetDefaultAccountReportFields(plan)

        Dim columns As New List(Of String)()
        For Each fieldName In fields
            Select Case SilaBusinessRules.NormalizeAccountFieldName(fieldName)
                Case "customer_name"
                    columns.Add("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), t.TreeName), N''), N'غير محدد') AS [اسم العميل]")
                Case "customer_code"
                    columns.Add("  COALESCE(NULLIF(CONVERT(NVARCHAR(100), t.TreeNum), N''), N'') AS [رقم العميل]")
                Case "customer_phone"
                    columns.Add("  COALESCE(NULLIF(CONVERT(NVARCHAR(100), t.MobileNo), N''), N'') AS [رقم الهاتف]")
                Case "customer_mobile"
                    columns.Add("  COALESCE(NULLIF(CONVERT(NVARCHAR(100), t.MobileNo), N''), N'') AS [رقم الجوال]")
                Case "customer_address"
                    columns.Add("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), t.TreeAddress), N''), N'') AS [العنوان]")
            End Select
        Next

        ' If none of the fields mapped to a column, the report falls back to name and phone so the
        ' SELECT list is never empty.
        If columns.Count = 0 Then
            columns.Add("  COALESCE(NULLIF(CONVERT(NVARCHAR(300), t.TreeName), N''), N'غير محدد') AS [اسم العميل]")
            columns.Add("  COALESCE(NULLIF(CONVERT(NVARCHAR(100), t.MobileNo), N''), N'') AS [رقم الهاتف]")
        End If

        Dim sql As New StringBuilder()
        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 50))
        sql.AppendLine(String.Join("," & vbCrLf, columns.ToArray()))
        sql.AppendLine("FROM TblTree t")
        ' A NULL HideTree is treated as 0, so rows without the flag are included.
        sql.AppendLine("WHERE ISNULL(t.HideTree, 0) <> 1")
        sql.AppendLine("  AND " & BuildCustomerTreeScopePredicate("t"))
        sql.Append("ORDER BY t.TreeName ASC")
        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' The group value comes from a group filter, then from detection on the user text, and the
    ''' method throws if both are empty. GroupAccounts lists every ViewTree row in the group, and
    ''' BalanceSummary sums movements per account. The LEFT JOIN keeps accounts with no movements,
    ''' and their amounts show as 0.
    ''' </summary>
    Private Shared Function BuildAccountGroupBalanceReport(plan As SilaQueryPlan, logContext As SilaAiLogContext) As String
        Dim binding = RequireAccountsBinding()
        Dim groupScopeValue = ResolveAccountGroupScopeValue(plan)
        If groupScopeValue = "" Then
            groupScopeValue = SilaBusinessRules.DetectAccountGroupScopeValue(If(plan Is Nothing, "", plan.UserText))
        End If

        If groupScopeValue = "" Then
            Throw New InvalidOperationException("Account group balance report requires a schema-backed ViewTree.TreeName_3 group scope.")
        End If

        ' The choice of amount columns depends on whether a currency filter is present; see
        ' ResolveAccountBalanceAmountBasis.
        Dim amountBasis = ResolveAccountBalanceAmountBasis(plan, binding, logContext)
        Dim balanceConditions = SilaSqlFilterBuilder.BuildAccountsWhere(plan, "v", binding, logContext)
        ' Currency conditions are added only to the balance CTE's WHERE, so they restrict which
        ' movements are summed, not which accounts are listed.
        AppendAccountCurrencyFilters(balanceConditions, plan, binding, logContext)

        Dim outerFilters = BuildAccountGroupOuterFilters(plan)
        Dim columns = BuildAccountGroupColumns(plan)
        Dim selectPrefix = SilaReportOutputPolicy.BuildSelectPrefix(plan, 50)
        Dim sql As New StringBuilder()

        sql.AppendLine("WITH GroupAccounts AS (")
        sql.AppendLine("  SELECT")
        sql.AppendLine("    CAST(vt.TreeID AS INT) AS AccountId,")
        sql.AppendLine("    COALESCE(NULLIF(CONVERT(NVARCHAR(300), vt.TreeName), N''), N'غير محدد') AS AccountName,")
        sql.AppendLine("    COALESCE(NULLIF(CONVERT(NVARCHAR(100), vt.TreeNum), N''), N'') AS AccountCode,")
        sql.AppendLine("    COALESCE(NULLIF(CONVERT(NVARCHAR(300), vt.TreeName_3), N''), N'') AS AccountGroup")
        sql.AppendLine("  FROM ViewTree vt")
        sql.AppendLine("  WHERE vt.TreeID IS NOT NULL")
        ' The group value is inlined with single quotes doubled, so a value such as O'Hara becomes
        ' N'O''Hara'.
        sql.AppendLine("    AND vt.TreeName_3 = N'" & groupScopeValue.Replace("'", "''") & "'")
        sql.AppendLine("), BalanceSummary AS (")
        sql.AppendLine("  SELECT")
        sql.AppendLine("    CAST(v." & binding.TreeIdColumn & " AS INT) AS AccountId,")
        ' Amounts here are cast to DECIMAL(38,3), and the output columns and outer filters use the
        ' same scale.
        sql.AppendLine("    CAST(ISNULL(SUM(ISNULL(v." & amountBasis.DebitColumn & ", 0)), 0) AS DECIMAL(38,3)) AS DebitTotal,")
        sql.AppendLine("    CAST(ISNULL(SUM(ISNULL(v." & amountBasis.CreditColumn & ", 0)), 0) AS DECIMAL(38,3)) AS CreditTotal,")
        sql.AppendLine("    CAST(ISNULL(SUM(ISNULL(v." & amountBasis.DebitColumn & ", 0) - ISNULL(v." & amountBasis.CreditColumn & ", 0)), 0) AS DECIMAL(38,3)) AS AccountBalance")
        sql.AppendLine("  FROM ViewQaidHaraka v")

        Dim balanceWhere = RenderClause("WHERE", balanceConditions)
        ' IndentSqlFragment shifts every line of the rendered WHERE by two spaces so it lines up
        ' inside the CTE.
        If balanceWhere <> "" Then sql.AppendLine(IndentSqlFragment(balanceWhere, 2))
        sql.AppendLine("  GROUP BY v." & binding.TreeIdColumn)
        sql.AppendLine(")")
        sql.AppendLine(selectPrefix)
        sql.AppendLine(String.Join("," & vbCrLf, columns.ToArray()))
        sql.AppendLine("FROM GroupAccounts g")
        ' The LEFT JOIN means an account with no BalanceSummary row has NULL b columns, which the
        ' column and filter expressions turn into 0.
        sql.AppendLine("LEFT JOIN BalanceSummary b ON b.AccountId = g.AccountId")

        Dim outerWhere = RenderClause("WHERE", outerFilters)
        If outerWhere <> "" Then sql.AppendLine(outerWhere)
        sql.Append("ORDER BY g.AccountName ASC")
        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' Builds one aggregate over AccountSummary rows after the outer filters. The measure is
    ''' checked first, then the action: a count gives COUNT(1), the number of accounts, and anything
    ''' else sums AccountBalance. The caption comes from ResolveAccountAggregateCaption and follows
    ''' the same order.
    ''' </summary>
    Private Shared Function BuildAccountAggregate(plan As SilaQueryPlan, logContext As SilaAiLogContext) As String
        Dim binding = RequireAccountsBinding()
        Dim measure = (If(plan?.Measure, "")).Trim().ToLowerInvariant()
        Dim action = (If(plan?.Action, "")).Trim().ToLowerInvariant()
        Dim filters = BuildAccountSummaryFilters(plan, "s")
        Dim selectedExpr As String = ""
        Dim caption = ResolveAccountAggregateCaption(plan)

        Select Case measure
            Case "debtor_customers_count"
                selectedExpr = "COUNT(1)"
            Case "debtor_customers_total_balance"
                selectedExpr = "CAST(ISNULL(SUM(ISNULL(s.AccountBalance, 0)), 0) AS DECIMAL(38,4))"
            Case Else
                If action = "count" Then
                    selectedExpr = "COUNT(1)"
                Else
                    selectedExpr = "CAST(ISNULL(SUM(ISNULL(s.AccountBalance, 0)), 0) AS DECIMAL(38,4))"
                End If
        End Select

        Dim sql As New StringBuilder()
        sql.AppendLine(BuildAccountSummaryCteBlock(plan, binding, logContext))
        sql.AppendLine("SELECT")
        ' Any ] in the caption is doubled so the caption stays inside its bracketed alias.
        sql.AppendLine("  " & selectedExpr & " AS [" & caption.Replace("]", "]]") & "]")
        sql.AppendLine("FROM AccountSummary s")

        Dim whereClause = RenderClause("WHERE", filters)
        If whereClause <> "" Then sql.Append(whereClause)

        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' AccountBase yields one row per ViewQaidHaraka row, with the name, code, group and
    ''' debit/credit values. AccountSummary groups by AccountId, uses MAX for the text columns and
    ''' sums the amounts, with balance = debit − credit. For example, debits of 100 and 30 with a
    ''' credit of 20 give 130, 20 and 110.
    ''' </summary>
    Private Shared Function BuildAccountSummaryCteBlock(plan As SilaQueryPlan, binding As SilaAccountsViewBinding, logContext As SilaAiLogContext) As String
        Dim conditions = SilaSqlFilterBuilder.BuildAccountsWhere(plan, "v", binding, logContext)
        ' Hierarchy filters refer to vt.TreeName_3, which is valid only because the ViewTree join
        ' below uses the alias vt.
        AppendAccountHierarchyFilters(conditions, plan, logContext)
        ' The customer scope predicate refers to alias t, which the TblTree join added by
        ' BuildAccountsTreeJoinClause supplies.
        If SilaBusinessRules.IsCustomerDebtorReport(plan) Then conditions.Add(BuildCustomerTreeScopePredicate("t"))
        Dim sql As New StringBuilder()
        sql.AppendLine("WITH AccountBase AS (")
        sql.AppendLine("  SELECT")
        sql.AppendLine("    CAST(v." & binding.TreeIdColumn & " AS INT) AS AccountId,")
        sql.AppendLine("    " & BuildAccountSummaryNameExpression(binding, "v", "t") & " AS AccountName,")
        sql.AppendLine("    COALESCE(NULLIF(CONVERT(NVARCHAR(100), t.TreeNum), N''), N'') AS AccountCode,")
        sql.AppendLine("    COALESCE(NULLIF(CONVERT(NVARCHAR(300), vt.TreeName_3), N''), N'') AS AccountGroup,")
        sql.AppendLine("    CAST(ISNULL(v." & binding.DebitColumn & ", 0) AS DECIMAL(38,4)) AS DebitValue,")
        sql.AppendLine("    CAST(ISNULL(v." & binding.CreditColumn & ", 0) AS DECIMAL(38,4)) AS CreditValue")
        sql.AppendLine("  FROM ViewQaidHaraka v")
        ' The TblTree join may carry an extra soft-delete condition on Del, added by the schema
        ' inspector.
        sql.AppendLine(BuildAccountsTreeJoinClause(binding))
        sql.AppendLine("  LEFT JOIN ViewTree vt ON vt.TreeID = v." & binding.TreeIdColumn)

        Dim whereClause = RenderClause("WHERE", conditions)
        If whereClause <> "" Then sql.AppendLine(IndentSqlFragment(whereClause, 2))

        sql.AppendLine("), AccountSummary AS (")
        sql.AppendLine("  SELECT")
        sql.AppendLine("    AccountId,")
        sql.AppendLine("    MAX(AccountName) AS AccountName,")
        sql.AppendLine("    MAX(AccountCode) AS AccountCode,")
        sql.AppendLine("    MAX(AccountGroup) AS AccountGroup,")
        sql.AppendLine("    CAST(ISNULL(SUM(ISNULL(DebitValue, 0)), 0) AS DECIMAL(38,4)) AS DebitTotal,")
        sql.AppendLine("    CAST(ISNULL(SUM(ISNULL(CreditValue, 0)), 0) AS DECIMAL(38,4)) AS CreditTotal,")
        sql.AppendLine("    CAST(ISNULL(SUM(ISNULL(DebitValue, 0) - ISNULL(CreditValue, 0)), 0) AS DECIMAL(38,4)) AS AccountBalance")
        sql.AppendLine("  FROM AccountBase")
        sql.AppendLine("  GROUP BY AccountId")
        sql.AppendLine(")")
        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' Each group filter with a non-empty value adds an equality on vt.TreeName_3, whatever its
    ''' operator. Because RenderClause joins conditions with AND, two group filters with different
    ''' values match no rows.
    ''' </summary>
    Private Shared Sub AppendAccountHierarchyFilters(conditions As IList(Of String), plan As SilaQueryPlan, logContext As SilaAiLogContext)
        If conditions Is Nothing OrElse plan Is Nothing OrElse plan.Filters Is Nothing Then Return
        For Each item In plan.Filters
            If item Is Nothing Then Continue For
            Dim fieldName As String = (If(item.Field, "")).Trim().ToLowerInvariant()
            Select Case fieldName
                Case "account_group", "tree_name_3", "account_tree_level_3"
                    Dim groupValue As String = (If(item.Value, "")).Trim()
                    If groupValue <> "" Then conditions.Add("vt.TreeName_3 = N'" & groupValue.Replace("'", "''") & "'")
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Uses the requested fields, or otherwise the lookup defaults in single-row mode and the
    ''' report defaults otherwise. Fields that BuildAccountSummaryColumn cannot map are skipped, and
    ''' name plus balance is the fallback when nothing maps.
    ''' </summary>
    Private Shared Function BuildAccountSummaryColumns(plan As SilaQueryPlan, forceSingleRow As Boolean, logContext As SilaAiLogContext) As List(Of String)
        Dim fields = SilaBusinessRules.GetRequestedAccountFields(plan)
        If fields.Count = 0 Then fields = If(forceSingleRow, SilaBusinessRules.GetDefaultAccountLookupFields(plan), SilaBusinessRules.GetDefaultAccountReportFields(plan))

        Dim columns As New List(Of String)()
        For Each fieldName In fields
            Dim expression = BuildAccountSummaryColumn(fieldName, "s")
            If expression <> "" Then columns.Add(expression)
        Next

        If columns.Count = 0 Then
            columns.Add(BuildAccountSummaryColumn("account_name", "s"))
            columns.Add(BuildAccountSummaryColumn("account_balance", "s"))
        End If

        Return columns
    End Function

    ''' <summary>
    ''' Returns an empty string for a field that is unknown or fails to normalize, and the callers
    ''' drop it. The caption comes from the business rules, with ] doubled for the bracketed alias.
    ''' </summary>
    Private Shared Function BuildAccountSummaryColumn(fieldName As String, aliasName As String) As String
        Dim normalized As String = SilaBusinessRules.NormalizeAccountFieldName(fieldName)
        If normalized = "" Then Return ""

        Dim expressionText As String = ""
        Select Case normalized
            Case "account_id"
                expressionText = aliasName & ".AccountId"
            Case "account_name", "customer_name"
                expressionText = aliasName & ".AccountName"
            Case "account_code"
                expressionText = aliasName & ".AccountCode"
            Case "account_group", "tree_name_3", "account_tree_level_3"
                expressionText = aliasName & ".AccountGroup"
            Case "debit"
                expressionText = aliasName & ".DebitTotal"
            Case "credit"
                expressionText = aliasName & ".CreditTotal"
            Case "account_balance"
                expressionText = aliasName & ".AccountBalance"
        End Select

        If expressionText = "" Then Return ""
        Return "  " & expressionText & " AS [" & SilaBusinessRules.GetCanonicalFieldCaption(normalized).Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Maps plan filters onto AccountSummary columns: amounts and the id use numeric filters, and
    ''' name, code and group use text filters. Other fields, such as currency, are ignored here
    ''' because they are handled in the CTE conditions.
    ''' </summary>
    Private Shared Function BuildAccountSummaryFilters(plan As SilaQueryPlan, aliasName As String) As List(Of String)
        Dim conditions As New List(Of String)()
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return conditions

        For Each item In plan.Filters
            If item Is Nothing Then Continue For
            Dim fieldName As String = (If(item.Field, "")).Trim().ToLowerInvariant()
            Select Case fieldName
                Case "account_balance"
                    AppendNumericSummaryFilter(conditions, aliasName & ".AccountBalance", item)
                Case "debit"
                    AppendNumericSummaryFilter(conditions, aliasName & ".DebitTotal", item)
                Case "credit"
                    AppendNumericSummaryFilter(conditions, aliasName & ".CreditTotal", item)
                Case "account_id"
                    AppendNumericSummaryFilter(conditions, aliasName & ".AccountId", item)
                Case "account_name", "customer_name"
                    AppendTextSummaryFilter(conditions, aliasName & ".AccountName", item)
                Case "account_code"
                    AppendTextSummaryFilter(conditions, aliasName & ".AccountCode", item)
                Case "account_group", "tree_name_3", "account_tree_level_3"
                    AppendTextSummaryFilter(conditions, aliasName & ".AccountGroup", item)
            End Select
        Next

        Return conditions
    End Function

    ''' <summary>
    ''' The default order is chosen by intent: creditor puts the lowest (most negative) balances
    ''' first and wins if debtor intent is also present; debtor or ranking puts the highest balances
    ''' first; otherwise accounts are sorted by name. The dictionary lists the plan field names that
    ''' SilaSqlOrderBuilder may map to columns.
    ''' </summary>
    Private Shared Function BuildAccountSummaryOrderClause(plan As SilaQueryPlan) As String
        Dim defaultOrder As String = "s.AccountName ASC"
        If SilaBusinessRules.IsCreditorIntent(plan) Then
            defaultOrder = "s.AccountBalance ASC, s.AccountName ASC"
        ElseIf SilaBusinessRules.IsDebtorIntent(plan) OrElse (If(plan?.QueryShape, "")).Equals("ranking", StringComparison.OrdinalIgnoreCase) OrElse (If(plan?.Action, "")).Equals("ranking", StringComparison.OrdinalIgnoreCase) Then
            defaultOrder = "s.AccountBalance DESC, s.AccountName ASC"
        End If

        Return SilaSqlOrderBuilder.BuildOrderClause(plan, defaultOrder, New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"account_id", "s.AccountId"},
            {"account_name", "s.AccountName"},
            {"customer_name", "s.AccountName"},
            {"account_code", "s.AccountCode"},
            {"account_group", "s.AccountGroup"},
            {"tree_name_3", "s.AccountGroup"},
            {"account_tree_level_3", "s.AccountGroup"},
            {"debit", "s.DebitTotal"},
            {"credit", "s.CreditTotal"},
            {"account_balance", "s.AccountBalance"}
        })
    End Function

    ''' <summary>
    ''' Uses the binding's name column first, then TblTree.TreeName, then the placeholder. NULLIF
    ''' makes an empty string count as missing, so an empty view name falls through to the tree
    ''' name.
    ''' </summary>
    Private Shared Function BuildAccountSummaryNameExpression(binding As SilaAccountsViewBinding, viewAlias As String, treeAlias As String) As String
        Return "COALESCE(NULLIF(CONVERT(NVARCHAR(300), " & viewAlias & "." & binding.TreeNameColumn & "), N''), NULLIF(CONVERT(NVARCHAR(300), " & treeAlias & ".TreeName), N''), N'غير محدد')"
    End Function

    ''' <summary>
    ''' Follows the same order as BuildAccountAggregate: the explicit debtor measures come first,
    ''' then a count action, which gets a debtor-specific or a generic caption, then a debtor sum,
    ''' and otherwise the generic balance-sum caption.
    ''' </summary>
    Private Shared Function ResolveAccountAggregateCaption(plan As SilaQueryPlan) As String
        Dim measure = (If(plan?.Measure, "")).Trim().ToLowerInvariant()
        Dim action = (If(plan?.Action, "")).Trim().ToLowerInvariant()

        Select Case measure
            Case "debtor_customers_count"
                Return "عدد العملاء المدينين"
            Case "debtor_customers_total_balance"
                Return "إجمالي ديون العملاء"
        End Select

        If action = "count" Then
            If SilaBusinessRules.IsDebtorIntent(plan) Then
                Return "عدد العملاء المدينين"
            End If
            Return "عدد الحسابات"
        End If

        If SilaBusinessRules.IsDebtorIntent(plan) Then
            Return "إجمالي ديون العملاء"
        End If

        Return "إجمالي أرصدة الحسابات"
    End Function

    ''' <summary>
    ''' The base LEFT JOIN to TblTree is passed through the schema inspector, which may add a
    ''' soft-delete condition on the Del column.
    ''' </summary>
    Private Shared Function BuildAccountsTreeJoinClause(binding As SilaAccountsViewBinding) As String
        Return SilaRuntimeSchemaInspector.AppendOptionalSoftDeleteJoin("  LEFT JOIN TblTree t ON t.TreeID = v." & binding.TreeIdColumn, "TblTree", "t", "Del")
    End Function

    ''' <summary>
    ''' Like the summary columns, but reading from g for identity and b for amounts. customer_name
    ''' is captioned as account_name, and amounts use ISNULL so accounts without movements show 0.
    ''' </summary>
    Private Shared Function BuildAccountGroupColumns(plan As SilaQueryPlan) As List(Of String)
        Dim fields = SilaBusinessRules.GetRequestedAccountFields(plan)
        If fields.Count = 0 Then fields = SilaBusinessRules.GetDefaultAccountReportFields(plan)

        Dim columns As New List(Of String)()
        For Each fieldName In fields
            Dim normalized As String = SilaBusinessRules.NormalizeAccountFieldName(fieldName)
            Select Case normalized
                Case "account_id"
                    columns.Add("  g.AccountId AS [" & SilaBusinessRules.GetCanonicalFieldCaption(normalized).Replace("]", "]]") & "]")
                Case "account_name", "customer_name"
                    columns.Add("  g.AccountName AS [" & SilaBusinessRules.GetCanonicalFieldCaption("account_name").Replace("]", "]]") & "]")
                Case "account_code"
                    columns.Add("  g.AccountCode AS [" & SilaBusinessRules.GetCanonicalFieldCaption(normalized).Replace("]", "]]") & "]")
                Case "account_group", "tree_name_3", "account_tree_level_3"
                    columns.Add("  g.AccountGroup AS [" & SilaBusinessRules.GetCanonicalFieldCaption(normalized).Replace("]", "]]") & "]")
                Case "debit"
                    columns.Add("  CAST(ISNULL(b.DebitTotal, 0) AS DECIMAL(38,3)) AS [" & SilaBusinessRules.GetCanonicalFieldCaption(normalized).Replace("]", "]]") & "]")
                Case "credit"
                    columns.Add("  CAST(ISNULL(b.CreditTotal, 0) AS DECIMAL(38,3)) AS [" & SilaBusinessRules.GetCanonicalFieldCaption(normalized).Replace("]", "]]") & "]")
                Case "account_balance"
                    columns.Add("  CAST(ISNULL(b.AccountBalance, 0) AS DECIMAL(38,3)) AS [" & SilaBusinessRules.GetCanonicalFieldCaption(normalized).Replace("]", "]]") & "]")
            End Select
        Next

        If columns.Count = 0 Then
            columns.Add("  g.AccountName AS [" & SilaBusinessRules.GetCanonicalFieldCaption("account_name").Replace("]", "]]") & "]")
            columns.Add("  CAST(ISNULL(b.AccountBalance, 0) AS DECIMAL(38,3)) AS [" & SilaBusinessRules.GetCanonicalFieldCaption("account_balance").Replace("]", "]]") & "]")
        End If

        Return columns
    End Function

    ''' <summary>
    ''' Only amount, name and code filters apply here. The group value is already the scope, and
    ''' account_id has no case. The amount expressions match the column expressions, so an account
    ''' with no movements compares as 0.
    ''' </summary>
    Private Shared Function BuildAccountGroupOuterFilters(plan As SilaQueryPlan) As List(Of String)
        Dim conditions As New List(Of String)()
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return conditions

        For Each item In plan.Filters
            If item Is Nothing Then Continue For
            Dim fieldName As String = (If(item.Field, "")).Trim().ToLowerInvariant()
            Select Case fieldName
                Case "account_balance"
                    AppendNumericSummaryFilter(conditions, "CAST(ISNULL(b.AccountBalance, 0) AS DECIMAL(38,3))", item)
                Case "debit"
                    AppendNumericSummaryFilter(conditions, "CAST(ISNULL(b.DebitTotal, 0) AS DECIMAL(38,3))", item)
                Case "credit"
                    AppendNumericSummaryFilter(conditions, "CAST(ISNULL(b.CreditTotal, 0) AS DECIMAL(38,3))", item)
                Case "account_name", "customer_name"
                    AppendTextSummaryFilter(conditions, "g.AccountName", item)
                Case "account_code"
                    AppendTextSummaryFilter(conditions, "g.AccountCode", item)
            End Select
        Next

        Return conditions
    End Function

    ''' <summary>
    ''' The first group filter decides the result: if its value is empty, "" is returned at once and
    ''' any later group filters are not checked.
    ''' </summary>
    Private Shared Function ResolveAccountGroupScopeValue(plan As SilaQueryPlan) As String
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return ""
        For Each item In plan.Filters
            If item Is Nothing Then Continue For
            Dim fieldName As String = (If(item.Field, "")).Trim().ToLowerInvariant()
            Select Case fieldName
                Case "account_group", "tree_name_3", "account_tree_level_3"
                    Return (If(item.Value, "")).Trim()
            End Select
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Holds the debit and credit columns chosen for the group balance CTE, with Mode naming which
    ''' basis was picked.
    ''' </summary>
    Private Class AccountBalanceAmountBasis
        Public Property DebitColumn As String
        Public Property CreditColumn As String
        Public Property Mode As String
    End Class

    ''' <summary>
    ''' With a currency filter, the binding's debit and credit columns are used. Without one, the
    ''' view must expose ma and da, which are then used, and the method throws if the runtime column
    ''' list lacks either.
    ''' </summary>
    Private Shared Function ResolveAccountBalanceAmountBasis(plan As SilaQueryPlan, binding As SilaAccountsViewBinding, logContext As SilaAiLogContext) As AccountBalanceAmountBasis
        Dim hasCurrencyFilter As Boolean = HasAccountCurrencyFilter(plan)
        Dim basis As New AccountBalanceAmountBasis()

        If hasCurrencyFilter Then
            basis.DebitColumn = binding.DebitColumn
            basis.CreditColumn = binding.CreditColumn
            basis.Mode = "explicit_currency_currma_currda"
        Else
            Dim runtimeColumns = SilaSchemaCatalog.GetRuntimeColumns("ViewQaidHaraka")
            If runtimeColumns Is Nothing OrElse Not runtimeColumns.Contains("ma") OrElse Not runtimeColumns.Contains("da") Then
                Throw New InvalidOperationException("ViewQaidHaraka must expose ma/da for all-currencies account group balance semantics.")
            End If
            basis.DebitColumn = "ma"
            basis.CreditColumn = "da"
            basis.Mode = "all_currencies_ma_da"
        End If

        Return basis
    End Function

    ''' <summary>
    ''' Returns True as soon as any filter names currency_id or currency_name, whatever its value or
    ''' operator. So a currency filter whose value later fails to parse still switches the amount
    ''' basis without adding a condition.
    ''' </summary>
    Private Shared Function HasAccountCurrencyFilter(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return False
        For Each item In plan.Filters
            If item Is Nothing Then Continue For
            Dim fieldName As String = (If(item.Field, "")).Trim().ToLowerInvariant()
            Select Case fieldName
                Case "currency_id", "currency_name"
                    Return True
            End Select
        Next
        Return False
    End Function

    ''' <summary>
    ''' Currency filters become conditions on the binding's currency id or name column under alias
    ''' v. Items whose condition builds to an empty string are skipped.
    ''' </summary>
    Private Shared Sub AppendAccountCurrencyFilters(conditions As IList(Of String), plan As SilaQueryPlan, binding As SilaAccountsViewBinding, logContext As SilaAiLogContext)
        If conditions Is Nothing OrElse plan Is Nothing OrElse plan.Filters Is Nothing OrElse binding Is Nothing Then Return

        Dim appliedNames As New List(Of String)()
        For Each item In plan.Filters
            If item Is Nothing Then Continue For
            Dim fieldName As String = (If(item.Field, "")).Trim().ToLowerInvariant()
            Select Case fieldName
                Case "currency_id"
                    Dim condition = BuildAccountNumericCondition("v." & binding.CurrencyIdColumn, item)
                    If condition <> "" Then
                        conditions.Add(condition)
                        appliedNames.Add("currency_id:" & item.Value)
                    End If
                Case "currency_name"
                    Dim condition = BuildAccountTextCondition("v." & binding.CurrencyNameColumn, item)
                    If condition <> "" Then
                        conditions.Add(condition)
                        appliedNames.Add("currency_name:" & item.Value)
                    End If
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Only equality is allowed; a missing operator defaults to "=", and any other operator or an
    ''' unparsable value returns "". The value is rewritten in invariant form, so "1,000" parses
    ''' with the invariant group separator and is emitted as 1000.
    ''' </summary>
    Private Shared Function BuildAccountNumericCondition(columnExpression As String, filterItem As VelratoPlanFilter) As String
        If String.IsNullOrWhiteSpace(columnExpression) OrElse filterItem Is Nothing Then Return ""
        Dim operatorText As String = NormalizeComparisonOperator(filterItem.Operator)
        If operatorText = "" Then operatorText = "="
        If operatorText <> "=" Then Return ""

        Dim numericValue As Decimal = 0D
        If Not Decimal.TryParse((If(filterItem.Value, "")).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, numericValue) Then Return ""

        Return columnExpression & " = " & numericValue.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Only equality is allowed, and an empty value returns "" so no condition is added. Quotes are
    ''' doubled inside the N'...' literal.
    ''' </summary>
    Private Shared Function BuildAccountTextCondition(columnExpression As String, filterItem As VelratoPlanFilter) As String
        If String.IsNullOrWhiteSpace(columnExpression) OrElse filterItem Is Nothing Then Return ""
        Dim operatorText As String = NormalizeComparisonOperator(filterItem.Operator)
        If operatorText = "" Then operatorText = "="
        If operatorText <> "=" Then Return ""

        Dim rawValue As String = (If(filterItem.Value, "")).Trim()
        If rawValue = "" Then Return ""

        Return columnExpression & " = N'" & rawValue.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' The root predicate matches direct children of the smallest positive TreeID_Customer in
    ''' TblTreeStatic. When a sub-ledger predicate is available, it is ORed in and the whole is
    ''' wrapped in parentheses so it can be ANDed safely; a blank alias becomes "t".
    ''' </summary>
    Private Shared Function BuildCustomerTreeScopePredicate(treeAlias As String) As String
        Dim alias_ As String = (If(treeAlias, "")).Trim()
        If alias_ = "" Then alias_ = "t"
        Dim rootCustomerPredicate As String = alias_ & ".TreeParentID = (SELECT MIN(CAST(ts.TreeID_Customer AS INT)) FROM TblTreeStatic ts WHERE ISNULL(ts.TreeID_Customer, 0) > 0)"
        Dim subLedgerPredicate As String = BuildSubLedgerCustomerPredicate(alias_)
        If subLedgerPredicate = "" Then Return rootCustomerPredicate

        Return "(" & rootCustomerPredicate & " OR " & subLedgerPredicate & ")"
    End Function

    ''' <summary>
    ''' Returns "" when sub-ledger settings are disabled, the connection string is empty, no control
    ''' has PartyType "Customer" at tree level 8 or below, or any step throws. In each of those
    ''' cases the caller uses the root predicate alone. Otherwise, an EXISTS correlated on the tree
    ''' id ORs each control's scope predicate.
    ''' </summary>
    Private Shared Function BuildSubLedgerCustomerPredicate(aliasName As String) As String
        Try
            If Not SilaSubLedgerSettings.IsEnabled() Then Return ""
            Dim connectionString As String = SilaSchemaCatalog.GetConnectionString()
            If connectionString = "" Then Return ""
            Dim chartMode As Integer = SilaSubLedgerControlService.ChartMode()
            Dim parts As New List(Of String)()
            For Each control In SilaSubLedgerControlService.LoadControls(connectionString)
                If control.PartyType = "Customer" AndAlso control.TreeLevel <= 8 Then
                    parts.Add("(" & SilaSubLedgerControlService.PartyScopePredicate(control, chartMode, "slv", "slt") & ")")
                End If
            Next
            If parts.Count = 0 Then Return ""
            Return "EXISTS (SELECT 1 FROM ViewTree slv JOIN TblTree slt ON slt.TreeID=slv.TreeID WHERE slv.TreeID=" & aliasName & ".TreeID AND (" & String.Join(" OR ", parts) & "))"
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Adds nothing when the operator is not allowed or the value fails to parse. "between" also
    ''' needs a parsable ValueTo. For example, "&gt;=" with "100" adds "s.AccountBalance &gt;= 100",
    ''' and between 10 and 20 adds "BETWEEN 10 AND 20".
    ''' </summary>
    Private Shared Sub AppendNumericSummaryFilter(conditions As IList(Of String), columnExpression As String, filterItem As VelratoPlanFilter)
        If conditions Is Nothing OrElse filterItem Is Nothing OrElse String.IsNullOrWhiteSpace(columnExpression) Then Return
        Dim operatorText As String = NormalizeComparisonOperator(filterItem.Operator)
        If operatorText = "" Then Return

        Dim numericValue As Decimal = 0D
        If Not Decimal.TryParse((If(filterItem.Value, "")).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, numericValue) Then Return

        If operatorText = "between" Then
            Dim secondValue As Decimal = 0D
            If Decimal.TryParse((If(filterItem.ValueTo, "")).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, secondValue) Then
                conditions.Add(columnExpression & " BETWEEN " & numericValue.ToString(CultureInfo.InvariantCulture) & " AND " & secondValue.ToString(CultureInfo.InvariantCulture))
            End If
        Else
            conditions.Add(columnExpression & " " & operatorText & " " & numericValue.ToString(CultureInfo.InvariantCulture))
        End If
    End Sub

    ''' <summary>
    ''' Only = and &lt;&gt; are accepted for text, so range operators and "between" are dropped, as
    ''' are empty values.
    ''' </summary>
    Private Shared Sub AppendTextSummaryFilter(conditions As IList(Of String), columnExpression As String, filterItem As VelratoPlanFilter)
        If conditions Is Nothing OrElse filterItem Is Nothing OrElse String.IsNullOrWhiteSpace(columnExpression) Then Return
        Dim operatorText As String = NormalizeComparisonOperator(filterItem.Operator)
        If operatorText <> "=" AndAlso operatorText <> "<>" Then Return

        Dim rawValue As String = (If(filterItem.Value, "")).Trim()
        If rawValue = "" Then Return

        conditions.Add(columnExpression & " " & operatorText & " N'" & rawValue.Replace("'", "''") & "'")
    End Sub

    ''' <summary>
    ''' Allows only the listed operators, returned trimmed and lowercased; null, blank or unlisted
    ''' operators give "". This result is the only operator text that reaches the SQL.
    ''' </summary>
    Private Shared Function NormalizeComparisonOperator(operatorValue As String) As String
        Select Case (If(operatorValue, "")).Trim().ToLowerInvariant()
            Case ">", ">=", "<", "<=", "=", "<>", "between"
                Return operatorValue.Trim().ToLowerInvariant()
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Joins the conditions with a line break and "  AND ". It returns "" for null or empty lists,
    ''' which the callers test before appending.
    ''' </summary>
    Private Shared Function RenderClause(keyword As String, conditions As IList(Of String)) As String
        If conditions Is Nothing OrElse conditions.Count = 0 Then Return ""
        Return keyword & " " & String.Join(vbCrLf & "  AND ", conditions)
    End Function

    ''' <summary>
    ''' Splits only on CRLF, the separator RenderClause uses, and prefixes each line with the
    ''' indent. A negative count is treated as 0.
    ''' </summary>
    Private Shared Function IndentSqlFragment(value As String, spaces As Integer) As String
        Dim content As String = (If(value, "")).Trim()
        If content = "" Then Return ""

        Dim indentation As New String(" "c, Math.Max(0, spaces))
        Dim lines As String() = content.Split(New String() {vbCrLf}, StringSplitOptions.None)
        Dim builder As New StringBuilder()

        For index = 0 To lines.Length - 1
            If index > 0 Then builder.AppendLine()
            builder.Append(indentation)
            builder.Append(lines(index))
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' The tree id, name, debit and credit columns must all be non-blank, or
    ''' InvalidOperationException is thrown. The currency columns are not checked here.
    ''' </summary>
    Private Shared Function RequireAccountsBinding() As SilaAccountsViewBinding
        Dim binding = SilaSchemaCatalog.GetAccountsViewBinding()
        If binding Is Nothing OrElse String.IsNullOrWhiteSpace(binding.TreeIdColumn) OrElse
           String.IsNullOrWhiteSpace(binding.TreeNameColumn) OrElse String.IsNullOrWhiteSpace(binding.DebitColumn) OrElse
           String.IsNullOrWhiteSpace(binding.CreditColumn) Then
            Throw New InvalidOperationException("Accounts binding for ViewQaidHaraka is incomplete.")
        End If
        Return binding
    End Function
End Class
