' Prices the zero-valued, production-capped lines of an order and carries that price onward inside
' the caller's transaction. UnpricedLines and IsUnpricedLine decide which lines qualify.
' PriceOrder validates the input, the permission and the document, locks it, writes the entered
' prices onto those lines and recomputes the order header through RefreshHeaderTotals. When the
' settings call for re-rating, it also revalues linked receipt lines that still have no ItemCost,
' refreshes each touched receipt header, and rebuilds or defers their journals. It then refreshes
' stock and item costs and restamps ItemCost on linked permit lines. Every read and write goes
' through the connection and transaction the caller passes in.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
''' <summary>
''' تسعير أسطر أمر البيع غير المسعَّرة.
'''
''' أمر البيع لا يسعَّر وقت إنشائه في تدفق إدخال الفواتير العادي، بل قد يُسلَّم للتصنيع
''' بلا شراء مسبق؛ لذا يُسعَّر لاحقًا بصلاحية منفصلة. السعر المدخل يبقى على كامل
''' كميات الأمر.
'''
'''   1) أسطر الأمر تأخذ مباشرة سعر الوحدة وقيمتها المحلية والمجموع.
'''   2) أسطر الاستلام المنتظر من التصنيع تأخذ ItemCost الجديد،
'''      ويعاد تقييمها ثم إعادة بناء قيودها المرحلة.
'''   3) تُختم كلفة أسطر تصاريح الصرف المرتبطة بكلفة المنشأ.
''' كل ما يحدث داخل معاملة واحدة.
''' </summary>
Public NotInheritable Class VelratoOrderPricingService

    ''' <summary>صلاحية «تسعير أمر البيع» التي يمنحها المدير من شاشة الصلاحيات تحت «أمر البيع».</summary>
    Public Const PricePermissionKey As String = "sales.order.price"

    ''' <summary>
    ''' The private constructor stops instances being created; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' الأسطر غير المسعَّرة فعلًا: قيمتها صفرية، ومقيَّدة بالإنتاج، وفيها كمية مسلَّمة غير مفوترة
    ''' أو منتجة أو تحت التصنيع.
    ''' </summary>
    Public Shared Function UnpricedLines(connection As SqlConnection, transaction As SqlTransaction,
                                         orderSheet As Long, orderId As Long) As List(Of VelratoOrderLineProgress)
        ' Only requires a usable connection and transaction, since this path only reads.
        SilaOrderWorkflowSql.RequireOpen(connection, transaction)
        ' A non-positive order id returns an empty list without querying.
        If orderId <= 0 Then Return New List(Of VelratoOrderLineProgress)
        Dim book = VelratoOrderWorkflowSettings.ReadBook(connection, transaction, orderSheet)
        ' Only book type 17 can have unpriced lines; any other book type returns an empty list.
        If book.BookType <> 17 Then Return New List(Of VelratoOrderLineProgress)
        ' Takes the full progress list from SilaOrderFulfilmentService and keeps only the lines
        ' IsUnpricedLine accepts.
        Return SilaOrderFulfilmentService.LineProgress(connection, transaction, orderSheet, orderId) _
            .Where(Function(line) IsUnpricedLine(line)).ToList()
    End Function

    ''' <summary>
    ''' A line qualifies only when its LineID and ItemID are positive, its CurrSar is zero, it is
    ''' ProductionCapped, and some quantity is pending: delivered but unbilled, produced, or under
    ''' process. Example: FulfilledAll 5, BilledAll 5, ProducedAll 0 and UnderProcessAll 0 give
    ''' nothing pending, so a zero-priced line is still not offered.
    ''' </summary>
    Friend Shared Function IsUnpricedLine(line As VelratoOrderLineProgress) As Boolean
        If line Is Nothing OrElse line.LineID <= 0 OrElse line.ItemID <= 0 Then Return False
        If line.CurrSar <> 0D Then Return False
        If Not line.ProductionCapped Then Return False
        ' Math.Max clamps an over-billed line, where BilledAll exceeds FulfilledAll, to zero on
        ' that term.
        Return Math.Max(0D, line.FulfilledAll - line.BilledAll) > 0D OrElse
               line.ProducedAll > 0D OrElse line.UnderProcessAll > 0D
    End Function

    ''' <summary>
    ''' A null or empty sequence returns False.
    ''' </summary>
    Friend Shared Function NeedsPricing(lines As IEnumerable(Of VelratoOrderLineProgress)) As Boolean
        Return lines IsNot Nothing AndAlso lines.Any(Function(line) IsUnpricedLine(line))
    End Function

    ''' <summary>تسعير الأسطر المختارة في لقطة واحدة.</summary>
    Public Shared Function PriceOrder(connection As SqlConnection, transaction As SqlTransaction,
                                      orderSheet As Long, orderId As Long, prices As Dictionary(Of Long, Decimal),
                                      actor As Long,
                                      Optional canExecute As Func(Of String, Boolean) = Nothing) As VelratoOrderPricingResult
        ' Unlike UnpricedLines, this requires an active transaction because all writes below must
        ' commit or roll back together.
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        Dim result As New VelratoOrderPricingResult()
        If orderId <= 0 OrElse prices Is Nothing OrElse prices.Count = 0 Then
            result.Message = "لا توجد أسعار مدخلة لتسعير الأمر."
            Return result
        End If
        ' A single zero or negative price rejects the whole request before anything is written.
        If prices.Values.Any(Function(value) value <= 0D) Then
            result.Message = "أدخل سعرًا أكبر من صفر لكل صنف غير مسعَّر."
            Return result
        End If

        ' When canExecute is Nothing, SilaOrderWorkflowHost.CanExecute performs the permission
        ' check.
        Dim permission = If(canExecute, New Func(Of String, Boolean)(AddressOf SilaOrderWorkflowHost.CanExecute))
        If Not permission.Invoke(PricePermissionKey) Then
            ' NeedsPermission lets the caller tell a permission refusal apart from the other
            ' failures, which only set Message.
            result.NeedsPermission = True
            result.Message = "عذرًا... ليست لديك صلاحية «تسعير أمر البيع». يمنحها المدير من شاشة «الصلاحيات» ضمن «أمر البيع»."
            Return result
        End If

        Dim book = VelratoOrderWorkflowSettings.ReadBook(connection, transaction, orderSheet)
        If Not book.Exists OrElse book.BookType <> 17 Then
            result.Message = "التسعير لأمر البيع فقط."
            Return result
        End If
        ' Counts header rows that are not deleted, treating a null Del as 0.
        If SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT COUNT(*) FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1",
            "@d", orderSheet, "@f", orderId)) = 0 Then
            result.Message = "أمر البيع غير موجود أو محذوف."
            Return result
        End If
        ' The lock is taken before the unpriced lines are read, so the snapshot below is read
        ' under it.
        SilaOrderWorkflowSql.LockDocument(connection, transaction, orderSheet, orderId)

        ' الأسطر غير المسعَّرة إطار ثابت: لا يدخله إلا سطر موجود فيها ولم يُسعَّر من قبل.
        Dim orderLines = UnpricedLines(connection, transaction, orderSheet, orderId).
                             ToDictionary(Function(line) line.LineID)
        ' Every requested id must be in the snapshot. One unknown or already-priced line aborts
        ' the request with nothing written.
        For Each lineId In prices.Keys
            If Not orderLines.ContainsKey(lineId) Then
                result.Message = "سطر تسعير غير موجود في الأمر أو سعره محدد من قبل."
                Return result
            End If
        Next
        If prices.Count = 0 Then
            result.Message = "لا توجد أصناف غير مسعَّرة في هذا الأمر."
            Return result
        End If

        ' The invoice posting lock is acquired before any price is written.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(connection, transaction)
        Dim settings = VelratoOrderWorkflowSettings.Read(connection, transaction)
        ' Receipt re-rating runs only when ProductionValuation is 2 and work orders are active.
        ' Otherwise only the order lines and the order header change.
        Dim rerate = settings.ProductionValuation = 2 AndAlso VelratoOrderWorkflowSettings.WorkOrdersActive(settings)
        ' The old total and discount are read before any line changes, because RefreshHeaderTotals
        ' scales the discount by the ratio of the new goods total to the old one.
        Dim totals = SilaOrderWorkflowSql.Query(connection, transaction,
            "SELECT TOP(1) ISNULL(CurrFatoraTotal,0) AS OldTotal,ISNULL(CurrFatoraAlkhasm,0) AS OldDiscount," &
            "ISNULL(NULLIF(CurrSarf,0),1) AS OrderRate FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f",
            "@d", orderSheet, "@f", orderId)
        ' OrderRate is CurrSarf, with zero mapped to 1; the check below also turns a negative rate
        ' into 1.
        Dim orderRate = SilaOrderWorkflowSql.ToDec(totals.Rows(0)("OrderRate"))
        If orderRate <= 0D Then orderRate = 1D
        Dim oldTotal = SilaOrderWorkflowSql.ToDec(totals.Rows(0)("OldTotal"))
        Dim oldDiscount = SilaOrderWorkflowSql.ToDec(totals.Rows(0)("OldDiscount"))

        ' 1) أسطر الأمر: السعر المدخل على كامل كميات الأمر.
        For Each pair In prices
            Dim orderLine = orderLines(pair.Key)
            ' The update also requires CurrSar to still be zero, so exactly one row must change.
            ' Any other count means another user priced the line, and the method throws instead of
            ' continuing. Example: price 12.5, line rate 3.75 and FatoraKmia 4 give Sar 46.875 and
            ' Sum 50.
            If SilaOrderWorkflowSql.Execute(connection, transaction,
                "UPDATE dbo.TblFatoraHaraka SET CurrSar=@p,Sar=ROUND(@p*ISNULL(NULLIF(CurrSarf,0),1),6)," &
                "[Sum]=ROUND(@p*ISNULL(FatoraKmia,0),3) WHERE DocumentType=@d AND FatoraID=@f AND IDNumber=@line" &
                " AND ISNULL(CurrSar,0)=0", "@p", Decimal.Round(pair.Value, 6), "@d", orderSheet, "@f", orderId, "@line", pair.Key) <> 1 Then
                Throw New InvalidOperationException("سُعِّر سطر من هذا الأمر للتو من مستخدم آخر؛ أعد فتح الأمر.")
            End If
            result.PricedLines += 1
        Next
        ' Recomputes the order header from the newly priced lines.
        RefreshHeaderTotals(connection, transaction, orderSheet, orderId, oldTotal, oldDiscount)

        ' 2) أسطر الاستلام المنتظر من التصنيع: دخل هذا السعر في كلفتها.
        If rerate Then
            ' Selects receipt lines reached from the priced order lines through live kind-4 links
            ' with no Origin, on non-deleted documents whose sheet has DocumentType 16. It keeps
            ' only lines whose ItemCost is still zero, so already costed lines are skipped. The
            ' ids are Long values written invariantly into the IN list. Ordering by receipt id
            ' keeps each receipt's lines together.
            Dim links = SilaOrderWorkflowSql.Query(connection, transaction,
                "SELECT k.SourceLineID AS OrderLineID,k.TargetFatoraID AS ReceiptID,k.TargetDocType AS ReceiptSheet," &
                "h.IDNumber AS ReceiptLine,ISNULL(NULLIF(h.UnitKmia,0),1) AS ReceiptUnitKmia,ISNULL(h.FatoraKmia,0) AS ReceiptQty," &
                "ISNULL(NULLIF(h.CurrSarf,0),1) AS ReceiptRate FROM dbo.TblDocumentLink k" &
                " JOIN dbo.TblSheet os ON os.SheetID=k.SourceDocType AND os.DocumentType=17" &
                " JOIN dbo.TblSheet ts ON ts.SheetID=k.TargetDocType AND ts.DocumentType=16" &
                " JOIN dbo.TblFatora rf ON rf.DocumentType=k.TargetDocType AND rf.FatoraID=k.TargetFatoraID AND ISNULL(rf.Del,0)<>1" &
                " JOIN dbo.TblFatoraHaraka h ON h.DocumentType=k.TargetDocType AND h.FatoraID=k.TargetFatoraID AND h.IDNumber=k.TargetLineID" &
                " WHERE k.SourceDocType=@d AND k.SourceFatoraID=@f AND k.SourceLineID IN (" & String.Join(",", prices.Keys.Select(Function(id) id.ToString(CultureInfo.InvariantCulture))) & ")" &
                " AND k.LinkKind=4 AND k.Del=0 AND ISNULL(k.Origin,0)=0 AND ISNULL(h.ItemCost,0)=0 ORDER BY k.TargetFatoraID,h.IDNumber",
                "@d", orderSheet, "@f", orderId)
            ' Detects whether the InventoryCostTotal column exists; only then is it written
            ' alongside ItemCost.
            Dim locked = SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
                "SELECT CASE WHEN COL_LENGTH(N'dbo.TblFatoraHaraka',N'InventoryCostTotal') IS NULL THEN 0 ELSE 1 END")) = 1
            ' periods records each distinct pair of sheet and receipt id in the order met.
            ' currentPeriod and the two old totals track the receipt now being processed.
            Dim periods As New List(Of KeyValuePair(Of Long, Long))()
            Dim currentPeriod As Long = 0
            Dim currentOldTotal As Decimal = 0D
            Dim currentOldDiscount As Decimal = 0D
            For Each row As DataRow In links.Rows
                Dim receiptId = SilaOrderWorkflowSql.ToLong(row("ReceiptID"))
                Dim receiptSheet = SilaOrderWorkflowSql.ToLong(row("ReceiptSheet"))
                Dim orderLine = orderLines(SilaOrderWorkflowSql.ToLong(row("OrderLineID")))
                Dim moneyPrice = prices(orderLine.LineID)
                ' A non-positive UnitFactor is treated as 1.
                Dim stockFactor = If(orderLine.UnitFactor <= 0D, 1D, orderLine.UnitFactor)
                ' Converts the entered price to a local price per stock unit: price 12, order rate
                ' 2 and UnitFactor 4 give a basePrice of 6.
                Dim basePrice = Decimal.Round(moneyPrice * orderRate / stockFactor, 6)
                Dim receiptUnitKmia = SilaOrderWorkflowSql.ToDec(row("ReceiptUnitKmia"))
                Dim receiptQty = SilaOrderWorkflowSql.ToDec(row("ReceiptQty"))
                Dim receiptRate = SilaOrderWorkflowSql.ToDec(row("ReceiptRate"))
                If receiptRate <= 0D Then receiptRate = 1D
                ' The receipt line value follows its own unit and rate. A basePrice of 6 with
                ' ReceiptUnitKmia 4 gives Sar 24; ReceiptRate 2 turns that into CurrSar 12, and
                ' ReceiptQty 3 gives Sum 36.
                Dim localValue = Decimal.Round(basePrice * receiptUnitKmia, 6)
                Dim receiptCurrSar = Decimal.Round(localValue / receiptRate, 6)
                Dim receiptSum = Decimal.Round(receiptCurrSar * receiptQty, 3)
                ' When the receipt id changes, the previous receipt's header is refreshed first.
                ' Then this receipt's old totals are captured before any of its lines change.
                ' Without the ORDER BY grouping, a receipt could be refreshed more than once
                ' against stale old totals.
                If receiptId <> currentPeriod Then
                    If currentPeriod > 0 Then RefreshHeaderTotals(connection, transaction, periods(periods.Count - 1).Key, periods(periods.Count - 1).Value, currentOldTotal, currentOldDiscount)
                    currentPeriod = receiptId
                    Dim receiptTotals = SilaOrderWorkflowSql.Query(connection, transaction,
                        "SELECT TOP(1) ISNULL(CurrFatoraTotal,0) AS OldTotal,ISNULL(CurrFatoraAlkhasm,0) AS OldDiscount" &
                        " FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f", "@d", receiptSheet, "@f", receiptId)
                    currentOldTotal = SilaOrderWorkflowSql.ToDec(receiptTotals.Rows(0)("OldTotal"))
                    currentOldDiscount = SilaOrderWorkflowSql.ToDec(receiptTotals.Rows(0)("OldDiscount"))
                    periods.Add(New KeyValuePair(Of Long, Long)(receiptSheet, receiptId))
                End If

                ' When the column exists, InventoryCostTotal becomes basePrice times the line's
                ' Kmia, rounded to three places.
                SilaOrderWorkflowSql.Execute(connection, transaction,
                    "UPDATE dbo.TblFatoraHaraka SET ItemCost=@base,CurrSar=@curr,Sar=@local,[Sum]=@sum" &
                    If(locked, ",InventoryCostTotal=ROUND(@base*ISNULL(Kmia,0),3)", "") &
                    " WHERE DocumentType=@d AND FatoraID=@f AND IDNumber=@line",
                    "@base", basePrice, "@curr", receiptCurrSar, "@local", localValue, "@sum", receiptSum,
                    "@d", receiptSheet, "@f", receiptId, "@line", SilaOrderWorkflowSql.ToLong(row("ReceiptLine")))
                result.RevaluedReceiptLines += 1
            Next

            ' Refreshes the header of the last receipt, which the loop leaves pending.
            If currentPeriod > 0 Then RefreshHeaderTotals(connection, transaction, periods(periods.Count - 1).Key, periods(periods.Count - 1).Value, currentOldTotal, currentOldDiscount)

            ' Each receipt gets its own savepoint. A database error while rebuilding one journal
            ' then rolls back only that receipt's journal work, keeping the repricing and the
            ' other receipts, and the receipt is recorded as a pending adjustment instead.
            For Each period In periods
                Const savePointPrefix As String = "OrderRepriceQaid"
                ' The savepoint name carries the receipt id, so each receipt gets a distinct name.
                Dim savePoint As String = savePointPrefix & period.Value.ToString(CultureInfo.InvariantCulture)
                transaction.Save(savePoint)
                Dim outcome As SilaInvoiceEntryService.VelratoOrderRepricingJournalOutcome =
                    Nothing
                Try
                    ' The ids and the actor are narrowed with CInt, so a value outside the Int32
                    ' range raises OverflowException, which the SqlException handler does not
                    ' catch.
                    outcome = SilaInvoiceEntryService.RebuildPostedReceiptJournalAfterRepricing(
                        connection, transaction, CInt(period.Key), CInt(period.Value), CInt(actor))
                Catch sqlEx As SqlException
                    ' خطأ قاعدة البيانات لا يبطل الحفظ؛ نتراجع لنقطة الاستعادة
                    ' ونسجل تسوية معلقة لهذا الاستلام.
                    transaction.Rollback(savePoint)
                    SilaInvoiceEntryService.InsertRepricingPendingAdjustment(
                        connection, transaction, CInt(period.Key), CInt(period.Value), CInt(actor))
                    result.PendingAdjustments += 1
                    Continue For
                End Try
                ' Rebuilt counts as a rebuilt journal and LockedPending as a pending adjustment;
                ' any other outcome is not counted.
                If outcome = SilaInvoiceEntryService.VelratoOrderRepricingJournalOutcome.Rebuilt Then result.RebuiltJournals += 1
                If outcome = SilaInvoiceEntryService.VelratoOrderRepricingJournalOutcome.LockedPending Then result.PendingAdjustments += 1
            Next
            If periods.Count > 0 Then
                ' تحديث أرصدة المخزون وكلفة الأصناف لأسطر الاستلام المعاد تقييمها.
                Dim stockRows As New List(Of Long)()
                ' Refreshes stock for every item and store on each touched receipt and collects
                ' the returned item ids for the cost refresh.
                For Each period In periods
                    Dim items = SilaOrderWorkflowSql.Query(connection, transaction,
                        "SELECT DISTINCT ItemID,StoreID FROM dbo.TblFatoraHaraka WHERE FatoraID=@f AND DocumentType=@s",
                        "@f", period.Value, "@s", period.Key)
                    stockRows.AddRange(SilaInventoryAtomicOperations.RefreshStockScope(
                        items, connection, transaction, False, period.Value, period.Key, False, False))
                Next
                ' Reads CostAsSarShra from the settings row of the actor's group, falling back to
                ' the group-0 row; within the same rank the lowest IDNumber wins. A nonzero value
                ' is passed to the cost refresh as enforceMinimumSalesPrice.
                Dim enforceMinimumSalesPrice As Boolean = SilaOrderWorkflowSql.ToInt(SilaOrderWorkflowSql.Scalar(connection, transaction,
                    "DECLARE @g bigint=ISNULL((SELECT TOP(1) GroupNo FROM dbo.TblUser WHERE UserNo=@u),0); " &
                    "SELECT TOP(1) CONVERT(int,ISNULL(CostAsSarShra,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0) IN(@g,0) " &
                    "ORDER BY CASE WHEN ISNULL(ProgGroupNo,0)=@g AND @g<>0 THEN 0 ELSE 1 END,IDNumber",
                    "@u", actor)) <> 0
                Dim refreshResults = SilaItemCostService.RefreshItems(connection, transaction, stockRows, enforceMinimumSalesPrice)
                ' Results are checked in ascending item id order, so the failure reported is the
                ' one with the lowest id. Returning here leaves Done False while the writes
                ' already made stay in the caller's transaction.
                For Each itemId In stockRows.Distinct().OrderBy(Function(value) value)
                    Dim refreshResult As SilaItemCostRefreshResult = Nothing
                    If refreshResults.TryGetValue(itemId, refreshResult) AndAlso
                       refreshResult IsNot Nothing AndAlso Not refreshResult.Success Then
                        result.Message = refreshResult.ErrorMessage
                        Return result
                    End If
                Next
            End If

            ' 3) كلفة المنشأ التي دخلت الآن هي المرجع لأسطر تصاريح الصرف المرتبطة؛
            '   وإن لم توجد يؤخذ ItemCost الصنف.
            For Each pair In prices
                Dim line = orderLines(pair.Key)
                ' Only lines with delivered but unbilled quantity have permit lines to restamp.
                If Math.Max(0D, line.FulfilledAll - line.BilledAll) <= 0D Then Continue For
                ' Construction cost is the Kmia-weighted average ItemCost of linked kind-4 receipt
                ' lines on documents that are neither waiting nor deleted; these were just
                ' revalued above. Example: 2 units at 10 and 3 at 15 give 13. With no positive
                ' total Kmia the result is 0.
                Dim constructionCost = SilaOrderWorkflowSql.ToDec(SilaOrderWorkflowSql.Scalar(connection, transaction,
                    "SELECT CASE WHEN SUM(ph.Kmia)>0 THEN SUM(ISNULL(ph.ItemCost,0)*ph.Kmia)/SUM(ph.Kmia) ELSE 0 END FROM dbo.TblDocumentLink k" &
                    " JOIN dbo.TblFatora pf ON pf.DocumentType=k.TargetDocType AND pf.FatoraID=k.TargetFatoraID" &
                    " AND ISNULL(pf.DocumentWait,0)<>1 AND ISNULL(pf.Del,0)<>1" &
                    " JOIN dbo.TblSheet ps ON ps.SheetID=pf.DocumentType AND ps.DocumentType=16" &
                    " JOIN dbo.TblFatoraHaraka ph ON ph.DocumentType=k.TargetDocType AND ph.FatoraID=k.TargetFatoraID AND ph.IDNumber=k.TargetLineID" &
                    " WHERE k.SourceDocType=@d AND k.SourceFatoraID=@f AND k.SourceLineID=@line AND k.LinkKind=4 AND k.Del=0 AND ISNULL(k.Origin,0)=0",
                    "@d", orderSheet, "@f", orderId, "@line", pair.Key))
                ' If no positive construction cost is found, the item's own ItemCost is used.
                If constructionCost <= 0D Then
                    constructionCost = SilaOrderWorkflowSql.ToDec(SilaOrderWorkflowSql.Scalar(connection, transaction,
                        "SELECT ISNULL(i.ItemCost,0) FROM dbo.TblItem i WHERE i.ItemID=@item", "@item", line.ItemID))
                End If
                ' Stamps the cost on lines reached through live kind-1 links, on documents that
                ' are neither waiting nor deleted and whose sheet has DocumentType 15, that have a
                ' positive KmiaPay. The number of changed rows is added to the result.
                result.RestampedPermitLines += SilaOrderWorkflowSql.Execute(connection, transaction,
                    "UPDATE ph SET ph.ItemCost=@cost FROM dbo.TblFatoraHaraka ph" &
                    " JOIN dbo.TblDocumentLink k ON k.TargetDocType=ph.DocumentType AND k.TargetFatoraID=ph.FatoraID AND k.TargetLineID=ph.IDNumber" &
                    " JOIN dbo.TblFatora pf ON pf.DocumentType=ph.DocumentType AND pf.FatoraID=ph.FatoraID" &
                    " AND ISNULL(pf.DocumentWait,0)<>1 AND ISNULL(pf.Del,0)<>1" &
                    " JOIN dbo.TblSheet ps ON ps.SheetID=pf.DocumentType AND ps.DocumentType=15" &
                    " WHERE k.SourceDocType=@d AND k.SourceFatoraID=@f AND k.SourceLineID=@line AND k.LinkKind=1 AND k.Del=0 AND ISNULL(k.Origin,0)=0" &
                    " AND ISNULL(ph.KmiaPay,0)>0",
                    "@cost", Decimal.Round(constructionCost, 6), "@d", orderSheet, "@f", orderId, "@line", pair.Key)
            Next
        End If

        ' The history text lists each priced item name with its price, shown to at most three
        ' decimals in the current culture, for example 12.5 rather than 12.500.
        Dim labels = prices.Select(Function(pair) orderLines(pair.Key).ItemName.Trim() & " بسعر " &
                                                  Decimal.Round(pair.Value, 3).ToString("0.###", CultureInfo.CurrentCulture))
        Dim labelsText = String.Join("، ", labels.ToArray())
        ' The revaluation note is added only when re-rating ran and changed at least one receipt
        ' line.
        VelratoOrderDocumentFactory.WriteHistory(connection, transaction, orderSheet, orderId, actor,
            "تسعير أمر البيع", "تسعير الأصناف غير المسعَّرة: " & labelsText &
            If(rerate AndAlso result.RevaluedReceiptLines > 0,
               "؛ وأُعيد تقييم " & result.RevaluedReceiptLines.ToString(CultureInfo.InvariantCulture) & " سطر استلام إنتاج وقيودها", ""))
        ' Done is set only after every step has completed without an early return.
        result.Done = True
        Return result
    End Function

    ''' <summary>
    ''' Rebuilds a header from its item lines, skipping lines with no ItemID or with IsEntajRow set.
    ''' The Curr fields hold document-currency values; the other fields are those values times the
    ''' header rate, which falls back to 1 when it is zero.
    ''' </summary>
    Private Shared Sub RefreshHeaderTotals(connection As SqlConnection, transaction As SqlTransaction,
                                           sheetId As Long, fatoraId As Long, oldTotal As Decimal, oldDiscount As Decimal)
        Dim rate = SilaOrderWorkflowSql.ToDec(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT ISNULL(NULLIF(CurrSarf,0),1) FROM dbo.TblFatora WHERE DocumentType=@d AND FatoraID=@f",
            "@d", sheetId, "@f", fatoraId))
        Dim goodsTotal = SilaOrderWorkflowSql.ToDec(SilaOrderWorkflowSql.Scalar(connection, transaction,
            "SELECT ISNULL(SUM(ISNULL([Sum],0)),0) FROM dbo.TblFatoraHaraka WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(ItemID,0)<>0 AND ISNULL(IsEntajRow,0)=0",
            "@d", sheetId, "@f", fatoraId))
        ' Example: old total 200, old discount 20 and new goods total 150 scale the discount to
        ' 15, giving a net of 135. The ratio is capped at 1, so a larger total never raises the
        ' discount above its old value. A zero old total or discount gives no discount.
        Dim discount = If(oldTotal > 0D AndAlso oldDiscount > 0D,
                          Decimal.Round(oldDiscount * Math.Min(1D, goodsTotal / oldTotal), 3), 0D)
        Dim net = Decimal.Round(goodsTotal - discount, 3)
        ' The remaining balance is reset to the new net, both in the document currency and in the
        ' converted fields.
        SilaOrderWorkflowSql.Execute(connection, transaction,
            "UPDATE dbo.TblFatora SET CurrFatoraTotal=@t,CurrFatoraAlkhasm=@k,CurrFatoraAlsafy=@n,CurrFatoraAlbaqy=@n," &
            "FatoraTotal=ROUND(@t*@rate,3),FatoraAlkhasm=ROUND(@k*@rate,3),FatoraAlsafy=ROUND(@n*@rate,3),FatoraAlbaqy=ROUND(@n*@rate,3)" &
            " WHERE DocumentType=@d AND FatoraID=@f",
            "@t", goodsTotal, "@k", discount, "@n", net, "@rate", rate, "@d", sheetId, "@f", fatoraId)
    End Sub
End Class
