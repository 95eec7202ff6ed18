' Builds T-SQL report text for sales lines, the item master, inventory value, item movement
' (line-level or grouped per item) and inventory analytics. Each public builder collects WHERE
' conditions from the filter builder, permission service and financial read policy, writes the
' select prefix, columns and joins, renders the WHERE clause and appends an ORDER BY. The item
' master and analytics builders then pass their finished text through ApplyCurrentStock, which
' replaces each i.ItemMelsavel reference with a store-scoped subquery, so that call must come
' after the whole statement is assembled.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaSqlSelectBuilder
    ''' <summary>
    ''' All members are Shared, and the private constructor keeps the class from being instantiated
    ''' outside itself.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Every column expression comes from SilaSchemaCatalog for the alias "v". The same date and
    ''' invoice-id text is reused in the ORDER BY, so sorting follows exactly what is shown: newest
    ''' date first, then highest invoice id.
    ''' </summary>
    Public Shared Function BuildSalesLines(plan As SilaQueryPlan) As String
        Dim where = SilaSqlFilterBuilder.BuildViewFatoraWhere(plan, "v")
        Dim documentDateSql = SilaSchemaCatalog.GetViewFatoraDocumentDateExpression("v")
        Dim fatoraIdSql = SilaSchemaCatalog.GetViewFatoraExpression("v", "fatora_id")
        Dim treeNameSql = SilaSchemaCatalog.GetViewFatoraExpression("v", "tree_name")
        Dim itemNameSql = SilaSchemaCatalog.GetViewFatoraExpression("v", "item_name")
        Dim quantitySql = SilaSchemaCatalog.GetViewFatoraExpression("v", "quantity")
        Dim priceSql = SilaSchemaCatalog.GetViewFatoraExpression("v", "price")
        Dim lineTotalSql = SilaSchemaCatalog.GetViewFatoraExpression("v", "line_total")

        Dim sql As New StringBuilder()
        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 50))
        sql.AppendLine("  " & fatoraIdSql & " AS [رقم الفاتورة],")
        ' Only the displayed date is cast to date. The ORDER BY uses the uncast expression, so any
        ' time part still orders rows within a day.
        sql.AppendLine("  CAST(" & documentDateSql & " AS date) AS [التاريخ],")
        sql.AppendLine("  " & treeNameSql & " AS [العميل],")
        sql.AppendLine("  " & itemNameSql & " AS [الصنف],")
        sql.AppendLine("  " & quantitySql & " AS [الكمية],")
        sql.AppendLine("  " & priceSql & " AS [السعر],")
        sql.AppendLine("  " & lineTotalSql & " AS [الإجمالي]")
        sql.AppendLine("FROM ViewFatora v")
        sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(where))
        sql.Append("ORDER BY " & documentDateSql & " DESC, " & fatoraIdSql & " DESC")
        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' Cost columns need both a plan that asks for cost and a user permitted to view cost and
    ''' profit. The plan must not be Nothing, because Measure and QueryShape are read from it
    ''' directly.
    ''' </summary>
    Public Shared Function BuildItemMaster(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim where = SilaSqlFilterBuilder.BuildItemMasterWhere(plan, "i")
        Dim withCost = SilaBusinessRules.WantsCost(plan) AndAlso SilaPermissionService.CanViewCostAndProfit(logContext)
        Dim measure = If(plan.Measure, "").Trim().ToLowerInvariant()
        Dim queryMode = SilaBusinessRules.DetermineItemQueryMode(plan)
        Dim requestedFields = SilaBusinessRules.GetRequestedItemFields(plan)
        ' A generic list report needs a QueryShape of "list_report" (any case) and at least one
        ' requested item field. A list_report shape with no requested fields is not treated as
        ' one.
        Dim isGenericListReport = String.Equals(If(plan.QueryShape, ""), "list_report", StringComparison.OrdinalIgnoreCase) AndAlso requestedFields.Count > 0

        Dim selectColumns = BuildItemMasterColumns(plan, requestedFields, isGenericListReport, withCost, measure, queryMode, logContext)
        ExtractSelectedColumnCaptions(selectColumns)
        Dim sql As New StringBuilder()
        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 10))
        ' Joining with a comma and line break puts a comma after every column except the last.
        sql.AppendLine(String.Join("," & vbCrLf, selectColumns.ToArray()))
        sql.AppendLine("FROM TblItem i")
        sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(where))
        ' Balance sorts first only in item_list mode when the measure is item_balance or an
        ' item_melsavel, item_balance or reorder_needed filter is present. For example, item_list
        ' mode with a reorder_needed filter gives "i.ItemMelsavel DESC, i.ItemName ASC". Every
        ' other case sorts by name alone.
        Dim defaultOrder = If(queryMode = "item_list" AndAlso (measure = "item_balance" OrElse HasFilter(plan, "item_melsavel") OrElse HasFilter(plan, "item_balance") OrElse HasFilter(plan, "reorder_needed")), "i.ItemMelsavel DESC, i.ItemName ASC", "i.ItemName ASC")
        ' Sort keys are matched case-insensitively. item_melsavel and item_balance share one
        ' expression, as do item_id and itemid, so either spelling sorts the same way.
        Dim orderByClause = SilaSqlOrderBuilder.BuildOrderClause(plan, defaultOrder, New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"item_melsavel", GetCanonicalItemExpression("item_balance", "i", "i.ItemMelsavel")},
            {"item_balance", GetCanonicalItemExpression("item_balance", "i", "i.ItemMelsavel")},
            {"item_name", GetCanonicalItemExpression("item_name", "i", "i.ItemName")},
            {"item_id", GetCanonicalItemExpression("item_id", "i", "i.ItemID")},
            {"itemid", GetCanonicalItemExpression("item_id", "i", "i.ItemID")},
            {"item_price", SilaBusinessRules.GetDefaultItemPriceSqlExpression("i")},
            {"item_group", SilaItemMasterQueryHelper.FilterGroupNameExpression("i")},
            {"item_category", SilaItemMasterQueryHelper.CategoryNameExpression("i")},
            {"item_classification", SilaItemMasterQueryHelper.FilterClassificationNameExpression("i")},
            {"item_cost", GetCanonicalItemExpression("item_cost", "i", "i.ItemCost")},
            {"item_reorder_level", GetCanonicalItemExpression("item_reorder_level", "i", "i.ItemMelsavelLow")}
        })
        sql.Append(orderByClause)

        Dim itemSql = sql.ToString().TrimEnd()
        ' ApplyCurrentStock runs on the complete text, so i.ItemMelsavel in the select list, the
        ' WHERE conditions and the ORDER BY is rewritten everywhere.
        Return ApplyCurrentStock(itemSql, plan, logContext)
    End Function

    ''' <summary>
    ''' StockSource sums quantities per item and store, and also per day when the slahia table is
    ''' the source. InventoryRows adds item, store, unit and currency details and computes value as
    ''' balance times basis price. The outer select numbers the rows and applies the outer filters.
    ''' </summary>
    Public Shared Function BuildInventoryValueReport(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim basisExpr = BuildInventoryValueBasisExpression(ResolveInventoryValueReportBasis(plan))
        Dim useSlahiaSource = ShouldUseInventoryValueSlahiaSource(plan)
        Dim sourceConditions = BuildInventoryValueSourceConditions(plan, useSlahiaSource)
        ' The stock scope is built for b.StoreID and the store chosen by SelectedInventoryStore.
        ' It is appended to "1=1", so an empty scope still yields a valid condition.
        sourceConditions.Add("1=1" & SilaAiFinancialReadPolicy.CurrentStockScope(logContext, "b.StoreID", SelectedInventoryStore(plan)))
        Dim itemConditions = BuildInventoryValueItemConditions(plan, "a")
        Dim outerConditions = BuildInventoryValueOuterConditions(plan, "r")
        Dim quantitySourceColumn = If(useSlahiaSource, "SlahiaMelsavel", "StoreMelsavel")
        Dim quantitySourceTable = If(useSlahiaSource, "TblSlahiaDate", "TblStoreItem")
        ' The stock table has no date, so a NULL date column keeps both sources to the same column
        ' list for InventoryRows and the outer select.
        Dim dateSelect = If(useSlahiaSource, "    CAST(b.SlahiaDate AS date) AS SlahiaDate,", "    CAST(NULL AS date) AS SlahiaDate,")
        ' With the slahia source, grouping by item, store and day gives one balance row per day.
        ' Otherwise there is one row per item and store.
        Dim sourceGroupBy = If(useSlahiaSource, "  GROUP BY b.ItemID, b.StoreID, CAST(b.SlahiaDate AS date)", "  GROUP BY b.ItemID, b.StoreID")

        Dim sql As New StringBuilder()
        sql.AppendLine("WITH StockSource AS (")
        sql.AppendLine("  SELECT")
        sql.AppendLine("    b.ItemID,")
        sql.AppendLine("    b.StoreID,")
        sql.AppendLine(dateSelect)
        ' Each NULL quantity counts as 0 in the sum, so a group whose quantities are all NULL has
        ' a balance of 0.
        sql.AppendLine("    CAST(ISNULL(SUM(ISNULL(b." & quantitySourceColumn & ", 0)), 0) AS DECIMAL(38,3)) AS StockBalance")
        sql.AppendLine("  FROM " & quantitySourceTable & " b")
        If sourceConditions.Count > 0 Then
            ' The rendered WHERE is indented by two spaces on every line so it sits inside the CTE
            ' text. With no conditions, no WHERE is emitted.
            sql.AppendLine("  " & SilaSqlFilterBuilder.RenderWhereClause(sourceConditions).Replace(vbCrLf, vbCrLf & "  "))
        End If
        sql.AppendLine(sourceGroupBy)
        sql.AppendLine("), InventoryRows AS (")
        sql.AppendLine("  SELECT")
        sql.AppendLine("    a.ItemID,")
        ' A blank or NULL item code falls back to the item id as text; for example, item 57 with
        ' an empty code shows "57".
        sql.AppendLine("    COALESCE(NULLIF(CONVERT(NVARCHAR(100), a.ItemCode), N''), CONVERT(NVARCHAR(100), a.ItemID)) AS ItemCode,")
        sql.AppendLine("    ISNULL(a.DefultItemBarcode, N'') AS ItemBarcode,")
        sql.AppendLine("    ISNULL(a.ItemName, N'') AS ItemName,")
        sql.AppendLine("    " & SilaItemMasterQueryHelper.CategoryNameExpression("a") & " AS ItemCategory,")
        sql.AppendLine("    ss.StoreID,")
        sql.AppendLine("    ISNULL(st.StoreName, N'') AS StoreName,")
        sql.AppendLine("    ISNULL(u.UnitName, N'') AS UnitName,")
        sql.AppendLine("    ISNULL(d.CurrName, N'') AS CurrencyName,")
        sql.AppendLine("    ss.SlahiaDate,")
        sql.AppendLine("    CAST(ISNULL(ss.StockBalance, 0) AS DECIMAL(38,3)) AS ItemMelsavel,")
        sql.AppendLine("    CAST(ISNULL(a.ItemMelsavelLow, 0) AS DECIMAL(38,3)) AS ItemMelsavelLow,")
        sql.AppendLine("    CAST(" & basisExpr & " AS DECIMAL(38,3)) AS BasisPrice,")
        ' Value is balance times basis price, computed per row before summing. For example, a
        ' balance of 12.5 at a basis of 4.2 gives 52.500.
        sql.AppendLine("    CAST(ISNULL(ss.StockBalance, 0) * " & basisExpr & " AS DECIMAL(38,3)) AS ItemQema")
        sql.AppendLine("  FROM StockSource ss")
        ' This inner join drops stock rows whose item is not in TblItem. The unit join matches
        ' only units flagged as default, so an item without one gets an empty unit name.
        sql.AppendLine("  JOIN TblItem a ON a.ItemID = ss.ItemID")
        sql.AppendLine("  LEFT JOIN TblStore st ON st.StoreID = ss.StoreID")
        sql.AppendLine("  LEFT JOIN TblUnity u ON u.ItemID = a.ItemID AND ISNULL(u.UnitDefult, 0) = 1")
        sql.AppendLine("  LEFT JOIN TblCurrency d ON d.CurrID = a.ItemCurrID")
        If itemConditions.Count > 0 Then
            sql.AppendLine("  " & SilaSqlFilterBuilder.RenderWhereClause(itemConditions).Replace(vbCrLf, vbCrLf & "  "))
        End If
        sql.AppendLine(")")

        ' The row number uses the same ordering as the final ORDER BY, so the numbering follows
        ' the displayed order.
        Dim resultColumns As New List(Of String) From {
            "  ROW_NUMBER() OVER (ORDER BY r.ItemID ASC, r.StoreID ASC, r.SlahiaDate ASC) AS [" & U("") & "]",
            "  r.ItemID AS [" & U("0631 0642 0645 0020 0627 0644 0635 0646 0641") & "]",
            "  r.ItemCode AS [" & U("") & "]",
            "  r.ItemBarcode AS [" & U("") & "]",
            "  r.ItemName AS [" & U("0627 0633 0645 0020 0627 0644 0635 0646 0641") & "]",
            "  r.ItemCategory AS [" & U("0627 0644 0641 0626 0629") & "]",
            "  r.StoreName AS [" & U("") & "]",
            "  r.UnitName AS [" & U("") & "]",
            "  r.CurrencyName AS [" & U("0627 0644 0639 0645 0644 0629") & "]"
        }
        ' The date column is shown only for the slahia source, because the other source always
        ' leaves it NULL.
        If useSlahiaSource Then
            resultColumns.Add("  r.SlahiaDate AS [" & U("") & "]")
        End If
        resultColumns.Add("  r.ItemMelsavel AS [" & U("") & "]")
        resultColumns.Add("  r.BasisPrice AS [" & U("0633 0639 0631 0020 0627 0644 0623 0633 0627 0633") & "]")
        resultColumns.Add("  r.ItemQema AS [" & U("") & "]")

        sql.AppendLine("SELECT")
        sql.AppendLine(String.Join("," & vbCrLf, resultColumns.ToArray()))
        sql.AppendLine("FROM InventoryRows r")
        If outerConditions.Count > 0 Then
            sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(outerConditions))
        End If
        sql.Append("ORDER BY r.ItemID ASC, r.StoreID ASC, r.SlahiaDate ASC")

        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' A filter "inventory_movement_mode" equal to "grouped" (any case) switches to one row per
    ''' item. Otherwise one row per movement line is returned. The cost permission here is checked
    ''' without a log context.
    ''' </summary>
    Public Shared Function BuildItemMovement(plan As SilaQueryPlan) As String
        If String.Equals(SilaSqlFilterBuilder.GetFilterValue(plan, "inventory_movement_mode"), "grouped", StringComparison.OrdinalIgnoreCase) Then
            Return BuildGroupedItemMovement(plan)
        End If

        Dim conditions = SilaSqlFilterBuilder.BuildItemMovementWhere(plan, "f", "h", "i", "s")
        SilaBusinessRules.IsGenericInventoryMovementRequest(plan)
        Dim includeCost = SilaPermissionService.CanViewCostAndProfit(Nothing) AndAlso SilaBusinessRules.WantsCost(plan)

        Return BuildItemMovementData(plan, conditions, includeCost)
    End Function

    ''' <summary>
    ''' Returns one row per movement line with fixed column aliases. The cost columns are always
    ''' present, so callers see the same column set whether or not cost is allowed.
    ''' </summary>
    Friend Shared Function BuildItemMovementData(plan As SilaQueryPlan, conditions As List(Of String), includeCost As Boolean) As String
        Dim sql As New StringBuilder()
        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 50))
        sql.AppendLine("  CAST(f.DocumentDate AS date) AS MovementDate,")
        ' This adds the save time, as seconds since midnight, to the document date. For example, a
        ' SaveTime of 14:05:33 adds 50733 seconds. A NULL SaveTime counts as midnight.
        sql.AppendLine("  DATEADD(SECOND, DATEDIFF(SECOND, 0, ISNULL(f.SaveTime, CAST('00:00:00' AS time))), CAST(f.DocumentDate AS datetime)) AS SortDocumentDate,")
        sql.AppendLine("  f.FatoraID AS DocumentId,")
        ' A blank or NULL document number falls back to the internal invoice id as text.
        sql.AppendLine("  COALESCE(NULLIF(CONVERT(NVARCHAR(100), f.DocumentNo), N''), CONVERT(NVARCHAR(100), f.FatoraID)) AS DocumentReference,")
        sql.AppendLine("  s.DocumentType AS CanonicalDocumentType,")
        sql.AppendLine("  s.SheetName AS DocumentTypeName,")
        sql.AppendLine("  ISNULL(t.TreeName, N'') AS AccountName,")
        sql.AppendLine("  ISNULL(st.StoreName, N'') AS StoreName,")
        sql.AppendLine("  i.ItemID AS ItemNumber,")
        sql.AppendLine("  ISNULL(NULLIF(h.ItemName, N''), i.ItemName) AS ItemName,")
        sql.AppendLine("  CAST(ISNULL(h.Kmia, 0) AS DECIMAL(28,6)) AS QuantityBase,")
        sql.AppendLine("  CAST(ISNULL(h.KmiaShra, 0) AS DECIMAL(28,6)) AS IncomingQtyRaw,")
        sql.AppendLine("  CAST(ISNULL(h.KmiaPay, 0) AS DECIMAL(28,6)) AS OutgoingQtyRaw,")
        ' A zero or NULL unit factor is replaced by 1, which avoids division by zero. For example,
        ' Sar 120 with UnitKmia 12 gives a unit price of 10.
        sql.AppendLine("  CAST(ISNULL(h.Sar, 0) / ISNULL(NULLIF(h.UnitKmia, 0), 1) AS DECIMAL(28,6)) AS UnitPrice,")
        ' The line sum is converted with the line's exchange factor and rounded to four places. A
        ' NULL in either factor makes the value NULL.
        sql.AppendLine("  CAST(ROUND(h.Sum*h.CurrSarf,4) AS DECIMAL(28,6)) AS LineValue,")
        If includeCost Then
            sql.AppendLine("  CAST(ISNULL(h.ItemCost, 0) AS DECIMAL(28,6)) AS CostPrice,")
            ' Rows flagged with __VelratoEffective = 1 take __VelratoEffectiveValue as they stand.
            ' All other rows use ItemCost times quantity, with a NULL quantity counting as 0.
            sql.AppendLine("  CAST(CASE WHEN h.__VelratoEffective=1 THEN h.__VelratoEffectiveValue ELSE h.ItemCost*ISNULL(h.Kmia,0) END AS DECIMAL(28,6)) AS CostValue,")
        Else
            ' When cost is not allowed, both cost columns are typed NULLs rather than being left
            ' out.
            sql.AppendLine("  CAST(NULL AS DECIMAL(28,6)) AS CostPrice,")
            sql.AppendLine("  CAST(NULL AS DECIMAL(28,6)) AS CostValue,")
        End If
        ' Takes the first non-blank note, checking three line-level notes before three
        ' document-level notes. It yields an empty string when all are blank.
        sql.AppendLine("  COALESCE(NULLIF(h.Note, N''), NULLIF(h.RecNote, N''), NULLIF(h.ItemBayan, N''), NULLIF(f.FatoraDetailsNote, N''), NULLIF(f.Note, N''), NULLIF(f.RecNote, N''), N'') AS LineIndexte,")
        sql.AppendLine("  ISNULL(h.IsEntajRow, 0) AS IsProductionRow,")
        sql.AppendLine("  h.IDNumber AS LineId")
        sql.AppendLine("FROM TblFatoraHaraka h")
        sql.AppendLine(SilaSqlJoinBuilder.BuildFatoraHarakaJoin("f", "h"))
        sql.AppendLine(SilaSqlJoinBuilder.BuildItemJoin("h", "i"))
        sql.AppendLine(SilaSqlJoinBuilder.BuildSheetJoin("f", "s"))
        sql.AppendLine("LEFT JOIN TblStore st ON st.StoreID = h.StoreID")
        sql.AppendLine("LEFT JOIN TblTree t ON t.TreeID = f.TreeID")
        sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        ' Within a document, production rows (IsEntajRow = 1) sort after the other lines, then by
        ' line id.
        sql.Append("ORDER BY f.DocumentDate ASC, f.FatoraID ASC, ISNULL(h.IsEntajRow, 0) ASC, h.IDNumber ASC")

        Return sql.ToString().TrimEnd()
    End Function

    Private Shared Function BuildGroupedItemMovement(plan As SilaQueryPlan) As String
        Dim conditions = SilaSqlFilterBuilder.BuildItemMovementWhere(plan, "f", "h", "i", "s")
        Dim includeCost = SilaPermissionService.CanViewCostAndProfit(Nothing) AndAlso SilaBusinessRules.WantsCost(plan)
        Return BuildGroupedItemMovementData(plan, conditions, includeCost)
    End Function

    ''' <summary>
    ''' Returns one row per item id and displayed name, with incoming and outgoing sums. A line's
    ''' value counts as incoming only if KmiaShra &gt; 0 and as outgoing only if KmiaPay &gt; 0. A
    ''' line with both positive adds its value to both sides.
    ''' </summary>
    Friend Shared Function BuildGroupedItemMovementData(plan As SilaQueryPlan, conditions As List(Of String), includeCost As Boolean) As String
        Dim qtyIncomingSql = "CAST(ISNULL(h.KmiaShra, 0) AS DECIMAL(28,6))"
        Dim qtyOutgoingSql = "CAST(ISNULL(h.KmiaPay, 0) AS DECIMAL(28,6))"
        Dim valueIncomingSql = "CASE WHEN ISNULL(h.KmiaShra,0)>0 THEN ROUND(h.Sum*h.CurrSarf,4) ELSE 0 END"
        Dim valueOutgoingSql = "CASE WHEN ISNULL(h.KmiaPay,0)>0 THEN ROUND(h.Sum*h.CurrSarf,4) ELSE 0 END"

        Dim sql As New StringBuilder()
        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 200))
        sql.AppendLine("  i.ItemID AS [رقم الصنف],")
        sql.AppendLine("  ISNULL(NULLIF(h.ItemName, N''), i.ItemName) AS [اسم الصنف],")
        sql.AppendLine("  CAST(SUM(" & qtyIncomingSql & ") AS DECIMAL(28,6)) AS [كمية الوارد],")
        sql.AppendLine("  CAST(SUM(" & valueIncomingSql & ") AS DECIMAL(28,6)) AS [قيمة الوارد],")
        sql.AppendLine("  CAST(SUM(" & qtyOutgoingSql & ") AS DECIMAL(28,6)) AS [كمية الصادر],")
        sql.AppendLine("  CAST(SUM(" & valueOutgoingSql & ") AS DECIMAL(28,6)) AS [قيمة الصادر]")
        If includeCost Then
            ' The leading comma is needed because the last fixed column has no trailing comma.
            ' Effective rows split by sign: a positive effective value adds to incoming cost, and
            ' a negative one, such as -30, adds 30 to outgoing cost.
            sql.AppendLine(" ,CAST(SUM(CASE WHEN h.__VelratoEffective=1 THEN CASE WHEN h.__VelratoEffectiveValue>0 THEN h.__VelratoEffectiveValue ELSE 0 END ELSE h.ItemCost*ISNULL(h.KmiaShra,0) END) AS DECIMAL(28,6)) AS [تكلفة الوارد]")
            sql.AppendLine(" ,CAST(SUM(CASE WHEN h.__VelratoEffective=1 THEN CASE WHEN h.__VelratoEffectiveValue<0 THEN -h.__VelratoEffectiveValue ELSE 0 END ELSE h.ItemCost*ISNULL(h.KmiaPay,0) END) AS DECIMAL(28,6)) AS [تكلفة الصادر]")
        End If
        sql.AppendLine("FROM TblFatoraHaraka h")
        sql.AppendLine(SilaSqlJoinBuilder.BuildFatoraHarakaJoin("f", "h"))
        sql.AppendLine(SilaSqlJoinBuilder.BuildItemJoin("h", "i"))
        sql.AppendLine(SilaSqlJoinBuilder.BuildSheetJoin("f", "s"))
        sql.AppendLine("LEFT JOIN TblStore st ON st.StoreID = h.StoreID")
        sql.AppendLine("LEFT JOIN TblTree t ON t.TreeID = f.TreeID")
        sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(conditions))
        ' The name expression is repeated from the select list. An item whose lines carry
        ' different names therefore appears once per distinct name.
        sql.AppendLine("GROUP BY i.ItemID, ISNULL(NULLIF(h.ItemName, N''), i.ItemName)")
        ' The ORDER BY refers to the select-list alias, which SQL Server allows in ORDER BY.
        sql.Append("ORDER BY [اسم الصنف] ASC")

        Return sql.ToString().TrimEnd()
    End Function

    ''' <summary>
    ''' The SalesAgg CTE totals sales (type 1) and returns (type 3) per item, with returns negated.
    ''' The outer query starts from TblItem with a LEFT JOIN, so items without sales still appear
    ''' with zero totals. Profit is included only for the item_profitability measure and a user
    ''' permitted to view cost and profit.
    ''' </summary>
    Public Shared Function BuildInventoryAnalytics(plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As String
        Dim measure = If(plan Is Nothing, "", If(plan.Measure, "")).Trim().ToLowerInvariant()
        Dim includeProfit = String.Equals(measure, "item_profitability", StringComparison.OrdinalIgnoreCase) AndAlso SilaPermissionService.CanViewCostAndProfit(logContext)
        ' A return subtracts its quantity. For example, a sale of 10 and a return of 3 for one
        ' item give a SoldQty of 7.
        Dim signedQtySql = "CASE WHEN s.DocumentType=3 THEN -ISNULL(h.Kmia,0) ELSE ISNULL(h.Kmia,0) END"
        Dim salesConditions As New List(Of String) From {
            SilaBusinessRules.SoftDeletePredicate("f", "Del"),
            SilaBusinessRules.SoftDeletePredicate("s", "Del"),
            SilaBusinessRules.WaitingPredicate("f", "DocumentWait"),
            "ISNULL(s.StopFatoraHaraka, 0) <> 1",
            "ISNULL(h.HideRow, 0) = 0",
            "s.DocumentType IN (1,3)"
        }
        ' The document scope covers both sales and return types, and the "1=1" prefix keeps the
        ' condition valid when the scope is empty.
        salesConditions.Add("1=1" & SilaAiFinancialReadPolicy.CurrentDocumentScope(logContext, "f", New Integer() {1, 3}, "h"))
        ' Unlike the sales-profit filter, this one adds a date range only when both From and To
        ' are given.
        AppendInventoryAnalyticsDateRange(salesConditions, "f.DocumentDate", plan?.DateRange)
        Dim sheetPermissionCondition = SilaPermissionService.BuildCurrentSheetPermissionCondition("f.DocumentType", logContext, "inventory_analytics")
        If Not String.IsNullOrWhiteSpace(sheetPermissionCondition) Then
            salesConditions.Add(sheetPermissionCondition)
        End If
        Dim invoiceOwnerCondition = SilaPermissionService.BuildCurrentInvoiceOwnerCondition("f.SaveUser", "f.FatoraType", logContext)
        If Not String.IsNullOrWhiteSpace(invoiceOwnerCondition) Then
            salesConditions.Add(invoiceOwnerCondition)
        End If

        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Store IsNot Nothing AndAlso plan.Entities.Store.Id.HasValue AndAlso plan.Entities.Store.Id.Value > 0 Then
            salesConditions.Add("h.StoreID = " & plan.Entities.Store.Id.Value.ToString(CultureInfo.InvariantCulture))
        End If

        Dim treeCostValue = SilaSqlFilterBuilder.GetFilterValue(plan, "tree_cost_id")
        Dim treeCostId As Decimal = 0D
        ' The value is parsed as a decimal with the invariant culture and then truncated, so
        ' "12.9" filters on 12. An empty or unparsable value adds no filter.
        If treeCostValue <> "" AndAlso Decimal.TryParse(treeCostValue, NumberStyles.Any, CultureInfo.InvariantCulture, treeCostId) Then
            salesConditions.Add("h.TreeCostID = " & Decimal.Truncate(treeCostId).ToString(CultureInfo.InvariantCulture))
        End If

        Dim itemConditions = SilaSqlFilterBuilder.BuildItemMasterWhere(plan, "i")
        ' These filters reference both sa. and i. columns, so they go into the outer item
        ' conditions rather than into SalesAgg.
        ApplyInventoryAnalyticsMeasureFilters(itemConditions, plan, measure)
        ' The profit line ends with a comma because LastSaleDate always follows it. Without
        ' profit, a typed NULL keeps the CTE's column list the same.
        Dim profitColumnSql = If(includeProfit, "SUM(profitLine.MarginBase) AS ProfitValue,", "CAST(NULL AS DECIMAL(38,4)) AS ProfitValue,")
        Dim sql As New StringBuilder()
        sql.AppendLine("WITH SalesAgg AS (")
        sql.AppendLine("    SELECT")
        sql.AppendLine("        h.ItemID,")
        sql.AppendLine("        SUM(CAST((" & signedQtySql & ") AS DECIMAL(38,3))) AS SoldQty,")
        sql.AppendLine("        SUM(CASE WHEN s.DocumentType=3 THEN -1 ELSE 1 END*ISNULL(h.[Sum],0)*ISNULL(f.CurrSarf,1)) AS SalesValue,")
        sql.AppendLine("        " & profitColumnSql)
        sql.AppendLine("        MAX(f.DocumentDate) AS LastSaleDate")
        sql.AppendLine("    FROM TblFatoraHaraka h")
        sql.AppendLine(SilaSqlJoinBuilder.BuildFatoraHarakaJoin("f", "h"))
        sql.AppendLine(SilaSqlJoinBuilder.BuildSheetJoin("f", "s"))
        ' The allocation apply is joined only when profit is selected, because only the profit
        ' column reads its profitLine alias.
        If includeProfit Then
            sql.AppendLine(VelratoInvoiceProfitCalculationService.BuildLineAllocationApply("f", "h", "profitLine"))
        End If
        sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(salesConditions))
        sql.AppendLine("    GROUP BY h.ItemID")
        sql.AppendLine(")")

        sql.AppendLine(SilaReportOutputPolicy.BuildSelectPrefix(plan, 50))
        sql.AppendLine("  i.ItemID AS [رقم الصنف],")
        sql.AppendLine("  i.ItemName AS [اسم الصنف],")
        sql.AppendLine("  " & SilaItemMasterQueryHelper.CategoryNameExpression("i") & " AS [الفئة],")
        sql.AppendLine("  CAST(ISNULL(i.ItemMelsavel, 0) AS DECIMAL(38,3)) AS [الرصيد الحالي],")
        sql.AppendLine("  CAST(ISNULL(sa.SoldQty, 0) AS DECIMAL(38,3)) AS [كمية المبيعات في الفترة],")
        sql.AppendLine("  CAST(ISNULL(sa.SalesValue, 0) AS DECIMAL(38,3)) AS [قيمة المبيعات في الفترة],")
        If includeProfit Then
            sql.AppendLine("  sa.ProfitValue AS [الربح التقديري],")
        End If
        ' Items with no matching sales get a NULL last sale date.
        sql.AppendLine("  CAST(sa.LastSaleDate AS date) AS [آخر تاريخ بيع]")
        sql.AppendLine("FROM TblItem i")
        sql.AppendLine("LEFT JOIN SalesAgg sa ON sa.ItemID = i.ItemID")
        sql.AppendLine(SilaSqlFilterBuilder.RenderWhereClause(itemConditions))
        sql.Append("ORDER BY " & BuildInventoryAnalyticsOrderBy(plan, measure))
        ' The rewrite also reaches the i.ItemMelsavel conditions that
        ' ApplyInventoryAnalyticsMeasureFilters adds, so the stock filters use the scoped balance.
        Return ApplyCurrentStock(sql.ToString().TrimEnd(), plan, logContext)
    End Function

    ''' <summary>
    ''' A store entity id takes priority whenever it has a value, even zero or a negative one.
    ''' Otherwise the store_id filter is parsed as an integer: "7" gives 7, while "7.5" or blank
    ''' fails and gives 0.
    ''' </summary>
    Friend Shared Function SelectedInventoryStore(plan As SilaQueryPlan) As Long
        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso
           plan.Entities.Store IsNot Nothing AndAlso plan.Entities.Store.Id.HasValue Then
            Return plan.Entities.Store.Id.Value
        End If
        Dim storeId As Long
        If Long.TryParse(SilaSqlFilterBuilder.GetFilterValue(plan, "store_id"), NumberStyles.Integer,
                         CultureInfo.InvariantCulture, storeId) Then
            Return storeId
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Text with no i.ItemMelsavel reference is returned unchanged. Otherwise each whole-word
    ''' match, in any case, becomes a correlated subquery summing TblStoreItem balances for the
    ''' item, restricted by the stock scope. The word boundaries leave i.ItemMelsavelLow and longer
    ''' aliases such as ai.ItemMelsavel untouched.
    ''' </summary>
    Private Shared Function ApplyCurrentStock(sql As String, plan As SilaQueryPlan, log As SilaAiLogContext) As String
        If Not Regex.IsMatch(sql, "\bi\.ItemMelsavel\b", RegexOptions.IgnoreCase) Then Return sql
        Dim scope = SilaAiFinancialReadPolicy.CurrentStockScope(log, "si.StoreID", SelectedInventoryStore(plan))
        ' The scope text is appended directly after the item match, so a non-empty scope must
        ' begin with its own connective.
        Dim inline = "(SELECT CAST(ISNULL(SUM(ISNULL(si.StoreMelsavel,0)),0) AS decimal(38,3)) FROM dbo.TblStoreItem si " &
                     "WHERE si.ItemID=i.ItemID" & scope & ")"
        Return Regex.Replace(sql, "\bi\.ItemMelsavel\b", inline, RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' The range needs both ends to be non-blank. Single quotes are doubled inside the literals,
    ''' and casting to date includes both end days in full.
    ''' </summary>
    Private Shared Sub AppendInventoryAnalyticsDateRange(conditions As List(Of String), dateExpression As String, range As VelratoPlanDateRange)
        If conditions Is Nothing OrElse range Is Nothing OrElse
           String.IsNullOrWhiteSpace(range.From) OrElse String.IsNullOrWhiteSpace(range.To) Then
            Return
        End If
        conditions.Add("CAST(" & dateExpression & " AS date) BETWEEN CAST(N'" & range.From.Trim().Replace("'", "''") & "' AS date) AND CAST(N'" & range.To.Trim().Replace("'", "''") & "' AS date)")
    End Sub

    ''' <summary>
    ''' Measure rules are as follows. most_sold_items needs sales above zero, unsold_items needs
    ''' none, and slow_moving_items or stagnant_items need stock with no sales.
    ''' overstock_slow_moving needs stock and at most 2 sold unless a sold_qty filter exists.
    ''' low_stock_items means stock at or below the reorder level, and out_of_stock_items means zero
    ''' stock, both unless a balance filter exists. Unknown measures add nothing.
    ''' </summary>
    Private Shared Sub ApplyInventoryAnalyticsMeasureFilters(conditions As List(Of String), plan As SilaQueryPlan, measure As String)
        If conditions Is Nothing Then Return
        Select Case If(measure, "").Trim().ToLowerInvariant()
            Case "most_sold_items"
                conditions.Add("ISNULL(sa.SoldQty, 0) > 0")
            Case "unsold_items"
                conditions.Add("ISNULL(sa.SoldQty, 0) = 0")
            Case "slow_moving_items", "stagnant_items"
                conditions.Add("ISNULL(i.ItemMelsavel, 0) > 0")
                conditions.Add("ISNULL(sa.SoldQty, 0) = 0")
            Case "overstock_slow_moving"
                conditions.Add("ISNULL(i.ItemMelsavel, 0) > 0")
                If Not HasInventoryAnalyticsFilter(plan, "sold_qty") Then
                    conditions.Add("ISNULL(sa.SoldQty, 0) <= 2")
                End If
            Case "low_stock_items"
                If Not HasInventoryAnalyticsBalanceFilter(plan) Then
                    conditions.Add("ISNULL(i.ItemMelsavel, 0) <= ISNULL(i.ItemMelsavelLow, 0)")
                End If
            Case "out_of_stock_items"
                If Not HasInventoryAnalyticsBalanceFilter(plan) Then
                    conditions.Add("ISNULL(i.ItemMelsavel, 0) = 0")
                End If
        End Select
        ' Every sold_qty filter, in any case, adds its own numeric condition on the aggregated
        ' quantity. Nothing items are skipped, and an empty condition adds no filter.
        If plan IsNot Nothing AndAlso plan.Filters IsNot Nothing Then
            For Each flt In plan.Filters
                If flt Is Nothing Then Continue For
                If String.Equals(If(flt.Field, ""), "sold_qty", StringComparison.OrdinalIgnoreCase) Then
                    Dim condition = BuildInventoryAnalyticsNumericCondition("ISNULL(sa.SoldQty, 0)", flt)
                    If condition <> "" Then
                        conditions.Add(condition)
                    End If
                End If
            Next
        End If
    End Sub
End Class
