' Builds SQL condition fragments, column lists and join lists for the sales-invoice profit and
' inventory-value reports from a SilaQueryPlan. Each plan filter is read as a field name, a value
' and an optional operator, matched after trimming and lowercasing. Each builder returns or fills
' a list of string fragments for the caller to combine. The inventory-value path resolves a price
' basis, decides whether to use the expiry-dated stock source, and then builds separate condition
' lists for the stock alias, the item alias and the outer row alias.
Imports System.Globalization

Partial Public NotInheritable Class SilaSqlSelectBuilder

    ''' <summary>
    ''' Maps each filter to a condition over aliases a, h and c, so the surrounding query must
    ''' define all three. Null entries, blank values and unrecognised field names add nothing.
    ''' </summary>
    Private Shared Sub AppendSalesInvoiceProfitFilters(conditions As List(Of String), plan As SilaQueryPlan)
        If conditions Is Nothing OrElse plan Is Nothing OrElse plan.Filters Is Nothing Then Return
        For Each filterItem In plan.Filters
            If filterItem Is Nothing Then Continue For
            Dim value = (If(filterItem.Value, "")).Trim()
            If value = "" Then Continue For
            Select Case (If(filterItem.Field, "")).Trim().ToLowerInvariant()
                Case "tree_cost_id"
                    ' A non-numeric value adds no condition, and a fractional one is truncated, so
                    ' "12.9" gives "a.TreeCostID = 12".
                    AppendIntegerEquals(conditions, "a.TreeCostID", value)
                Case "tree_cost_name"
                    ' Name filters become a contains match through a TblTreeCost subquery, and the
                    ' value is escaped with EscapeSqlLikeValue before it is embedded.
                    conditions.Add("a.TreeCostID IN (SELECT TreeCostID FROM TblTreeCost WHERE TreeCostName LIKE N'%" & VelratoCanonicalTerms.EscapeSqlLikeValue(value) & "%')")
                Case "item_id"
                    AppendIntegerEquals(conditions, "h.ItemID", value)
                Case "item_name"
                    AppendLikeCondition(conditions, "c.ItemName", filterItem)
                Case "item_category"
                    SilaSqlFilterBuilder.AppendCategoryScopeTextFilter(conditions, "c", filterItem)
                Case "item_group"
                    AppendLikeOrEqualsCondition(conditions, SilaItemMasterQueryHelper.FilterGroupNameExpression("c"), filterItem)
                Case "item_classification"
                    AppendLikeOrEqualsCondition(conditions, SilaItemMasterQueryHelper.FilterClassificationNameExpression("c"), filterItem)
                Case "store_id"
                    AppendIntegerEquals(conditions, "a.StoreID", value)
                ' Both field names filter the same FatoraType column.
                Case "fatora_type", "invoice_payment_type_code"
                    AppendIntegerEquals(conditions, "a.FatoraType", value)
                Case "mandob_id"
                    AppendIntegerEquals(conditions, "a.TreeID_Mandob", value)
                Case "mandob_name"
                    Dim escapedValue = VelratoCanonicalTerms.EscapeSqlLikeValue(value)
                    ' A name filter matches either TreeName or TreeNum, so a partial account
                    ' number also works.
                    conditions.Add("a.TreeID_Mandob IN (SELECT TreeID FROM TblTree WHERE TreeName LIKE N'%" & escapedValue & "%' OR TreeNum LIKE N'%" & escapedValue & "%')")
                Case "shipping_company_name"
                    Dim escapedValue = VelratoCanonicalTerms.EscapeSqlLikeValue(value)
                    ' Shipping companies with Del = 1 are excluded, and a null Del counts as 0, so
                    ' those rows are kept.
                    conditions.Add("a.ShippingComID IN (SELECT ShippingComID FROM TblShippingCompany WHERE ISNULL(Del, 0) <> 1 AND ShippingComName LIKE N'%" & escapedValue & "%')")
                Case "shipping_company_id"
                    AppendIntegerEquals(conditions, "a.ShippingComID", value)
                Case "item_trade_no"
                    AppendLikeOrEqualsCondition(conditions, "c.ItemAlraqmAltejary", filterItem)
                Case "item_car_name"
                    AppendLikeOrEqualsCondition(conditions, "c.ItemCarName", filterItem)
                Case "item_car_model"
                    AppendLikeOrEqualsCondition(conditions, "c.ItemCarModel", filterItem)
                Case "item_glass_type"
                    AppendLikeOrEqualsCondition(conditions, "c.ItemGlassType", filterItem)
                Case "item_glass_color"
                    AppendLikeOrEqualsCondition(conditions, "c.ItemGlassColor", filterItem)
                Case "item_size"
                    AppendLikeOrEqualsCondition(conditions, "c.ItemAlmaqas", filterItem)
                Case "item_store_name"
                    AppendLikeOrEqualsCondition(conditions, "c.ItemStoreName", filterItem)
            End Select
        Next
    End Sub

    ''' <summary>
    ''' An explicit inventory_value_basis filter wins. Otherwise the basis is detected from the
    ''' user's text, and the result is always normalized.
    ''' </summary>
    Private Shared Function ResolveInventoryValueReportBasis(plan As SilaQueryPlan) As String
        Dim basis = SilaSqlFilterBuilder.GetFilterValue(plan, "inventory_value_basis")
        If basis = "" AndAlso plan IsNot Nothing Then
            basis = SilaBusinessRules.DetectInventoryValueBasis(plan.UserText)
        End If
        Return SilaBusinessRules.NormalizeInventoryValueBasis(basis)
    End Function

    ''' <summary>
    ''' The basis is normalized again so callers may pass raw text. price1 to price3 multiply a
    ''' price column by d.CurrSarf, where null counts as 1. For example, ItemSar 10 and CurrSarf 3
    ''' give 30. Any other basis falls back to ItemCost.
    ''' </summary>
    Private Shared Function BuildInventoryValueBasisExpression(basis As String) As String
        Select Case SilaBusinessRules.NormalizeInventoryValueBasis(basis)
            Case "price1"
                Return "(ISNULL(a.ItemSar, 0) * ISNULL(d.CurrSarf, 1))"
            Case "price2"
                Return "(ISNULL(a.ItemSarJ, 0) * ISNULL(d.CurrSarf, 1))"
            Case "price3"
                Return "(ISNULL(a.ItemSarJJ, 0) * ISNULL(d.CurrSarf, 1))"
            Case Else
                Return "ISNULL(a.ItemCost, 0)"
        End Select
    End Function

    ''' <summary>
    ''' Returns True as soon as any expiry-related filter field is present. Otherwise it checks the
    ''' user's text for a fixed set of Arabic words or the English "expiry" and "expiration". A null
    ''' plan gives False.
    ''' </summary>
    Private Shared Function ShouldUseInventoryValueSlahiaSource(plan As SilaQueryPlan) As Boolean
        If plan Is Nothing Then Return False

        If plan.Filters IsNot Nothing Then
            For Each filterItem In plan.Filters
                If filterItem Is Nothing Then Continue For
                Dim field = (If(filterItem.Field, "")).Trim().ToLowerInvariant()
                If field = "slahia_date" OrElse _
                   field = "expiry_date" OrElse _
                   field = "expiration_date" OrElse _
                   field = "item_expiry_date" OrElse _
                   field = "slahia_from" OrElse _
                   field = "slahia_to" Then
                    Return True
                End If
            Next
        End If

        ' The text passes through NormalizeArabic and is then lowercased, so the English words
        ' match in any case.
        Dim userText = VelratoCanonicalTerms.NormalizeArabic(If(plan.UserText, "")).ToLowerInvariant()
        Return VelratoCanonicalTerms.ContainsAny(userText, New String() {VelratoInvoiceItemInputExtractor.ArabicWord(&H62D, &H635, &H629), VelratoInvoiceItemInputExtractor.ArabicWord(&H635, &H644, &H627, &H62D, &H64A, &H629), VelratoInvoiceItemInputExtractor.ArabicWord(&H627, &H644, &H635, &H644, &H627, &H62D, &H64A, &H629), VelratoInvoiceItemInputExtractor.ArabicWord(&H62A, &H627, &H631, &H64A, &H62E, &H20, &H627, &H644, &H635, &H644, &H627, &H62D, &H64A, &H629), VelratoInvoiceItemInputExtractor.ArabicWord(&H62A, &H627, &H631, &H64A, &H62E, &H20, &H627, &H646, &H62A, &H647, &H627, &H621, &H20, &H627, &H644, &H635, &H644, &H627, &H62D, &H64A, &H629), "expiry", "expiration"})
    End Function

    ''' <summary>
    ''' Conditions use alias b. A row must have a positive StoreID that exists in TblStore, even
    ''' when no store filter is given.
    ''' </summary>
    Private Shared Function BuildInventoryValueSourceConditions(plan As SilaQueryPlan, useSlahiaSource As Boolean) As List(Of String)
        Dim conditions As New List(Of String)()
        conditions.Add("b.StoreID > 0")
        conditions.Add("EXISTS(SELECT 1 FROM TblStore validStockStore WHERE validStockStore.StoreID = b.StoreID)")

        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Store IsNot Nothing Then
            If plan.Entities.Store.Id.HasValue AndAlso plan.Entities.Store.Id.Value > 0 Then
                ' The entity store and the store_id filter each add their own equality condition
                ' independently of each other.
                conditions.Add("b.StoreID = " & plan.Entities.Store.Id.Value.ToString(CultureInfo.InvariantCulture))
            End If
        End If

        Dim storeValue = SilaSqlFilterBuilder.GetFilterValue(plan, "store_id")
        Dim storeId As Decimal = 0D
        ' NumberStyles.Any plus truncation turns "3.7" into StoreID 3. Unparseable text adds
        ' nothing.
        If storeValue <> "" AndAlso Decimal.TryParse(storeValue, NumberStyles.Any, CultureInfo.InvariantCulture, storeId) Then
            conditions.Add("b.StoreID = " & Decimal.Truncate(storeId).ToString(CultureInfo.InvariantCulture))
        End If

        ' Date restrictions apply only to the expiry-dated source. An exact slahia_date takes
        ' priority over the plan's date range.
        If useSlahiaSource Then
            Dim slahiaDateValue = SilaSqlFilterBuilder.GetFilterValue(plan, "slahia_date")
            Dim formattedDate = ""
            If TryFormatSqlDate(slahiaDateValue, formattedDate) Then
                ' formattedDate contains only the yyyy-MM-dd digits and dashes produced by
                ' TryFormatSqlDate, so it is quoted directly.
                conditions.Add("b.SlahiaDate = '" & formattedDate & "'")
            ElseIf plan IsNot Nothing AndAlso plan.DateRange IsNot Nothing Then
                Dim fromDate = ""
                Dim toDate = ""
                ' Both ends of the range must parse. If either fails, no date condition is added
                ' and all dates match.
                If TryFormatSqlDate(plan.DateRange.From, fromDate) AndAlso TryFormatSqlDate(plan.DateRange.To, toDate) Then
                    conditions.Add("b.SlahiaDate BETWEEN '" & fromDate & "' AND '" & toDate & "'")
                End If
            End If
        End If

        Return conditions
    End Function

    ''' <summary>
    ''' Conditions use the given item alias. They apply the soft-delete predicate and exclude
    ''' ItemType 1 and 4, where a null ItemType counts as 0, so those items are kept.
    ''' </summary>
    Private Shared Function BuildInventoryValueItemConditions(plan As SilaQueryPlan, itemAlias As String) As List(Of String)
        Dim conditions As New List(Of String)()
        ' itemAlias must not be Nothing, because calling Trim on it would throw.
        Dim prefix = itemAlias.Trim() & "."

        conditions.Add(SilaBusinessRules.SoftDeletePredicate(itemAlias, "Del"))
        conditions.Add("ISNULL(" & prefix & "ItemType, 0) <> 1")
        conditions.Add("ISNULL(" & prefix & "ItemType, 0) <> 4")

        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Item IsNot Nothing Then
            If plan.Entities.Item.Id.HasValue AndAlso plan.Entities.Item.Id.Value > 0 Then
                conditions.Add(prefix & "ItemID = " & plan.Entities.Item.Id.Value.ToString(CultureInfo.InvariantCulture))
            End If
        End If

        If plan IsNot Nothing AndAlso plan.Filters IsNot Nothing Then
            For Each filterItem In plan.Filters
                If filterItem Is Nothing Then Continue For
                Select Case (If(filterItem.Field, "")).Trim().ToLowerInvariant()
                    Case "item_id"
                        ' The raw value is passed here, not a trimmed copy. Decimal.TryParse
                        ' returns False for Nothing, so a null value adds no condition.
                        AppendIntegerEquals(conditions, prefix & "ItemID", filterItem.Value)
                    Case "item_name"
                        AppendLikeOrEqualsCondition(conditions, prefix & "ItemName", filterItem)
                    Case "item_category"
                        SilaSqlFilterBuilder.AppendCategoryScopeTextFilter(conditions, itemAlias, filterItem)
                    Case "item_group"
                        AppendLikeOrEqualsCondition(conditions, SilaItemMasterQueryHelper.FilterGroupNameExpression(itemAlias), filterItem)
                    Case "item_classification"
                        AppendLikeOrEqualsCondition(conditions, SilaItemMasterQueryHelper.FilterClassificationNameExpression(itemAlias), filterItem)
                    ' Both field names filter the item's DefultItemBarcode column.
                    Case "item_barcode", "barcode"
                        AppendLikeOrEqualsCondition(conditions, prefix & "DefultItemBarcode", filterItem)
                End Select
            Next
        End If

        Return conditions
    End Function

    ''' <summary>
    ''' Only balance filters and the reorder flag apply at this level, and they reference
    ''' ItemMelsavel and ItemMelsavelLow through rowAlias.
    ''' </summary>
    Private Shared Function BuildInventoryValueOuterConditions(plan As SilaQueryPlan, rowAlias As String) As List(Of String)
        Dim conditions As New List(Of String)()
        Dim prefix = rowAlias.Trim() & "."

        If plan Is Nothing OrElse plan.Filters Is Nothing Then
            Return conditions
        End If

        For Each filterItem In plan.Filters
            If filterItem Is Nothing Then Continue For
            Select Case (If(filterItem.Field, "")).Trim().ToLowerInvariant()
                Case "item_melsavel", "stock_qty", "stock_balance", "item_balance"
                    ' An empty result from BuildStatementNumericFilterCondition means the filter
                    ' could not be used, and it is skipped.
                    Dim numericCondition = BuildStatementNumericFilterCondition(prefix & "ItemMelsavel", filterItem)
                    If numericCondition <> "" Then conditions.Add(numericCondition)
                Case "reorder_needed"
                    ' Only the value "true", in any case, enables the check. For example, balance
                    ' 5 with threshold 10 is kept, while a threshold of 0 excludes the row.
                    If String.Equals((If(filterItem.Value, "")).Trim(), "true", StringComparison.OrdinalIgnoreCase) Then
                        conditions.Add(prefix & "ItemMelsavel <= " & prefix & "ItemMelsavelLow")
                        conditions.Add(prefix & "ItemMelsavelLow <> 0")
                    End If
            End Select
        Next

        Return conditions
    End Function

    ''' <summary>
    ''' Tries invariant-culture parsing first and then the current culture. It returns only the date
    ''' part, formatted yyyy-MM-dd, and leaves formattedDate as "" on failure.
    ''' </summary>
    Private Shared Function TryFormatSqlDate(rawValue As String, ByRef formattedDate As String) As Boolean
        formattedDate = ""
        Dim value = (If(rawValue, "")).Trim()
        If value = "" Then Return False

        Dim parsedDate As Date = Date.MinValue
        If Date.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDate) OrElse Date.TryParse(value, parsedDate) Then
            formattedDate = parsedDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' NumberStyles.Any accepts thousands separators, so "1,234.9" gives "= 1234". Unparseable
    ''' text, including empty or null, adds nothing.
    ''' </summary>
    Private Shared Sub AppendIntegerEquals(conditions As List(Of String), sqlExpression As String, value As String)
        Dim number As Decimal = 0D
        If Decimal.TryParse(value, NumberStyles.Any, CultureInfo.InvariantCulture, number) Then
            conditions.Add(sqlExpression & " = " & Decimal.Truncate(number).ToString(CultureInfo.InvariantCulture))
        End If
    End Sub

    Private Shared Sub AppendLikeCondition(conditions As List(Of String), sqlExpression As String, filterItem As VelratoPlanFilter)
        Dim value = (If(filterItem.Value, "")).Trim()
        If value = "" Then Return
        ' The filter's operator is ignored, so this is always a contains match.
        conditions.Add(sqlExpression & " LIKE N'%" & VelratoCanonicalTerms.EscapeSqlLikeValue(value) & "%'")
    End Sub

    ''' <summary>
    ''' The operators "contains" and "like" produce a LIKE match. Any other operator, including a
    ''' missing one, produces exact equality.
    ''' </summary>
    Private Shared Sub AppendLikeOrEqualsCondition(conditions As List(Of String), sqlExpression As String, filterItem As VelratoPlanFilter)
        Dim value = (If(filterItem.Value, "")).Trim()
        If value = "" Then Return

        Dim operatorValue = (If(filterItem.[Operator], "")).Trim().ToLowerInvariant()
        If operatorValue = "contains" OrElse operatorValue = "like" Then
            conditions.Add(sqlExpression & " LIKE N'%" & VelratoCanonicalTerms.EscapeSqlLikeValue(value) & "%'")
        Else
            ' Only single quotes are doubled. LIKE wildcards need no escaping here because the
            ' comparison is "=".
            conditions.Add(sqlExpression & " = N'" & value.Replace("'", "''") & "'")
        End If
    End Sub

    Private Shared Function ResolveSalesInvoiceProfitColumns(plan As SilaQueryPlan) As List(Of String)
        ' A null or empty RequestedFields list selects this default column layout.
        Dim requested = If(plan IsNot Nothing AndAlso plan.RequestedFields IsNot Nothing AndAlso plan.RequestedFields.Count <> 0, plan.RequestedFields, New List(Of String) From {
            "invoice_no", "document_date", "account_name", "item_name", "unit_name", "quantity", "sale_price", "sale_total",
            "quantity_cost", "mandob_value", "line_profit", "store_name", "cost_center_name", "save_user_name", "mandob_name",
            "item_category", "item_group", "item_classification"})

        Dim normalized As New List(Of String)()
        ' Keys are normalized and then deduplicated without regard to case, keeping
        ' first-occurrence order. Blank keys are dropped, and unknown keys pass through
        ' lowercased.
        For Each column In requested
            Dim key = NormalizeSalesInvoiceProfitColumnKey(column)
            If key <> "" AndAlso Not ContainsIgnoreCase(normalized, key) Then
                normalized.Add(key)
            End If
        Next
        Return normalized
    End Function

    ''' <summary>
    ''' A lookup join is added only for a column that needs it. Join aliases t, st, tc, u and mandob
    ''' must match the aliases used by the column expressions.
    ''' </summary>
    Private Shared Function ResolveSalesInvoiceProfitJoins(columns As List(Of String)) As List(Of String)
        Dim joins As New List(Of String)()

        If ContainsIgnoreCase(columns, "account_name") Then
            AddJoin(joins, "LEFT JOIN TblTree t ON t.TreeID = a.TreeID")
        End If
        If ContainsIgnoreCase(columns, "store_name") Then
            AddJoin(joins, "LEFT JOIN TblStore st ON st.StoreID = a.StoreID")
        End If
        If ContainsIgnoreCase(columns, "cost_center_name") Then
            AddJoin(joins, "LEFT JOIN TblTreeCost tc ON tc.TreeCostID = a.TreeCostID")
        End If
        If ContainsIgnoreCase(columns, "save_user_name") Then
            AddJoin(joins, "LEFT JOIN TblUser u ON u.UserNo = a.SaveUser")
        End If
        If ContainsIgnoreCase(columns, "mandob_name") Then
            AddJoin(joins, "LEFT JOIN TblTree mandob ON mandob.TreeID = a.TreeID_Mandob")
        End If

        Return joins
    End Function

End Class
