' Turns a SilaQueryPlan into lists of SQL WHERE predicates for several report sources: a fatora
' view, the item master, fatora headers, inventory movement, accounts, receipts and invoice
' movement. Each public Build*Where method first adds soft-delete and document-state predicates.
' It then adds date range, document type, permission, entity-id and named-filter conditions, and
' returns a List(Of String) that RenderWhereClause joins with AND. Filter values are read through
' GetFilterValue; numbers are parsed with the invariant culture and written back as literals,
' while text goes through quote doubling or EscapeSqlLikeValue. The class keeps no state, so
' callers only need to pass aliases that match their own FROM clause.
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Every member is Shared, and the private constructor below means no instance is ever created.
''' </summary>
Public NotInheritable Class SilaSqlFilterBuilder
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds predicates for the fatora view under aliasName. plan must not be Nothing, because
    ''' plan.DateRange and plan.Entities are read directly. A customer id wins over an account id:
    ''' both target the same tree_id expression, so only one equality is added. The item id is added
    ''' independently of that choice.
    ''' </summary>
    Public Shared Function BuildViewFatoraWhere(plan As SilaQueryPlan, aliasName As String) As List(Of String)
        Dim conditions As New List(Of String)
        ' Column expressions are looked up by logical field name, so nothing below hard-codes the
        ' view's column names.
        Dim documentDateExpression = SilaSchemaCatalog.GetViewFatoraDocumentDateExpression(aliasName)
        Dim treeIdExpression = SilaSchemaCatalog.GetViewFatoraExpression(aliasName, "tree_id")
        Dim itemIdExpression = SilaSchemaCatalog.GetViewFatoraExpression(aliasName, "item_id")
        Dim documentTypeExpression = SilaSchemaCatalog.GetViewFatoraExpression(aliasName, "document_type")
        ' The soft-delete predicate is added unconditionally, so the returned list is never empty.
        conditions.Add(SilaBusinessRules.SoftDeletePredicate(aliasName, "Del"))
        AppendDateRange(conditions, documentDateExpression, plan.DateRange)
        Dim documentTypeValue = GetFilterValue(plan, "document_type")
        Dim documentTypeDecimal As Decimal = 0D
        ' document_type is parsed as a decimal and truncated: "12.9" yields "= 12", and "1,200"
        ' yields "= 1200" because NumberStyles.Any allows the invariant thousands separator. A
        ' value that does not parse adds nothing.
        If documentTypeValue <> "" AndAlso Decimal.TryParse(documentTypeValue, NumberStyles.Any, CultureInfo.InvariantCulture, documentTypeDecimal) Then conditions.Add(documentTypeExpression & " = " & Decimal.Truncate(documentTypeDecimal).ToString(CultureInfo.InvariantCulture))
        ' The sheet permission fragment is keyed to the document type expression;
        ' AppendPermissionCondition drops it when the service returns blank text.
        AppendPermissionCondition(conditions, SilaPermissionService.BuildCurrentSheetPermissionCondition(documentTypeExpression, Nothing, "view_fatora"))
        If plan.Entities IsNot Nothing Then
            ' An id without a value, or with a value of zero or less, counts as absent, so an
            ' unresolved customer falls through to the account check.
            If plan.Entities.Customer IsNot Nothing AndAlso plan.Entities.Customer.Id.HasValue AndAlso plan.Entities.Customer.Id.Value > 0 Then
                conditions.Add(treeIdExpression & " = " & plan.Entities.Customer.Id.Value.ToString(CultureInfo.InvariantCulture))
            ElseIf plan.Entities.Account IsNot Nothing AndAlso plan.Entities.Account.Id.HasValue AndAlso plan.Entities.Account.Id.Value > 0 Then
                conditions.Add(treeIdExpression & " = " & plan.Entities.Account.Id.Value.ToString(CultureInfo.InvariantCulture))
            End If
            ' A plan with both a customer and an item therefore gets two separate equality
            ' predicates.
            If plan.Entities.Item IsNot Nothing AndAlso plan.Entities.Item.Id.HasValue AndAlso plan.Entities.Item.Id.Value > 0 Then conditions.Add(itemIdExpression & " = " & plan.Entities.Item.Id.Value.ToString(CultureInfo.InvariantCulture))
        End If
        Return conditions
    End Function

    ''' <summary>
    ''' Builds predicates for the item master table. aliasName must not be Nothing, because it is
    ''' trimmed for the column prefix. Each recognised filter field is routed to the numeric, text
    ''' or category helper. Unknown fields are ignored, and several synonyms map to one expression;
    ''' for example, stock_qty and item_balance both use the balance expression.
    ''' </summary>
    Public Shared Function BuildItemMasterWhere(plan As SilaQueryPlan, aliasName As String) As List(Of String)
        Dim conditions As New List(Of String)
        Dim prefix As String = aliasName.Trim() & "."
        conditions.Add(SilaBusinessRules.SoftDeletePredicate(aliasName, "Del"))
        ' The single-item equality is added only when SilaBusinessRules says the plan targets one
        ' item; otherwise an item entity in the plan does not narrow the master list.
        If SilaBusinessRules.RequiresSingleItem(plan) AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Item IsNot Nothing Then
            If plan.Entities.Item.Id.HasValue AndAlso plan.Entities.Item.Id.Value > 0 Then conditions.Add(prefix & "ItemID = " & plan.Entities.Item.Id.Value.ToString(CultureInfo.InvariantCulture))
        End If
        If plan IsNot Nothing AndAlso plan.Filters IsNot Nothing Then
            For Each filterItem In plan.Filters
                If filterItem Is Nothing Then Continue For
                ' Field names are compared after trimming and lower-casing, so " Item_Name " and
                ' "item_name" pick the same branch. A Nothing field becomes an empty string and
                ' matches no case.
                Select Case (If(filterItem.Field, "")).Trim().ToLowerInvariant()
                    Case "item_melsavel", "stock_qty", "stock_balance", "item_balance" : AppendNumericFilter(conditions, GetItemFieldExpression("item_balance", aliasName, "ItemMelsavel"), filterItem)
                    Case "item_name" : AppendTextFilter(conditions, GetItemFieldExpression("item_name", aliasName, "ItemName"), filterItem)
                    ' Price is compared against the expression returned by SilaBusinessRules, not
                    ' against a plain column.
                    Case "item_price" : AppendNumericFilter(conditions, SilaBusinessRules.GetDefaultItemPriceSqlExpression(aliasName), filterItem)
                    Case "item_cost" : AppendNumericFilter(conditions, GetItemFieldExpression("item_cost", aliasName, "ItemCost"), filterItem)
                    Case "item_id" : AppendNumericFilter(conditions, GetItemFieldExpression("item_id", aliasName, "ItemID"), filterItem)
                    ' Barcode filters always use the DefultItemBarcode column directly and bypass
                    ' the catalog lookup in GetItemFieldExpression.
                    Case "item_barcode", "barcode" : AppendTextFilter(conditions, prefix & "DefultItemBarcode", filterItem)
                    Case "item_reorder_level" : AppendNumericFilter(conditions, GetItemFieldExpression("item_reorder_level", aliasName, "ItemMelsavelLow"), filterItem)
                    ' Category filters use the EXISTS built by AppendCategoryScopeTextFilter, so
                    ' they match items whose category has a matching ancestor row in the closure
                    ' view.
                    Case "item_category" : AppendCategoryScopeTextFilter(conditions, aliasName, filterItem)
                    Case "item_group" : AppendTextFilter(conditions, SilaItemMasterQueryHelper.FilterGroupNameExpression(aliasName), filterItem)
                    Case "item_classification" : AppendTextFilter(conditions, SilaItemMasterQueryHelper.FilterClassificationNameExpression(aliasName), filterItem)
                    ' reorder_needed reacts only to the literal "true" in any case; "1" or any
                    ' other value adds nothing. When active, it uses <=, so an item sitting
                    ' exactly at its reorder level is included.
                    Case "reorder_needed" : If String.Equals((If(filterItem.Value, "")).Trim(), "true", StringComparison.OrdinalIgnoreCase) Then conditions.Add(GetItemFieldExpression("item_balance", aliasName, "ItemMelsavel") & " <= " & GetItemFieldExpression("item_reorder_level", aliasName, "ItemMelsavelLow"))
                End Select
            Next
        End If
        Return conditions
    End Function

    ''' <summary>
    ''' Builds predicates for fatora header rows, optionally joined to line rows under lineAlias.
    ''' plan must not be Nothing, because plan.DateRange and plan.Entities are read directly.
    ''' headerAlias is trimmed for the prefix; lineAlias is trimmed only where it is used.
    ''' </summary>
    Public Shared Function BuildFatoraHeaderWhere(plan As SilaQueryPlan, headerAlias As String, Optional lineAlias As String = "") As List(Of String)
        Dim conditions As New List(Of String)
        Dim headerPrefix = headerAlias.Trim() & "."
        conditions.Add(SilaBusinessRules.SoftDeletePredicate(headerAlias, "Del"))
        ' The default of 1 in ISNULL means a NULL DocumentWait is treated as waiting and excluded
        ' along with rows explicitly set to 1.
        conditions.Add("ISNULL(" & headerPrefix & "DocumentWait,1)<>1")
        ' Header DocumentType must be the SheetID of a non-deleted TblSheet row whose own
        ' DocumentType is 1.
        conditions.Add(headerPrefix & "DocumentType IN(SELECT salesBook.SheetID FROM TblSheet salesBook WHERE salesBook.DocumentType=1 AND ISNULL(salesBook.Del,0)<>1)")
        ' The policy text is appended directly after 1=1, so an empty result still leaves a valid
        ' always-true entry in the list.
        conditions.Add("1=1" & SilaAiFinancialReadPolicy.CurrentDocumentScope(Nothing, headerAlias, {1}, lineAlias))
        AppendDateRange(conditions, headerPrefix & "DocumentDate", plan.DateRange)

        Dim documentTypeValue = GetFilterValue(plan, "document_type")
        Dim documentTypeDecimal As Decimal = 0D
        If documentTypeValue <> "" AndAlso Decimal.TryParse(documentTypeValue, NumberStyles.Any, CultureInfo.InvariantCulture, documentTypeDecimal) Then conditions.Add(headerPrefix & "DocumentType = " & Decimal.Truncate(documentTypeDecimal).ToString(CultureInfo.InvariantCulture))
        ' The two permission fragments are independent: one is keyed to the document type, the
        ' other to the saving user and FatoraType. Either may come back blank and is then skipped.
        AppendPermissionCondition(conditions, SilaPermissionService.BuildCurrentSheetPermissionCondition(headerPrefix & "DocumentType", Nothing, "fatora_header"))
        AppendPermissionCondition(conditions, SilaPermissionService.BuildCurrentInvoiceOwnerCondition(headerPrefix & "SaveUser", headerPrefix & "FatoraType", Nothing))

        ' tree_cost_id is parsed and truncated to an integer literal in the same way as
        ' document_type.
        Dim treeCostIdValue = GetFilterValue(plan, "tree_cost_id")
        Dim treeCostIdDecimal As Decimal = 0D
        If treeCostIdValue <> "" AndAlso Decimal.TryParse(treeCostIdValue, NumberStyles.Any, CultureInfo.InvariantCulture, treeCostIdDecimal) Then
            conditions.Add(headerPrefix & "TreeCostID = " & Decimal.Truncate(treeCostIdDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        If plan.Entities IsNot Nothing Then
            If plan.Entities.Customer IsNot Nothing AndAlso plan.Entities.Customer.Id.HasValue AndAlso plan.Entities.Customer.Id.Value > 0 Then
                conditions.Add(headerPrefix & "TreeID = " & plan.Entities.Customer.Id.Value.ToString(CultureInfo.InvariantCulture))
            ElseIf plan.Entities.Account IsNot Nothing AndAlso plan.Entities.Account.Id.HasValue AndAlso plan.Entities.Account.Id.Value > 0 Then
                conditions.Add(headerPrefix & "TreeID = " & plan.Entities.Account.Id.Value.ToString(CultureInfo.InvariantCulture))
            End If
            ' The item equality needs a line alias. With the default empty lineAlias, the item
            ' entity is ignored in this builder.
            If lineAlias <> "" AndAlso plan.Entities.Item IsNot Nothing AndAlso plan.Entities.Item.Id.HasValue AndAlso plan.Entities.Item.Id.Value > 0 Then conditions.Add(lineAlias.Trim() & ".ItemID = " & plan.Entities.Item.Id.Value.ToString(CultureInfo.InvariantCulture))
        End If
        Return conditions
    End Function

    ''' <summary>
    ''' Builds predicates for inventory movement across header, line, item and sheet aliases, which
    ''' are used as given without trimming. plan must not be Nothing, because DateRange and Entities
    ''' are read directly. The result covers item and sheet soft-delete, the sheet stop flag, header
    ''' state, date, document types, the current-document scope, entities and per-field filters.
    ''' </summary>
    Public Shared Function BuildItemMovementWhere(plan As SilaQueryPlan, headerAlias As String, lineAlias As String, itemAlias As String, sheetAlias As String) As List(Of String)
        Dim conditions As New List(Of String)
        conditions.Add(SilaBusinessRules.SoftDeletePredicate(itemAlias, "Del"))
        conditions.Add(SilaBusinessRules.SoftDeletePredicate(sheetAlias, "Del"))
        ' A NULL StopFatoraHaraka counts as 0, so only sheets explicitly set to 1 are removed.
        conditions.Add("ISNULL(" & sheetAlias & ".StopFatoraHaraka, 0) <> 1")
        ' Header Del, DocumentWait and FatoraType conditions come from the deleted, document_wait
        ' and reserved filters; ApplyInventoryMovementStateFilters decides which one wins.
        ApplyInventoryMovementStateFilters(conditions, plan, headerAlias)

        Dim dateColumn As String = headerAlias & ".DocumentDate"
        ' invoice_date_scope equal to "sadad" in any case moves the date range onto
        ' DocumentDateSadad; any other value keeps DocumentDate.
        If String.Equals(GetFilterValue(plan, "invoice_date_scope"), "sadad", StringComparison.OrdinalIgnoreCase) Then dateColumn = headerAlias & ".DocumentDateSadad"
        AppendDateRange(conditions, dateColumn, plan.DateRange)

        Dim documentTypeValue = GetFilterValue(plan, "document_type")
        ' A present document_type replaces the exclusion list. A present but unparseable value
        ' such as "abc" therefore adds neither the equality nor the NOT IN list.
        If documentTypeValue <> "" Then
            Dim documentTypeDecimal As Decimal = 0D
            If Decimal.TryParse(documentTypeValue, NumberStyles.Any, CultureInfo.InvariantCulture, documentTypeDecimal) Then conditions.Add(sheetAlias & ".DocumentType = " & Decimal.Truncate(documentTypeDecimal).ToString(CultureInfo.InvariantCulture))
        Else
            ' With no document_type filter, the sheet document types listed by
            ' VelratoInventoryMovementSemantics are excluded instead.
            conditions.Add(sheetAlias & ".DocumentType NOT IN (" & VelratoInventoryMovementSemantics.GetExcludedDocumentTypesSqlList() & ")")
        End If

        Dim sheetIdValue = GetFilterValue(plan, "sheet_id")
        Dim sheetIdDecimal As Decimal = 0D
        ' sheet_id constrains the header's DocumentType, not the sheet alias, so it can combine
        ' with a document_type equality on the sheet; both must then hold.
        If sheetIdValue <> "" AndAlso Decimal.TryParse(sheetIdValue, NumberStyles.Any, CultureInfo.InvariantCulture, sheetIdDecimal) Then conditions.Add(headerAlias & ".DocumentType = " & Decimal.Truncate(sheetIdDecimal).ToString(CultureInfo.InvariantCulture))

        ' This uses the same 1=1 pattern as the header builder, here with a longer fixed list of
        ' document types passed to the scope policy.
        conditions.Add("1=1" & SilaAiFinancialReadPolicy.CurrentDocumentScope(Nothing, headerAlias, {1, 2, 3, 4, 5, 6, 7, 10, 13, 14, 15, 16, 17, 18, 24}, lineAlias))

        If plan.Entities IsNot Nothing Then
            ' Item and store ids go to the line alias. The customer or account goes to the header
            ' through AppendInventoryMovementAccountCondition, which can fall back to a name
            ' lookup.
            If plan.Entities.Item IsNot Nothing AndAlso plan.Entities.Item.Id.HasValue AndAlso plan.Entities.Item.Id.Value > 0 Then conditions.Add(lineAlias & ".ItemID = " & plan.Entities.Item.Id.Value.ToString(CultureInfo.InvariantCulture))
            If plan.Entities.Store IsNot Nothing AndAlso plan.Entities.Store.Id.HasValue AndAlso plan.Entities.Store.Id.Value > 0 Then conditions.Add(lineAlias & ".StoreID = " & plan.Entities.Store.Id.Value.ToString(CultureInfo.InvariantCulture))
            AppendInventoryMovementAccountCondition(conditions, plan, headerAlias)
        End If

        ' A Nothing plan or Filters list becomes an empty sequence, so the loop does nothing;
        ' unknown field names fall through the Select without effect.
        For Each filterItem In If(plan Is Nothing OrElse plan.Filters Is Nothing, Enumerable.Empty(Of VelratoPlanFilter)(), plan.Filters)
            If filterItem Is Nothing Then Continue For
            Select Case (If(filterItem.Field, "")).Trim().ToLowerInvariant()
                Case "item_category" : AppendCategoryScopeTextFilter(conditions, itemAlias, filterItem)
                Case "item_group" : AppendTextFilter(conditions, SilaItemMasterQueryHelper.FilterGroupNameExpression(itemAlias), filterItem)
                Case "item_classification" : AppendTextFilter(conditions, SilaItemMasterQueryHelper.FilterClassificationNameExpression(itemAlias), filterItem)
                ' slahia_date compares the line's SlahiaDate by calendar day; a value that does
                ' not parse adds nothing.
                Case "slahia_date" : AppendDateEquality(conditions, lineAlias & ".SlahiaDate", filterItem.Value)
                ' Name filters resolve through a LIKE substring subquery. For example, "Main"
                ' matches every TblTree row whose TreeName contains that text, and the header may
                ' carry any of those ids.
                Case "mandob_name" : AppendNameLookupCondition(conditions, headerAlias & ".TreeID_Mandob", "TblTree", "TreeID", "TreeName", filterItem.Value)
                Case "mandob_id" : AppendNumericFilter(conditions, headerAlias & ".TreeID_Mandob", filterItem)
                Case "shipping_company_name" : AppendNameLookupCondition(conditions, headerAlias & ".ShippingComID", "TblShippingCompany", "ShippingComID", "ShippingComName", filterItem.Value)
                ' work_order_id and fatora_type are parsed and truncated inline, so "7.8" gives "=
                ' 7"; values that do not parse add nothing.
                Case "work_order_id"
                    Dim workOrderDecimal As Decimal = 0D
                    If Decimal.TryParse((If(filterItem.Value, "")).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, workOrderDecimal) Then conditions.Add(headerAlias & ".GarmetraAmalID = " & Decimal.Truncate(workOrderDecimal).ToString(CultureInfo.InvariantCulture))
                Case "tree_cost_name" : AppendNameLookupCondition(conditions, lineAlias & ".TreeCostID", "TblTreeCost", "TreeCostID", "TreeCostName", filterItem.Value)
                Case "fatora_type"
                    Dim invoiceTypeDecimal As Decimal = 0D
                    If Decimal.TryParse((If(filterItem.Value, "")).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, invoiceTypeDecimal) Then conditions.Add(headerAlias & ".FatoraType = " & Decimal.Truncate(invoiceTypeDecimal).ToString(CultureInfo.InvariantCulture))
            End Select
        Next

        ' tree_cost_id applies to the line's TreeCostID, while tree_cost_name in the loop above
        ' goes through a name lookup on the same column. Both can be active at once.
        Dim treeCostIdValue = GetFilterValue(plan, "tree_cost_id")
        Dim treeCostIdDecimal As Decimal = 0D
        If treeCostIdValue <> "" AndAlso Decimal.TryParse(treeCostIdValue, NumberStyles.Any, CultureInfo.InvariantCulture, treeCostIdDecimal) Then conditions.Add(lineAlias & ".TreeCostID = " & Decimal.Truncate(treeCostIdDecimal).ToString(CultureInfo.InvariantCulture))

        Return conditions
    End Function

    ''' <summary>
    ''' Builds predicates for an opening balance before the report period. It uses the same item,
    ''' sheet, state, document type, scope, entity and field filters as BuildItemMovementWhere.
    ''' Instead of a From–To range, it keeps only headers dated strictly before DateRange.From. It
    ''' always uses DocumentDate, whatever invoice_date_scope says, and it checks plan before every
    ''' direct read, so a Nothing plan is tolerated.
    ''' </summary>
    Public Shared Function BuildItemMovementOpeningBalanceWhere(plan As SilaQueryPlan, headerAlias As String, lineAlias As String, itemAlias As String, sheetAlias As String) As List(Of String)
        Dim conditions As New List(Of String)
        conditions.Add(SilaBusinessRules.SoftDeletePredicate(itemAlias, "Del"))
        conditions.Add(SilaBusinessRules.SoftDeletePredicate(sheetAlias, "Del"))
        conditions.Add("ISNULL(" & sheetAlias & ".StopFatoraHaraka, 0) <> 1")
        ApplyInventoryMovementStateFilters(conditions, plan, headerAlias)

        Dim documentTypeValue = GetFilterValue(plan, "document_type")
        If documentTypeValue <> "" Then
            Dim documentTypeDecimal As Decimal = 0D
            If Decimal.TryParse(documentTypeValue, NumberStyles.Any, CultureInfo.InvariantCulture, documentTypeDecimal) Then conditions.Add(sheetAlias & ".DocumentType = " & Decimal.Truncate(documentTypeDecimal).ToString(CultureInfo.InvariantCulture))
        Else
            conditions.Add(sheetAlias & ".DocumentType NOT IN (" & VelratoInventoryMovementSemantics.GetExcludedDocumentTypesSqlList() & ")")
        End If

        Dim sheetIdValue = GetFilterValue(plan, "sheet_id")
        Dim sheetIdDecimal As Decimal = 0D
        If sheetIdValue <> "" AndAlso Decimal.TryParse(sheetIdValue, NumberStyles.Any, CultureInfo.InvariantCulture, sheetIdDecimal) Then conditions.Add(headerAlias & ".DocumentType = " & Decimal.Truncate(sheetIdDecimal).ToString(CultureInfo.InvariantCulture))

        conditions.Add("1=1" & SilaAiFinancialReadPolicy.CurrentDocumentScope(Nothing, headerAlias, {1, 2, 3, 4, 5, 6, 7, 10, 13, 14, 15, 16, 17, 18, 24}, lineAlias))

        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing Then
            If plan.Entities.Item IsNot Nothing AndAlso plan.Entities.Item.Id.HasValue AndAlso plan.Entities.Item.Id.Value > 0 Then conditions.Add(lineAlias & ".ItemID = " & plan.Entities.Item.Id.Value.ToString(CultureInfo.InvariantCulture))
            If plan.Entities.Store IsNot Nothing AndAlso plan.Entities.Store.Id.HasValue AndAlso plan.Entities.Store.Id.Value > 0 Then conditions.Add(lineAlias & ".StoreID = " & plan.Entities.Store.Id.Value.ToString(CultureInfo.InvariantCulture))
            AppendInventoryMovementAccountCondition(conditions, plan, headerAlias)
        End If

        ' Here tree_cost_id is added before the field loop. The order only changes the rendered
        ' text, because all entries are joined with AND.
        Dim treeCostIdValue = GetFilterValue(plan, "tree_cost_id")
        Dim treeCostIdDecimal As Decimal = 0D
        If treeCostIdValue <> "" AndAlso Decimal.TryParse(treeCostIdValue, NumberStyles.Any, CultureInfo.InvariantCulture, treeCostIdDecimal) Then conditions.Add(lineAlias & ".TreeCostID = " & Decimal.Truncate(treeCostIdDecimal).ToString(CultureInfo.InvariantCulture))

        For Each filterItem In If(plan Is Nothing OrElse plan.Filters Is Nothing, Enumerable.Empty(Of VelratoPlanFilter)(), plan.Filters)
            If filterItem Is Nothing Then Continue For
            Select Case (If(filterItem.Field, "")).Trim().ToLowerInvariant()
                Case "item_category" : AppendCategoryScopeTextFilter(conditions, itemAlias, filterItem)
                Case "item_group" : AppendTextFilter(conditions, SilaItemMasterQueryHelper.FilterGroupNameExpression(itemAlias), filterItem)
                Case "item_classification" : AppendTextFilter(conditions, SilaItemMasterQueryHelper.FilterClassificationNameExpression(itemAlias), filterItem)
                Case "slahia_date" : AppendDateEquality(conditions, lineAlias & ".SlahiaDate", filterItem.Value)
                Case "mandob_name" : AppendNameLookupCondition(conditions, headerAlias & ".TreeID_Mandob", "TblTree", "TreeID", "TreeName", filterItem.Value)
                Case "mandob_id" : AppendNumericFilter(conditions, headerAlias & ".TreeID_Mandob", filterItem)
                Case "shipping_company_name" : AppendNameLookupCondition(conditions, headerAlias & ".ShippingComID", "TblShippingCompany", "ShippingComID", "ShippingComName", filterItem.Value)
                Case "work_order_id"
                    Dim workOrderDecimal As Decimal = 0D
                    If Decimal.TryParse((If(filterItem.Value, "")).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, workOrderDecimal) Then conditions.Add(headerAlias & ".GarmetraAmalID = " & Decimal.Truncate(workOrderDecimal).ToString(CultureInfo.InvariantCulture))
                Case "tree_cost_name" : AppendNameLookupCondition(conditions, lineAlias & ".TreeCostID", "TblTreeCost", "TreeCostID", "TreeCostName", filterItem.Value)
                Case "fatora_type"
                    Dim invoiceTypeDecimal As Decimal = 0D
                    If Decimal.TryParse((If(filterItem.Value, "")).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, invoiceTypeDecimal) Then conditions.Add(headerAlias & ".FatoraType = " & Decimal.Truncate(invoiceTypeDecimal).ToString(CultureInfo.InvariantCulture))
            End Select
        Next

        ' The strict < excludes headers on the From day itself, so this balance ends the day
        ' before a movement query with the same range begins. DateRange.To is not used. When From
        ' is blank, no date bound is added and every date is counted.
        If plan IsNot Nothing AndAlso plan.DateRange IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(plan.DateRange.From) Then conditions.Add("CAST(" & headerAlias & ".DocumentDate AS date) < CAST(N'" & plan.DateRange.From.Trim().Replace("'", "''") & "' AS date)")
        Return conditions
    End Function

    ''' <summary>
    ''' Applies header state. A flag is active when its value is "1" or "true" in any case. deleted
    ''' wins outright: it keeps only deleted headers and returns before waiting or reserved are
    ''' looked at. Otherwise deleted headers are dropped, and waiting takes precedence over
    ''' reserved.
    ''' </summary>
    Private Shared Sub ApplyInventoryMovementStateFilters(conditions As List(Of String), plan As SilaQueryPlan, headerAlias As String)
        Dim deleted = GetFilterValue(plan, "deleted"), waiting = GetFilterValue(plan, "document_wait"), reserved = GetFilterValue(plan, "reserved")
        If String.Equals(deleted, "1", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(deleted, "true", StringComparison.OrdinalIgnoreCase) Then conditions.Add("ISNULL(" & headerAlias & ".Del, 0) = 1") : Return
        conditions.Add("ISNULL(" & headerAlias & ".Del, 0) <> 1")
        If String.Equals(waiting, "1", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(waiting, "true", StringComparison.OrdinalIgnoreCase) Then
            ' Waiting rows are kept only when FatoraType is not 2, so reserved rows stay out of
            ' the waiting set; a NULL FatoraType counts as 0 and is kept.
            conditions.Add("ISNULL(" & headerAlias & ".DocumentWait, 0) = 1") : conditions.Add("(ISNULL(" & headerAlias & ".FatoraType, 0) <> 2)")
        ElseIf String.Equals(reserved, "1", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(reserved, "true", StringComparison.OrdinalIgnoreCase) Then
            ' Reserved mode selects FatoraType 2 with no DocumentWait condition at all.
            conditions.Add("ISNULL(" & headerAlias & ".FatoraType, 0) = 2")
        Else
            ' By default a NULL DocumentWait counts as 1 and is excluded, whereas the receipt and
            ' invoice movement builders count NULL as 0 and keep such rows.
            conditions.Add("ISNULL(" & headerAlias & ".DocumentWait, 1) <> 1")
        End If
    End Sub

    ''' <summary>
    ''' Narrows the header's TreeID using the first rule that applies: a positive customer id, then
    ''' a positive account id, then the account's Name (or its Text if Name is blank) through a
    ''' TreeName LIKE lookup. For example, an account with no id, an empty Name and Text "Main"
    ''' yields TreeID IN (SELECT TreeID FROM TblTree WHERE TreeName LIKE N'%Main%'). A customer
    ''' without an id gets no name fallback.
    ''' </summary>
    Private Shared Sub AppendInventoryMovementAccountCondition(conditions As List(Of String), plan As SilaQueryPlan, headerAlias As String)
        If conditions Is Nothing OrElse plan Is Nothing OrElse plan.Entities Is Nothing Then Exit Sub
        If plan.Entities.Customer IsNot Nothing AndAlso plan.Entities.Customer.Id.HasValue AndAlso plan.Entities.Customer.Id.Value > 0 Then conditions.Add(headerAlias & ".TreeID = " & plan.Entities.Customer.Id.Value.ToString(CultureInfo.InvariantCulture)) : Exit Sub
        If plan.Entities.Account IsNot Nothing AndAlso plan.Entities.Account.Id.HasValue AndAlso plan.Entities.Account.Id.Value > 0 Then conditions.Add(headerAlias & ".TreeID = " & plan.Entities.Account.Id.Value.ToString(CultureInfo.InvariantCulture)) : Exit Sub
        Dim accountIdentifier = ""
        If plan.Entities.Account IsNot Nothing Then
            Dim accountName = (If(plan.Entities.Account.Name, "")).Trim()
            accountIdentifier = If(accountName <> "", accountName, (If(plan.Entities.Account.Text, "")).Trim())
        End If
        If accountIdentifier <> "" Then AppendNameLookupCondition(conditions, headerAlias & ".TreeID", "TblTree", "TreeID", "TreeName", accountIdentifier)
    End Sub

    ''' <summary>
    ''' Adds "target IN (SELECT id FROM table WHERE name LIKE N'%text%')" with the trimmed text
    ''' passed through EscapeSqlLikeValue. The table and column names are inserted verbatim, and
    ''' every caller here passes fixed identifiers. Blank text adds nothing; several matching rows
    ''' simply widen the IN list.
    ''' </summary>
    Private Shared Sub AppendNameLookupCondition(conditions As List(Of String), targetExpression As String, tableName As String, idColumn As String, nameColumn As String, rawText As String)
        If conditions Is Nothing Then Exit Sub
        Dim searchText = (If(rawText, "")).Trim()
        If searchText <> "" Then conditions.Add(targetExpression & " IN (SELECT " & idColumn & " FROM " & tableName & " WHERE " & nameColumn & " LIKE N'%" & VelratoCanonicalTerms.EscapeSqlLikeValue(searchText) & "%')")
    End Sub

    ''' <summary>
    ''' Parses rawDate with DateTime.TryParse under the current thread culture, then writes it back
    ''' as yyyy-MM-dd with the invariant culture, so the SQL literal is independent of that culture.
    ''' Both sides are cast to date, so any time of day on that date matches. Input that does not
    ''' parse adds nothing.
    ''' </summary>
    Private Shared Sub AppendDateEquality(conditions As List(Of String), dateExpression As String, rawDate As String)
        If conditions Is Nothing Then Exit Sub
        Dim dateValue As DateTime = Nothing
        If DateTime.TryParse((If(rawDate, "")).Trim(), dateValue) Then conditions.Add("CAST(" & dateExpression & " AS date) = CAST(N'" & dateValue.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "' AS date)")
    End Sub

    ''' <summary>
    ''' Builds predicates for an accounts view whose column names come from binding; each optional
    ''' column is used only when its name is non-empty. With a Nothing binding the list comes back
    ''' empty. plan must not be Nothing, because plan.Entities is read even when binding is Nothing.
    ''' logContext is forwarded only to the sheet permission service.
    ''' </summary>
    Public Shared Function BuildAccountsWhere(plan As SilaQueryPlan, aliasName As String, binding As SilaAccountsViewBinding, Optional logContext As SilaAiLogContext = Nothing) As List(Of String)
        Dim conditions As New List(Of String)
        Dim prefix As String = aliasName.Trim() & "."
        ' The delete and wait predicates use the column names from the binding, not the fixed Del
        ' and DocumentWait columns used elsewhere in this class.
        If binding IsNot Nothing AndAlso binding.DeleteColumn <> "" Then conditions.Add(SilaBusinessRules.SoftDeletePredicate(aliasName, binding.DeleteColumn))
        If binding IsNot Nothing AndAlso binding.WaitColumn <> "" Then conditions.Add(SilaBusinessRules.WaitingPredicate(aliasName, binding.WaitColumn))
        If binding IsNot Nothing AndAlso binding.DateColumn <> "" Then AppendDateRange(conditions, prefix & binding.DateColumn, plan.DateRange)
        If binding IsNot Nothing AndAlso binding.DocumentTypeColumn <> "" Then AppendPermissionCondition(conditions, SilaPermissionService.BuildCurrentSheetPermissionCondition(prefix & binding.DocumentTypeColumn, logContext, "accounts_view"))
        ' The account id applies only when the binding names a tree id column; without one, the
        ' account entity is ignored.
        If plan.Entities IsNot Nothing AndAlso plan.Entities.Account IsNot Nothing AndAlso plan.Entities.Account.Id.HasValue AndAlso plan.Entities.Account.Id.Value > 0 AndAlso binding IsNot Nothing AndAlso binding.TreeIdColumn <> "" Then conditions.Add(prefix & binding.TreeIdColumn & " = " & plan.Entities.Account.Id.Value.ToString(CultureInfo.InvariantCulture))
        If plan IsNot Nothing AndAlso plan.Filters IsNot Nothing AndAlso binding IsNot Nothing Then
            For Each filterItem In plan.Filters
                If filterItem Is Nothing Then Continue For
                Select Case (If(filterItem.Field, "")).Trim().ToLowerInvariant()
                    Case "account_id" : If binding.TreeIdColumn <> "" Then AppendNumericFilter(conditions, prefix & binding.TreeIdColumn, filterItem)
                    Case "account_name", "customer_name" : If binding.TreeNameColumn <> "" Then AppendTextFilter(conditions, prefix & binding.TreeNameColumn, filterItem)
                    ' Here document_type is a text match on the bound document name column, not
                    ' the numeric equality used in the other builders, so contains and starts_with
                    ' work on it.
                    Case "document_type" : If binding.DocumentNameColumn <> "" Then AppendTextFilter(conditions, prefix & binding.DocumentNameColumn, filterItem)
                    Case "reference" : If binding.DocumentNoColumn <> "" Then AppendTextFilter(conditions, prefix & binding.DocumentNoColumn, filterItem)
                    ' The cost-center filter is added only if the runtime columns reported for
                    ' ViewQaidHaraka include TreeCostID. It is then qualified with this method's
                    ' alias, not with a bound column name.
                    Case "tree_cost_id", "cost_center_id"
                        Dim qidCols = SilaSchemaCatalog.GetRuntimeColumns("ViewQaidHaraka")
                        If qidCols IsNot Nothing AndAlso qidCols.Contains("TreeCostID") Then AppendNumericFilter(conditions, prefix & "TreeCostID", filterItem)
                End Select
            Next
        End If
        Return conditions
    End Function

    ''' <summary>
    ''' Builds predicates for receipt rows. receiptAlias may be Nothing or blank, in which case
    ''' columns are written unqualified. plan may be Nothing, because every read goes through
    ''' GetFilterValue or an explicit check. Deleted and waiting are independent switches here, and
    ''' a NULL DocumentWait counts as not waiting.
    ''' </summary>
    Public Shared Function BuildReceiptsWhere(plan As SilaQueryPlan, receiptAlias As String) As List(Of String)
        Dim conditions As New List(Of String)
        Dim prefix = (If(receiptAlias, "")).Trim()
        If prefix <> "" Then prefix &= "."

        Dim deleted = GetFilterValue(plan, "deleted")
        ' deleted set to "1" or "true" selects only deleted receipts; any other value, including
        ' absence, excludes them.
        If String.Equals(deleted, "1", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(deleted, "true", StringComparison.OrdinalIgnoreCase) Then
            conditions.Add("ISNULL(" & prefix & "Del, 0) = 1")
        Else
            conditions.Add("ISNULL(" & prefix & "Del, 0) <> 1")
        End If

        Dim waiting = GetFilterValue(plan, "document_wait")
        If String.Equals(waiting, "1", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(waiting, "true", StringComparison.OrdinalIgnoreCase) Then
            conditions.Add("ISNULL(" & prefix & "DocumentWait, 0) = 1")
        Else
            conditions.Add("ISNULL(" & prefix & "DocumentWait, 0) <> 1")
        End If

        AppendDateRange(conditions, prefix & "DocumentDate", If(plan Is Nothing, Nothing, plan.DateRange))

        Dim documentTypeValue = GetFilterValue(plan, "document_type")
        Dim documentTypeDecimal As Decimal = 0D
        If documentTypeValue <> "" AndAlso Decimal.TryParse(documentTypeValue, NumberStyles.Any, CultureInfo.InvariantCulture, documentTypeDecimal) Then
            conditions.Add(prefix & "DocumentType = " & Decimal.Truncate(documentTypeDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        ' document_types is a comma list used only when document_type is empty, so a present but
        ' unparseable document_type still suppresses it. Example: "3, 5,3,abc,0" yields
        ' DocumentType IN (3,5), because the second 3 is a duplicate, "abc" does not parse and 0
        ' is skipped. Negative values are kept.
        Dim documentTypesSelector = GetFilterValue(plan, "document_types")
        If documentTypesSelector <> "" AndAlso documentTypeValue = "" Then
            Dim documentTypes As New List(Of String)
            For Each part In documentTypesSelector.Split(","c)
                Dim documentTypeDecimalValue As Decimal = 0D
                If Decimal.TryParse((If(part Is Nothing, "", part)).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, documentTypeDecimalValue) Then
                    Dim normalizedValue = Decimal.Truncate(documentTypeDecimalValue).ToString(CultureInfo.InvariantCulture)
                    If normalizedValue <> "0" AndAlso Not documentTypes.Contains(normalizedValue) Then documentTypes.Add(normalizedValue)
                End If
            Next
            If documentTypes.Count > 0 Then conditions.Add(prefix & "DocumentType IN (" & String.Join(",", documentTypes.ToArray()) & ")")
        End If

        AppendPermissionCondition(conditions, SilaPermissionService.BuildCurrentSheetPermissionCondition(prefix & "DocumentType", Nothing, "receipts"))
        AppendPermissionCondition(conditions, SilaPermissionService.BuildCurrentReceiptOwnerCondition(prefix & "SaveUser", Nothing))

        ' receipt_book_type selects books by TblSheet text: payment/sarf and receipt/qabd each
        ' keep document types whose TblNoName or SheetName contains the listed fragments. Other
        ' values add nothing. This can combine with the document type filters above, since all
        ' entries are ANDed.
        Dim bookType = GetFilterValue(plan, "receipt_book_type").ToLowerInvariant()
        If bookType = "payment" OrElse bookType = "sarf" Then
            conditions.Add(prefix & "DocumentType IN (SELECT SheetID FROM TblSheet WHERE ISNULL(Del, 0) <> 1 AND (TblNoName LIKE N'%EsalSarf%' OR SheetName LIKE N'%صرف%' OR SheetName LIKE N'%دفع%'))")
        ElseIf bookType = "receipt" OrElse bookType = "qabd" Then
            conditions.Add(prefix & "DocumentType IN (SELECT SheetID FROM TblSheet WHERE ISNULL(Del, 0) <> 1 AND (TblNoName LIKE N'%EsalQabd%' OR SheetName LIKE N'%قبض%'))")
        End If

        ' receipt_id_from and receipt_id_to bound EsalID inclusively and independently, so either
        ' can be given alone; receipt_auto_id adds an exact EsalID match on top.
        Dim receiptIdFrom = GetFilterValue(plan, "receipt_id_from")
        Dim receiptIdFromDecimal As Decimal = 0D
        If receiptIdFrom <> "" AndAlso Decimal.TryParse(receiptIdFrom, NumberStyles.Any, CultureInfo.InvariantCulture, receiptIdFromDecimal) Then
            conditions.Add(prefix & "EsalID >= " & Decimal.Truncate(receiptIdFromDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        Dim receiptIdTo = GetFilterValue(plan, "receipt_id_to")
        Dim receiptIdToDecimal As Decimal = 0D
        If receiptIdTo <> "" AndAlso Decimal.TryParse(receiptIdTo, NumberStyles.Any, CultureInfo.InvariantCulture, receiptIdToDecimal) Then
            conditions.Add(prefix & "EsalID <= " & Decimal.Truncate(receiptIdToDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        Dim receiptAutoIdValue = GetFilterValue(plan, "receipt_auto_id")
        Dim receiptAutoIdDecimal As Decimal = 0D
        If receiptAutoIdValue <> "" AndAlso Decimal.TryParse(receiptAutoIdValue, NumberStyles.Any, CultureInfo.InvariantCulture, receiptAutoIdDecimal) Then
            conditions.Add(prefix & "EsalID = " & Decimal.Truncate(receiptAutoIdDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        ' receipt_no is compared as a number when it parses and as quoted text otherwise: "00123"
        ' becomes DocumentNo = 123, while "A-12" becomes DocumentNo = N'A-12' with any single
        ' quotes doubled.
        Dim receiptNoValue = GetFilterValue(plan, "receipt_no")
        Dim receiptNoDecimal As Decimal = 0D
        If receiptNoValue <> "" AndAlso Decimal.TryParse(receiptNoValue, NumberStyles.Any, CultureInfo.InvariantCulture, receiptNoDecimal) Then
            conditions.Add(prefix & "DocumentNo = " & Decimal.Truncate(receiptNoDecimal).ToString(CultureInfo.InvariantCulture))
        ElseIf receiptNoValue <> "" Then
            conditions.Add(prefix & "DocumentNo = N'" & receiptNoValue.Replace("'", "''") & "'")
        End If

        ' The account matches by side: debit tests TreeID_ma, credit tests TreeID_da, and any
        ' other or missing receipt_account_side accepts either. That OR is wrapped in parentheses
        ' so it stays inside its own ANDed entry.
        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Account IsNot Nothing AndAlso plan.Entities.Account.Id.HasValue AndAlso plan.Entities.Account.Id.Value > 0 Then
            Dim accountId = plan.Entities.Account.Id.Value.ToString(CultureInfo.InvariantCulture)
            Dim accountSide = GetFilterValue(plan, "receipt_account_side").ToLowerInvariant()
            Select Case accountSide
                Case "debit"
                    conditions.Add(prefix & "TreeID_ma = " & accountId)
                Case "credit"
                    conditions.Add(prefix & "TreeID_da = " & accountId)
                Case Else
                    conditions.Add("(" & prefix & "TreeID_ma = " & accountId & " OR " & prefix & "TreeID_da = " & accountId & ")")
            End Select
        End If

        ' tree_cost_name takes precedence over tree_cost_id and needs an exact TreeCostName match.
        ' TOP 1 limits the subquery to one id. When no row matches, the subquery is NULL, the
        ' equality is never true and no receipts are returned.
        Dim treeCostNameValue = GetFilterValue(plan, "tree_cost_name")
        If treeCostNameValue <> "" Then
            Dim treeCostNameEscaped = treeCostNameValue.Replace("'", "''")
            conditions.Add(prefix & "TreeCostID = (SELECT TOP 1 TreeCostID FROM TblTreeCost WHERE TreeCostName = N'" & treeCostNameEscaped & "')")
        Else
            Dim treeCostIdValue = GetFilterValue(plan, "tree_cost_id")
            Dim treeCostIdDecimal As Decimal = 0D
            If treeCostIdValue <> "" AndAlso Decimal.TryParse(treeCostIdValue, NumberStyles.Any, CultureInfo.InvariantCulture, treeCostIdDecimal) Then
                Dim treeCostId = Decimal.Truncate(treeCostIdDecimal).ToString(CultureInfo.InvariantCulture)
                conditions.Add(prefix & "TreeCostID = " & treeCostId)
            End If
        End If

        Dim workOrderIdValue = GetFilterValue(plan, "work_order_id")
        Dim workOrderIdDecimal As Decimal = 0D
        If workOrderIdValue <> "" AndAlso Decimal.TryParse(workOrderIdValue, NumberStyles.Any, CultureInfo.InvariantCulture, workOrderIdDecimal) Then
            conditions.Add(prefix & "GarmetraAmalID = " & Decimal.Truncate(workOrderIdDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        Return conditions
    End Function

    ''' <summary>
    ''' Builds predicates for invoice movement rows; sheetAlias is used only for the form-type and
    ''' document-kind filters, and either alias may be blank. Document type selection has a strict
    ''' precedence: document_type, then document_types, then invoice_form_type_number, then
    ''' invoice_document_kind. Each later selector applies only when no earlier one produced a
    ''' value. Line-item filters become one EXISTS subquery through AppendInvoiceLineItemFilters.
    ''' </summary>
    Public Shared Function BuildInvoiceMovementWhere(plan As SilaQueryPlan, invoiceAlias As String, sheetAlias As String, Optional logContext As SilaAiLogContext = Nothing) As List(Of String)
        Dim conditions As New List(Of String)
        Dim prefix = (If(invoiceAlias, "")).Trim()
        If prefix <> "" Then prefix &= "."
        Dim sheetPrefix = (If(sheetAlias, "")).Trim()
        If sheetPrefix <> "" Then sheetPrefix &= "."

        Dim deleted = GetFilterValue(plan, "deleted")
        If String.Equals(deleted, "1", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(deleted, "true", StringComparison.OrdinalIgnoreCase) Then
            conditions.Add("ISNULL(" & prefix & "Del, 0) = 1")
        Else
            conditions.Add("ISNULL(" & prefix & "Del, 0) <> 1")
        End If

        Dim waiting = GetFilterValue(plan, "document_wait")
        Dim reserved = GetFilterValue(plan, "reserved")
        ' document_wait wins over reserved. Waiting keeps DocumentWait 1 rows whose FatoraType is
        ' NULL or not 2. Reserved keeps FatoraType 2 regardless of DocumentWait. Otherwise waiting
        ' rows are excluded, and a NULL DocumentWait counts as not waiting.
        If String.Equals(waiting, "1", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(waiting, "true", StringComparison.OrdinalIgnoreCase) Then
            conditions.Add("ISNULL(" & prefix & "DocumentWait, 0) = 1")
            conditions.Add("( " & prefix & "FatoraType IS NULL OR " & prefix & "FatoraType <> 2 )")
        ElseIf String.Equals(reserved, "1", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(reserved, "true", StringComparison.OrdinalIgnoreCase) Then
            conditions.Add("ISNULL(" & prefix & "FatoraType, 0) = 2")
        Else
            conditions.Add("ISNULL(" & prefix & "DocumentWait, 0) <> 1")
        End If

        ' invoice_overdue_days replaces the date range entirely. It keeps FatoraType 1 rows whose
        ' EstehqaqDate lies at least that many day boundaries before GETDATE(); "30.9" is
        ' truncated to 30. Without it, invoice_date_scope "sadad" moves the range to
        ' DocumentDateSadad, and otherwise DocumentDate is used.
        Dim invoiceOverdueDaysValue = GetFilterValue(plan, "invoice_overdue_days")
        Dim invoiceOverdueDaysDecimal As Decimal = 0D
        If invoiceOverdueDaysValue <> "" AndAlso Decimal.TryParse(invoiceOverdueDaysValue, NumberStyles.Any, CultureInfo.InvariantCulture, invoiceOverdueDaysDecimal) Then
            conditions.Add("ISNULL(" & prefix & "FatoraType, 0) = 1")
            conditions.Add("DATEDIFF(DAY, " & prefix & "EstehqaqDate, GETDATE()) >= " & Decimal.Truncate(invoiceOverdueDaysDecimal).ToString(CultureInfo.InvariantCulture))
        ElseIf String.Equals(GetFilterValue(plan, "invoice_date_scope").ToLowerInvariant(), "sadad", StringComparison.OrdinalIgnoreCase) Then
            AppendDateRange(conditions, prefix & "DocumentDateSadad", If(plan Is Nothing, Nothing, plan.DateRange))
        Else
            AppendDateRange(conditions, prefix & "DocumentDate", If(plan Is Nothing, Nothing, plan.DateRange))
        End If

        Dim documentTypeValue = GetFilterValue(plan, "document_type")
        Dim documentTypeDecimal As Decimal = 0D
        ' hasExplicitDocumentType is true only when the value parses, so an unparseable
        ' document_type lets the document_types list take over.
        Dim hasExplicitDocumentType = documentTypeValue <> "" AndAlso Decimal.TryParse(documentTypeValue, NumberStyles.Any, CultureInfo.InvariantCulture, documentTypeDecimal)
        If hasExplicitDocumentType Then
            conditions.Add(prefix & "DocumentType = " & Decimal.Truncate(documentTypeDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        ' ParseDocumentTypeList accepts several separators and keeps distinct positive integers in
        ' first-seen order.
        Dim documentTypes = ParseDocumentTypeList(GetFilterValue(plan, "document_types"))
        Dim hasExplicitDocumentTypes = Not hasExplicitDocumentType AndAlso documentTypes.Count > 0
        If hasExplicitDocumentTypes Then
            conditions.Add(prefix & "DocumentType IN (" & String.Join(",", documentTypes.Select(Function(x) x.ToString(CultureInfo.InvariantCulture)).ToArray()) & ")")
        End If

        Dim formTypeValue = GetFilterValue(plan, "invoice_form_type_number")
        Dim formTypeDecimal As Decimal = 0D
        Dim hasExplicitFormType = formTypeValue <> "" AndAlso Decimal.TryParse(formTypeValue, NumberStyles.Any, CultureInfo.InvariantCulture, formTypeDecimal)
        ' invoice_form_type_number filters the sheet alias's DocumentType, not the invoice's, and
        ' only when neither invoice-level type filter applied.
        If Not hasExplicitDocumentType AndAlso Not hasExplicitDocumentTypes AndAlso hasExplicitFormType Then
            conditions.Add(sheetPrefix & "DocumentType = " & Decimal.Truncate(formTypeDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        AppendPermissionCondition(conditions, SilaPermissionService.BuildCurrentSheetPermissionCondition(prefix & "DocumentType", Nothing, "invoice_movement"))
        AppendPermissionCondition(conditions, SilaPermissionService.BuildCurrentInvoiceOwnerCondition(prefix & "SaveUser", prefix & "FatoraType", Nothing))

        ' invoice_document_kind is the weakest selector. SilaBusinessRules maps the lower-cased
        ' kind to sheet document types, and a Nothing or empty result adds nothing.
        Dim invoiceDocumentKind = GetFilterValue(plan, "invoice_document_kind").ToLowerInvariant()
        If invoiceDocumentKind <> "" AndAlso Not hasExplicitDocumentType AndAlso Not hasExplicitDocumentTypes AndAlso Not hasExplicitFormType Then
            Dim kindDocumentTypes = SilaBusinessRules.GetInvoiceDocumentTypesForKind(invoiceDocumentKind)
            If kindDocumentTypes IsNot Nothing AndAlso kindDocumentTypes.Count > 0 Then
                conditions.Add(sheetPrefix & "DocumentType IN (" & String.Join(",", kindDocumentTypes.Select(Function(x) x.ToString(CultureInfo.InvariantCulture)).ToArray()) & ")")
            End If
        End If

        ' invoice_id maps to FatoraID, invoice_auto_id to IDNumber, and
        ' invoice_id_from/invoice_id_to to inclusive FatoraID bounds. All are truncated integers
        ' and combine with AND.
        Dim invoiceIdValue = GetFilterValue(plan, "invoice_id")
        Dim invoiceIdDecimal As Decimal = 0D
        If invoiceIdValue <> "" AndAlso Decimal.TryParse(invoiceIdValue, NumberStyles.Any, CultureInfo.InvariantCulture, invoiceIdDecimal) Then
            conditions.Add(prefix & "FatoraID = " & Decimal.Truncate(invoiceIdDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        Dim invoiceAutoIdValue = GetFilterValue(plan, "invoice_auto_id")
        Dim invoiceAutoIdDecimal As Decimal = 0D
        If invoiceAutoIdValue <> "" AndAlso Decimal.TryParse(invoiceAutoIdValue, NumberStyles.Any, CultureInfo.InvariantCulture, invoiceAutoIdDecimal) Then
            conditions.Add(prefix & "IDNumber = " & Decimal.Truncate(invoiceAutoIdDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        ' invoice_document_no is always compared as an N'' text literal with single quotes
        ' doubled, never as a number, unlike receipt_no.
        Dim invoiceDocumentNoValue = GetFilterValue(plan, "invoice_document_no")
        If invoiceDocumentNoValue <> "" Then
            conditions.Add(prefix & "DocumentNo = N'" & invoiceDocumentNoValue.Replace("'", "''") & "'")
        End If

        Dim invoiceIdFromValue = GetFilterValue(plan, "invoice_id_from")
        Dim invoiceIdFromDecimal As Decimal = 0D
        If invoiceIdFromValue <> "" AndAlso Decimal.TryParse(invoiceIdFromValue, NumberStyles.Any, CultureInfo.InvariantCulture, invoiceIdFromDecimal) Then
            conditions.Add(prefix & "FatoraID >= " & Decimal.Truncate(invoiceIdFromDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        Dim invoiceIdToValue = GetFilterValue(plan, "invoice_id_to")
        Dim invoiceIdToDecimal As Decimal = 0D
        If invoiceIdToValue <> "" AndAlso Decimal.TryParse(invoiceIdToValue, NumberStyles.Any, CultureInfo.InvariantCulture, invoiceIdToDecimal) Then
            conditions.Add(prefix & "FatoraID <= " & Decimal.Truncate(invoiceIdToDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Account IsNot Nothing AndAlso plan.Entities.Account.Id.HasValue AndAlso plan.Entities.Account.Id.Value > 0 Then
            Dim accountIdValue = plan.Entities.Account.Id.Value.ToString(CultureInfo.InvariantCulture)
            ' invoice_account_role "mandob" in any case moves the account match to TreeID_Mandob;
            ' any other value matches TreeID.
            Dim accountRole = GetFilterValue(plan, "invoice_account_role").ToLowerInvariant()
            If accountRole = "mandob" Then
                conditions.Add(prefix & "TreeID_Mandob = " & accountIdValue)
            Else
                conditions.Add(prefix & "TreeID = " & accountIdValue)
            End If
        End If

        If plan IsNot Nothing AndAlso plan.Entities IsNot Nothing AndAlso plan.Entities.Store IsNot Nothing AndAlso plan.Entities.Store.Id.HasValue AndAlso plan.Entities.Store.Id.Value > 0 Then
            conditions.Add(prefix & "StoreID = " & plan.Entities.Store.Id.Value.ToString(CultureInfo.InvariantCulture))
        End If

        ' prefix already ends in "." when an alias was given, which is the form
        ' AppendInvoiceLineItemFilters expects.
        AppendInvoiceLineItemFilters(conditions, plan, prefix, logContext)

        ' Payment type is decided by FatoraAlmadfoCard and TreeID. card needs a non-zero
        ' FatoraAlmadfoCard; credit needs a zero FatoraAlmadfoCard and a non-zero TreeID; cash
        ' needs both zero. NULLs count as 0, and other values add nothing.
        Dim paymentType = GetFilterValue(plan, "invoice_payment_type").ToLowerInvariant()
        Select Case paymentType
            Case "card"
                conditions.Add("ISNULL(" & prefix & "FatoraAlmadfoCard, 0) <> 0")
            Case "credit"
                conditions.Add("ISNULL(" & prefix & "FatoraAlmadfoCard, 0) = 0")
                conditions.Add("ISNULL(" & prefix & "TreeID, 0) <> 0")
            Case "cash"
                conditions.Add("ISNULL(" & prefix & "FatoraAlmadfoCard, 0) = 0")
                conditions.Add("ISNULL(" & prefix & "TreeID, 0) = 0")
        End Select

        ' Shipping company names match by substring among companies not marked deleted, after
        ' EscapeSqlLikeValue; GetFilterValue has already trimmed the value.
        Dim shippingCompanyNameValue = GetFilterValue(plan, "shipping_company_name")
        If shippingCompanyNameValue <> "" Then
            Dim shippingCompanyNameEscaped = VelratoCanonicalTerms.EscapeSqlLikeValue(shippingCompanyNameValue)
            Dim shippingCompanyCondition As String = prefix & "ShippingComID IN (SELECT ShippingComID FROM TblShippingCompany WHERE ISNULL(Del, 0) <> 1 AND ShippingComName LIKE N'%" & shippingCompanyNameEscaped & "%')"
            conditions.Add(shippingCompanyCondition)
        End If

        Dim treeCostIdValue = GetFilterValue(plan, "tree_cost_id")
        Dim treeCostIdDecimal As Decimal = 0D
        If treeCostIdValue <> "" AndAlso Decimal.TryParse(treeCostIdValue, NumberStyles.Any, CultureInfo.InvariantCulture, treeCostIdDecimal) Then
            conditions.Add(prefix & "TreeCostID = " & Decimal.Truncate(treeCostIdDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        Dim workOrderIdValue = GetFilterValue(plan, "work_order_id")
        Dim workOrderIdDecimal As Decimal = 0D
        If workOrderIdValue <> "" AndAlso Decimal.TryParse(workOrderIdValue, NumberStyles.Any, CultureInfo.InvariantCulture, workOrderIdDecimal) Then
            conditions.Add(prefix & "GarmetraAmalID = " & Decimal.Truncate(workOrderIdDecimal).ToString(CultureInfo.InvariantCulture))
        End If

        Return conditions
    End Function

    ''' <summary>
    ''' Gathers item-level filters into one correlated EXISTS over TblFatoraHaraka (hf) joined to
    ''' TblItem (it), matched to the outer row on both FatoraID and DocumentType. All line
    ''' conditions sit in the same subquery, so they must hold on a single line: "name contains X"
    ''' plus "barcode = Y" needs one line with both, not two separate lines.
    ''' </summary>
    Private Shared Sub AppendInvoiceLineItemFilters(conditions As List(Of String), plan As SilaQueryPlan, invoicePrefix As String, logContext As SilaAiLogContext)
        If conditions Is Nothing OrElse plan Is Nothing OrElse plan.Filters Is Nothing Then Exit Sub

        Dim lineConditions As New List(Of String)()
        Dim lineFieldNames As New List(Of String)()
        For Each filterItem In plan.Filters
            If filterItem Is Nothing Then Continue For
            Select Case (If(filterItem.Field, "")).Trim().ToLowerInvariant()
                Case "item_name"
                    AppendTextFilter(lineConditions, "it.ItemName", filterItem)
                    lineFieldNames.Add("item_name")
                Case "item_category"
                    AppendCategoryScopeTextFilter(lineConditions, "it", filterItem)
                    lineFieldNames.Add("item_category")
                Case "item_group"
                    AppendTextFilter(lineConditions, SilaItemMasterQueryHelper.FilterGroupNameExpression("it"), filterItem)
                    lineFieldNames.Add("item_group")
                Case "item_classification"
                    AppendTextFilter(lineConditions, SilaItemMasterQueryHelper.FilterClassificationNameExpression("it"), filterItem)
                    lineFieldNames.Add("item_classification")
                Case "item_barcode", "barcode"
                    AppendTextFilter(lineConditions, "it.DefultItemBarcode", filterItem)
                    lineFieldNames.Add("item_barcode")
                Case "item_id"
                    AppendNumericFilter(lineConditions, "hf.ItemID", filterItem)
                    lineFieldNames.Add("item_id")
            End Select
        Next

        ' When no filter produced a condition, because there were no item fields or the helpers
        ' rejected the operators or values, no EXISTS is added.
        If lineConditions.Count = 0 Then Exit Sub

        Dim aliasPrefix As String = (If(invoicePrefix, "")).Trim()
        ' invoicePrefix is expected to include its trailing dot already. When it is blank, the
        ' subquery correlates to an outer alias named a, so a caller passing no invoice alias
        ' needs its invoice source aliased a.
        If aliasPrefix = "" Then aliasPrefix = "a."

        conditions.Add("EXISTS (" &
                       "SELECT 1 FROM TblFatoraHaraka hf " &
                       "INNER JOIN TblItem it ON it.ItemID = hf.ItemID " &
                       "WHERE hf.FatoraID = " & aliasPrefix & "FatoraID " &
                       "AND hf.DocumentType = " & aliasPrefix & "DocumentType " &
                       "AND ISNULL(it.Del, 0) <> 1 " &
                       "AND " & String.Join(" AND ", lineConditions.ToArray()) & ")")
    End Sub

    ''' <summary>
    ''' Returns the trimmed value of the first filter whose field equals fieldName, ignoring case,
    ''' or "" when the plan, its filters or the field are missing. Later duplicates of the same
    ''' field are ignored. It never returns Nothing, so callers lower-case the result without
    ''' checks.
    ''' </summary>
    Public Shared Function GetFilterValue(plan As SilaQueryPlan, fieldName As String) As String
        If plan Is Nothing OrElse plan.Filters Is Nothing Then Return ""
        For Each filterItem In plan.Filters
            If filterItem IsNot Nothing AndAlso String.Equals(filterItem.Field, fieldName, StringComparison.OrdinalIgnoreCase) Then Return (If(filterItem.Value, "")).Trim()
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Joins conditions with a line break and an indented AND: {"A","B"} renders as "WHERE A", a
    ''' newline, then "  AND B". A Nothing or empty list gives "", so callers can append the result
    ''' unconditionally. Entries are not parenthesised here, which is why builders wrap their own OR
    ''' conditions.
    ''' </summary>
    Public Shared Function RenderWhereClause(conditions As List(Of String)) As String
        If conditions Is Nothing OrElse conditions.Count = 0 Then Return ""
        Return "WHERE " & String.Join(vbCrLf & "  AND ", conditions.ToArray())
    End Function

    ''' <summary>
    ''' Splits on comma, semicolon, pipe, space, tab, CR and LF, dropping empty pieces, then keeps
    ''' each distinct positive truncated integer. Example: "4;4 | 7, -2, x" gives 4 and 7. CInt
    ''' raises an OverflowException for a value beyond the Integer range.
    ''' </summary>
    Private Shared Function ParseDocumentTypeList(rawValue As String) As List(Of Integer)
        Dim result As New List(Of Integer)()
        Dim normalized = (If(rawValue, "")).Trim()
        If normalized = "" Then Return result
        For Each part In normalized.Split(New Char() {","c, ";"c, "|"c, " "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Dim value As Decimal = 0D
            If Decimal.TryParse(part.Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, value) Then
                Dim intValue = CInt(Decimal.Truncate(value))
                If intValue > 0 AndAlso Not result.Contains(intValue) Then result.Add(intValue)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Trims the fragment and adds it only when it is non-empty, so a service returning Nothing or
    ''' blanks appends no restriction.
    ''' </summary>
    Private Shared Sub AppendPermissionCondition(conditions As List(Of String), condition As String)
        If conditions Is Nothing Then Exit Sub
        Dim safeCondition = (If(condition, "")).Trim()
        If safeCondition <> "" Then conditions.Add(safeCondition)
    End Sub

    ''' <summary>
    ''' Adds an inclusive day range only when both From and To are non-blank; a one-sided range adds
    ''' nothing. The column and both bounds are cast to date, so a row at any time on the To day is
    ''' included. Bounds are inserted as N'' literals with single quotes doubled and converted by
    ''' SQL Server, so they must be in a form CAST(... AS date) accepts.
    ''' </summary>
    Private Shared Sub AppendDateRange(conditions As List(Of String), dateExpression As String, range As VelratoPlanDateRange)
        If conditions Is Nothing OrElse range Is Nothing OrElse String.IsNullOrWhiteSpace(range.From) OrElse String.IsNullOrWhiteSpace(range.To) Then Exit Sub
        conditions.Add("CAST(" & dateExpression & " AS date) BETWEEN CAST(N'" & range.From.Trim().Replace("'", "''") & "' AS date) AND CAST(N'" & range.To.Trim().Replace("'", "''") & "' AS date)")
    End Sub

    ''' <summary>
    ''' Returns a canonical operator token, or "" when the operator is not recognised, which makes
    ''' callers skip the filter. Symbol forms and between are returned trimmed and in lower case.
    ''' </summary>
    Private Shared Function NormalizeComparisonOperator(operatorValue As String) As String
        Select Case (If(operatorValue, "")).Trim().ToLowerInvariant()
            Case ">", ">=", "<", "<=", "=", "<>", "between" : Return operatorValue.Trim().ToLowerInvariant()
            ' The word forms collapse onto the symbol tokens. "like" maps to contains, so its
            ' value goes through the same escaped contains path as any other text filter.
            Case "equals", "equal", "eq", "is" : Return "="
            Case "not_equals", "not equals", "not_equal", "not equal", "neq", "ne", "is_not", "is not", "!=" : Return "<>"
            Case "contains", "like" : Return "contains"
            Case "not_contains", "not contains", "not_like", "not like" : Return "not_contains"
            Case "starts_with", "starts with", "prefix" : Return "starts_with"
            Case "ends_with", "ends with", "suffix" : Return "ends_with"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Adds a numeric comparison for filterItem; unknown operators and the text operators are
    ''' rejected. Unlike the document-type filters, the value is not truncated: "1,500.25" with
    ''' "&gt;=" yields "column &gt;= 1500.25". between also needs ValueTo to parse, or nothing is
    ''' added. The bounds are emitted in the order given, and SQL BETWEEN with a larger first bound
    ''' matches no rows.
    ''' </summary>
    Private Shared Sub AppendNumericFilter(conditions As List(Of String), columnExpression As String, filterItem As VelratoPlanFilter)
        If conditions Is Nothing OrElse filterItem Is Nothing OrElse String.IsNullOrWhiteSpace(columnExpression) Then Exit Sub
        Dim safeOperator = NormalizeComparisonOperator(filterItem.Operator)
        If safeOperator = "" OrElse safeOperator = "contains" OrElse safeOperator = "not_contains" OrElse safeOperator = "starts_with" OrElse safeOperator = "ends_with" Then Exit Sub
        Dim leftNumber As Decimal = 0D
        If Not Decimal.TryParse((If(filterItem.Value, "")).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, leftNumber) Then Exit Sub
        If safeOperator = "between" Then
            Dim rightNumber As Decimal = 0D
            If Decimal.TryParse((If(filterItem.ValueTo, "")).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, rightNumber) Then conditions.Add(columnExpression & " BETWEEN " & leftNumber.ToString(CultureInfo.InvariantCulture) & " AND " & rightNumber.ToString(CultureInfo.InvariantCulture))
            Exit Sub
        End If
        conditions.Add(columnExpression & " " & safeOperator & " " & leftNumber.ToString(CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Adds a text comparison. Only =, &lt;&gt;, contains, not_contains, starts_with and ends_with
    ''' are accepted; numeric operators, between and a blank value add nothing.
    ''' </summary>
    Private Shared Sub AppendTextFilter(conditions As List(Of String), columnExpression As String, filterItem As VelratoPlanFilter)
        If conditions Is Nothing OrElse filterItem Is Nothing OrElse String.IsNullOrWhiteSpace(columnExpression) Then Exit Sub
        Dim safeOperator = NormalizeComparisonOperator(filterItem.Operator)
        If safeOperator <> "=" AndAlso safeOperator <> "<>" AndAlso safeOperator <> "contains" AndAlso safeOperator <> "not_contains" AndAlso safeOperator <> "starts_with" AndAlso safeOperator <> "ends_with" Then Exit Sub
        Dim rawValue = (If(filterItem.Value, "")).Trim()
        If rawValue = "" Then Exit Sub
        Dim itemNameTerms = SilaBusinessRules.ExpandItemNameSearchTerms(rawValue)
        ' Term expansion applies only to contains or not_contains on an item-name column, and only
        ' when more than one term comes back. contains becomes an OR of LIKEs (any term matches),
        ' and not_contains becomes an AND of NOT LIKEs (no term matches). If every term escapes to
        ' empty, the single-value path below runs instead.
        If itemNameTerms IsNot Nothing AndAlso itemNameTerms.Count > 1 AndAlso (safeOperator = "contains" OrElse safeOperator = "not_contains") AndAlso IsItemNameColumnExpression(columnExpression) Then
            Dim itemNameConditions As New List(Of String)()
            For Each itemNameTerm In itemNameTerms
                If String.IsNullOrWhiteSpace(itemNameTerm) Then Continue For
                Dim itemNameEscapedPart = VelratoCanonicalTerms.EscapeSqlLikeValue(itemNameTerm.Trim())
                If itemNameEscapedPart <> "" Then itemNameConditions.Add(columnExpression & If(safeOperator = "contains", " LIKE N'%" & itemNameEscapedPart & "%'", " NOT LIKE N'%" & itemNameEscapedPart & "%'"))
            Next
            If itemNameConditions.Count > 0 Then
                If safeOperator = "contains" Then conditions.Add("(" & String.Join(" OR ", itemNameConditions.ToArray()) & ")") Else conditions.Add("(" & String.Join(" AND ", itemNameConditions.ToArray()) & ")")
                Exit Sub
            End If
        End If
        ' The LIKE forms use the escaped value. = and <> use the raw value with only single quotes
        ' doubled, so equality compares the literal text.
        Dim escaped = VelratoCanonicalTerms.EscapeSqlLikeValue(rawValue)
        If safeOperator = "contains" Then conditions.Add(columnExpression & " LIKE N'%" & escaped & "%'")
        If safeOperator = "not_contains" Then conditions.Add(columnExpression & " NOT LIKE N'%" & escaped & "%'")
        If safeOperator = "starts_with" Then conditions.Add(columnExpression & " LIKE N'" & escaped & "%'")
        If safeOperator = "ends_with" Then conditions.Add(columnExpression & " LIKE N'%" & escaped & "'")
        If safeOperator = "=" OrElse safeOperator = "<>" Then conditions.Add(columnExpression & " " & safeOperator & " N'" & rawValue.Replace("'", "''") & "'")
    End Sub

    ''' <summary>
    ''' Filters items by category ancestry. An item qualifies when a row in ViewItemCategoryClosure
    ''' for its ItemCategoryID leads to a non-deleted ancestor category whose name, code or full
    ''' path matches. itemAlias must be a plain identifier; input such as "dbo.it" or "it x" adds
    ''' nothing. &lt;&gt; and not_contains wrap the same EXISTS in NOT, so the item must then have
    ''' no matching ancestor.
    ''' </summary>
    Public Shared Sub AppendCategoryScopeTextFilter(conditions As List(Of String), itemAlias As String, filterItem As VelratoPlanFilter)
        If conditions Is Nothing OrElse filterItem Is Nothing Then Exit Sub
        Dim safeAlias = (If(itemAlias, "")).Trim()
        If safeAlias = "" OrElse Not Regex.IsMatch(safeAlias, "^[A-Za-z_][A-Za-z0-9_]*$") Then Exit Sub
        Dim rawValue = (If(filterItem.Value, "")).Trim()
        If rawValue = "" Then Exit Sub
        ' Slashes and backslashes with any surrounding spaces become " / ": "Food\Dairy" and
        ' "Food/ Dairy" both become "Food / Dairy", so differently spaced path input reaches the
        ' match in one form.
        rawValue = Regex.Replace(rawValue, "\s*[\\/]\s*", " / ")

        Dim escaped = VelratoCanonicalTerms.EscapeSqlLikeValue(rawValue)
        Dim safeOperator = NormalizeComparisonOperator(filterItem.Operator)
        Dim matchCondition As String
        If safeOperator = "contains" OrElse safeOperator = "not_contains" Then
            matchCondition = "(ancestor_category.CategoryName LIKE N'%" & escaped & "%' OR ancestor_category.CategoryCode LIKE N'%" & escaped & "%' OR ancestor_path.FullPath LIKE N'%" & escaped & "%')"
        ElseIf safeOperator = "starts_with" Then
            matchCondition = "(ancestor_category.CategoryName LIKE N'" & escaped & "%' OR ancestor_category.CategoryCode LIKE N'" & escaped & "%' OR ancestor_path.FullPath LIKE N'" & escaped & "%')"
        ElseIf safeOperator = "ends_with" Then
            matchCondition = "(ancestor_category.CategoryName LIKE N'%" & escaped & "' OR ancestor_category.CategoryCode LIKE N'%" & escaped & "' OR ancestor_path.FullPath LIKE N'%" & escaped & "')"
        ElseIf safeOperator = "=" OrElse safeOperator = "<>" Then
            ' = and <> compare the unescaped value, with single quotes doubled, exactly against
            ' the name, code or full path.
            matchCondition = "(ancestor_category.CategoryName=N'" & rawValue.Replace("'", "''") & "' OR ancestor_category.CategoryCode=N'" & rawValue.Replace("'", "''") & "' OR ancestor_path.FullPath=N'" & rawValue.Replace("'", "''") & "')"
        Else
            ' Numeric operators, between and unrecognised operators leave the filter out.
            Exit Sub
        End If

        Dim scopedCondition = "EXISTS(SELECT 1 FROM dbo.ViewItemCategoryClosure category_scope INNER JOIN dbo.TblItemCategory ancestor_category ON ancestor_category.CategoryID=category_scope.AncestorCategoryID AND ancestor_category.Del=0 INNER JOIN dbo.ViewItemCategoryPath ancestor_path ON ancestor_path.CategoryID=ancestor_category.CategoryID WHERE category_scope.DescendantCategoryID=" & safeAlias & ".ItemCategoryID AND " & matchCondition & ")"
        conditions.Add(If(safeOperator = "<>" OrElse safeOperator = "not_contains", "NOT " & scopedCondition, scopedCondition))
    End Sub

    ''' <summary>
    ''' Returns true when the expression contains "itemname" in any case, so "it.ItemName"
    ''' qualifies, and so does any mapped expression containing that text.
    ''' </summary>
    Private Shared Function IsItemNameColumnExpression(columnExpression As String) As Boolean
        Dim normalized = (If(columnExpression, "")).Trim().ToLowerInvariant()
        If normalized = "" Then Return False
        Return normalized.Contains("itemname")
    End Function

    ''' <summary>
    ''' Resolves the SQL expression for an item field. Group, category and classification come from
    ''' SilaItemMasterQueryHelper, and other fields come from the schema catalog. When the catalog
    ''' returns "", the fallback column is qualified with the trimmed alias, or left bare when the
    ''' alias is blank. Callers in this class pass only balance, name, cost, id and reorder-level
    ''' fields, so the catalog or the fallback always decides the result.
    ''' </summary>
    Private Shared Function GetItemFieldExpression(canonicalField As String, aliasName As String, fallbackColumnName As String) As String
        If String.Equals(canonicalField, "item_group", StringComparison.OrdinalIgnoreCase) Then
            Return SilaItemMasterQueryHelper.FilterGroupNameExpression(aliasName)
        End If
        If String.Equals(canonicalField, "item_category", StringComparison.OrdinalIgnoreCase) Then
            Return SilaItemMasterQueryHelper.CategoryNameExpression(aliasName)
        End If
        If String.Equals(canonicalField, "item_classification", StringComparison.OrdinalIgnoreCase) Then
            Return SilaItemMasterQueryHelper.FilterClassificationNameExpression(aliasName)
        End If
        Dim mappedExpression = SilaSchemaCatalog.GetCanonicalFieldSqlExpression(canonicalField, aliasName)
        If mappedExpression <> "" Then
            Return mappedExpression
        End If
        Dim safeAlias = (If(aliasName, "")).Trim()
        If safeAlias <> "" Then safeAlias &= "."
        Return safeAlias & fallbackColumnName
    End Function
End Class
