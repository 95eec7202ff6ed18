' Saves an existing purchase, purchase-return or manufacturing invoice inside a transaction the
' caller supplies, rewriting its header, lines, costs and journal, then refreshing the aggregates
' it touched. SaveWithin is the entry point for ordinary purchase documents: it marks the session,
' checks the stored state and snapshot against the caller's expectations, and then passes the
' header it read to SaveOrdinaryWithin with batch off. SaveOrdinaryWithin records the old journal
' accounts, item/store pairs, store and cost center before it writes anything, so it can refresh
' both the old and the new scope at the end. Journal rows are deleted and rebuilt on every save,
' but new rows are only written when the document reaches DocumentWait 0 and journals are not
' suppressed. Nothing is committed here.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService

    ''' <summary>
    ''' Shared worker for ordinary and batch saves. header must be the TblFatora row as read before
    ''' any change, and result is filled in step by step. DocumentWait 1 is the draft state
    ''' (BecameDraft is set on a move into 1). DocumentWait 0 is the only state in which journal
    ''' rows are built.
    ''' </summary>
    Private Shared Sub SaveOrdinaryWithin(connection As SqlConnection, transaction As SqlTransaction, request As SilaInvoicePostingRequest, header As DataRow, batch As Boolean, result As VelratoInvoicePostingResult, beforeCommit As Action)
        Dim oldAccounts = Query(connection, transaction, "SELECT DISTINCT TreeID FROM dbo.TblQaid WHERE DocumentID=@invoice AND DocumentType=@sheet", "@invoice", request.FatoraID, "@sheet", request.SheetID)
        ' The old item/store pairs are merged into the new set later, so stock for a pair that
        ' this edit removes is still recalculated.
        Dim oldStock = Query(connection, transaction, "SELECT DISTINCT ItemID,StoreID FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", request.FatoraID, "@sheet", request.SheetID)
        ' Old store and cost center are compared with the header re-read after the update to
        ' detect changes that must be pushed down to the lines.
        Dim oldStore = CLng(Number(header, "StoreID"))
        Dim oldCenter = CLng(Number(header, "TreeCostID"))

        ' Integrated item entry is accepted only on a draft purchase or purchase return. Its
        ' checkpoint row is inserted before the header is changed.
        If request.PurchaseItemFields IsNot Nothing OrElse Not String.IsNullOrWhiteSpace(request.PurchaseItemValues) Then
            If (request.FormType <> 2 AndAlso request.FormType <> 4) OrElse request.DocumentWait <> 1 Then Throw New InvalidOperationException("إدخال الصنف المتكامل يخص مسودة المشتريات أو مردوداتها فقط.")
            SilaDataAccess.InsertPurchaseMovementCheckpoint(connection, transaction, request)
        End If
        ' When a batch document goes from posted back to draft, its current journal is checked
        ' first with the QaidID it holds now.
        If batch AndAlso request.ExpectedDocumentWait = 0 AndAlso request.DocumentWait = 1 Then AssertNoConsumedJournalSource(connection, transaction, request.FatoraID, request.SheetID, CLng(Number(header, "QaidID")))
        ' Expense lines and allocation settings are written only while the stored document is
        ' still a draft. If both are given, explicit allocation inputs take priority over
        ' percentages.
        If request.Expenses IsNot Nothing AndAlso request.ExpectedDocumentWait = 1 Then VelratoInvoiceExpenseService.SaveLines(connection, transaction, request.FatoraID, request.SheetID, request.Expenses, request.ExpectedExpenses)
        If request.ExpectedDocumentWait = 1 Then
            If request.AllocationInputs IsNot Nothing Then
                VelratoInvoiceExpenseService.SaveAllocationInputs(connection, transaction, request.FatoraID, request.SheetID, request.AllocationInputs)
            ElseIf request.AllocationPercentages IsNot Nothing Then
                VelratoInvoiceExpenseService.SaveAllocationPercentages(connection, transaction, request.FatoraID, request.SheetID, request.AllocationPercentages)
            End If
        End If

        Dim values As New Dictionary(Of String, Object)(request.HeaderValues, StringComparer.OrdinalIgnoreCase)
        values.Remove("QaidID")
        ' On a move into draft, the paid and remaining amounts are zeroed, but only for columns
        ' that exist in the table, so a schema without some of them still works.
        result.BecameDraft = request.ExpectedDocumentWait <> 1 AndAlso request.DocumentWait = 1
        If result.BecameDraft Then
            Dim valuationFields = {"CurrFatoraAlmadfo", "CurrFatoraAlmadfoCard", "CurrFatoraAlbaqy", "FatoraAlmadfo", "FatoraAlmadfoCard", "FatoraAlbaqy"}
            For Each fieldName In valuationFields
                If header.Table.Columns.Contains(fieldName) Then values(fieldName) = 0D
            Next
        End If
        UpdateValues(connection, transaction, "TblFatora", "FatoraID", request.FatoraID, "DocumentType", request.SheetID, values)
        ' Wait state, Del and allocation mode are set after the generic update, so they always win
        ' over any matching keys in HeaderValues.
        Execute(connection, transaction, "UPDATE dbo.TblFatora SET DocumentWait=@wait,Del=0,ExpenseAllocationMode=@mode WHERE FatoraID=@invoice AND DocumentType=@sheet", "@wait", request.DocumentWait, "@mode", CInt(request.AllocationMode), "@invoice", request.FatoraID, "@sheet", request.SheetID)

        ' The header is re-read so that later steps see the stored values, including columns the
        ' update changed.
        header = Query(connection, transaction, "SELECT * FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", request.FatoraID, "@sheet", request.SheetID).Rows(0)
        Dim newStore = CLng(Number(header, "StoreID"))
        Dim newCenter = CLng(Number(header, "TreeCostID"))
        ' A store change on a purchase form is allowed only when the stored document is a draft.
        ' LineStoreMove 2 leaves the lines alone. Mode 0 moves every non-production line. Mode 1
        ' moves only lines with no store or the old store. Example: old store 3, new store 5, mode
        ' 1: lines at 0 or 3 become 5, and a line at 7 stays.
        If request.FormType = 2 OrElse request.FormType = 4 Then
            If newStore <> oldStore Then
                If request.ExpectedDocumentWait <> 1 Then Throw New InvalidOperationException("ألغِ اعتماد الفاتورة قبل تغيير مخزنها.")
                StoreAccount(connection, transaction, newStore)
                If request.LineStoreMove <> 2 Then Execute(connection, transaction, "UPDATE dbo.TblFatoraHaraka SET StoreID=@store WHERE FatoraID=@invoice AND DocumentType=@sheet AND ISNULL(IsEntajRow,0)<>1 AND (@mode=0 OR (@mode=1 AND ISNULL(StoreID,0) IN (0,@previous)))", "@store", newStore, "@mode", request.LineStoreMove, "@previous", oldStore, "@invoice", request.FatoraID, "@sheet", request.SheetID)
                result.MovementContextChanged = True
            End If
        End If
        ' The cost center is copied to every line, production rows included, and the change is
        ' flagged on result.
        If newCenter <> oldCenter Then
            Execute(connection, transaction, "UPDATE dbo.TblFatoraHaraka SET TreeCostID=@center WHERE FatoraID=@invoice AND DocumentType=@sheet", "@center", newCenter, "@invoice", request.FatoraID, "@sheet", request.SheetID)
            result.MovementContextChanged = True
        End If
        ' Totals are normalized before the base total, discount and net are read from the header
        ' row.
        NormalizeDocumentTotals(connection, transaction, header, request.FatoraID, request.SheetID)
        result.BaseTotal = Number(header, "FatoraTotal")
        result.BaseDiscount = Number(header, "FatoraAlkhasm")
        result.BaseNet = Number(header, "FatoraAlsafy")

        Dim currencyID = CLng(Number(header, "CurrID"))
        Dim rate = Number(header, "CurrSarf")
        ' This check runs before any division by rate later in the method.
        If currencyID <= 0 OrElse rate <= 0D Then Throw New InvalidOperationException("عملة المستند أو سعر الصرف غير صحيح.")
        Dim centerID = CLng(Number(header, "TreeCostID"))
        ' The work order fields are written back into request because later helpers such as
        ' SaveOutput and AddJournal receive the request itself.
        request.WorkOrderID = CLng(Number(header, "GarmetraAmalID"))
        request.WorkOrderMovementType = CInt(Number(header, "GarmetraAmalHarakaType"))
        Dim expenses = VelratoInvoiceExpenseService.GetManufacturingExpenseTotals(connection, transaction, request.FatoraID, request.SheetID, If(request.FormType = 14, request.WorkOrderLoading, 0D))
        ' Manufacturing (form 14) costs its output from the net amount and adds WorkOrderLoading
        ' to its expenses. Other forms use the gross total and no loading.
        Dim itemSalesBase = Number(header, If(request.FormType = 14, "FatoraAlsafy", "FatoraTotal"))

        If request.FormType = 14 Then NormalizeManufacturingRawCosts(connection, transaction, request.FatoraID, request.SheetID, itemSalesBase, rate)
        ' Posting with journals suppressed is refused when any expense would enter inventory cost,
        ' whether from the expense totals or from expense rows with a currency credit.
        If request.DocumentWait = 0 AndAlso request.SuppressJournal AndAlso (expenses.Total > 0 OrElse Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblFatoraExpense WHERE FatoraID=@invoice AND DocumentType=@sheet AND CurrCredit>0", "@invoice", request.FatoraID, "@sheet", request.SheetID)) > 0) Then Throw New InvalidOperationException("هذا الدفتر يوقف إنشاء القيود. فعّل قيد الفاتورة قبل اعتماد مصاريف تدخل في تكلفة المخزون.")

        If request.FormType = 14 AndAlso Not batch Then
            If request.OutputItemID <= 0 OrElse request.OutputUnitFactor <= 0D OrElse request.OutputQuantity <= 0D OrElse request.OutputStoreID <= 0 Then Throw New InvalidOperationException("بيانات المنتج أو كمية الإنتاج أو مخزنه غير مكتملة.")
            ValidateOutputUnit(connection, transaction, request.OutputItemID, request.OutputUnitID, request.OutputUnitFactor)
            ' Once the stored document is posted, production rows cannot move to a different
            ' output store.
            If request.ExpectedDocumentWait <> 1 AndAlso Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND IsEntajRow=1 AND StoreID<>@store", "@invoice", request.FatoraID, "@sheet", request.SheetID, "@store", request.OutputStoreID)) > 0 Then Throw New InvalidOperationException("ألغِ اعتماد مذكرة التصنيع قبل تغيير مخزن الإنتاج.")
            result.ExpenseBaseTotal = expenses.Total
            ' Example: itemSalesBase 900 and expenses 100 give an output base of 1000. At rate 4
            ' that is 250 in document currency. A quantity of 8 gives a unit price of 31.25,
            ' rounded to 6 decimals away from zero.
            result.OutputBaseTotal = Money(itemSalesBase + expenses.Total)
            result.OutputCurrencyTotal = Money(result.OutputBaseTotal / rate)
            result.OutputUnitPrice = Math.Round(result.OutputCurrencyTotal / request.OutputQuantity, 6, MidpointRounding.AwayFromZero)
            result.OutputLineID = SaveOutput(connection, transaction, request, currencyID, rate, centerID, result)
        ElseIf batch Then
            ' The batch path lets the batch service price all outputs. A single unit price and
            ' line ID are reported only when there is exactly one output.
            Dim outputs = SilaManufacturingBatchService.SaveOutputs(connection, transaction, request.FatoraID, request.SheetID, request.ManufacturingOutputs, expenses.Total, request.AllocationMode, request.DocumentWait = 0, request.WorkOrderLoading)
            SilaManufacturingBatchService.SetDiscountPolicy(connection, transaction, request.FatoraID, request.SheetID, request.ManufacturingDiscountPercent)
            result.ManufacturingOutputs = outputs.Outputs : result.OutputBaseTotal = outputs.Total : result.ExpenseBaseTotal = outputs.ExpenseTotal : result.OutputCurrencyTotal = Money(outputs.Total / rate)
            If result.ManufacturingOutputs.Count = 1 Then
                result.OutputLineID = result.ManufacturingOutputs(0).OutputLineID
                ' Unit price is the first output's inventory cost converted by rate and divided by
                ' its quantity. For example, 1200 at rate 4 over 10 units gives 30.
                result.OutputUnitPrice = Math.Round((result.ManufacturingOutputs(0).InventoryCostTotal / rate) / result.ManufacturingOutputs(0).Quantity, 6, MidpointRounding.AwayFromZero)
            End If
        Else
            VelratoInvoiceExpenseService.ApplyInvoiceCosts(connection, transaction, request.FatoraID, request.SheetID, expenses.Total, request.AllocationMode, request.CostAsLastPurchase, request.DocumentWait = 0)
            If request.DocumentWait = 0 AndAlso Not request.SuppressJournal AndAlso request.PurchaseDebitAccountOverride <= 0 Then
                ' When posting with a stock journal, line inventory cost minus allocated expense
                ' must equal the goods total after Money. Example: lines costing 1050 with 50
                ' allocated give 1000, which must match a FatoraTotal of 1000. Any gap points to
                ' non-stock items that the stock journal would misstate.
                Dim allocatedItems = Money(Convert.ToDecimal(Scalar(connection, transaction, "SELECT ISNULL(SUM(ISNULL(InventoryCostTotal,0)-ISNULL(ExpenseAllocated,0)),0) FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", request.FatoraID, "@sheet", request.SheetID)))
                If allocatedItems <> Money(itemSalesBase) Then Throw New InvalidOperationException("قيمة الأصناف المخزنية لا تطابق قيمة المشتريات. سجّل الخدمات غير المخزنية في دفتر المصروف بحساب مدين محدد، والمصاريف الداخلة في تكلفة البضاعة في مصاريف الفاتورة.")
            End If
        End If

        If batch Then
            ' Valuation replay runs both when posting and when leaving the posted state, so the
            ' inventory costs are rebuilt in either direction.
            If request.DocumentWait = 0 OrElse request.ExpectedDocumentWait = 0 Then
                If request.DocumentWait = 0 Then VelratoManufacturingDemandService.ValidateReservedSources(connection, transaction, request.FatoraID, request.SheetID, False)
                SilaInventoryValuationReplayService.Apply(connection, transaction, request.FatoraID, request.SheetID, request.DocumentWait = 0, request.CostAsLastPurchase, VelratoWorkspaceAuthorizationService.CurrentUserNumber(), SilaInventoryValuationReplayService.TokenAllowsLockedRewrite(request.RevaluationPreviewToken))
                If request.DocumentWait = 0 Then
                    ' After a batch is posted, the outputs and header are reloaded because the
                    ' replay can change costs and totals. itemSalesBase then becomes the net
                    ' amount.
                    Dim batchDocument = SilaManufacturingBatchService.Load(connection, transaction, request.FatoraID, request.SheetID, True)
                    result.ManufacturingOutputs = batchDocument.Outputs
                    result.OutputBaseTotal = batchDocument.Outputs.Sum(Function(o) o.InventoryCostTotal)
                    result.ExpenseBaseTotal = batchDocument.Outputs.Sum(Function(o) o.ExpenseAllocated)
                    result.OutputCurrencyTotal = Money(result.OutputBaseTotal / rate)
                    header = Query(connection, transaction, "SELECT * FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", request.FatoraID, "@sheet", request.SheetID).Rows(0)
                    itemSalesBase = Number(header, "FatoraAlsafy") : result.BaseTotal = Number(header, "FatoraTotal") : result.BaseDiscount = Number(header, "FatoraAlkhasm") : result.BaseNet = itemSalesBase
                End If
                SilaManufacturingBatchService.SetDemandState(connection, transaction, request.FatoraID, request.SheetID, request.DocumentWait = 0, False)
            End If
        End If

        result.QaidID = CLng(Number(header, "QaidID"))
        If result.QaidID > 0 Then
            ' UPDLOCK with HOLDLOCK keeps the existing journal header locked until the transaction
            ' ends. Editing is refused unless there is exactly one row, its QaidDon is 0 and it
            ' points back to this document and sheet.
            Dim old = Query(connection, transaction, "SELECT * FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@id", "@id", result.QaidID)
            If old.Rows.Count <> 1 OrElse Number(old.Rows(0), "QaidDon") <> 0D OrElse Number(old.Rows(0), "DocumentType") <> request.SheetID OrElse Number(old.Rows(0), "DocumentID") <> request.FatoraID Then Throw New InvalidOperationException("القيد مرتبط بمستند آخر أو مقفل؛ لا يمكن تعديل المستند.")
        ElseIf request.DocumentWait = 0 AndAlso Not request.SuppressJournal Then
            ' A journal header is created only when posting without suppression. SCOPE_IDENTITY
            ' returns the new QaidID from this insert.
            result.QaidID = CLng(Scalar(connection, transaction, "INSERT dbo.TblQaidNo(DocumentID,DocumentType,DocumentNo,DocumentDate,QaidNote,SaveUser,SaveDate,SaveTime,Del,DocumentWait,QaidDon,ShiftID) VALUES(@invoice,@sheet,@no,@date,@note,@user,GETDATE(),CONVERT(time,GETDATE()),0,@wait,0,@shift); SELECT CONVERT(bigint,SCOPE_IDENTITY());", "@invoice", request.FatoraID, "@sheet", request.SheetID, "@no", Text(header, "DocumentNo"), "@date", header("DocumentDate"), "@note", Text(header, "FatoraNote"), "@user", Number(header, "SaveUser"), "@wait", request.DocumentWait, "@shift", Number(header, "ShiftID")))
        End If

        ' Journal rows and cost legs are deleted on every save and rebuilt below. The cost-leg
        ' delete runs only if that table exists.
        Execute(connection, transaction, "IF OBJECT_ID(N'dbo.TblInvoiceJournalCostLeg',N'U') IS NOT NULL DELETE dbo.TblInvoiceJournalCostLeg WHERE FatoraID=@invoice AND DocumentType=@sheet; DELETE dbo.TblQaid WHERE DocumentID=@invoice AND DocumentType=@sheet", "@invoice", request.FatoraID, "@sheet", request.SheetID)
        ' Cost source rows are flagged Del=1 instead of being deleted.
        Execute(connection, transaction, "UPDATE dbo.TblFatoraCostSource SET Del=1 WHERE FatoraID=@invoice AND DocumentType=@sheet", "@invoice", request.FatoraID, "@sheet", request.SheetID)
        If result.QaidID > 0 Then
            ' The journal header is synced to the current number, date, note and shift, and the
            ' invoice is linked to it. When the document drops back to draft, the header is kept
            ' with the new wait state while its rows stay deleted.
            Execute(connection, transaction, "UPDATE dbo.TblQaidNo SET DocumentWait=@wait,Del=0,DocumentNo=@no,DocumentDate=@date,QaidNote=@note,ShiftID=@shift WHERE QaidID=@id; UPDATE dbo.TblFatora SET QaidID=@id WHERE FatoraID=@invoice AND DocumentType=@sheet", "@wait", request.DocumentWait, "@no", Text(header, "DocumentNo"), "@date", header("DocumentDate"), "@note", Text(header, "FatoraNote"), "@shift", Number(header, "ShiftID"), "@id", result.QaidID, "@invoice", request.FatoraID, "@sheet", request.SheetID)
        End If

        If request.DocumentWait = 0 AndAlso Not request.SuppressJournal Then
            Dim note = Text(header, "FatoraNote")
            If request.FormType = 14 Then
                If batch Then
                    ' تكلفة المواد متوازنة مع كل مخزن/منتج؛ المصاريف تُوزع من محرك الفاتورة نفسه لتذهب تلقائياً للمخازن ذات القيمة.
                    For Each o In result.ManufacturingOutputs
                        ' Each batch output's store is debited with its material cost, tagged as a
                        ' stock row with its store and output line. Expenses are added later by
                        ' the batch expense journal.
                        AddJournal(connection, transaction, result.QaidID, request, StoreAccount(connection, transaction, o.StoreID), o.CostCenterID, currencyID, rate, Money(o.MaterialCost / rate), True, note, o.MaterialCost, False, SilaBatchJournalRowType.Stock, o.StoreID, o.OutputLineID)
                    Next
                Else
                    ' A single-output document puts the whole goods amount on the output store's
                    ' account.
                    AddJournal(connection, transaction, result.QaidID, request, StoreAccount(connection, transaction, request.OutputStoreID), centerID, currencyID, rate, Money(itemSalesBase / rate), True, note, itemSalesBase, False, Nothing, 0L, 0L)
                End If
                ' The material side is posted through AddStockJournal with its direction flag
                ' False, against the output leg above.
                AddStockJournal(connection, transaction, result.QaidID, request, centerID, currencyID, rate, itemSalesBase, False, note)
            Else
                If request.PurchaseDebitAccountOverride > 0 Then
                    ' An override account replaces the stock leg and takes the currency gross
                    ' total. Its direction flag flips for returns (form 4).
                    AddJournal(connection, transaction, result.QaidID, request, request.PurchaseDebitAccountOverride, centerID, currencyID, rate, Number(header, "CurrFatoraTotal"), request.FormType <> 4, note, itemSalesBase, False, Nothing, 0L, 0L)
                Else
                    AddStockJournal(connection, transaction, result.QaidID, request, centerID, currencyID, rate, itemSalesBase, request.FormType <> 4, note)
                End If
                ' The discount goes to the sheet's purchase-discount account, with its direction
                ' flag the reverse of the goods leg. The note prefix depends on whether the
                ' document is a return.
                Dim discountAmount As Decimal = Number(header, "CurrFatoraAlkhasm")
                If discountAmount > 0D Then
                    Dim discountAccount = PurchaseDiscountAccount(connection, transaction, request.SheetID)
                    AddJournal(connection, transaction, result.QaidID, request, discountAccount, centerID, currencyID, rate, discountAmount, request.FormType = 4, If(request.FormType = 4, "خصم مردود مشتريات ", "خصم مشتريات ") & note, Number(header, "FatoraAlkhasm"), False, Nothing, 0L, 0L)
                End If
                Dim supplierAccount = CLng(Number(header, "TreeID"))
                ' If the document has no TreeID account, the supplier leg falls back to
                ' TreeID_Khazena.
                If supplierAccount = 0 Then supplierAccount = CLng(Number(header, "TreeID_Khazena"))
                ' The supplier or fallback leg takes the net amount in document and base currency,
                ' with the same direction flag as the discount leg.
                AddJournal(connection, transaction, result.QaidID, request, supplierAccount, centerID, currencyID, rate, Number(header, "CurrFatoraAlsafy"), request.FormType = 4, note, Number(header, "FatoraAlsafy"), True, Nothing, 0L, 0L)
            End If
            If batch Then
                VelratoInvoiceExpenseService.AppendManufacturingBatchExpenseJournal(connection, transaction, request.FatoraID, request.SheetID, result.QaidID, result.ManufacturingOutputs, request.BaseCurrencyID, request.WorkOrderLoading)
            Else
                VelratoInvoiceExpenseService.AppendExpenseJournal(connection, transaction, request.FatoraID, request.SheetID, result.QaidID, request.FormType, If(request.FormType = 14, request.OutputStoreID, CLng(Number(header, "StoreID"))), centerID, request.BaseCurrencyID, If(request.FormType = 14, request.WorkOrderLoading, 0D))
            End If
            ' Validation runs only after the expense journal lines have been appended, so it
            ' checks the complete journal.
            ValidateJournal(connection, transaction, result.QaidID)
        End If
        ' Invoice dimensions are reapplied on every save, whatever the wait state.
        SilaDimensionTags.ApplyInvoiceDimensions(connection, transaction, request.FatoraID, request.SheetID, True, True)

        ' New pairs are combined with old ones that no longer appear, so stock refresh covers
        ' removed lines too.
        Dim newStocks = Query(connection, transaction, "SELECT DISTINCT ItemID,StoreID FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY ItemID,StoreID", "@invoice", request.FatoraID, "@sheet", request.SheetID)
        For Each oldRow As DataRow In oldStock.Rows
            If Not ContainsStock(newStocks, CLng(Number(oldRow, "ItemID")), CLng(Number(oldRow, "StoreID"))) Then newStocks.ImportRow(oldRow)
        Next
        ' Items are refreshed in ascending ID order. Any cost failure throws, which aborts the
        ' whole save.
        Dim refreshedItems = SilaInventoryAtomicOperations.RefreshStockScope(newStocks, connection, transaction, False, request.FatoraID, request.SheetID, False, False)
        For Each idItem In refreshedItems.OrderBy(Function(value) value)
            Dim cost = SilaItemCostService.RefreshItem(connection, transaction, idItem, request.CostAsLastPurchase)
            If Not cost.Success Then Throw New InvalidOperationException(cost.ErrorMessage)
            ' When a batch is unposted and an item is left with no cost source, the manufacturing
            ' cost it had taken is cleared.
            If batch AndAlso request.ExpectedDocumentWait = 0 AndAlso request.DocumentWait = 1 AndAlso Not cost.HasCostSource Then ClearWithdrawnManufacturingCost(connection, transaction, request.FatoraID, request.SheetID, idItem)
        Next
        ' Accounts from the old journal are refreshed in TreeID order, and zero IDs are skipped.
        For Each rowItem As DataRow In oldAccounts.Select("", "TreeID")
            If Number(rowItem, "TreeID") > 0 Then SilaInventoryAtomicOperations.RefreshAccount(CLng(rowItem("TreeID")), connection, transaction)
        Next
        If result.QaidID > 0 Then SilaInventoryAtomicOperations.RefreshJournal(result.QaidID, connection, transaction)
        result.AccountID = CLng(Number(header, "TreeID"))
        result.AccountCurrencyID = currencyID
        ' The returned balance is for the header's TreeID in the document currency, with the base
        ' currency passed in for conversion.
        result.AccountBalance = SilaInventoryAtomicOperations.ReadAccountBalance(result.AccountID, currencyID, request.BaseCurrencyID, connection, transaction)
        ' The snapshot is taken after every write. Batch documents log it with the expected
        ' snapshot under a label for posting, unposting or a draft save.
        result.DocumentSnapshot = CaptureSnapshot(connection, transaction, request.FatoraID, request.SheetID, request.FormType, True)
        If batch Then RecordManufacturingOperation(connection, transaction, request.FatoraID, request.SheetID, If(request.DocumentWait = 0, "اعتماد التصنيع", If(result.BecameDraft, "إلغاء اعتماد التصنيع", "حفظ مسودة التصنيع")), request.ExpectedDocumentSnapshot, result.DocumentSnapshot)
        ' The callback runs last, still inside the transaction. It sees every write, and an
        ' exception it throws still aborts the save.
        If beforeCommit IsNot Nothing Then beforeCommit.Invoke()
    End Sub

    ''' <summary>
    ''' Accepts only purchase or purchase-return documents (form 2 or 4) with positive IDs, no
    ''' correction sheet and no manufacturing outputs. The caller owns the open connection and
    ''' transaction.
    ''' </summary>
    Friend Shared Function SaveWithin(connection As SqlConnection, transaction As SqlTransaction, request As SilaInvoicePostingRequest) As VelratoInvoicePostingResult
        If connection Is Nothing OrElse transaction Is Nothing Then Throw New InvalidOperationException("يلزم اتصال ومعاملة المستند المفتوحة نفسها.")
        If request Is Nothing OrElse request.FatoraID <= 0 OrElse request.SheetID <= 0 OrElse (request.FormType <> 2 AndAlso request.FormType <> 4) OrElse request.EffectiveCorrectionSheetID > 0 OrElse request.ManufacturingOutputs IsNot Nothing Then Throw New ArgumentException("بيانات المستند غير صحيحة.")
        Dim result = New VelratoInvoicePostingResult()
        Try
            ' Marks the session with a context value for the length of the save. The Finally block
            ' resets it to 0x00.
            Execute(connection, transaction, "SET CONTEXT_INFO 0x53494C415F494E564F4943455F504F5354")
            ' Reading the header and then comparing its wait state and snapshot refuses the save
            ' if another session changed the document after the caller loaded it.
            Dim header = ReadHeader(connection, transaction, request.FatoraID, request.SheetID, request.FormType, False, True)
            If Number(header, "DocumentWait") <> request.ExpectedDocumentWait Then Throw New InvalidOperationException("تغيرت حالة المستند؛ أعد تحميله قبل الحفظ.")
            AssertSnapshot(connection, transaction, request.FatoraID, request.SheetID, request.FormType, request.ExpectedDocumentSnapshot)
            ' Runs the shared worker with batch off and no callback.
            SaveOrdinaryWithin(connection, transaction, request, header, False, result, Nothing)
        Finally
            ' Errors from the reset are swallowed so they cannot hide an exception thrown by the
            ' save itself.
            Try : Execute(connection, transaction, "SET CONTEXT_INFO 0x00") : Catch : End Try
        End Try
        Return result
    End Function

End Class
