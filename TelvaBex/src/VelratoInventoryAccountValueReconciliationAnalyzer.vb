' Answers Arabic chat requests that compare the inventory account with the value of stock, using
' read-only SQL over ledger and stock tables, and returns a summary message plus a PDF when export
' succeeds. TryProcessMessage screens the text with LooksLikeRequest and checks the
' restricted-reader refusal before calling Analyze. Analyze resolves the account, runs eight
' independent Load queries, takes movement value minus account balance as the difference, and
' passes the results to BuildPdfReport and BuildShortMessage. The Build*Predicate helpers fit each
' query to the optional columns the live schema has. No state is kept beyond AmountTolerance.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Every member is Shared, so callers reach it only through TryProcessMessage.
''' </summary>
Public NotInheritable Class VelratoInventoryAccountValueReconciliationAnalyzer
    ''' <summary>
    ''' The private constructor stops instances from being created, since the type carries no
    ''' per-instance state.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns False when the message is not a reconciliation request, leaving result as Nothing.
    ''' Returns True when it takes the message, with result set either to a refusal or to the
    ''' analysis outcome.
    ''' </summary>
    Public Shared Function TryProcessMessage(chatId As Long, userText As String, logContext As SilaAiLogContext, ByRef result As SilaProcessResult) As Boolean
        result = Nothing

        ' A null or whitespace-only message is rejected before any normalisation or database work.
        Dim text = If(userText, "").Trim()
        If text = "" Then Return False

        Dim normalized = SilaAccountingInsightService.Normalize(text)

        ' Matching runs on the normalised text, but Analyze later gets the trimmed raw text, so
        ' account extraction sees the user's original wording.
        If Not LooksLikeRequest(normalized) Then
            Return False
        End If

        ' The refusal check comes after the request is recognised, so messages this analyzer would
        ' not take are never refused here. A non-Nothing refusal is returned as a handled result
        ' and no query runs.
        Dim restrictedRefusal = SilaTelegramSecrecy.RestrictedReaderRefusal()
        If restrictedRefusal IsNot Nothing Then
            result = restrictedRefusal
            Return True
        End If

        ' Analyze always produces a result object, success or failure, so the message counts as
        ' handled from this point on.
        result = Analyze(chatId, text, logContext)
        Return True
    End Function

    ''' <summary>
    ''' A request must pass three keyword tests and one exclusion, all as plain substring checks on
    ''' the normalised text. It needs a comparison or difference word, an inventory-account phrase
    ''' and a stock-value or warehouse phrase. Any message that mentions invoices is then turned
    ''' away.
    ''' </summary>
    Private Shared Function LooksLikeRequest(normalizedText As String) As Boolean
        Dim text = If(normalizedText, "")
        If text = "" Then Return False

        ' The comparison-word list goes to VelratoCanonicalTerms.ContainsAny, and a False from it
        ' ends the check at once.
        If Not VelratoCanonicalTerms.ContainsAny(text, {
            "قارن",
            "مقارنة",
            "طابق",
            "مطابقة",
            "يطابق",
            "مطابق",
            "لا يطابق",
            "فرق",
            "الفروق",
            "حلل فرق",
            "لماذا"
        }) Then Return False

        ' Both the account group and the balance group must hit. A message that names only the
        ' inventory account without a stock-value or warehouse phrase fails at the next test.
        Dim hasInventoryAccount =
            text.Contains("حساب المخزون") OrElse
            text.Contains("المخزون السلعي") OrElse
            text.Contains("حساب المخزون السلعي") OrElse
            text.Contains("رصيد المخزون السلعي")

        ' Because plain substrings are checked, a bare store word anywhere in the message is
        ' enough for this group.
        Dim hasInventoryBalance =
            text.Contains("قيمة المخزون") OrElse
            text.Contains("قيمة المخازن") OrElse
            text.Contains("ارصدة المخازن") OrElse
            text.Contains("أرصدة المخازن") OrElse
            text.Contains("المخازن") OrElse
            text.Contains("المخزن") OrElse
            text.Contains("مع المخزون") OrElse
            text.Contains("يطابق المخزون") OrElse
            text.Contains("لا يطابق المخزون")

        ' For example, a message that has a comparison word and a store word but no
        ' inventory-account phrase returns False here.
        If Not hasInventoryAccount OrElse Not hasInventoryBalance Then Return False

        ' Messages that mention invoices, singular or plural, are not claimed even when every
        ' earlier test passed.
        If text.Contains("فاتورة") OrElse text.Contains("فواتير") Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Follows a fixed order: resolve the account, load all datasets, compute the totals and the
    ''' match flag, build and export the report, then wrap everything in a success result. Only
    ''' account resolution can end it with a failure result.
    ''' </summary>
    Private Shared Function Analyze(chatId As Long, userText As String, logContext As SilaAiLogContext) As SilaProcessResult
        ' The account text is a phrase pulled from the message, with a default phrase supplied
        ' when nothing usable is found.
        Dim accountText = ExtractInventoryAccountText(userText)
        If accountText = "" Then accountText = "المخزون السلعي"

        ' The phrase is resolved against the chart of accounts through SilaTreeResolver. A Nothing
        ' or unresolved outcome becomes a failure message that lists suggestions.
        Dim accountResolution = SilaTreeResolver.Resolve(New VelratoEntityRef("account") With {.Text = accountText}, "account", logContext)
        If accountResolution Is Nothing OrElse Not accountResolution.IsResolved Then
            Return SilaProcessResult.CreateFailure(BuildAccountResolutionMessage(accountText, accountResolution), "")
        End If

        Dim account = accountResolution.ResolvedEntity
        ' Every ledger query takes the account id as a SQL parameter, so an entity resolved
        ' without an id cannot go further.
        If Not account.Id.HasValue Then
            Return SilaProcessResult.CreateFailure("لم أستطع تحديد رقم حساب المخزون من دليل الحسابات.", "")
        End If

        ' These loads do not depend on one another. The three summary loads return a single row or
        ' Nothing, and the other five return tables.
        Dim accountBalanceRow = LoadInventoryAccountBalance(account.Id.Value, logContext)
        Dim movementSummaryRow = LoadInventoryMovementValueSummary(logContext)
        Dim warehouseSummaryRow = LoadWarehouseInventorySummary(logContext)
        Dim storeValues = LoadInventoryValueByStore(logContext)
        Dim topItems = LoadTopInventoryItems(logContext)
        Dim riskItems = LoadRiskInventoryItems(logContext)
        Dim qaidRows = LoadInventoryAccountQaidRows(account.Id.Value, logContext)
        Dim movementDifferenceRows = LoadMovementQaidDifferenceRows(account.Id.Value, logContext)

        ' SafeDecimal turns a missing row, a missing column or a NULL into 0. If a summary query
        ' returns nothing, its figure enters the comparison as 0.
        Dim accountBalance = SafeDecimal(accountBalanceRow, "InventoryAccountBalance")
        Dim movementValue = SafeDecimal(movementSummaryRow, "ComputedInventoryMovementValue")
        Dim warehouseValue = SafeDecimal(warehouseSummaryRow, "WarehouseInventoryValue")
        ' The sign shows direction: movement 1,000.000 against balance 998.500 gives 1.500,
        ' meaning stock movements exceed the account. The stored warehouse value is reported but
        ' plays no part in the difference.
        Dim difference = movementValue - accountBalance
        ' The bound is inclusive: a difference of exactly 0.001 or -0.001 still counts as matched.
        Dim matched = Math.Abs(difference) <= AmountTolerance

        ' The report is built before export so that it holds the full detail even if export fails.
        Dim report = BuildPdfReport(account, accountBalanceRow, movementSummaryRow, warehouseSummaryRow, storeValues, topItems, riskItems, qaidRows, movementDifferenceRows, accountBalance, movementValue, warehouseValue, difference)

        Dim exportResult As SilaPdfExportResult = Nothing
        ' Export errors are swallowed, and exportResult stays Nothing. The user still gets the
        ' short message, just without an attachment.
        Try
            exportResult = SilaPdfResultExporter.Export(report, logContext)
        Catch ex As Exception
        End Try

        ' A PDF counts as attached only when a non-blank path came back and the file really exists
        ' on disk at that path.
        Dim pdfExists = exportResult IsNot Nothing AndAlso
                        Not String.IsNullOrWhiteSpace(exportResult.DocumentPath) AndAlso
                        System.IO.File.Exists(exportResult.DocumentPath)

        ' pdfExists decides whether the short message says a PDF is attached, so the text always
        ' agrees with what is returned.
        Dim shortMessage = BuildShortMessage(account, accountBalance, movementValue, warehouseValue, difference, matched, pdfExists)
        ' The 1 stands for the reconciliation summary, and each detail table adds its row count.
        ' For example, 3 stores, 100 top items, 4 risk rows, 100 entry lines and 7 difference rows
        ' give 215.
        Dim rowCount = 1 +
                       If(storeValues Is Nothing, 0, storeValues.Rows.Count) +
                       If(topItems Is Nothing, 0, topItems.Rows.Count) +
                       If(riskItems Is Nothing, 0, riskItems.Rows.Count) +
                       If(qaidRows Is Nothing, 0, qaidRows.Rows.Count) +
                       If(movementDifferenceRows Is Nothing, 0, movementDifferenceRows.Rows.Count)

        ' With a PDF, the document path, caption and file name from the export go into the result.
        If pdfExists Then
            Return SilaProcessResult.CreateSuccess(
                shortMessage,
                "inventory_account_vs_warehouse_value_reconciliation",
                rowCount,
                "inventory_account_vs_warehouse_value_reconciliation",
                exportResult.DocumentPath,
                exportResult.DocumentCaption,
                exportResult.DocumentFileName,
                "application/pdf")
        End If

        ' Without a PDF, the same analysis tag and row count are returned, with empty document
        ' fields.
        Return SilaProcessResult.CreateSuccess(
            shortMessage,
            "inventory_account_vs_warehouse_value_reconciliation",
            rowCount,
            "inventory_account_vs_warehouse_value_reconciliation",
            "",
            "",
            "",
            "application/pdf")
    End Function

    ''' <summary>
    ''' Returns one aggregate row for the account and all its descendant accounts.
    ''' InventoryAccountBalance is the sum of ma minus da, and the row also carries the separate ma
    ''' and da totals, the line count and the distinct entry count.
    ''' </summary>
    Private Shared Function LoadInventoryAccountBalance(inventoryAccountId As Integer, logContext As SilaAiLogContext) As DataRow
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@inventory_account_id", SqlDbType.Int) With {.Value = inventoryAccountId}
        }

        ' Each soft-delete predicate comes from the schema inspector under the alias used in the
        ' SQL, so aliases here and in the query text must stay in step.
        Dim qaidLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")
        Dim qaidNoLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "n", "Del")
        ' The tree filter applies only to child rows in the recursion. The requested account
        ' itself is always the anchor, even when it is flagged.
        Dim treeDeletedPredicate = BuildOptionalTreePredicate("child")

        ' AccountScope walks TreeParentID downwards from the requested account. Lines on entries
        ' flagged DocumentWait = 1, on either the line or the header, are left out. An aggregate
        ' with no GROUP BY returns one row even when no lines match, and ISNULL then makes each
        ' sum 0.
        Dim sql =
            "WITH AccountScope AS (" & vbCrLf &
            "    SELECT TreeID" & vbCrLf &
            "    FROM TblTree WITH (NOLOCK)" & vbCrLf &
            "    WHERE TreeID = @inventory_account_id" & vbCrLf &
            "    UNION ALL" & vbCrLf &
            "    SELECT child.TreeID" & vbCrLf &
            "    FROM TblTree child WITH (NOLOCK)" & vbCrLf &
            "    INNER JOIN AccountScope parent ON child.TreeParentID = parent.TreeID" & vbCrLf &
            "    WHERE " & treeDeletedPredicate & vbCrLf &
            ")" & vbCrLf &
            "SELECT" & vbCrLf &
            "  CAST(ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) AS decimal(18,3)) AS InventoryAccountBalance," & vbCrLf &
            "  CAST(ISNULL(SUM(ISNULL(q.ma,0)),0) AS decimal(18,3)) AS TotalDebit," & vbCrLf &
            "  CAST(ISNULL(SUM(ISNULL(q.da,0)),0) AS decimal(18,3)) AS TotalCredit," & vbCrLf &
            "  COUNT(*) AS QaidLineCount," & vbCrLf &
            "  COUNT(DISTINCT q.QaidID) AS QaidCount" & vbCrLf &
            "FROM TblQaid q WITH (NOLOCK)" & vbCrLf &
            "JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID" & vbCrLf &
            "WHERE q.TreeID IN (SELECT TreeID FROM AccountScope)" & vbCrLf &
            "  AND " & qaidLivePredicate & vbCrLf &
            "  AND " & qaidNoLivePredicate & vbCrLf &
            "  AND ISNULL(q.DocumentWait,0) <> 1" & vbCrLf &
            "  AND ISNULL(n.DocumentWait,0) <> 1"

        ' FirstRow yields Nothing when the guard returns no table or an empty one, and later
        ' SafeDecimal calls turn that into 0.
        Return FirstRow(SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "inventory_account_balance"))
    End Function

    ''' <summary>
    ''' Stored stock (StoreMelsavel) valued at the item's current cost, not at movement cost, so it can
    ''' differ from the movement value even when stock quantities agree. Inner joins drop store-item
    ''' rows whose item or store is missing or deleted. StoreID &gt; 0 leaves out store ids of 0 or
    ''' below.
    ''' </summary>
    Private Shared Function LoadWarehouseInventorySummary(logContext As SilaAiLogContext) As DataRow
        ' The three soft-delete predicates cover the item, the store and the store-item row. A row
        ' is counted only when all three pass.
        Dim itemLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblItem", "i", "Del")
        Dim storeLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblStore", "st", "Del")
        Dim storeItemLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblStoreItem", "si", "Del")

        ' ZeroCostItemRows counts rows that hold stock but have an item cost of 0.
        ' NegativeStockRows counts rows with stock below zero. Both help explain why the stored
        ' value differs from the ledger.
        Dim sql =
            "SELECT" & vbCrLf &
            "  CAST(ISNULL(SUM(ISNULL(si.StoreMelsavel,0) * ISNULL(i.ItemCost,0)),0) AS decimal(18,3)) AS WarehouseInventoryValue," & vbCrLf &
            "  COUNT(*) AS StoreItemRows," & vbCrLf &
            "  COUNT(DISTINCT si.ItemID) AS ItemCount," & vbCrLf &
            "  COUNT(DISTINCT si.StoreID) AS StoreCount," & vbCrLf &
            "  SUM(CASE WHEN ISNULL(si.StoreMelsavel,0) <> 0 AND ISNULL(i.ItemCost,0) = 0 THEN 1 ELSE 0 END) AS ZeroCostItemRows," & vbCrLf &
            "  SUM(CASE WHEN ISNULL(si.StoreMelsavel,0) < 0 THEN 1 ELSE 0 END) AS NegativeStockRows" & vbCrLf &
            "FROM TblStoreItem si WITH (NOLOCK)" & vbCrLf &
            "JOIN TblItem i WITH (NOLOCK) ON i.ItemID = si.ItemID" & vbCrLf &
            "JOIN TblStore st WITH (NOLOCK) ON st.StoreID = si.StoreID" & vbCrLf &
            "WHERE " & itemLivePredicate & vbCrLf &
            "  AND st.StoreID>0" & vbLf &
            "  AND " & storeLivePredicate & vbCrLf &
            "  AND " & storeItemLivePredicate

        ' There are no parameters because the query has no user input: it always values all
        ' stores.
        Return FirstRow(SilaReadOnlySqlGuard.ExecuteSelect(sql, New List(Of SqlParameter)(), logContext, "warehouse_inventory_value_summary"))
    End Function

    ''' <summary>
    ''' Values every stock-affecting movement line at its movement cost. For each line, the signed
    ''' quantity from VelratoInventoryMovementSemantics is multiplied by the cost expression, and
    ''' the products are summed into ComputedInventoryMovementValue, the figure Analyze compares
    ''' with the account.
    ''' </summary>
    Private Shared Function LoadInventoryMovementValueSummary(logContext As SilaAiLogContext) As DataRow
        ' The signed-quantity SQL is built for the aliases s and h, so the FROM clause below must
        ' keep those aliases for the sheet and the movement tables.
        Dim signedQtySql = VelratoInventoryMovementSemantics.BuildSignedQuantitySql("s", "h")
        ' This expression and the WHERE conditions are shared with the per-store and per-document
        ' queries, so all three use the same valuation.
        Dim costExpression = BuildMovementCostExpression()
        Dim conditions = BuildMovementValueConditions(logContext)
        Dim whereSql = String.Join(" AND ", conditions.ToArray())

        ' TblFatora is joined on both FatoraID and DocumentType, so a movement line counts only
        ' under the document type it was saved with. ZeroCostMovementRows counts lines with a
        ' nonzero signed quantity whose cost came out as 0.
        Dim sql =
            "SELECT" & vbCrLf &
            "  COUNT(*) AS MovementLines," & vbCrLf &
            "  COUNT(DISTINCT h.ItemID) AS ItemCount," & vbCrLf &
            "  COUNT(DISTINCT h.FatoraID) AS DocumentCount," & vbCrLf &
            "  CAST(ISNULL(SUM(" & signedQtySql & "),0) AS decimal(18,3)) AS NetQty," & vbCrLf &
            "  CAST(ISNULL(SUM((" & signedQtySql & ") * " & costExpression & "),0) AS decimal(18,3)) AS ComputedInventoryMovementValue," & vbCrLf &
            "  SUM(CASE WHEN ISNULL(" & costExpression & ",0) = 0 AND ABS(" & signedQtySql & ") > 0 THEN 1 ELSE 0 END) AS ZeroCostMovementRows" & vbCrLf &
            "FROM TblFatoraHaraka h WITH (NOLOCK)" & vbCrLf &
            "JOIN TblFatora f WITH (NOLOCK) ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType" & vbCrLf &
            "JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType" & vbCrLf &
            "JOIN TblItem i WITH (NOLOCK) ON i.ItemID = h.ItemID" & vbCrLf &
            "WHERE " & whereSql

        Return FirstRow(SilaReadOnlySqlGuard.ExecuteSelect(sql, New List(Of SqlParameter)(), logContext, "inventory_movement_computed_value_summary"))
    End Function

    ''' <summary>
    ''' Splits the movement value by store, using the same conditions and cost as the movement
    ''' summary. Only the 100 stores with the largest absolute value are kept.
    ''' </summary>
    Private Shared Function LoadInventoryValueByStore(logContext As SilaAiLogContext) As DataTable
        Dim signedQtySql = VelratoInventoryMovementSemantics.BuildSignedQuantitySql("s", "h")
        Dim costExpression = BuildMovementCostExpression()
        Dim conditions = BuildMovementValueConditions(logContext)
        Dim whereSql = String.Join(" AND ", conditions.ToArray())
        Dim storeLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblStore", "st", "Del")

        ' The store join is a LEFT JOIN with the soft-delete check inside ON. Movements whose
        ' store is missing or deleted are still valued, under a NULL StoreID and an empty name,
        ' instead of being dropped.
        Dim sql =
            "SELECT TOP 100" & vbCrLf &
            "  st.StoreID," & vbCrLf &
            "  ISNULL(st.StoreName,N'') AS StoreName," & vbCrLf &
            "  COUNT(DISTINCT h.ItemID) AS ItemCount," & vbCrLf &
            "  CAST(ISNULL(SUM(" & signedQtySql & "),0) AS decimal(18,3)) AS TotalQty," & vbCrLf &
            "  CAST(ISNULL(SUM((" & signedQtySql & ") * " & costExpression & "),0) AS decimal(18,3)) AS StoreValue," & vbCrLf &
            "  SUM(CASE WHEN ISNULL(" & costExpression & ",0) = 0 AND ABS(" & signedQtySql & ") > 0 THEN 1 ELSE 0 END) AS ZeroCostRows," & vbCrLf &
            "  SUM(CASE WHEN (" & signedQtySql & ") < 0 THEN 1 ELSE 0 END) AS NegativeRows" & vbCrLf &
            "FROM TblFatoraHaraka h WITH (NOLOCK)" & vbCrLf &
            "JOIN TblFatora f WITH (NOLOCK) ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType" & vbCrLf &
            "JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType" & vbCrLf &
            "JOIN TblItem i WITH (NOLOCK) ON i.ItemID = h.ItemID" & vbCrLf &
            "LEFT JOIN TblStore st WITH (NOLOCK) ON st.StoreID = h.StoreID AND " & storeLivePredicate & vbCrLf &
            "WHERE " & whereSql & vbCrLf &
            "GROUP BY st.StoreID, st.StoreName" & vbCrLf &
            "ORDER BY ABS(SUM((" & signedQtySql & ") * " & costExpression & ")) DESC, st.StoreName"

        ' An empty table stands in when the guard returns Nothing, so BuildPdfReport can loop over
        ' it without a separate check.
        Return If(SilaReadOnlySqlGuard.ExecuteSelect(sql, New List(Of SqlParameter)(), logContext, "inventory_value_by_store"),
                  New DataTable())
    End Function

    ''' <summary>
    ''' Lists the 100 store-item rows with the largest absolute stored value, counting only rows
    ''' whose stock quantity is nonzero.
    ''' </summary>
    Private Shared Function LoadTopInventoryItems(logContext As SilaAiLogContext) As DataTable
        Dim itemLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblItem", "i", "Del")
        Dim storeLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblStore", "st", "Del")
        Dim storeItemLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblStoreItem", "si", "Del")

        ' In Note, the negative-stock label is tested first. A row that is both negative and
        ' zero-cost therefore shows only the negative label, unlike the combined label in the risk
        ' list.
        Dim sql =
            "SELECT TOP 100" & vbCrLf &
            "  si.ItemID," & vbCrLf &
            "  ISNULL(i.ItemName,N'') AS ItemName," & vbCrLf &
            "  ISNULL(st.StoreName,N'') AS StoreName," & vbCrLf &
            "  CAST(ISNULL(si.StoreMelsavel,0) AS decimal(18,3)) AS StoreMelsavel," & vbCrLf &
            "  CAST(ISNULL(i.ItemCost,0) AS decimal(18,3)) AS ItemCost," & vbCrLf &
            "  CAST(ISNULL(si.StoreMelsavel,0) * ISNULL(i.ItemCost,0) AS decimal(18,3)) AS ItemValue," & vbCrLf &
            "  CASE" & vbCrLf &
            "    WHEN ISNULL(si.StoreMelsavel,0) < 0 THEN N'رصيد سالب'" & vbCrLf &
            "    WHEN ISNULL(si.StoreMelsavel,0) <> 0 AND ISNULL(i.ItemCost,0) = 0 THEN N'تكلفة صفر'" & vbCrLf &
            "    ELSE N''" & vbCrLf &
            "  END AS Note" & vbCrLf &
            "FROM TblStoreItem si WITH (NOLOCK)" & vbCrLf &
            "JOIN TblItem i WITH (NOLOCK) ON i.ItemID = si.ItemID" & vbCrLf &
            "JOIN TblStore st WITH (NOLOCK) ON st.StoreID = si.StoreID" & vbCrLf &
            "WHERE " & itemLivePredicate & vbCrLf &
            "  AND st.StoreID>0" & vbLf &
            "  AND " & storeLivePredicate & vbCrLf &
            "  AND " & storeItemLivePredicate & vbCrLf &
            "  AND ISNULL(si.StoreMelsavel,0) <> 0" & vbCrLf &
            "ORDER BY ABS(ISNULL(si.StoreMelsavel,0) * ISNULL(i.ItemCost,0)) DESC, i.ItemName, st.StoreName"

        Return SilaReadOnlySqlGuard.ExecuteSelect(sql, New List(Of SqlParameter)(), logContext, "top_inventory_value_items")
    End Function

    ''' <summary>
    ''' Lists up to 100 store-item rows that have negative stock, or nonzero stock with zero item
    ''' cost, ordered by absolute value.
    ''' </summary>
    Private Shared Function LoadRiskInventoryItems(logContext As SilaAiLogContext) As DataTable
        Dim itemLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblItem", "i", "Del")
        Dim storeLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblStore", "st", "Del")
        Dim storeItemLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblStoreItem", "si", "Del")

        ' The CASE order decides the label: both conditions first, then negative alone, then zero
        ' cost alone. The WHERE clause keeps the ELSE branch from being reached.
        Dim sql =
            "SELECT TOP 100" & vbCrLf &
            "  si.ItemID," & vbCrLf &
            "  ISNULL(i.ItemName,N'') AS ItemName," & vbCrLf &
            "  ISNULL(st.StoreName,N'') AS StoreName," & vbCrLf &
            "  CAST(ISNULL(si.StoreMelsavel,0) AS decimal(18,3)) AS StoreMelsavel," & vbCrLf &
            "  CAST(ISNULL(i.ItemCost,0) AS decimal(18,3)) AS ItemCost," & vbCrLf &
            "  CAST(ISNULL(si.StoreMelsavel,0) * ISNULL(i.ItemCost,0) AS decimal(18,3)) AS ItemValue," & vbCrLf &
            "  CASE" & vbCrLf &
            "    WHEN ISNULL(si.StoreMelsavel,0) < 0 AND ISNULL(i.ItemCost,0) = 0 THEN N'رصيد سالب وتكلفة صفر'" & vbCrLf &
            "    WHEN ISNULL(si.StoreMelsavel,0) < 0 THEN N'رصيد سالب'" & vbCrLf &
            "    WHEN ISNULL(si.StoreMelsavel,0) <> 0 AND ISNULL(i.ItemCost,0) = 0 THEN N'رصيد بتكلفة صفر'" & vbCrLf &
            "    ELSE N''" & vbCrLf &
            "  END AS RiskType" & vbCrLf &
            "FROM TblStoreItem si WITH (NOLOCK)" & vbCrLf &
            "JOIN TblItem i WITH (NOLOCK) ON i.ItemID = si.ItemID" & vbCrLf &
            "JOIN TblStore st WITH (NOLOCK) ON st.StoreID = si.StoreID" & vbCrLf &
            "WHERE " & itemLivePredicate & vbCrLf &
            "  AND st.StoreID>0" & vbLf &
            "  AND " & storeLivePredicate & vbCrLf &
            "  AND " & storeItemLivePredicate & vbCrLf &
            "  AND (" & vbCrLf &
            "      ISNULL(si.StoreMelsavel,0) < 0" & vbCrLf &
            "      OR (ISNULL(si.StoreMelsavel,0) <> 0 AND ISNULL(i.ItemCost,0) = 0)" & vbCrLf &
            "  )" & vbCrLf &
            "ORDER BY ABS(ISNULL(si.StoreMelsavel,0) * ISNULL(i.ItemCost,0)) DESC, i.ItemName, st.StoreName"

        Return If(SilaReadOnlySqlGuard.ExecuteSelect(sql, New List(Of SqlParameter)(), logContext, "inventory_value_risk_items"),
                  New DataTable())
    End Function

    ''' <summary>
    ''' Returns the latest 100 entry lines posted to the account or its descendants, using the same
    ''' scope, soft-delete checks and DocumentWait filter as the balance query.
    ''' </summary>
    Private Shared Function LoadInventoryAccountQaidRows(inventoryAccountId As Integer, logContext As SilaAiLogContext) As DataTable
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@inventory_account_id", SqlDbType.Int) With {.Value = inventoryAccountId}
        }

        Dim qaidLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")
        Dim qaidNoLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "n", "Del")
        Dim treeDeletedPredicate = BuildOptionalTreePredicate("child")

        ' Sheet and tree joins are LEFT JOINs, so a line with no sheet still shows up, with a
        ' fixed source label. The line's own Note is used unless it is NULL or empty, in which
        ' case the header QaidNote is used. Ties on DocumentDate are broken by the highest QaidID.
        Dim sql =
            "WITH AccountScope AS (" & vbCrLf &
            "    SELECT TreeID" & vbCrLf &
            "    FROM TblTree WITH (NOLOCK)" & vbCrLf &
            "    WHERE TreeID = @inventory_account_id" & vbCrLf &
            "    UNION ALL" & vbCrLf &
            "    SELECT child.TreeID" & vbCrLf &
            "    FROM TblTree child WITH (NOLOCK)" & vbCrLf &
            "    INNER JOIN AccountScope parent ON child.TreeParentID = parent.TreeID" & vbCrLf &
            "    WHERE " & treeDeletedPredicate & vbCrLf &
            ")" & vbCrLf &
            "SELECT TOP 100" & vbCrLf &
            "  q.QaidID," & vbCrLf &
            "  CONVERT(NVARCHAR(100), n.DocumentNo) AS DocumentNo," & vbCrLf &
            "  CONVERT(date, n.DocumentDate) AS DocumentDate," & vbCrLf &
            "  ISNULL(t.TreeNum,N'') + N' - ' + ISNULL(t.TreeName,N'') AS AccountName," & vbCrLf &
            "  CAST(ISNULL(q.ma,0) AS decimal(18,3)) AS Debit," & vbCrLf &
            "  CAST(ISNULL(q.da,0) AS decimal(18,3)) AS Credit," & vbCrLf &
            "  CAST(ISNULL(q.ma,0)-ISNULL(q.da,0) AS decimal(18,3)) AS NetAmount," & vbCrLf &
            "  ISNULL(s.SheetName,N'قيود مالية') AS SourceName," & vbCrLf &
            "  ISNULL(NULLIF(q.Note,N''), ISNULL(n.QaidNote,N'')) AS Note" & vbCrLf &
            "FROM TblQaid q WITH (NOLOCK)" & vbCrLf &
            "JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID" & vbCrLf &
            "LEFT JOIN TblTree t WITH (NOLOCK) ON t.TreeID = q.TreeID" & vbCrLf &
            "LEFT JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = n.DocumentType" & vbCrLf &
            "WHERE q.TreeID IN (SELECT TreeID FROM AccountScope)" & vbCrLf &
            "  AND " & qaidLivePredicate & vbCrLf &
            "  AND " & qaidNoLivePredicate & vbCrLf &
            "  AND ISNULL(q.DocumentWait,0) <> 1" & vbCrLf &
            "  AND ISNULL(n.DocumentWait,0) <> 1" & vbCrLf &
            "ORDER BY n.DocumentDate DESC, q.QaidID DESC"

        Return SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "inventory_account_qaid_rows")
    End Function

    ''' <summary>
    ''' Compares, per stock document, its movement value with the account lines in the entry linked
    ''' through the document's QaidID. It returns up to 100 documents where the two disagree or the
    ''' link is missing.
    ''' </summary>
    Private Shared Function LoadMovementQaidDifferenceRows(inventoryAccountId As Integer, logContext As SilaAiLogContext) As DataTable
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@inventory_account_id", SqlDbType.Int) With {.Value = inventoryAccountId}
        }

        Dim signedQtySql = VelratoInventoryMovementSemantics.BuildSignedQuantitySql("s", "h")
        Dim costExpression = BuildMovementCostExpression()
        Dim conditions = BuildMovementValueConditions(logContext)
        Dim whereSql = String.Join(" AND ", conditions.ToArray())
        Dim qaidLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaid", "q", "Del")
        Dim qaidNoLivePredicate = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblQaidNo", "n", "Del")
        Dim treeDeletedPredicate = BuildOptionalTreePredicate("child")

        ' StockMovement sums signed quantity and value per document. QaidAccount sums ma minus da
        ' per entry, counting only lines in the account scope. Documents with no QaidID are kept
        ' unless their canonical type is 6. Documents whose entry has no account lines are kept,
        ' as are those whose gap exceeds 0.001. Each document is compared with its entry's whole
        ' total, so two documents sharing one entry are each set against the full sum. For
        ' example, StockValue 500.000 against QaidValue 499.000 is listed with Difference 1.000.
        Dim sql =
            "WITH AccountScope AS (" & vbCrLf &
            "    SELECT TreeID" & vbCrLf &
            "    FROM TblTree WITH (NOLOCK)" & vbCrLf &
            "    WHERE TreeID = @inventory_account_id" & vbCrLf &
            "    UNION ALL" & vbCrLf &
            "    SELECT child.TreeID" & vbCrLf &
            "    FROM TblTree child WITH (NOLOCK)" & vbCrLf &
            "    INNER JOIN AccountScope parent ON child.TreeParentID = parent.TreeID" & vbCrLf &
            "    WHERE " & treeDeletedPredicate & vbCrLf &
            ")," & vbCrLf &
            "StockMovement AS (" & vbCrLf &
            "    SELECT" & vbCrLf &
            "      f.FatoraID," & vbCrLf &
            "      f.DocumentType," & vbCrLf &
            "      s.DocumentType AS CanonicalDocumentType," & vbCrLf &
            "      f.QaidID," & vbCrLf &
            "      CONVERT(NVARCHAR(100), f.DocumentNo) AS DocumentNo," & vbCrLf &
            "      CONVERT(date, f.DocumentDate) AS DocumentDate," & vbCrLf &
            "      ISNULL(s.SheetName,N'') AS SheetName," & vbCrLf &
            "      CAST(SUM(" & signedQtySql & ") AS decimal(18,3)) AS NetQty," & vbCrLf &
            "      CAST(SUM((" & signedQtySql & ") * " & costExpression & ") AS decimal(18,3)) AS StockValue" & vbCrLf &
            "    FROM TblFatoraHaraka h WITH (NOLOCK)" & vbCrLf &
            "    JOIN TblFatora f WITH (NOLOCK) ON f.FatoraID = h.FatoraID AND f.DocumentType = h.DocumentType" & vbCrLf &
            "    JOIN TblSheet s WITH (NOLOCK) ON s.SheetID = f.DocumentType" & vbCrLf &
            "    JOIN TblItem i WITH (NOLOCK) ON i.ItemID = h.ItemID" & vbCrLf &
            "    WHERE " & whereSql & vbCrLf &
            "    GROUP BY f.FatoraID, f.DocumentType, s.DocumentType, f.QaidID, f.DocumentNo, f.DocumentDate, s.SheetName" & vbCrLf &
            ")," & vbCrLf &
            "QaidAccount AS (" & vbCrLf &
            "    SELECT q.QaidID," & vbCrLf &
            "           CAST(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) AS decimal(18,3)) AS QaidValue" & vbCrLf &
            "    FROM TblQaid q WITH (NOLOCK)" & vbCrLf &
            "    JOIN TblQaidNo n WITH (NOLOCK) ON n.QaidID = q.QaidID" & vbCrLf &
            "    WHERE q.TreeID IN (SELECT TreeID FROM AccountScope)" & vbCrLf &
            "      AND " & qaidLivePredicate & vbCrLf &
            "      AND " & qaidNoLivePredicate & vbCrLf &
            "      AND ISNULL(q.DocumentWait,0) <> 1" & vbCrLf &
            "      AND ISNULL(n.DocumentWait,0) <> 1" & vbCrLf &
            "    GROUP BY q.QaidID" & vbCrLf &
            ")" & vbCrLf &
            "SELECT TOP 100" & vbCrLf &
            "  sm.FatoraID," & vbCrLf &
            "  sm.DocumentNo," & vbCrLf &
            "  sm.DocumentDate," & vbCrLf &
            "  sm.SheetName," & vbCrLf &
            "  sm.CanonicalDocumentType," & vbCrLf &
            "  sm.QaidID," & vbCrLf &
            "  sm.NetQty," & vbCrLf &
            "  sm.StockValue," & vbCrLf &
            "  ISNULL(qa.QaidValue,0) AS QaidValue," & vbCrLf &
            "  CAST(sm.StockValue - ISNULL(qa.QaidValue,0) AS decimal(18,3)) AS Difference," & vbCrLf &
            "  CASE" & vbCrLf &
            "    WHEN sm.CanonicalDocumentType = 6 AND ISNULL(sm.QaidID,0) = 0 THEN N'مخزون أول المدة يعتمد على قيد افتتاحي يدوي'" & vbCrLf &
            "    WHEN ISNULL(sm.QaidID,0) = 0 THEN N'حركة مخزون بلا قيد مرتبط'" & vbCrLf &
            "    WHEN qa.QaidID IS NULL THEN N'القيد لا يحتوي حساب المخزون السلعي'" & vbCrLf &
            "    WHEN ABS(sm.StockValue - ISNULL(qa.QaidValue,0)) > 0.001 THEN N'فرق بين قيمة حركة المخزون وقيد حساب المخزون'" & vbCrLf &
            "    ELSE N'مطابق'" & vbCrLf &
            "  END AS IssueType" & vbCrLf &
            "FROM StockMovement sm" & vbCrLf &
            "LEFT JOIN QaidAccount qa ON qa.QaidID = sm.QaidID" & vbCrLf &
            "WHERE (sm.CanonicalDocumentType <> 6 AND ISNULL(sm.QaidID,0) = 0)" & vbCrLf &
            "   OR (ISNULL(sm.QaidID,0) <> 0 AND qa.QaidID IS NULL)" & vbCrLf &
            "   OR (ISNULL(sm.QaidID,0) <> 0 AND ABS(sm.StockValue - ISNULL(qa.QaidValue,0)) > 0.001)" & vbCrLf &
            "ORDER BY ABS(sm.StockValue - ISNULL(qa.QaidValue,0)) DESC, sm.DocumentDate DESC, sm.FatoraID DESC"

        ' As with the other table loads, Nothing from the guard becomes an empty table, which the
        ' report later fills with a placeholder row.
        Return If(SilaReadOnlySqlGuard.ExecuteSelect(sql, parameters, logContext, "inventory_movement_qaid_differences"),
                  New DataTable())
    End Function

    ''' <summary>
    ''' Fills a ten-column table report in a fixed section order: six summary rows, stores, top
    ''' items, risk items, entry lines, document differences, then a closing recommendation row.
    ''' Values go into positional cells, so each AddRow call must follow the column order set by
    ''' AddColumns.
    ''' </summary>
    Private Shared Function BuildPdfReport(account As VelratoEntityRef,
                                           accountBalanceRow As DataRow,
                                           movementSummaryRow As DataRow,
                                           warehouseSummaryRow As DataRow,
                                           storeValues As DataTable,
                                           topItems As DataTable,
                                           riskItems As DataTable,
                                           qaidRows As DataTable,
                                           movementDifferenceRows As DataTable,
                                           accountBalance As Decimal,
                                           movementValue As Decimal,
                                           storedWarehouseValue As Decimal,
                                           difference As Decimal) As SilaGenericTableReport
        Dim reportTitle = "مطابقة حساب المخزون السلعي مع قيمة المخزون"

        ' The file name carries a timestamp down to milliseconds, which keeps repeated runs apart.
        ' SourceRowCount uses 6 for the six fixed summary rows, while the result in Analyze counts
        ' 1.
        Dim report As New SilaGenericTableReport With {
            .Title = reportTitle,
            .Caption = reportTitle,
            .FileName = "inventory_account_value_reconciliation_" & DateTime.Now.ToString("yyyyMMdd_HHmmssfff", CultureInfo.InvariantCulture) & ".pdf",
            .ExecutedAt = DateTime.Now,
            .SuppressFooter = True,
            .UseGrayHeader = True,
            .SourceRowCount = 6 +
                     If(storeValues Is Nothing, 0, storeValues.Rows.Count) +
                     If(topItems Is Nothing, 0, topItems.Rows.Count) +
                     If(riskItems Is Nothing, 0, riskItems.Rows.Count) +
                     If(qaidRows Is Nothing, 0, qaidRows.Rows.Count) +
                     If(movementDifferenceRows Is Nothing, 0, movementDifferenceRows.Rows.Count)
        }

        ' The metadata lines describe in the report how each side of the comparison is computed.
        With report
            .MetadataLines.Add("حساب المخزون: " & BuildEntityLabel(account))
            .MetadataLines.Add("أساس قيمة المخزون: جميع حركات TblFatoraHaraka المؤثرة في المخزون * تكلفة الحركة")
            .MetadataLines.Add("أساس رصيد الحساب: TblQaid.ma - TblQaid.da بالعملة الأساسية فقط")
            .MetadataLines.Add("الوضع: قراءة فقط")
        End With

        ' Columns must exist before any row is added, because each row's cells are matched to
        ' columns by position.
        AddColumns(report)

        ' In these summary rows the Debit, Credit and Quantity slots are reused for counts.
        ' Document count goes in the credit slot, item or row counts go in the quantity slot, and
        ' the entry count goes in the quantity slot of the account row.
        AddRow(report, "ملخص المطابقة", "رصيد حساب المخزون السلعي", "", "", "", "", "", "", FormatAmount(accountBalance), "")
        AddRow(report, "ملخص المطابقة", "قيمة المخزون المحسوبة من جميع الحركات", "", "", "", "", SafeString(movementSummaryRow, "DocumentCount"), SafeString(movementSummaryRow, "ItemCount"), FormatAmount(movementValue), "عدد السطور: " & SafeString(movementSummaryRow, "MovementLines") & " | تكلفة صفر: " & SafeString(movementSummaryRow, "ZeroCostMovementRows"))
        AddRow(report, "ملخص المطابقة", "قيمة أرصدة المخازن المحفوظة", "", "", "", "", SafeString(warehouseSummaryRow, "StoreCount"), SafeString(warehouseSummaryRow, "ItemCount"), FormatAmount(storedWarehouseValue), "مؤشر ثانوي للمراجعة")
        AddRow(report, "ملخص المطابقة", "الفرق", "", "", "", "", "", "", FormatAmount(difference), If(Math.Abs(difference) <= AmountTolerance, "مطابق ضمن هامش 0.001", "فرق يحتاج مراجعة"))
        AddRow(report, "ملخص الحسابات", "حركة حساب المخزون", "", "", "", FormatAmount(SafeDecimal(accountBalanceRow, "TotalDebit")), FormatAmount(SafeDecimal(accountBalanceRow, "TotalCredit")), SafeString(accountBalanceRow, "QaidCount"), FormatAmount(accountBalance), "عدد السطور: " & SafeString(accountBalanceRow, "QaidLineCount"))
        AddRow(report, "ملخص المخازن", "مؤشرات أرصدة المخازن", "", "", "", "", "", SafeString(warehouseSummaryRow, "StoreItemRows"), FormatAmount(storedWarehouseValue), "تكلفة صفر: " & SafeString(warehouseSummaryRow, "ZeroCostItemRows") & " | أرصدة سالبة: " & SafeString(warehouseSummaryRow, "NegativeStockRows"))

        ' An empty or missing store table adds no rows, so this section disappears from the report
        ' instead of showing a placeholder.
        If storeValues IsNot Nothing Then
            For Each row As DataRow In storeValues.Rows
                AddRow(report, "قيمة المخزون حسب المخزن", SafeString(row, "StoreName"), "", SafeString(row, "StoreID"), "", "", "", SafeString(row, "ItemCount"), FormatAmount(SafeDecimal(row, "StoreValue")), "تكلفة صفر: " & SafeString(row, "ZeroCostRows") & " | سالب: " & SafeString(row, "NegativeRows"))
            Next
        End If

        If topItems IsNot Nothing Then
            For Each row As DataRow In topItems.Rows
                AddRow(report, "أعلى الأصناف قيمة", SafeString(row, "ItemID") & " - " & SafeString(row, "ItemName"), "", SafeString(row, "StoreName"), FormatAmount(SafeDecimal(row, "StoreMelsavel")), "", "", FormatAmount(SafeDecimal(row, "ItemCost")), FormatAmount(SafeDecimal(row, "ItemValue")), SafeString(row, "Note"))
            Next
        End If

        ' The risk and difference sections always appear: when their table is missing or empty, a
        ' single explanatory row takes the place of the details.
        If riskItems IsNot Nothing AndAlso riskItems.Rows.Count > 0 Then
            For Each row As DataRow In riskItems.Rows
                AddRow(report, "مؤشرات خطر مخزنية", SafeString(row, "ItemID") & " - " & SafeString(row, "ItemName"), "", SafeString(row, "StoreName"), FormatAmount(SafeDecimal(row, "StoreMelsavel")), "", "", FormatAmount(SafeDecimal(row, "ItemCost")), FormatAmount(SafeDecimal(row, "ItemValue")), SafeString(row, "RiskType"))
            Next
        Else
            AddRow(report, "مؤشرات خطر مخزنية", "لا توجد مؤشرات تكلفة صفر أو رصيد سالب واضحة", "", "", "", "", "", "", "", "")
        End If

        If qaidRows IsNot Nothing Then
            For Each row As DataRow In qaidRows.Rows
                AddRow(report, "قيود حساب المخزون", "قيد " & SafeString(row, "QaidID"), SafeString(row, "DocumentDate"), SafeString(row, "DocumentNo"), SafeString(row, "SourceName"), FormatAmount(SafeDecimal(row, "Debit")), FormatAmount(SafeDecimal(row, "Credit")), "", FormatAmount(SafeDecimal(row, "NetAmount")), SafeString(row, "Note"))
            Next
        End If

        ' Each difference row puts the net quantity in the quantity slot and the signed value gap
        ' in the amount slot, with the issue label as the note.
        If movementDifferenceRows IsNot Nothing AndAlso movementDifferenceRows.Rows.Count > 0 Then
            For Each row As DataRow In movementDifferenceRows.Rows
                AddRow(report, "فروقات حركة المخزون مع القيود", "فاتورة/حركة " & SafeString(row, "FatoraID"), SafeString(row, "DocumentDate"), SafeString(row, "DocumentNo"), SafeString(row, "SheetName") & " | قيد " & SafeString(row, "QaidID"), "", "", SafeString(row, "NetQty"), FormatAmount(SafeDecimal(row, "Difference")), SafeString(row, "IssueType"))
            Next
        Else
            AddRow(report, "فروقات حركة المخزون مع القيود", "لا توجد فروقات تفصيلية واضحة", "", "", "", "", "", "", "", "مخزون أول المدة غير المرتبط بقيد لا يعد خطأ إذا قابله قيد افتتاحي يدوي مطابق.")
        End If

        ' The closing row is added on every run, after all detail sections.
        AddRow(report, "توصية", "قراءة فقط", "", "", "", "", "", "", "", "إذا ظهر فرق، راجع حركات المخزون التي بلا قيد، القيود التي لا تحتوي حساب المخزون، التكلفة الصفرية، والقيود اليدوية على حساب المخزون. لم يتم تعديل أي بيانات.")

        Return report
    End Function

    ''' <summary>
    ''' Defines ten columns whose order fixes the cell positions used by AddRow. Adding, removing or
    ''' reordering a column means changing every AddRow call to match.
    ''' </summary>
    Private Shared Sub AddColumns(report As SilaGenericTableReport)
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "SectionName", .Caption = "القسم", .Alignment = "right", .Width = 145})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "ItemName", .Caption = "البند", .Alignment = "right", .Width = 190})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "DocumentDate", .Caption = "التاريخ", .Alignment = "center", .Width = 80})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "Reference", .Caption = "المرجع", .Alignment = "center", .Width = 90})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "SourceName", .Caption = "المصدر / المخزن", .Alignment = "right", .Width = 160})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "Debit", .Caption = "مدين", .Alignment = "right", .Width = 90})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "Credit", .Caption = "دائن", .Alignment = "right", .Width = 90})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "Quantity", .Caption = "عدد / تكلفة", .Alignment = "right", .Width = 90})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "Amount", .Caption = "قيمة", .Alignment = "right", .Width = 105})
        report.Columns.Add(New SilaGenericTableColumn With {.FieldName = "Note", .Caption = "ملاحظة / توصية", .Alignment = "right", .Width = 240})
    End Sub

    ''' <summary>
    ''' Builds a row with exactly ten cells in column order, turning each Nothing argument into an
    ''' empty string so every cell is filled.
    ''' </summary>
    Private Shared Sub AddRow(report As SilaGenericTableReport,
                              sectionName As String,
                              itemName As String,
                              documentDate As String,
                              reference As String,
                              sourceName As String,
                              debit As String,
                              credit As String,
                              quantity As String,
                              amount As String,
                              note As String)
        report.Rows.Add(New SilaGenericTableRow With {
            .Cells = New List(Of String) From {
                If(sectionName, ""),
                If(itemName, ""),
                If(documentDate, ""),
                If(reference, ""),
                If(sourceName, ""),
                If(debit, ""),
                If(credit, ""),
                If(quantity, ""),
                If(amount, ""),
                If(note, "")
            }
        })
    End Sub

    ''' <summary>
    ''' Builds the chat reply: a header, the account label, the three values and the difference, a
    ''' verdict from matched, an optional direction line, an optional attachment line and a
    ''' read-only note.
    ''' </summary>
    Private Shared Function BuildShortMessage(account As VelratoEntityRef,
                                              accountBalance As Decimal,
                                              movementValue As Decimal,
                                              storedWarehouseValue As Decimal,
                                              difference As Decimal,
                                              matched As Boolean,
                                              pdfAttached As Boolean) As String
        Dim builder As New Text.StringBuilder()
        builder.AppendLine("مطابقة حساب المخزون السلعي مع قيمة المخزون")
        builder.AppendLine()
        builder.AppendLine("حساب المخزون: " & BuildEntityLabel(account))
        builder.AppendLine("رصيد الحساب: " & FormatAmount(accountBalance))
        builder.AppendLine("قيمة المخزون المحسوبة من الحركات: " & FormatAmount(movementValue))
        builder.AppendLine("قيمة أرصدة المخازن المحفوظة: " & FormatAmount(storedWarehouseValue))
        builder.AppendLine("الفرق: " & FormatAmount(difference))
        builder.AppendLine()
        builder.AppendLine("النتيجة: " & If(matched, "رصيد حساب المخزون مطابق لقيمة المخزون ضمن هامش 0.001.", "يوجد فرق يحتاج مراجعة."))

        ' A direction line is written only when the difference is outside the tolerance, matching
        ' the verdict. For example, 1.500 reports movements as higher, -0.250 reports the account
        ' as higher, and 0.001 adds no line.
        If difference > AmountTolerance Then
            builder.AppendLine("اتجاه الفرق: قيمة حركات المخزون أكبر من رصيد الحساب.")
        ElseIf difference < -AmountTolerance Then
            builder.AppendLine("اتجاه الفرق: رصيد الحساب أكبر من قيمة حركات المخزون.")
        End If

        If pdfAttached Then builder.AppendLine("تم إرفاق تقرير PDF بالتفاصيل.")
        builder.AppendLine("هذا تحليل قراءة فقط ولم يتم تعديل أي بيانات.")

        ' Trim removes the trailing line break left by the last AppendLine.
        Return builder.ToString().Trim()
    End Function

    ''' <summary>
    ''' Pulls the account phrase out of the message, falling back step by step to fixed default
    ''' phrases. In the shown code it never returns an empty string.
    ''' </summary>
    Private Shared Function ExtractInventoryAccountText(userText As String) As String
        ' Date expressions are removed first so that a date after the account name does not end up
        ' in the captured phrase.
        Dim text = SilaDateRangeResolver.StripDateExpressions(If(userText, ""))

        ' Captures the shortest text after the first occurrence of the account word, stopping
        ' before a comparison word that follows whitespace, or at the end of the string. For
        ' example, with "قارن حساب المخزون السلعي مع قيمة المخزون" the capture is "المخزون
        ' السلعي".
        Dim match = Regex.Match(
            text,
            "(?:حساب)\s+(.+?)(?:\s+مع|\s+مقارنة|\s+مقابل|\s+يطابق|\s+لا\s+يطابق|\s+وقيمة|\s+قيمة|$)",
            RegexOptions.IgnoreCase)

        If match.Success Then
            Dim candidate = CleanupAccountText(match.Groups(1).Value)
            If candidate <> "" Then Return candidate
        End If

        ' This fallback is reached only when the regex fails or cleanup leaves nothing. The longer
        ' phrase is checked first, so it wins over the shorter one.
        Dim normalized = SilaAccountingInsightService.Normalize(text)
        If normalized.Contains("المخزون السلعي") Then Return "المخزون السلعي"
        If normalized.Contains("حساب المخزون") Then Return "المخزون"

        Return "المخزون السلعي"
    End Function

    ''' <summary>
    ''' Removes listed noise words that stand alone, then fills in the default phrase when little is
    ''' left. For example, "المخزون السلعي" loses the noise word "المخزون", leaves "السلعي", and so
    ''' returns "المخزون السلعي".
    ''' </summary>
    Private Shared Function CleanupAccountText(value As String) As String
        Dim text = If(value, "")
        Dim noise = {"قارن", "مقارنة", "طابق", "مطابقة", "رصيد", "قيمة", "المخازن", "المخزون", "مع", "في"}

        For Each item In noise
            ' The pattern needs whitespace or a string boundary on both sides, so a noise word is
            ' removed only as a whole word, not as part of a longer word.
            text = Regex.Replace(text, "(^|\s)" & Regex.Escape(item) & "(\s|$)", " ", RegexOptions.IgnoreCase)
        Next

        ' Runs of spaces left by the replacements collapse to one space before the emptiness test.
        ' The final Trim also strips colons and hyphens from the ends.
        text = Regex.Replace(text, "\s+", " ").Trim()
        If text = "" OrElse text = "السلعي" Then Return "المخزون السلعي"
        Return text.Trim(" "c, ":"c, "-"c)
    End Function

    ''' <summary>
    ''' Returns the WHERE fragments shared by every movement-valuation query, for the aliases f, i,
    ''' s and h. Callers join them with AND, so each entry must be a complete boolean expression.
    ''' That is why the optional builders return "1 = 1" when a column is missing.
    ''' </summary>
    Private Shared Function BuildMovementValueConditions(logContext As SilaAiLogContext) As List(Of String)
        Dim conditions As New List(Of String) From {
            SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblFatora", "f", "Del"),
            SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblItem", "i", "Del"),
            "ISNULL(f.DocumentWait, 0) <> 1",
            BuildOptionalStopHarakaPredicate("s"),
            BuildOptionalHideRowPredicate("h"),
            BuildOptionalItemTypePredicate("i"),
            "s.DocumentType NOT IN (" & VelratoInventoryMovementSemantics.GetExcludedDocumentTypesSqlList() & ")"
        }

        ' A sheet-permission condition on the document type is added only when the permission
        ' service returns one, limiting the movements valued to the sheets the current context may
        ' see.
        Dim permissionSql = SilaPermissionService.BuildCurrentSheetPermissionCondition("f.DocumentType", logContext, "inventory_account_value_reconciliation")
        If permissionSql <> "" Then conditions.Add(permissionSql)

        Return conditions
    End Function

    ''' <summary>
    ''' When the movement table has its own ItemCost, a nonzero line cost is used and the item
    ''' master cost is the fallback. For example, a line cost of 0 with a master cost of 12.5 gives
    ''' 12.5, and a line cost of 10 gives 10.
    ''' </summary>
    Private Shared Function BuildMovementCostExpression() As String
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblFatoraHaraka", "ItemCost") Then
            Return "ISNULL(NULLIF(h.ItemCost,0), ISNULL(i.ItemCost,0))"
        End If

        Return "ISNULL(i.ItemCost,0)"
    End Function

    ''' <summary>
    ''' Leaves out sheets with StopFatoraHaraka set to 1, when that column exists.
    ''' </summary>
    Private Shared Function BuildOptionalStopHarakaPredicate(aliasName As String) As String
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblSheet", "StopFatoraHaraka") Then
            Return "ISNULL(" & aliasName & ".StopFatoraHaraka,0) <> 1"
        End If

        Return "1 = 1"
    End Function

    ''' <summary>
    ''' Hidden rows are normally left out. When WasteOfIDNumber also exists, a hidden row with a
    ''' non-NULL WasteOfIDNumber is still counted.
    ''' </summary>
    Private Shared Function BuildOptionalHideRowPredicate(aliasName As String) As String
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblFatoraHaraka", "HideRow") Then
            If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblFatoraHaraka", "WasteOfIDNumber") Then
                Return "(ISNULL(" & aliasName & ".HideRow,0) = 0 OR " & aliasName & ".WasteOfIDNumber IS NOT NULL)"
            End If

            Return "ISNULL(" & aliasName & ".HideRow,0) = 0"
        End If

        Return "1 = 1"
    End Function

    ''' <summary>
    ''' Leaves out items whose ItemType is 1, when that column exists. NULL is treated as 0 and
    ''' passes.
    ''' </summary>
    Private Shared Function BuildOptionalItemTypePredicate(aliasName As String) As String
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblItem", "ItemType") Then
            Return "ISNULL(" & aliasName & ".ItemType,0) <> 1"
        End If

        Return "1 = 1"
    End Function

    ''' <summary>
    ''' Lists up to 8 suggestions, each shown as SecondaryLabel then Label. Null entries are skipped
    ''' without counting toward the limit, and the list ends with an example phrasing.
    ''' </summary>
    Private Shared Function BuildAccountResolutionMessage(accountText As String, resolution As SilaEntityResolutionResult) As String
        Dim builder As New Text.StringBuilder()
        builder.AppendLine("لم أستطع تحديد حساب المخزون المطلوب:")
        builder.AppendLine("«" & accountText & "»")

        ' Without suggestions the message goes straight from the unresolved text to the example
        ' line.
        If resolution IsNot Nothing AndAlso resolution.Suggestions IsNot Nothing AndAlso resolution.Suggestions.Count > 0 Then
            builder.AppendLine()
            builder.AppendLine("اقتراحات قريبة:")
            Dim index = 0
            For Each item In resolution.Suggestions
                If item Is Nothing Then Continue For

                builder.AppendLine("- " & item.SecondaryLabel & " - " & item.Label)
                index += 1
                If index >= 8 Then Exit For
            Next
        End If

        builder.AppendLine()
        builder.AppendLine("اكتب مثلاً: قارن حساب المخزون السلعي مع قيمة المخزون.")

        Return builder.ToString().Trim()
    End Function

    ''' <summary>
    ''' Builds the filter for child accounts in the AccountScope recursion. An empty alias falls
    ''' back to "t".
    ''' </summary>
    Private Shared Function BuildOptionalTreePredicate(aliasName As String) As String
        Dim prefix = If(aliasName, "").Trim()
        If prefix = "" Then prefix = "t"

        ' Del is preferred. HideTree is used only when Del is absent, and the two are never
        ' combined.
        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblTree", "Del") Then
            Return "ISNULL(" & prefix & ".Del,0) <> 1"
        End If

        If SilaRuntimeSchemaInspector.HasDatabaseColumn("TblTree", "HideTree") Then
            Return "ISNULL(" & prefix & ".HideTree,0) <> 1"
        End If

        Return "1 = 1"
    End Function

    ''' <summary>
    ''' Both a missing table and an empty one map to Nothing, which SafeString and SafeDecimal treat
    ''' as blank or 0.
    ''' </summary>
    Private Shared Function FirstRow(dt As DataTable) As DataRow
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Prefers "code - name", then "id - name", then the name alone, and finally the id text. An
    ''' entity with none of these gives an empty string.
    ''' </summary>
    Private Shared Function BuildEntityLabel(entity As VelratoEntityRef) As String
        If entity Is Nothing Then Return ""

        Dim idText = If(entity.Id.HasValue, entity.Id.Value.ToString(CultureInfo.InvariantCulture), "")
        Dim code = If(entity.Code, "").Trim()
        Dim name = If(entity.Name, "").Trim()

        If code <> "" AndAlso name <> "" Then Return code & " - " & name
        If idText <> "" AndAlso name <> "" Then Return idText & " - " & name
        If name <> "" Then Return name
        Return idText
    End Function

    ''' <summary>
    ''' Returns an empty string when the row, the column or the value is missing. Other values are
    ''' formatted with the invariant culture, so numbers and dates do not change with the server
    ''' locale.
    ''' </summary>
    Private Shared Function SafeString(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse String.IsNullOrWhiteSpace(columnName) Then Return ""
        If row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return ""
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns 0 when the row, the column or the value is missing, or when parsing fails.
    ''' </summary>
    Private Shared Function SafeDecimal(row As DataRow, columnName As String) As Decimal
        If row Is Nothing OrElse String.IsNullOrWhiteSpace(columnName) Then Return 0D
        If row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return 0D

        Dim value As Decimal
        ' Parsing with the invariant culture comes first, matching how the value was turned into
        ' text. The current-culture parse below is tried only when this one fails.
        If Decimal.TryParse(Convert.ToString(row(columnName), CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, value) Then
            Return value
        End If

        If Decimal.TryParse(Convert.ToString(row(columnName)), value) Then Return value
        Return 0D
    End Function

    ''' <summary>
    ''' Always shows three decimals with invariant separators, matching the decimal(18,3) SQL
    ''' results. For example, 1234.5 becomes "1,234.500".
    ''' </summary>
    Private Shared Function FormatAmount(value As Decimal) As String
        Return value.ToString("#,##0.000", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' One unit in the third decimal, the same scale as the SQL casts. The SQL difference filter
    ''' and the user-facing texts write 0.001 separately, so changing this value means updating them
    ''' as well.
    ''' </summary>
    Private Const AmountTolerance As Decimal = 0.001D
End Class
