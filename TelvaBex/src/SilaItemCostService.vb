' Computes an item's inventory cost by reading its movement lines from SQL Server in a fixed
' valuation order and replaying them, either as a moving average or as the last accepted purchase
' price, and stores the result in TblItem.ItemCost. Calculate and CalculateMany build the movement
' query, adapting it to whichever optional columns exist, and pass the rows to ReplayMovements,
' which hands correction rows to ApplyEffectiveMovement. RefreshItem and RefreshItems lock the
' item rows, stamp costs onto order-linked DocumentType 16 lines through StampOrderReceiptCosts,
' then recalculate and write on the caller's transaction. The connection-string overloads open a
' serializable transaction, take the posting lock and commit only on success.
' ApplyInvoiceExpenses, ApplyItemExpenses, LoadRepairPreview and ApplyRepair reuse the same replay
' to fold expenses into costs, or to list and correct stored costs that differ from it.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Threading

''' <summary>
''' محرك موحد لحساب تكلفة الصنف: قراءة حركات الصنف من قاعدة البيانات
''' وإعادة تشغيلها زمنياً بالترتيب نفسه دائماً، ثم تطبيق طريقة التكلفة
''' المطلوبة بعد كل حركة.
''' </summary>
Public NotInheritable Class SilaItemCostService
    ''' <summary>
    ''' Display text placed in CalculationMode of calculation results and preview rows.
    ''' LastPurchaseModeName is chosen when costAsLastPurchase is True, AverageModeName otherwise.
    ''' </summary>
    Private Const AverageModeName As String = "المتوسط المتحرك"
    Private Const LastPurchaseModeName As String = "آخر سعر شراء"
    ''' <summary>
    ''' Maximum number of item IDs placed in one inline IN list when reading movements, locking item
    ''' rows or stamping receipts. For example, 4500 items are processed as chunks of 2000, 2000 and
    ''' 500.
    ''' </summary>
    Private Const CostBatchReadChunk As Integer = 2000
    ''' <summary>
    ''' Rows per UPDATE in WriteItemCostsBatch. Each row takes two parameters, so one command
    ''' carries at most 1800, below SQL Server's limit of 2100 parameters per request.
    ''' </summary>
    Private Const CostBatchWriteChunk As Integer = 900

    ' أعمدة البنية ثابتة داخل الاتصال، لذلك نخزن نتيجة الفحص مؤقتًا بدل تكرار metadata query.
    Private Shared ReadOnly ColumnExistsCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Guards every read and write of ColumnExistsCache, because one Dictionary is shared by all
    ''' threads and Dictionary does not support concurrent writers.
    ''' </summary>
    Private Shared ReadOnly ColumnExistsCacheGate As New Object()
    ''' <summary>
    ''' Private constructor: the class has only Shared members and cannot be instantiated from
    ''' outside.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' يحول سعر الوحدة إلى تكلفة الوحدة الأساسية بالعملة المحلية:
    ''' السعر × سعر الصرف ÷ معامل الوحدة.
    ''' </summary>
    Public Shared Function ConvertToBaseUnitCost(unitPrice As Decimal, exchangeRate As Decimal, unitFactor As Decimal) As Decimal
        ' The checks run before the division: a zero factor would throw DivideByZeroException, and
        ' a zero rate would yield a cost of 0. Example: a price of 30 per box at rate 2 with 12
        ' base units per box gives 30 × 2 ÷ 12 = 5 per base unit.
        If unitPrice < 0D Then Throw New ArgumentOutOfRangeException(NameOf(unitPrice), "سعر التكلفة لا يمكن أن يكون سالباً.")
        If exchangeRate <= 0D Then Throw New ArgumentOutOfRangeException(NameOf(exchangeRate), "سعر صرف التكلفة يجب أن يكون أكبر من صفر.")
        If unitFactor <= 0D Then Throw New ArgumentOutOfRangeException(NameOf(unitFactor), "معامل وحدة التكلفة يجب أن يكون أكبر من صفر.")
        Return unitPrice * exchangeRate / unitFactor
    End Function

    ''' <summary>يحسب التكلفة من اتصال عادي داخل قراءة نقية بدون قفل حركات المستندات.</summary>
    Public Shared Function Calculate(connectionString As String, itemId As Long, costAsLastPurchase As Boolean) As SilaItemCostCalculationResult
        ' This overload opens its own connection with no transaction. It turns any exception into
        ' a failed result instead of throwing, so callers only check Success and ErrorMessage.
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return Failed("اتصال قاعدة البيانات غير محدد.", costAsLastPurchase)
        End If
        Try
            Using con As New SqlConnection(connectionString)
                con.Open()
                ' tx is Nothing here, so the movement read runs on the new connection outside any
                ' transaction.
                Return Calculate(con, Nothing, itemId, costAsLastPurchase)
            End Using
        Catch ex As Exception
            Return Failed(ex.Message, costAsLastPurchase)
        End Try
    End Function

    ''' <summary>يحسب تكلفة صنف الإدخال من التاريخ المكتمل والمستند المفتوح نفسه.</summary>
    Public Shared Function Calculate(con As SqlConnection, tx As SqlTransaction, itemId As Long, costAsLastPurchase As Boolean) As SilaItemCostCalculationResult
        ' The result starts as a failure that already carries the mode. Only ReplayMovements sets
        ' Success to True, so every early return and every caught exception reports failure.
        Dim result As New SilaItemCostCalculationResult() With {
            .Success = False,
            .CalculationMode = If(costAsLastPurchase, LastPurchaseModeName, AverageModeName)
        }
        If con Is Nothing Then
            result.ErrorMessage = "اتصال قاعدة البيانات غير متاح."
            Return result
        End If
        ' A zero or negative item ID is rejected before any database work.
        If itemId <= 0 Then
            result.ErrorMessage = "رقم الصنف غير صحيح."
            Return result
        End If
        Try
            Dim dt As New DataTable()
            ' Column probes, query building and the fill all run inside the scope returned by
            ' SilaClassifiedCostReadScope.Enter. The scope is disposed before the rows are
            ' replayed, so replay does no database work.
            Using SilaClassifiedCostReadScope.Enter(con, tx, False)
                ' Each optional column is probed with ColumnExists and replaced by a constant when
                ' absent, so the same query runs on databases with or without FatoraPayShraID,
                ' StopFatoraHaraka, InventoryCostTotal and TblDocumentLink.Origin. A NULL
                ' InventoryCostTotal makes ReplayMovements fall back to quantity × ItemCost.
                Dim fatoraPayShraSelect As String = If(ColumnExists(con, tx, "dbo.TblFatora", "FatoraPayShraID"), "ISNULL(f.FatoraPayShraID,0)", "CAST(0 AS bigint)")
                Dim sheetStopClause As String = If(ColumnExists(con, tx, "dbo.TblSheet", "StopFatoraHaraka"), "AND ISNULL(s.StopFatoraHaraka,0)<>1 ", String.Empty)
                Dim costTotalSelect As String = If(ColumnExists(con, tx, "dbo.TblFatoraHaraka", "InventoryCostTotal"), "h.InventoryCostTotal", "CAST(NULL AS decimal(28,3))")
                Dim originClause As String = If(ColumnExists(con, tx, "dbo.TblDocumentLink", "Origin"), " AND ISNULL(k.Origin,0)=0", String.Empty)
                ' المتوسط لا يعد الوارد المؤقت المرتبط بأمر عرض مصدرًا للتكلفة؛ التكلفة الحقيقية
                ' ستصبح معروفة عند شراء المورد/تنفيذ الاستلام. هذا يحافظ على التتابع الزمني بدل
                ' السماح للتكلفة بالقفز عند الأمر ثم العودة عند الشراء.
                Dim orderLinkSelect As String = If(ColumnExists(con, tx, "dbo.TblDocumentLink", "LinkKind"), "CASE WHEN s.DocumentType=16 AND EXISTS(SELECT 1 FROM dbo.TblDocumentLink k JOIN dbo.TblSheet os ON os.SheetID=k.SourceDocType AND os.DocumentType=18 WHERE k.TargetDocType=h.DocumentType AND k.TargetFatoraID=h.FatoraID AND k.TargetLineID=h.IDNumber AND k.LinkKind=1 AND k.Del=0" & originClause & ") THEN 1 ELSE 0 END", "CAST(0 AS int)")
                ' شراء المورد غير المسعر يظهر في التاريخ أولاً ثم تستكمل تكلفته لاحقاً
                ' عند تنفيذ الاستلام. قبل اكتمال التسعير يتم تخطيه حتى لا يغيّر المتوسط بتكلفة صفرية.
                Dim awaitingSelect As String = If(ColumnExists(con, tx, "dbo.TblDocumentLink", "LinkKind"), "CASE WHEN s.DocumentType=16 AND ISNULL(h.ItemCost,0)=0 AND EXISTS(SELECT 1 FROM dbo.TblDocumentLink k JOIN dbo.TblSheet os ON os.SheetID=k.SourceDocType AND os.DocumentType=17 WHERE k.TargetDocType=h.DocumentType AND k.TargetFatoraID=h.FatoraID AND k.TargetLineID=h.IDNumber AND k.LinkKind=4 AND k.Del=0" & originClause & ") THEN 1 ELSE 0 END", "CAST(0 AS int)")
                ' Reads every line of the item but skips sheets whose DocumentType is 5, 13, 17 or
                ' 18. It also skips documents whose DocumentWait is 1 or NULL (ISNULL defaults it
                ' to 1), deleted documents and, when the column exists, sheets flagged
                ' StopFatoraHaraka. The __SilaEffective columns must come from the source returned
                ' by ReadSource. The ORDER BY comes from VelratoInventoryValuationOrder and fixes
                ' the replay sequence. OPTIMIZE FOR UNKNOWN keeps the cached plan from being tuned
                ' to one particular item ID.
                Dim sql As String = "SELECT s.DocumentType,h.Kmia,h.KmiaShra,h.KmiaPay,h.ItemCost,i.ItemType,h.__SilaEffective,h.__SilaEffectiveValue,h.__SilaEffectiveValueScale,h.__SilaEffectiveCostReceipt," & costTotalSelect & " AS InventoryCostTotal," & fatoraPayShraSelect & " AS FatoraPayShraID,f.DocumentDate,h.IDNumber," & orderLinkSelect & " AS OrderLinkedReceipt," & awaitingSelect & " AS AwaitingPricing " &
                                    "FROM " & SilaInventoryEffectiveMovementProjection.ReadSource(con, tx) & " h " &
                                    "INNER JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType " &
                                    "INNER JOIN dbo.TblItem i ON i.ItemID=h.ItemID " &
                                    "INNER JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType " &
                                    "WHERE h.ItemID=@item_id AND ISNULL(s.DocumentType,0) NOT IN (5,13,17,18) " &
                                    "AND ISNULL(f.DocumentWait,1)<>1 AND ISNULL(f.Del,0)<>1 " & sheetStopClause &
                                    "ORDER BY " & VelratoInventoryValuationOrder.BuildSql(con, tx, "f", "h") & " OPTION (OPTIMIZE FOR (@item_id UNKNOWN))"
                ' The SQL text passes through SilaPostingLocks.ReadOnlySql together with tx. The
                ' item ID goes in as a typed bigint parameter instead of being concatenated.
                Using cmd As New SqlCommand(SilaPostingLocks.ReadOnlySql(tx, sql), con, tx)
                    cmd.Parameters.Add(New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = CObj(itemId)})
                    Using adapter As New SqlDataAdapter(cmd)
                        adapter.Fill(dt)
                    End Using
                End Using
            End Using

            ' Replay can throw InvalidOperationException on bad data. The catch below records its
            ' message with SqlErrorNumber 0, while SQL failures during the read keep their number,
            ' such as 1205 for a deadlock victim.
            ReplayMovements(dt.Rows, itemId, costAsLastPurchase, result)
            Return result
        Catch ex As Exception
            result.ErrorMessage = ex.Message
            result.SqlErrorNumber = GetSqlErrorNumber(ex)
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Walks the rows in the order given and keeps a running quantity and unit cost. Correction
    ''' rows go to ApplyEffectiveMovement. Other rows either only move the quantity or, when they
    ''' qualify as a cost source, replace the cost or blend into the average. An empty row set
    ''' succeeds with cost 0 and HasCostSource False, which the callers treat as nothing to write.
    ''' </summary>
    Private Shared Sub ReplayMovements(rows As DataRowCollection, itemId As Long, costAsLastPurchase As Boolean, result As SilaItemCostCalculationResult)
        Dim currentQty As Decimal = 0D
        Dim currentCost As Decimal = 0D

        ' The two flags are read only when the table has those columns. With no rows both stay
        ' False, and the loop does not run anyway.
        Dim hasOrderLinkState As Boolean = rows.Count > 0 AndAlso rows(0).Table.Columns.Contains("OrderLinkedReceipt")
        Dim hasAwaitingState As Boolean = rows.Count > 0 AndAlso rows(0).Table.Columns.Contains("AwaitingPricing")
        For Each row As DataRow In rows
            ' Correction rows carry their own quantity and value delta and bypass the cost-source
            ' test below. HasCostSource is passed by reference, so a correction can both rely on
            ' an earlier source and mark itself as one.
            If Convert.ToBoolean(row("__SilaEffective")) Then
                ApplyEffectiveMovement(row, costAsLastPurchase, currentQty, currentCost, result.HasCostSource)
                Continue For
            End If
            Dim documentType As Long = SafeLong(row("DocumentType"))
            Dim costItemType As Long = SafeLong(row("ItemType"))
            Dim inQty As Decimal = SafeDecimal(row("KmiaShra"))
            Dim outQty As Decimal = SafeDecimal(row("KmiaPay"))
            Dim movementCost As Decimal = SafeDecimal(row("ItemCost"))
            Dim fatoraPayShraID As Long = SafeLong(row("FatoraPayShraID"))
            ' الاستلام أو الشراء المرتبط بأمر لا يعد مصدراً للتكلفة قبل وجود سعر فعلي.
            ' ويفعل ذلك أيضاً الشراء غير المسعر المرتبط بأمره؛ سعر الأمر لا يؤكد التكلفة.
            If documentType <> 2 AndAlso documentType <> 3 AndAlso documentType <> 6 AndAlso documentType <> 14 AndAlso
               (documentType <> 16 OrElse (costItemType <> 3 AndAlso movementCost <= 0D AndAlso
                (Not hasOrderLinkState OrElse SafeLong(row("OrderLinkedReceipt")) <> 1) OrElse
                (hasAwaitingState AndAlso SafeLong(row("AwaitingPricing")) = 1))) OrElse inQty <= 0D OrElse outQty <> 0D Then
                ' Inflows add and outflows subtract, so the quantity can go negative after
                ' oversales. The average step below then restarts from the movement cost instead
                ' of blending.
                currentQty += inQty
                currentQty -= outQty
                Continue For
            End If

            ' A qualifying source must carry a real price. A NULL or negative ItemCost stops the
            ' whole calculation instead of counting as zero, so callers leave the stored cost
            ' unchanged.
            If row("ItemCost") Is DBNull.Value OrElse movementCost < 0D Then
                Throw New InvalidOperationException("حركة تكلفة الصنف رقم " & itemId.ToString(CultureInfo.InvariantCulture) & " تحتوي تكلفة غير صالحة؛ لم يتم تعديل التكلفة.")
            End If
            ' The line value defaults to quantity × unit cost. When InventoryCostTotal is stored
            ' it wins and the unit cost is derived back from it: KmiaShra 4 with a total of 10
            ' gives 2.5 even if ItemCost reads 2.4. inQty is positive here, so the division cannot
            ' fail.
            Dim inventoryMovementTotal As Decimal = inQty * movementCost
            If row("InventoryCostTotal") IsNot DBNull.Value Then
                inventoryMovementTotal = SafeDecimal(row("InventoryCostTotal"))
                If inventoryMovementTotal < 0D Then Throw New InvalidOperationException("إجمالي تكلفة حركة الصنف لا يمكن أن يكون سالباً.")
                movementCost = inventoryMovementTotal / inQty
            End If
            result.HasCostSource = True

            ' Last-purchase mode replaces the cost with the latest source's unit cost. Only
            ' average mode advances currentQty at this point.
            If costAsLastPurchase Then
                currentCost = movementCost
            Else
                ' Moving average: with 10 on hand at 4 and an inflow of 5 valued 35, the cost
                ' becomes (10 × 4 + 35) ÷ 15 = 5. When stock is zero or negative beforehand the
                ' average restarts at the movement cost: −3 on hand plus 5 at 7 gives cost 7 and
                ' quantity 2.
                Dim previousQty As Decimal = currentQty
                Dim newQty As Decimal = currentQty + inQty
                If previousQty > 0D Then
                    If newQty = 0D Then Throw New InvalidOperationException("تعذر حساب متوسط التكلفة لأن إجمالي الكمية أصبح صفراً.")
                    currentCost = ((previousQty * currentCost) + inventoryMovementTotal) / newQty
                Else
                    currentCost = movementCost
                End If
                currentQty = newQty
            End If
        Next

        ' The cost is rounded once, at the end, to six places away from zero, matching the
        ' decimal(21,6) write parameters; 5.0000005 becomes 5.000001. Success is set only after
        ' every row has replayed without throwing.
        result.Cost = Math.Round(currentCost, 6, MidpointRounding.AwayFromZero)
        result.Success = True
    End Sub


    ''' <summary>يطبق أثر التصحيح زمنيًا كزيادة أو نقصان محدد القيمة، لا تكلفة جديدة مطلقة.</summary>
    Friend Shared Sub ApplyEffectiveMovement(row As DataRow, lastPurchase As Boolean, ByRef quantity As Decimal, ByRef cost As Decimal, ByRef hasSource As Boolean)
        ' The running quantity, cost and source flag are passed by reference, so the caller's
        ' replay state advances in place. The checks reject a row that is not a correction, a
        ' negative quantity, and a row that is both inflow and outflow.
        If row Is Nothing OrElse Not Convert.ToBoolean(row("__SilaEffective")) Then Throw New InvalidOperationException("حركة التصحيح غير مقبولة.")
        Dim inQty As Decimal = SafeDecimal(row("KmiaShra"))
        Dim outQty As Decimal = SafeDecimal(row("KmiaPay"))
        Dim valueDelta As Decimal = SafeDecimal(row("__SilaEffectiveValue"))
        If inQty < 0D OrElse outQty < 0D OrElse (inQty > 0D AndAlso outQty > 0D) Then Throw New InvalidOperationException("اتجاه كمية التصحيح غير صالح.")
        Dim newQty As Decimal = quantity + inQty - outQty
        ' A cost-receipt correction must be a pure inflow with a non-negative value, and it marks
        ' a cost source. In last-purchase mode, or with nothing on hand, its unit value replaces
        ' the cost outright: an inflow of 4 valued 20 gives cost 5. With stock on hand in average
        ' mode it falls through and is blended like any value change.
        If Convert.ToBoolean(row("__SilaEffectiveCostReceipt")) Then
            If inQty <= 0D OrElse outQty <> 0D OrElse valueDelta < 0D Then Throw New InvalidOperationException("مصدر سعر تكلفة التصحيح غير صالح.")
            hasSource = True
            If lastPurchase OrElse quantity <= 0D Then
                cost = valueDelta / inQty
                quantity = newQty
                Return
            End If
        End If
        ' In last-purchase mode, other corrections change only the quantity and keep the cost. A
        ' nonzero value before any source exists is refused, because there is no price for it to
        ' adjust.
        If lastPurchase Then
            If Not hasSource AndAlso valueDelta <> 0D Then Throw New InvalidOperationException("لا يوجد مصدر سعر تكلفة مثبت قبل التصحيح.")
            quantity = newQty
            Return
        End If
        ' Average mode without a prior source accepts only a pure-quantity correction that starts
        ' from zero stock, because there is no average to carry a value.
        If Not hasSource AndAlso (quantity <> 0D OrElse valueDelta <> 0D) Then Throw New InvalidOperationException("لا يوجد مصدر تكلفة مثبت قبل أثر التصحيح؛ يلزم مراجعة المصدر.")

        ' قيمة التصحيح بدون كمية (خسائر أو إضافة قيمة مستقلة) تتبع تعريف المتوسط نفسه:
        ' القيمة الفعلية الممسوحة للصنف كله تقسم على كمية الصنف بعد اكتمال الأسطر.
        ' لو أصبحت الكمية صفراً يجب أن تنعدم القيمة المتبقية بعد التقريب، وإلا يُرفض التصحيح.
        Dim totalValue As Decimal = (quantity * cost) + valueDelta
        ' Example: 10 on hand at 5, then an outflow of 10 with value −50, leaves totalValue 0 and
        ' is accepted. With stock left over, 10 at 5 plus a value-only delta of −20 gives (50 −
        ' 20) ÷ 10 = 3.
        If newQty = 0D Then
            ' The scale must be 0 to 28 because Math.Round on Decimal accepts only that range.
            ' With scale 3, a leftover of 0.0004 rounds to 0 and passes, while 0.0006 rounds to
            ' 0.001 and is refused.
            Dim valueScale As Integer = Convert.ToInt32(row("__SilaEffectiveValueScale"), CultureInfo.InvariantCulture)
            If valueScale < 0 OrElse valueScale > 28 Then Throw New InvalidOperationException("دقة قيمة التصحيح غير مدعومة.")
            If Math.Round(totalValue, valueScale, MidpointRounding.AwayFromZero) <> 0D Then Throw New InvalidOperationException("بقي أثر قيمة دون كمية للصنف؛ يلزم مراجعة مصدر التصحيح.")
        Else
            Dim correctedAverage As Decimal = totalValue / newQty
            ' A delta larger than the stock value is refused: 10 at 2 with a delta of −30 would
            ' give an average of −1.
            If correctedAverage < 0D Then Throw New InvalidOperationException("أثر التصحيح ينتج تكلفة سالبة؛ يلزم مراجعة المصدر.")
            cost = correctedAverage
        End If
        quantity = newQty
    End Sub

    ''' <summary>
    ''' يوزع مصروفات فاتورة داخل المعاملة المفتوحة على سطورها حسب السعر أو الكمية
    ''' الأساسية، ثم يعيد حساب تكلفة كل صنف من تاريخه كاملاً بعد تعديل المصروفات.
    ''' </summary>
    Public Shared Function ApplyInvoiceExpenses(connectionString As String, invoiceId As Long, sheetId As Long, expenseAmount As Decimal, byBaseQuantity As Boolean, costAsLastPurchase As Boolean) As SilaItemCostRepairResult
        ' Runs in one serializable transaction after AcquireInvoicePostingLock. It validates the
        ' invoice, locks and reads its lines, rewrites each line's cost from the allocation
        ' preview, saves the mode, then recalculates and stores each affected item's cost. An
        ' exception anywhere leaves the transaction uncommitted, so disposing it rolls back the
        ' line and item updates together.
        Dim result As New SilaItemCostRepairResult()
        Try
            ' A zero expense is allowed. It still rewrites the line costs from the preview and
            ' recalculates the items.
            If invoiceId <= 0 OrElse sheetId <= 0 OrElse expenseAmount < 0D Then Throw New ArgumentException("بيانات توزيع مصروفات الفاتورة غير صحيحة.")
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                    SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
                    ' Requires exactly one non-deleted invoice whose sheet DocumentType is 2, 4, 6
                    ' or 13. The UPDLOCK,HOLDLOCK hint keeps the row locked until the transaction
                    ' ends, so concurrent writers to it wait.
                    Using check As New SqlCommand("SELECT COUNT(*) FROM dbo.TblFatora f WITH (UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND ISNULL(f.Del,0)<>1 AND s.DocumentType IN (2,4,6,13)", con, tx)
                        check.Parameters.Add("@invoice", SqlDbType.BigInt).Value = CObj(invoiceId)
                        check.Parameters.Add("@sheet", SqlDbType.BigInt).Value = CObj(sheetId)
                        If SafeLong(check.ExecuteScalar()) <> 1 Then Throw New InvalidOperationException("الفاتورة غير موجودة أو لا تدعم توزيع مصروفات الشراء.")
                    End Using
                    Dim lines As New DataTable()
                    ' Lines are read under the same locking hints. ORDER BY ItemID,IDNumber gives
                    ' the preview a stable row order.
                    Using cmd As New SqlCommand("SELECT h.IDNumber,h.ItemID,h.Sar,h.UnitKmia,h.Kmia,ISNULL(i.ItemType,0) AS ItemType FROM dbo.TblFatoraHaraka h WITH (UPDLOCK,HOLDLOCK) JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet ORDER BY h.ItemID,h.IDNumber", con, tx)
                        cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = CObj(invoiceId)
                        cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = CObj(sheetId)
                        Using adapter As New SqlDataAdapter(cmd)
                            adapter.Fill(lines)
                        End Using
                    End Using
                    If lines.Rows.Count = 0 Then Throw New InvalidOperationException("لا توجد سطور لتوزيع مصروفات الفاتورة.")
                    Dim itemIds As New SortedSet(Of Long)()
                    For Each line As DataRow In lines.Rows
                        ' A missing Sar, UnitKmia or Kmia on any line aborts before any update.
                        ' The SortedSet removes duplicate items and yields them in ascending
                        ' order.
                        If line("Sar") Is DBNull.Value OrElse line("UnitKmia") Is DBNull.Value OrElse line("Kmia") Is DBNull.Value Then Throw New InvalidOperationException("بيانات سعر أو وحدة أو كمية سطر الفاتورة غير مكتملة؛ لم يتم تعديل التكلفة.")
                        itemIds.Add(SafeLong(line("ItemID")))
                    Next
                    Dim expenseMode As SilaInvoiceExpenseAllocationMode = If(byBaseQuantity, SilaInvoiceExpenseAllocationMode.ByBaseQuantity, SilaInvoiceExpenseAllocationMode.ByPrice)
                    ' The preview rows are later read for IDNumber, ItemCost, CostBeforeExpenses,
                    ' ExpenseAllocated and InventoryCostTotal, one UPDATE per row.
                    Dim preview As DataTable = VelratoInvoiceExpenseService.PreviewAllocation(lines, expenseAmount, expenseMode, True)
                    ' The three audit columns are written only when all three exist; otherwise
                    ' only ItemCost is updated.
                    Dim audit As Boolean = ColumnExists(con, tx, "dbo.TblFatoraHaraka", "CostBeforeExpenses") AndAlso ColumnExists(con, tx, "dbo.TblFatoraHaraka", "ExpenseAllocated") AndAlso ColumnExists(con, tx, "dbo.TblFatoraHaraka", "InventoryCostTotal")
                    ' Item rows are locked in ascending ID order before any line changes. LockItem
                    ' also fails the whole operation if an item is missing or deleted.
                    For Each itemId As Long In itemIds
                        LockItem(con, tx, itemId)
                    Next
                    For Each line As DataRow In preview.Rows
                        Dim sql As String = "UPDATE dbo.TblFatoraHaraka SET ItemCost=@cost" & If(audit, ",CostBeforeExpenses=@before,ExpenseAllocated=@expense,InventoryCostTotal=@total", "") & " WHERE IDNumber=@line AND FatoraID=@invoice AND DocumentType=@sheet"
                        Using cmd As New SqlCommand(sql, con, tx)
                            AddCostParameter(cmd, SafeDecimal(line("ItemCost")))
                            If audit Then
                                ' The before-expense cost is sent as decimal(21,6), the allocated
                                ' expense as decimal(18,3) and the line total as decimal(28,3).
                                cmd.Parameters.Add("@before", SqlDbType.Decimal).Value = CObj(SafeDecimal(line("CostBeforeExpenses"))) : cmd.Parameters("@before").Precision = 21 : cmd.Parameters("@before").Scale = 6
                                cmd.Parameters.Add("@expense", SqlDbType.Decimal).Value = CObj(SafeDecimal(line("ExpenseAllocated"))) : cmd.Parameters("@expense").Precision = 18 : cmd.Parameters("@expense").Scale = 3
                                cmd.Parameters.Add("@total", SqlDbType.Decimal).Value = CObj(SafeDecimal(line("InventoryCostTotal"))) : cmd.Parameters("@total").Precision = 28 : cmd.Parameters("@total").Scale = 3
                            End If
                            cmd.Parameters.Add("@line", SqlDbType.BigInt).Value = CObj(SafeLong(line("IDNumber")))
                            cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = CObj(invoiceId)
                            cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = CObj(sheetId)
                            ' Each UPDATE must hit exactly one line. A count of 0 means the line
                            ' no longer matches, and the whole operation is abandoned.
                            If cmd.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("تعذر تحديث تكلفة سطر الفاتورة.")
                        End Using
                    Next
                    If ColumnExists(con, tx, "dbo.TblFatora", "ExpenseAllocationMode") Then
                        Using save As New SqlCommand("UPDATE dbo.TblFatora SET ExpenseAllocationMode=@mode WHERE FatoraID=@invoice AND DocumentType=@sheet", con, tx)
                            ' The enum's numeric value is stored, and the save happens only when
                            ' TblFatora has the ExpenseAllocationMode column.
                            save.Parameters.Add("@mode", SqlDbType.Int).Value = CInt(expenseMode)
                            save.Parameters.Add("@invoice", SqlDbType.BigInt).Value = CObj(invoiceId)
                            save.Parameters.Add("@sheet", SqlDbType.BigInt).Value = CObj(sheetId)
                            If save.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("تعذر حفظ طريقة توزيع المصروفات.")
                        End Using
                    End If
                    For Each itemId As Long In itemIds
                        ' Recalculation runs after the line updates on the same transaction, so
                        ' the replay sees the new line costs and totals. ItemType 1 items are
                        ' stored at cost 0; items without a cost source are counted as skipped and
                        ' keep their stored cost.
                        Dim refreshed As SilaItemCostCalculationResult = Calculate(con, tx, itemId, costAsLastPurchase)
                        If Not refreshed.Success Then Throw New InvalidOperationException(refreshed.ErrorMessage)
                        Using typeCommand As New SqlCommand("SELECT ISNULL(ItemType,0) FROM dbo.TblItem WHERE ItemID=@item", con, tx)
                            typeCommand.Parameters.Add("@item", SqlDbType.BigInt).Value = CObj(itemId)
                            If SafeLong(typeCommand.ExecuteScalar()) = 1 Then
                                WriteItemCost(con, tx, itemId, 0D)
                                result.UpdatedCount += 1
                            ElseIf refreshed.HasCostSource Then
                                WriteItemCost(con, tx, itemId, refreshed.Cost)
                                result.UpdatedCount += 1
                            Else
                                result.SkippedCount += 1
                            End If
                        End Using
                    Next
                    tx.Commit()
                End Using
            End Using
        Catch ex As Exception
            ' Nothing was committed, so UpdatedCount is reset to 0. SkippedCount keeps whatever
            ' was counted before the error.
            result.UpdatedCount = 0
            result.ErrorMessage = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' يضيف مصروفات الصنف إلى تكلفته المحسوبة مقسومة على رصيده الحالي،
    ''' ويحفظ النتيجة داخل معاملة واحدة.
    ''' </summary>
    Public Shared Function ApplyItemExpenses(connectionString As String, itemId As Long, expenseAmount As Decimal, costAsLastPurchase As Boolean) As SilaItemCostRefreshResult
        ' Takes the posting lock and the item row lock, reads the stored balance ItemMelsavel and
        ' ItemType, and replays the history. It then adds the expense per unit of that balance and
        ' writes the sum on the same transaction.
        Dim result As New SilaItemCostRefreshResult()
        Try
            If itemId <= 0 OrElse expenseAmount < 0D Then Throw New ArgumentException("بيانات مصروفات الصنف غير صحيحة.")
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                    SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
                    LockItem(con, tx, itemId)
                    Dim balanceQty As Decimal
                    Dim itemType As Long
                    Using cmd As New SqlCommand("SELECT ItemMelsavel,ItemType FROM dbo.TblItem WHERE ItemID=@item", con, tx)
                        cmd.Parameters.Add("@item", SqlDbType.BigInt).Value = CObj(itemId)
                        Using reader As SqlDataReader = cmd.ExecuteReader()
                            If Not reader.Read() Then Throw New InvalidOperationException("الصنف غير موجود.")
                            balanceQty = SafeDecimal(reader("ItemMelsavel")) : itemType = SafeLong(reader("ItemType"))
                        End Using
                    End Using
                    ' The replay runs before the ItemType 1 check, so a calculation failure is
                    ' reported ahead of a type rejection.
                    Dim refreshed As SilaItemCostCalculationResult = Calculate(con, tx, itemId, costAsLastPurchase)
                    If Not refreshed.Success Then Throw New InvalidOperationException(refreshed.ErrorMessage)
                    If itemType = 1 Then Throw New InvalidOperationException("لا يمكن توزيع مصروفات مخزنية على صنف خدمي.")
                    ' عند غياب حركة تكلفة معتمدة لا تُحفظ تكلفة للصنف.
                    If Not refreshed.HasCostSource Then Throw New InvalidOperationException("لا توجد حركة تكلفة معتمدة للصنف؛ لم يتم تعديل التكلفة.")
                    ' A zero expense needs no positive balance; it only rewrites the replayed cost
                    ' rounded to six places. A positive expense needs a balance above zero to
                    ' divide by.
                    If expenseAmount > 0D AndAlso balanceQty <= 0D Then Throw New InvalidOperationException("رصيد الصنف يجب أن يكون أكبر من صفر لتوزيع المصروفات.")
                    ' Example: a calculated cost of 12 plus an expense of 300 spread over a
                    ' balance of 50 gives 12 + 6 = 18. The balance is the stored ItemMelsavel value,
                    ' not the replayed quantity.
                    result.Cost = Math.Round(refreshed.Cost + If(expenseAmount > 0D, expenseAmount / balanceQty, 0D), 6, MidpointRounding.AwayFromZero)
                    WriteItemCost(con, tx, itemId, result.Cost)
                    tx.Commit()
                    ' The result flags are set only after Commit returns. An exception leaves
                    ' Success False with the message.
                    result.HasCostSource = True
                    result.Updated = True
                    result.Success = True
                End Using
            End Using
        Catch ex As Exception
            result.ErrorMessage = ex.Message
        End Try
        Return result
    End Function

    ''' <summary>
    ''' يحسب تكاليف عدة أصناف ويتوقف عند أول صنف تتعذر تكلفته. البيانات تُقرأ
    ''' في دفعات لتقليل عدد الاستعلامات عند وجود آلاف الأصناف بدلاً من تنفيذ
    ''' استعلام فردي كامل لكل صنف.
    ''' </summary>
    Friend Shared Function CalculateMany(con As SqlConnection, tx As SqlTransaction, itemIds As IEnumerable(Of Long), costAsLastPurchase As Boolean, Optional capturedBeforeUtc As DateTime? = Nothing) As Dictionary(Of Long, SilaItemCostCalculationResult)
        Dim results As New Dictionary(Of Long, SilaItemCostCalculationResult)()
        ' Non-positive and duplicate IDs are dropped and the rest sorted ascending. The sort is
        ' what lets the reader loop below cut one ItemID-ordered result set into per-item row
        ' sets.
        Dim ids As List(Of Long) = itemIds.Where(Function(i) i > 0L).Distinct().OrderBy(Function(i) i).ToList()
        If ids.Count = 0 Then Return results

        Dim mode As String = If(costAsLastPurchase, LastPurchaseModeName, AverageModeName)
        ' Column probes, the read source and the valuation order are resolved once for all chunks,
        ' not once per item.
        Using SilaClassifiedCostReadScope.Enter(con, tx, False)
            Dim finePayShraSelect As String = If(ColumnExists(con, tx, "dbo.TblFatora", "FatoraPayShraID"),
                                                 "ISNULL(f.FatoraPayShraID,0)", "CAST(0 AS bigint)")
            Dim sheetStopClause As String = If(ColumnExists(con, tx, "dbo.TblSheet", "StopFatoraHaraka"),
                                                "AND ISNULL(s.StopFatoraHaraka,0)<>1 ", String.Empty)
            Dim costTotalSelect As String =
                If(ColumnExists(con, tx, "dbo.TblFatoraHaraka", "InventoryCostTotal"),
                   "h.InventoryCostTotal", "CAST(NULL AS decimal(28,3))")

            Dim originClause As String = If(ColumnExists(con, tx, "dbo.TblDocumentLink", "Origin"), " AND ISNULL(k.Origin,0)=0", String.Empty)
            ' المتوسط لا يعد الوارد المؤقت المرتبط بأمر عرض مصدرًا للتكلفة؛ التكلفة الحقيقية
            ' ستصبح معروفة عند شراء المورد/تنفيذ الاستلام. هذا يحافظ على التتابع الزمني بدل
            ' السماح للتكلفة بالقفز عند الأمر ثم العودة عند الشراء.
            Dim orderLinkSelect As String = If(ColumnExists(con, tx, "dbo.TblDocumentLink", "LinkKind"), "CASE WHEN s.DocumentType=16 AND EXISTS(SELECT 1 FROM dbo.TblDocumentLink k JOIN dbo.TblSheet os ON os.SheetID=k.SourceDocType AND os.DocumentType=18 WHERE k.TargetDocType=h.DocumentType AND k.TargetFatoraID=h.FatoraID AND k.TargetLineID=h.IDNumber AND k.LinkKind=1 AND k.Del=0" & originClause & ") THEN 1 ELSE 0 END", "CAST(0 AS int)")
            ' شراء المورد غير المسعر يظهر في التاريخ أولاً ثم تستكمل تكلفته لاحقاً
            ' عند تنفيذ الاستلام. قبل اكتمال التسعير يتم تخطيه حتى لا يغيّر المتوسط بتكلفة صفرية.
            Dim awaitingSelect As String = If(ColumnExists(con, tx, "dbo.TblDocumentLink", "LinkKind"), "CASE WHEN s.DocumentType=16 AND ISNULL(h.ItemCost,0)=0 AND EXISTS(SELECT 1 FROM dbo.TblDocumentLink k JOIN dbo.TblSheet os ON os.SheetID=k.SourceDocType AND os.DocumentType=17 WHERE k.TargetDocType=h.DocumentType AND k.TargetFatoraID=h.FatoraID AND k.TargetLineID=h.IDNumber AND k.LinkKind=4 AND k.Del=0" & originClause & ") THEN 1 ELSE 0 END", "CAST(0 AS int)")
            Dim readSource As String = SilaInventoryEffectiveMovementProjection.ReadSource(con, tx)
            Dim valuationOrder As String = VelratoInventoryValuationOrder.BuildSql(con, tx, "f", "h")

            For start As Integer = 0 To ids.Count - 1 Step CostBatchReadChunk
                Dim itemChunk As List(Of Long) = ids.Skip(start).Take(CostBatchReadChunk).ToList()
                ' Same movement query as Calculate, plus h.ItemID AS CostItemID, ordered by ItemID
                ' first. IDs are inlined as invariant-culture integers. With capturedBeforeUtc
                ' set, a document is kept when its desktop request's CapturedUtc is before @cap.
                ' With no such request, it is kept when it has no SaveDate, or when SaveDate plus
                ' SaveTime, shifted from server local time to UTC by the current offset, is before
                ' @cap. Example: at a +180 minute offset, a save at 10:00 local counts as 07:00
                ' UTC.
                Dim cardinalityRead As String =
                             "SELECT s.DocumentType,h.Kmia,h.KmiaShra,h.KmiaPay,h.ItemCost,i.ItemType,h.__SilaEffective,h.__SilaEffectiveValue,h.__SilaEffectiveValueScale,h.__SilaEffectiveCostReceipt," & costTotalSelect & " AS InventoryCostTotal," & finePayShraSelect & " AS FatoraPayShraID,f.DocumentDate,h.IDNumber,h.ItemID AS CostItemID," & orderLinkSelect & " AS OrderLinkedReceipt," & awaitingSelect & " AS AwaitingPricing FROM " & readSource & " h INNER JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType INNER JOIN dbo.TblItem i ON i.ItemID=h.ItemID INNER JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType " & If(capturedBeforeUtc.HasValue, "INNER JOIN dbo.TblFatora b ON b.FatoraID=f.FatoraID AND b.DocumentType=f.DocumentType OUTER APPLY(SELECT TOP(1) r.CapturedUtc FROM sila_web.Request r WHERE r.Origin='desktop' AND r.SheetID=b.DocumentType AND r.DocumentID=b.FatoraID AND r.CapturedUtc IS NOT NULL) dr ", "") & "WHERE h.ItemID IN(" & String.Join(",", itemChunk.Select(Function(i) i.ToString(CultureInfo.InvariantCulture))) & ") AND ISNULL(s.DocumentType,0) NOT IN (5,13,17,18) AND ISNULL(f.DocumentWait,1)<>1 AND ISNULL(f.Del,0)<>1 " & sheetStopClause & If(capturedBeforeUtc.HasValue, "AND 1=CASE WHEN dr.CapturedUtc IS NOT NULL THEN CASE WHEN dr.CapturedUtc<@cap THEN 1 ELSE 0 END WHEN b.SaveDate IS NULL THEN 1 WHEN DATEADD(minute,-DATEDIFF(minute,SYSUTCDATETIME(),SYSDATETIME()),CAST(b.SaveDate AS datetime)+CAST(ISNULL(b.SaveTime,CAST('00:00' AS time)) AS datetime))<@cap THEN 1 ELSE 0 END ", "") & "ORDER BY h.ItemID," & valuationOrder

                Using cmd As New SqlCommand(SilaPostingLocks.ReadOnlySql(tx, cardinalityRead), con, tx)
                    ' The timeout is 300 seconds instead of the 30-second default, because one
                    ' command reads up to 2000 items' full histories.
                    cmd.CommandTimeout = 300
                    If capturedBeforeUtc.HasValue Then cmd.Parameters.AddWithValue("@cap", capturedBeforeUtc.Value)
                    Using reader As SqlDataReader = cmd.ExecuteReader()
                        ' The per-item DataTable copies the reader's column names and types, so
                        ' ReplayMovements finds the same columns as in Calculate's table. It is
                        ' cleared and refilled for each item.
                        Dim itemOrdinal As Integer = reader.GetOrdinal("CostItemID")
                        Dim chunk As New DataTable()
                        For c As Integer = 0 To reader.FieldCount - 1
                            chunk.Columns.Add(reader.GetName(c), reader.GetFieldType(c))
                        Next
                        Dim values(reader.FieldCount - 1) As Object
                        Dim hasCurrent As Boolean = reader.Read()
                        ' A merge over two ascending sequences: rows for lower IDs are skipped,
                        ' rows equal to the current ID are collected, and the reader is left on
                        ' the first row of a later item. An item with no rows replays an empty
                        ' table and succeeds with HasCostSource False.
                        For Each itemId As Long In itemChunk
                            chunk.Clear()
                            While hasCurrent AndAlso reader.GetInt64(itemOrdinal) < itemId
                                hasCurrent = reader.Read()
                            End While
                            While hasCurrent AndAlso reader.GetInt64(itemOrdinal) = itemId
                                reader.GetValues(values)
                                chunk.Rows.Add(values)
                                hasCurrent = reader.Read()
                            End While
                            Dim itemResult As New SilaItemCostCalculationResult() With {.Success = False, .CalculationMode = mode}
                            Try
                                ' الأخطاء الزمنية هنا خاصة بصنف واحد؛ لا تمنع إعادة نتائج الأصناف السابقة السليمة.
                                ReplayMovements(chunk.Rows, itemId, costAsLastPurchase, itemResult)
                            Catch ex As Exception
                                itemResult.Success = False
                                itemResult.ErrorMessage = ex.Message
                                itemResult.SqlErrorNumber = GetSqlErrorNumber(ex)
                            End Try
                            ' Results for earlier items are kept. On the first failure the method
                            ' returns at once, so later items in this and later chunks get no
                            ' entry.
                            results(itemId) = itemResult
                            If Not itemResult.Success Then Return results
                        Next
                    End Using
                End Using
            Next
        End Using

        Return results
    End Function

    ''' <summary>يكتب عدة تكاليف على دفعات ويعيد عدد الأصناف المحدثة.</summary>
    Friend Shared Function WriteItemCostsBatch(con As SqlConnection, tx As SqlTransaction, costs As IList(Of KeyValuePair(Of Long, Decimal)), skipDeleted As Boolean) As Integer
        ' Builds one UPDATE … FROM (VALUES …) per chunk, with parameters named by the overall
        ' index. For example, 2000 costs give chunks 0–899, 900–1799 and 1800–1999, the last using
        ' @i1800/@c1800 through @i1999/@c1999. The return value is the total number of rows
        ' affected. A missing item, or a deleted one when skipDeleted is set, lowers that total
        ' below costs.Count.
        Dim written As Integer = 0
        For start As Integer = 0 To costs.Count - 1 Step CostBatchWriteChunk
            Dim [end] As Integer = Math.Min(start + CostBatchWriteChunk, costs.Count) - 1
            Dim sql As New StringBuilder("UPDATE t SET ItemCost=v.c FROM dbo.TblItem t INNER JOIN (VALUES ")
            Using command As New SqlCommand()
                command.Connection = con : command.Transaction = tx
                For i As Integer = start To [end]
                    Dim n As String = i.ToString(CultureInfo.InvariantCulture)
                    If i > start Then sql.Append(",")
                    sql.Append("(@i").Append(n).Append(",@c").Append(n).Append(")")
                    command.Parameters.Add("@i" & n, SqlDbType.BigInt).Value = CObj(costs(i).Key)
                    Dim cost As SqlParameter = command.Parameters.Add("@c" & n, SqlDbType.Decimal)
                    ' Costs are rounded away from zero to six places and typed decimal(21,6), the
                    ' same as AddCostParameter.
                    cost.Precision = 21 : cost.Scale = 6 : cost.Value = Math.Round(costs(i).Value, 6, MidpointRounding.AwayFromZero)
                Next
                sql.Append(") v(i,c) ON t.ItemID=v.i")
                If skipDeleted Then sql.Append(" WHERE ISNULL(t.Del,0)<>1")
                command.CommandText = sql.ToString()
                written += command.ExecuteNonQuery()
            End Using
        Next
        Return written
    End Function

    ''' <summary>
    ''' يعيد حساب تكاليف الأصناف داخل معاملة المستند المفتوحة ويحفظها، ويتوقف عند أول صنف يفشل.
    ''' النجاح الكلي مطلوب لتفادي حفظ حالة مخزون بتكلفة ناقصة.
    ''' </summary>
    Public Shared Function RefreshItems(con As SqlConnection, tx As SqlTransaction, itemIds As IEnumerable(Of Long), costAsLastPurchase As Boolean) As Dictionary(Of Long, SilaItemCostRefreshResult)
        ' Returns one entry per processed item and stops at the first failure, so an ID with no
        ' entry was not processed. The batched path is used only when the performance switch is on
        ' and every ID is positive; otherwise each item goes through RefreshItem on the same
        ' transaction.
        Dim results As New Dictionary(Of Long, SilaItemCostRefreshResult)()
        Dim ids As List(Of Long) = itemIds.Distinct().OrderBy(Function(i) i).ToList()
        If ids.Count = 0 Then Return results
        If VelratoPostingPerformanceSwitches.BatchedCost AndAlso Not ids.Any(Function(i) i <= 0L) Then
            Try
                If con Is Nothing OrElse con.State <> ConnectionState.Open Then Throw New InvalidOperationException("اتصال قاعدة البيانات غير متاح.")
                If tx Is Nothing OrElse tx.Connection IsNot con Then Throw New InvalidOperationException("تحديث التكلفة يحتاج معاملة المستند المفتوحة نفسها.")
                Dim itemTypes As New Dictionary(Of Long, Long)()
                For startItem As Integer = 0 To ids.Count - 1 Step CostBatchReadChunk
                    Dim itemChunk = ids.Skip(startItem).Take(CostBatchReadChunk)
                    ' Reads and locks each non-deleted item row until the caller commits. A
                    ' deleted item is simply absent from itemTypes.
                    Using command As New SqlCommand("SELECT ItemID,ISNULL(ItemType,0) FROM dbo.TblItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemID IN(" & String.Join(",", itemChunk.Select(Function(i) i.ToString(CultureInfo.InvariantCulture))) & ") AND ISNULL(Del,0)<>1", con, tx)
                        command.CommandTimeout = 300
                        Using reader As SqlDataReader = command.ExecuteReader()
                            While reader.Read()
                                itemTypes(Convert.ToInt64(reader(0), CultureInfo.InvariantCulture)) = SafeLong(reader(1))
                            End While
                        End Using
                    End Using
                Next
                For Each itemId In ids
                    ' Nothing has been written yet at this point. IDs before the missing one are
                    ' reported as successful but not Updated, and the missing one as the failure.
                    If Not itemTypes.ContainsKey(itemId) Then
                        For Each okId In ids
                            If okId = itemId Then Exit For
                            results(okId) = New SilaItemCostRefreshResult() With {.Success = True}
                        Next
                        results(itemId) = New SilaItemCostRefreshResult() With {.Success = False, .ErrorMessage = "الصنف غير موجود أو محذوف."}
                        Return results
                    End If
                Next
                ' الأختام أولاً ليتم احتساب تكلفة الاستلام المرتبط بأمر في الحساب نفسه.
                NotifyStampedReceipts(con, StampOrderReceiptCosts(con, tx, ids))
                ' The batch calculation runs on the same transaction after StampOrderReceiptCosts,
                ' so it sees the stamped costs.
                Dim costResults As Dictionary(Of Long, SilaItemCostCalculationResult) = CalculateMany(con, tx, ids, costAsLastPurchase)
                Dim costsToWrite As New List(Of KeyValuePair(Of Long, Decimal))()
                Dim updatedIds As New List(Of Long)()
                For Each itemId In ids
                    Dim calculated As SilaItemCostCalculationResult = Nothing
                    If Not costResults.TryGetValue(itemId, calculated) Then Exit For
                    ' ItemType 1 items are queued at cost 0 regardless of history. Items with no
                    ' cost source succeed without a write and keep their stored cost. All others
                    ' queue their replayed cost.
                    Dim refresh As New SilaItemCostRefreshResult() With {.HasCostSource = calculated.HasCostSource, .Cost = calculated.Cost}
                    If Not calculated.Success Then
                        refresh.SqlErrorNumber = calculated.SqlErrorNumber : refresh.ErrorMessage = calculated.ErrorMessage
                        results(itemId) = refresh : Return results
                    ElseIf itemTypes(itemId) = 1 Then
                        refresh.Cost = 0D : refresh.HasCostSource = True
                    ElseIf Not calculated.HasCostSource Then
                        refresh.Success = True : results(itemId) = refresh : Continue For
                    End If
                    costsToWrite.Add(New KeyValuePair(Of Long, Decimal)(itemId, refresh.Cost))
                    updatedIds.Add(itemId)
                    refresh.Updated = True : refresh.Success = True : results(itemId) = refresh
                Next
                ' All costs are written in one batch after every item is calculated. A short row
                ' count raises the exception below.
                If costsToWrite.Count > 0 AndAlso WriteItemCostsBatch(con, tx, costsToWrite, True) <> costsToWrite.Count Then
                    Throw New InvalidOperationException("تعذر حفظ تكلفة الصنف.")
                End If
                Return results
            Catch ex As Exception
                ' يُنسب الفشل إلى أول صنف لم تُسجل نتيجته، وتُعلَّم الأصناف السابقة له ناجحة.
                Dim failedId As Long = ids.FirstOrDefault(Function(i) Not results.ContainsKey(i))
                ' Every ID is positive in this path, so 0 from FirstOrDefault means every ID
                ' already has an entry. The failure is then assigned to the first ID.
                If failedId = 0L Then failedId = ids(0)
                results(failedId) = New SilaItemCostRefreshResult() With {.Success = False, .Updated = False, .ErrorMessage = ex.Message, .SqlErrorNumber = GetSqlErrorNumber(ex)}
                For Each itemId In ids
                    If itemId = failedId Then Exit For
                    If Not results.ContainsKey(itemId) Then results(itemId) = New SilaItemCostRefreshResult() With {.Success = True}
                Next
                Return results
            End Try
        End If
        ' Fallback path: each item is refreshed separately on the caller's transaction, stopping
        ' at the first failure.
        For Each itemId In ids
            Dim refreshed As SilaItemCostRefreshResult = RefreshItem(con, tx, itemId, costAsLastPurchase)
            results(itemId) = refreshed
            If Not refreshed.Success Then Return results
        Next
        Return results
    End Function

    ''' <summary>يختم التكلفة على أسطر الاستلام المرتبطة بأوامر شراء قبل دورة الحساب.</summary>
    Friend Shared Function StampOrderReceiptCosts(con As SqlConnection, tx As SqlTransaction, itemIds As IEnumerable(Of Long)) As List(Of KeyValuePair(Of Long, Long))
        ' Returns distinct (DocumentType, FatoraID) pairs for documents whose lines received a new
        ' cost. Without TblDocumentLink.LinkKind there are no links to follow, and nothing is
        ' stamped.
        Dim changed As New List(Of KeyValuePair(Of Long, Long))()
        Dim ids As List(Of Long) = itemIds.Where(Function(i) i > 0L).Distinct().ToList()
        If ids.Count = 0 OrElse Not ColumnExists(con, tx, "dbo.TblDocumentLink", "LinkKind") Then Return changed
        ' {0} is filled with the link alias, bk or rk, through String.Format. When Origin is
        ' absent the empty format adds no filter.
        Dim orderLinkOrigin As String = If(ColumnExists(con, tx, "dbo.TblDocumentLink", "Origin"),
                                          " AND ISNULL({0}.Origin,0)=0", String.Empty)
        ' تكلفة الاستلام من الأمر = تكلفة فاتورة الشراء المرتبطة به فقط. أي فاتورة غير
        ' مرتبطة لا يجوز أن تشترك في مقامها أو تكلفتها؛ لذلك يبدأ المصدر من رابط فاتورة/أمر.
        ' أعمدة التكلفة الفعلية تبقى داخل TblFatoraHaraka فقط؛ جدول الترويسة لا يحمل ItemCost.
        Dim costNumerator As String = If(ColumnExists(con, tx, "dbo.TblFatoraHaraka", "InventoryCostTotal"),
                                         "COALESCE(ih.InventoryCostTotal,ISNULL(ih.ItemCost,0)*ISNULL(ih.Kmia,0))",
                                         "ISNULL(ih.ItemCost,0)*ISNULL(ih.Kmia,0)")
        ' InventoryCostTotal is recomputed, rounded to three places, only on lines that already
        ' have one. NULL totals stay NULL, so ReplayMovements keeps using ItemCost × quantity for
        ' them.
        Dim receiptTotalAssignment As String = If(ColumnExists(con, tx, "dbo.TblFatoraHaraka", "InventoryCostTotal"),
                                                  ",r.InventoryCostTotal=CASE WHEN r.InventoryCostTotal IS NULL THEN NULL ELSE ROUND(x.Cost*ISNULL(r.Kmia,0),3) END",
                                                  String.Empty)
        For start As Integer = 0 To ids.Count - 1 Step CostBatchReadChunk
            Dim chunk As IEnumerable(Of Long) = ids.Skip(start).Take(CostBatchReadChunk)
            Dim itemList As String = String.Join(",", chunk.Select(Function(i) i.ToString(CultureInfo.InvariantCulture)))
            ' inv totals, per linked source line, the value and Kmia of DocumentType 2 invoice
            ' lines for these items that reach a DocumentType 18 source line through LinkKind 2.
            ' Waiting or deleted invoices and non-positive quantity totals are left out. x gives
            ' each pure-inflow DocumentType 16 line, linked to the same source line through
            ' LinkKind 1, the cost V ÷ Q rounded to six places. Example: lines of Kmia 4 valued 40
            ' and Kmia 6 valued 66 give 106 ÷ 10 = 10.6, and a line of Kmia 5 that has a stored
            ' total gets 53.000.
            Dim sql As String = "DECLARE @changed TABLE(DocumentType bigint,FatoraID bigint);" &
                                "WITH inv AS (SELECT bk.SourceDocType,bk.SourceFatoraID,bk.SourceLineID,SUM(" & costNumerator & ") AS V,SUM(ISNULL(ih.Kmia,0)) AS Q " &
                                "FROM dbo.TblDocumentLink bk JOIN dbo.TblSheet os ON os.SheetID=bk.SourceDocType AND os.DocumentType=18 " &
                                "JOIN dbo.TblFatora inf ON inf.DocumentType=bk.TargetDocType AND inf.FatoraID=bk.TargetFatoraID AND ISNULL(inf.DocumentWait,1)<>1 AND ISNULL(inf.Del,0)<>1 " &
                                "JOIN dbo.TblSheet ins ON ins.SheetID=inf.DocumentType AND ins.DocumentType=2 " &
                                "JOIN dbo.TblFatoraHaraka ih ON ih.DocumentType=bk.TargetDocType AND ih.FatoraID=bk.TargetFatoraID AND ih.IDNumber=bk.TargetLineID " &
                                "WHERE bk.LinkKind=2 AND bk.Del=0" & String.Format(CultureInfo.InvariantCulture, orderLinkOrigin, "bk") & " AND ih.ItemID IN(" & itemList & ") " &
                                "GROUP BY bk.SourceDocType,bk.SourceFatoraID,bk.SourceLineID HAVING SUM(ISNULL(ih.Kmia,0))>0)," &
                                "x AS (SELECT r.IDNumber,ROUND(inv.V/inv.Q,6) AS Cost FROM dbo.TblFatoraHaraka r " &
                                "JOIN dbo.TblSheet rs ON rs.SheetID=r.DocumentType AND rs.DocumentType=16 " &
                                "JOIN dbo.TblDocumentLink rk ON rk.TargetDocType=r.DocumentType AND rk.TargetFatoraID=r.FatoraID AND rk.TargetLineID=r.IDNumber AND rk.LinkKind=1 AND rk.Del=0" & String.Format(CultureInfo.InvariantCulture, orderLinkOrigin, "rk") & " " &
                                "JOIN inv ON inv.SourceDocType=rk.SourceDocType AND inv.SourceFatoraID=rk.SourceFatoraID AND inv.SourceLineID=rk.SourceLineID " &
                                "WHERE r.ItemID IN(" & itemList & ") AND ISNULL(r.KmiaShra,0)>0 AND ISNULL(r.KmiaPay,0)=0) " &
                                "UPDATE r SET r.ItemCost=x.Cost" & receiptTotalAssignment & " OUTPUT INSERTED.DocumentType,INSERTED.FatoraID INTO @changed FROM dbo.TblFatoraHaraka r JOIN x ON x.IDNumber=r.IDNumber " &
                                "WHERE x.Cost>=0 AND ABS(ISNULL(r.ItemCost,0)-x.Cost)>0.000001;" &
                                "SELECT DISTINCT DocumentType,FatoraID FROM @changed;"
            ' The UPDATE touches only lines whose cost differs by more than 0.000001, so repeating
            ' the call on unchanged data returns nothing and triggers no notifications. OUTPUT
            ' collects the touched documents, which the final SELECT returns.
            Using command As New SqlCommand(sql, con, tx)
                command.CommandTimeout = 300
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        changed.Add(New KeyValuePair(Of Long, Long)(SafeLong(reader(0)), SafeLong(reader(1))))
                    End While
                End Using
            End Using
        Next
        ' A document can appear in several chunks, so duplicates are removed again across all
        ' chunks.
        Return changed.Distinct().ToList()
    End Function

    ''' <summary>
    ''' يبلغ عن المستندات التي تغيرت تكلفة استلامها؛ أي فشل في الإبلاغ يُتجاهل.
    ''' </summary>
    Private Shared Sub NotifyStampedReceipts(con As SqlConnection, changed As List(Of KeyValuePair(Of Long, Long)))
        ' Each document is passed to SilaBackdatedCostReplay.NotifySaved as connection string,
        ' FatoraID, DocumentType and user, with the user number floored at 0. The first exception
        ' ends the loop silently: later documents are not notified, but the cost refresh goes on.
        If changed Is Nothing OrElse changed.Count = 0 Then Return
        Try
            Dim connectionText As String = con.ConnectionString
            Dim user As Long = Math.Max(0L, VelratoWorkspaceAuthorizationService.CurrentUserNumber())
            For Each item In changed
                SilaBackdatedCostReplay.NotifySaved(connectionText, item.Value, item.Key, user)
            Next
        Catch
        End Try
    End Sub

    Private Shared Sub LockItem(con As SqlConnection, tx As SqlTransaction, itemId As Long)
        ' Takes an update lock on the item row and holds it to the end of the caller's
        ' transaction. A count other than 1 means the item is missing or deleted, and the caller
        ' is aborted.
        Using locker As New SqlCommand("SELECT COUNT(*) FROM dbo.TblItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@item AND ISNULL(Del,0)<>1", con, tx)
            locker.Parameters.Add("@item", SqlDbType.BigInt).Value = CObj(itemId)
            If SafeLong(locker.ExecuteScalar()) <> 1 Then Throw New InvalidOperationException("الصنف غير موجود أو محذوف.")
        End Using
    End Sub

    Private Shared Sub AddCostParameter(cmd As SqlCommand, cost As Decimal)
        Dim parameter As SqlParameter = cmd.Parameters.Add("@cost", SqlDbType.Decimal)
        ' Adds @cost as decimal(21,6), rounded away from zero; for example, 1.2345675 becomes
        ' 1.234568. Used by both the line-cost updates and WriteItemCost.
        parameter.Precision = 21 : parameter.Scale = 6 : parameter.Value = Math.Round(cost, 6, MidpointRounding.AwayFromZero)
    End Sub

    Private Shared Sub WriteItemCost(con As SqlConnection, tx As SqlTransaction, itemId As Long, cost As Decimal)
        ' Deleted items are excluded by the WHERE, so writing to one fails the row-count check and
        ' aborts the caller.
        Using save As New SqlCommand("UPDATE dbo.TblItem SET ItemCost=@cost WHERE ItemID=@item AND ISNULL(Del,0)<>1", con, tx)
            AddCostParameter(save, cost)
            save.Parameters.Add("@item", SqlDbType.BigInt).Value = CObj(itemId)
            If save.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("تعذر حفظ تكلفة الصنف.")
        End Using
    End Sub

    ''' <summary>
    ''' يفحص وجود العمود عبر الاتصال والمعاملة نفسيهما، ويخزن النتيجة الموجبة مؤقتاً.
    ''' </summary>
    Private Shared Function ColumnExists(con As SqlConnection, tx As SqlTransaction, tableName As String, columnName As String) As Boolean
        Dim cacheKey As String = Nothing
        Try
            ' The cache key joins server, database, table and column and is compared
            ' case-insensitively, so different databases in one process do not share answers. If
            ' building the key or reading the cache throws, the check still runs, uncached.
            cacheKey = If(con.DataSource, "") & "|" & If(con.Database, "") & "|" & tableName & "|" & columnName
            SyncLock ColumnExistsCacheGate
                Dim cachedValue As Boolean
                If ColumnExistsCache.TryGetValue(cacheKey, cachedValue) Then Return cachedValue
            End SyncLock
        Catch
            ' التخزين المؤقت تحسين فقط؛ فشله لا يمنع الفحص.
            cacheKey = Nothing
        End Try
        Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(@table_name,@column_name) IS NULL THEN 0 ELSE 1 END", con, tx)
            cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 256) With {.Value = CObj(tableName)})
            cmd.Parameters.Add(New SqlParameter("@column_name", SqlDbType.NVarChar, 128) With {.Value = CObj(columnName)})
            Dim exists As Boolean = (SafeLong(cmd.ExecuteScalar()) = 1)
            ' Only True is cached. A missing column is probed again on every call, so a column
            ' added later is found on the next call.
            If cacheKey IsNot Nothing AndAlso exists Then
                SyncLock ColumnExistsCacheGate
                    ColumnExistsCache(cacheKey) = exists
                End SyncLock
            End If
            Return exists
        End Using
    End Function

    ''' <summary>يحسب التكلفة من اتصال عادي ولا يكتبها إلا أن يكون الصنف موجوداً غير محذوف.</summary>
    Public Shared Function RefreshItem(connectionString As String, itemId As Long, costAsLastPurchase As Boolean) As SilaItemCostRefreshResult
        ' Each attempt opens a fresh serializable transaction, takes the posting lock and
        ' delegates to the transactional overload. It commits on success and rolls back otherwise.
        ' Up to three attempts are made, retrying only on SQL error 1205, a deadlock victim.
        Dim result As New SilaItemCostRefreshResult()
        If String.IsNullOrWhiteSpace(connectionString) Then
            result.ErrorMessage = "اتصال قاعدة البيانات غير محدد."
            Return result
        End If
        Dim maxAttempts As Integer = 3
        For attempt As Integer = 1 To maxAttempts
            result = New SilaItemCostRefreshResult()
            Try
                Using con As New SqlConnection(connectionString)
                    con.Open()
                    Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
                        result = RefreshItem(con, tx, itemId, costAsLastPurchase)
                        If result.Success Then
                            tx.Commit()
                        Else
                            Try : tx.Rollback() : Catch : End Try
                        End If
                    End Using
                End Using
            Catch ex As Exception
                result.Success = False
                result.Updated = False
                result.ErrorMessage = ex.Message
                result.SqlErrorNumber = GetSqlErrorNumber(ex)
            End Try
            If result.Success OrElse result.SqlErrorNumber <> 1205 OrElse attempt = maxAttempts Then Return result
            ' The back-off grows with the attempt and adds 0–63 ms from TickCount: 100–163 ms
            ' after the first attempt, 200–263 ms after the second.
            Thread.Sleep(100 * attempt + (Environment.TickCount And 63))
        Next
        Return result
    End Function

    ''' <summary>تحديث التكلفة داخل معاملة المستند المفتوحة نفسها.</summary>
    Public Shared Function RefreshItem(con As SqlConnection, tx As SqlTransaction, itemId As Long, costAsLastPurchase As Boolean) As SilaItemCostRefreshResult
        ' Steps run in this order: lock and read the item row, stamp and notify its order-linked
        ' line costs, replay its history, then write. Everything runs on the caller's transaction
        ' and nothing is committed here. On failure the stamped line updates stay pending, and the
        ' connection-string overload rolls them back.
        Dim result As New SilaItemCostRefreshResult()
        Try
            If con Is Nothing OrElse con.State <> ConnectionState.Open Then Throw New InvalidOperationException("اتصال قاعدة البيانات غير متاح.")
            If tx Is Nothing OrElse tx.Connection IsNot con Then Throw New InvalidOperationException("تحديث التكلفة يحتاج معاملة المستند المفتوحة نفسها.")
            Dim itemType As Long
            Using command As New SqlCommand("SELECT TOP(1) ISNULL(ItemType,0) FROM dbo.TblItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@item_id AND ISNULL(Del,0)<>1", con, tx)
                command.Parameters.Add(New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = CObj(itemId)})
                Dim itemTypeValue As Object = command.ExecuteScalar()
                ' A NULL result from TOP(1) means there is no non-deleted row for the item.
                If itemTypeValue Is Nothing OrElse itemTypeValue Is DBNull.Value Then Throw New InvalidOperationException("الصنف غير موجود أو محذوف.")
                itemType = SafeLong(itemTypeValue)
            End Using
            NotifyStampedReceipts(con, StampOrderReceiptCosts(con, tx, {itemId}))
            Dim calculated As SilaItemCostCalculationResult = Calculate(con, tx, itemId, costAsLastPurchase)
            result.HasCostSource = calculated.HasCostSource
            result.Cost = calculated.Cost
            ' The calculation's SQL error number is kept before throwing, so the catch below does
            ' not replace it with 0 from the InvalidOperationException.
            If Not calculated.Success Then result.SqlErrorNumber = calculated.SqlErrorNumber : Throw New InvalidOperationException(calculated.ErrorMessage)
            If itemType = 1 Then
                result.Cost = 0D : result.HasCostSource = True
            ElseIf Not calculated.HasCostSource Then
                result.Success = True : Return result
            End If
            WriteItemCost(con, tx, itemId, result.Cost)
            result.Updated = True
            result.Success = True
        Catch ex As Exception
            result.Updated = False
            result.ErrorMessage = ex.Message
            If result.SqlErrorNumber = 0 Then result.SqlErrorNumber = GetSqlErrorNumber(ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Scans every non-deleted item, one calculation at a time, on a single connection without a
    ''' transaction, and writes nothing. It adds rows only for items that need attention: a cost
    ''' difference, an ItemType 1 item with a nonzero or missing cost, a calculation error, or a
    ''' missing stored cost with no cost source.
    ''' </summary>
    Public Shared Function LoadRepairPreview(connectionString As String, costAsLastPurchase As Boolean) As DataTable
        Dim preview As DataTable = CreatePreviewTable()
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New InvalidOperationException("اتصال قاعدة البيانات غير محدد.")
        Using con As New SqlConnection(connectionString)
            con.Open()
            Dim items As New DataTable()
            Using cmd As New SqlCommand("SELECT ItemID,ItemName,ItemType,ItemCost,ItemMelsavel FROM dbo.TblItem WHERE ISNULL(Del,0)<>1 ORDER BY ItemID", con)
                Using adapter As New SqlDataAdapter(cmd)
                    adapter.Fill(items)
                End Using
            End Using
            For Each item As DataRow In items.Rows
                Dim itemId As Long = SafeLong(item("ItemID"))
                Dim itemType As Long = SafeLong(item("ItemType"))
                Dim currentCostMissing As Boolean = (item("ItemCost") Is DBNull.Value)
                Dim currentCost As Decimal = SafeDecimal(item("ItemCost"))
                Dim expectedCost As Decimal
                Dim isDifference As Boolean
                Dim status As String
                If itemType = 1 Then
                    expectedCost = 0D
                    ' The tolerance 0.0000005 is half a unit in the sixth decimal place. A stored
                    ' 4.1234561 against an expected 4.123456 is not reported.
                    isDifference = currentCostMissing OrElse Math.Abs(currentCost) > 0.0000005D
                    status = If(isDifference, "تكلفة صنف خدمي", "")
                Else
                    Dim calculated As SilaItemCostCalculationResult = Calculate(con, Nothing, itemId, costAsLastPurchase)
                    If Not calculated.Success Then
                        ' Error rows and no-source rows have CanApply False, so ApplyRepair skips
                        ' them. CurrentCost shows 0 when the stored cost is NULL, because
                        ' SafeDecimal maps NULL to 0.
                        AddPreviewRow(preview, item, currentCost, DBNull.Value, DBNull.Value, calculated.CalculationMode, "خطأ: " & calculated.ErrorMessage, False)
                        Continue For
                    ElseIf Not calculated.HasCostSource Then
                        ' An item with a stored cost but no cost source is left out of the
                        ' preview, because its cost would not be changed.
                        If Not currentCostMissing Then Continue For
                        AddPreviewRow(preview, item, currentCost, DBNull.Value, DBNull.Value, calculated.CalculationMode, "لا توجد حركة تكلفة معتمدة - لن يتم التعديل", False)
                        Continue For
                    End If
                    expectedCost = calculated.Cost
                    isDifference = currentCostMissing OrElse Math.Abs(currentCost - expectedCost) > 0.0000005D
                    status = If(isDifference, "فرق تكلفة", "")
                End If
                If isDifference Then
                    AddPreviewRow(preview, item, currentCost, expectedCost, expectedCost - currentCost, If(costAsLastPurchase, LastPurchaseModeName, AverageModeName), status, True)
                End If
            Next
        End Using
        Return preview
    End Function

    ''' <summary>
    ''' Recalculates each selected item inside one serializable transaction instead of trusting the
    ''' preview's ExpectedCost, so changes made after the preview are used. Rows with CanApply
    ''' False, items deleted since, and items with no cost source count as skipped. A calculation
    ''' failure throws and rolls back every update.
    ''' </summary>
    Public Shared Function ApplyRepair(connectionString As String, preview As DataTable, costAsLastPurchase As Boolean) As SilaItemCostRepairResult
        Dim result As New SilaItemCostRepairResult()
        ' A Nothing preview returns an empty result with no error message.
        If preview Is Nothing Then Return result
        If String.IsNullOrWhiteSpace(connectionString) Then result.ErrorMessage = "اتصال قاعدة البيانات غير محدد." : Return result

        Try
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                    SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
                    For Each row As DataRow In preview.Rows
                        If Not SafeBoolean(row("CanApply")) Then result.SkippedCount += 1 : Continue For
                        Dim itemId As Long = SafeLong(row("ItemID"))
                        Dim itemType As Long
                        Using typeCommand As New SqlCommand("SELECT TOP(1) ISNULL(ItemType,0) FROM dbo.TblItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@item_id AND ISNULL(Del,0)<>1", con, tx)
                            typeCommand.Parameters.Add(New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = CObj(itemId)})
                            Dim itemTypeValue As Object = typeCommand.ExecuteScalar()
                            If itemTypeValue Is Nothing OrElse itemTypeValue Is DBNull.Value Then result.SkippedCount += 1 : Continue For
                            itemType = SafeLong(itemTypeValue)
                        End Using
                        Dim cost As Decimal
                        If itemType = 1 Then
                            cost = 0D
                        Else
                            Dim calculated As SilaItemCostCalculationResult = Calculate(con, tx, itemId, costAsLastPurchase)
                            If Not calculated.Success Then Throw New Exception("الصنف " & itemId.ToString(CultureInfo.InvariantCulture) & ": " & calculated.ErrorMessage)
                            If Not calculated.HasCostSource Then result.SkippedCount += 1 : Continue For
                            cost = calculated.Cost
                        End If
                        Using command As New SqlCommand("UPDATE dbo.TblItem SET ItemCost=@item_cost WHERE ItemID=@item_id AND ISNULL(Del,0)<>1", con, tx)
                            Dim costParameter As SqlParameter = command.Parameters.Add("@item_cost", SqlDbType.Decimal)
                            costParameter.Precision = 21
                            costParameter.Scale = 6
                            costParameter.Value = cost
                            command.Parameters.Add(New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId})
                            ' Adds the rows actually affected, which can be 0 under the
                            ' non-deleted filter.
                            result.UpdatedCount += command.ExecuteNonQuery()
                        End Using
                    Next
                    tx.Commit()
                End Using
            End Using
        Catch ex As Exception
            result.UpdatedCount = 0
            result.ErrorMessage = ex.Message
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Walks the InnerException chain to the first SqlException. If any of its errors is 1205, that
    ''' number wins; otherwise the exception's Number, taken from its first error, is returned.
    ''' Example: a wrapper around errors 3930 and 1205 yields 1205. Non-SQL failures give 0, which
    ''' RefreshItem does not retry.
    ''' </summary>
    Private Shared Function GetSqlErrorNumber(failure As Exception) As Integer
        Do While failure IsNot Nothing
            Dim sqlFailure As SqlException = TryCast(failure, SqlException)
            If sqlFailure IsNot Nothing Then
                For Each sqlError As SqlError In sqlFailure.Errors
                    If sqlError.Number = 1205 Then Return 1205
                Next
                Return sqlFailure.Number
            End If
            failure = failure.InnerException
        Loop
        Return 0
    End Function

    ''' <summary>
    ''' ApplyRepair reads ItemID and CanApply back from this table; ItemMelsavel carries the stored
    ''' balance for display.
    ''' </summary>
    Private Shared Function CreatePreviewTable() As DataTable
        Dim table As New DataTable("ItemCostRepair")
        table.Columns.Add("ItemID", GetType(Long))
        table.Columns.Add("ItemName", GetType(String))
        table.Columns.Add("CurrentCost", GetType(Decimal))
        table.Columns.Add("ExpectedCost", GetType(Decimal))
        table.Columns.Add("Difference", GetType(Decimal))
        table.Columns.Add("ItemMelsavel", GetType(Decimal))
        table.Columns.Add("CalculationMode", GetType(String))
        table.Columns.Add("Status", GetType(String))
        table.Columns.Add("CanApply", GetType(Boolean))
        Return table
    End Function

    ''' <summary>
    ''' Nothing becomes DBNull. Callers also pass DBNull.Value directly for the expected cost and
    ''' difference of rows that cannot be applied.
    ''' </summary>
    Private Shared Sub AddPreviewRow(table As DataTable, item As DataRow, currentCost As Object, expectedCost As Object, difference As Object, calculationMode As String, status As String, canApply As Boolean)
        Dim row As DataRow = table.NewRow()
        row("ItemID") = SafeLong(item("ItemID"))
        row("ItemName") = If(item("ItemName") Is DBNull.Value, "", item("ItemName").ToString())
        row("CurrentCost") = If(currentCost Is Nothing, DBNull.Value, currentCost)
        row("ExpectedCost") = If(expectedCost Is Nothing, DBNull.Value, expectedCost)
        row("Difference") = If(difference Is Nothing, DBNull.Value, difference)
        row("ItemMelsavel") = SafeDecimal(item("ItemMelsavel"))
        row("CalculationMode") = calculationMode
        row("Status") = status
        row("CanApply") = canApply
        table.Rows.Add(row)
    End Sub

    Private Shared Function Failed(message As String, costAsLastPurchase As Boolean) As SilaItemCostCalculationResult
        Return New SilaItemCostCalculationResult() With {
            .Success = False,
            .CalculationMode = If(costAsLastPurchase, LastPurchaseModeName, AverageModeName),
            .ErrorMessage = message
        }
    End Function

    ''' <summary>
    ''' Any value whose text parses as a number is accepted, trying invariant culture first and then
    ''' the current culture. Nothing, DBNull and unparseable text give 0. NumberStyles.Any also
    ''' accepts currency symbols, thousands separators and exponents, so "1,234.5" gives 1234.5.
    ''' </summary>
    Private Shared Function SafeDecimal(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        Dim parsed As Decimal
        If Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, parsed) Then Return parsed
        If Decimal.TryParse(value.ToString(), NumberStyles.Any, CultureInfo.CurrentCulture, parsed) Then Return parsed
        Return 0D
    End Function

    Private Shared Function SafeLong(value As Object) As Long
        ' Truncates toward zero: 3.9 gives 3 and −3.9 gives −3. Values outside the Long range
        ' throw OverflowException.
        Return Convert.ToInt64(Decimal.Truncate(SafeDecimal(value)))
    End Function

    Private Shared Function SafeBoolean(value As Object) As Boolean
        ' Boolean values pass through unchanged. Anything else is True only when its truncated
        ' numeric value is nonzero, so 0.5 and the text "yes" both give False.
        If value Is Nothing OrElse value Is DBNull.Value Then Return False
        If TypeOf value Is Boolean Then Return CBool(value)
        Return SafeLong(value) <> 0
    End Function
End Class
