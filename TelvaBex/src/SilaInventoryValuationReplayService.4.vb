' Recomputes the amounts of a saved manufacturing journal so it can be replayed at new cost.
' ValidateManufacturingJournalPlan reads the journal legs with ReadJournalLegs and gives each a
' cost role, either from recorded leg metadata or, for journals without it, by matching amounts.
' It then checks each leg against the saved batch and writes the new amounts into the plan.
' StoreTree and the two ExpenseKey overloads serve that check, and any failure becomes a
' calculation blocker on the preview rather than an exception. DistributeStockLegs separately
' splits a plan's new cost across credit rows so the parts sum exactly, and all queries share the
' caller's connection and transaction.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaInventoryValuationReplayService


    ''' <summary>
    ''' Needs at least one credit row, because the remainder is always written to stockRows(0).
    ''' </summary>
    Private Shared Sub DistributeStockLegs(plan As VelratoInventoryValuationJournalChange, credits As List(Of DataRow), stockSide As String)
        ' Largest share first, with ties broken by IDNumber, so the row that absorbs rounding is
        ' chosen the same way on every run.
        Dim stockRows = credits.OrderByDescending(Function(r) N(r, stockSide)).ThenBy(Function(r) L(r, "IDNumber")).ToList()
        Dim stockTotal As Decimal = stockRows.Sum(Function(r) N(r, stockSide))
        Dim remain As Decimal = plan.NewCost
        ' Walks from the smallest row up to index 1, giving each a proportional share; row 0 is
        ' left for the remainder.
        For i As Integer = stockRows.Count - 1 To 1 Step -1
            ' With a zero total every smaller row gets 0 and row 0 receives the whole NewCost.
            Dim amount As Decimal = If(stockTotal > 0D, Money(plan.NewCost * N(stockRows(i), stockSide) / stockTotal), 0D)
            ' Capping at remain keeps rounded shares from pushing the remainder below zero.
            If amount > remain Then amount = remain
            plan.Amounts(L(stockRows(i), "IDNumber")) = amount : remain -= amount
        Next
        ' Example: NewCost 90 over sides 60 and 30; the 30 row gets Money(30), and the 60 row gets
        ' 90 minus that, so the legs always sum to NewCost.
        plan.Amounts(L(stockRows(0), "IDNumber")) = remain
    End Sub

    ''' <summary>
    ''' The extra typed NULL/0 columns are placeholders that validation fills with each leg's cost
    ''' role and source identities; deleted lines are excluded.
    ''' </summary>
    Private Shared Function ReadJournalLegs(con As SqlConnection, tx As SqlTransaction, plan As VelratoInventoryValuationJournalChange) As DataTable
        Return Query(con, tx, "SELECT q.*,CAST(NULL AS bigint) AS CostStoreID,CAST(0 AS int) AS CostRole,CAST(NULL AS bigint) AS CostOutputLineID,CAST(NULL AS nvarchar(8)) AS CostSourceKind,CAST(NULL AS bigint) AS CostSourceLineID FROM dbo.TblQaid q WHERE q.QaidID=@qaid AND q.DocumentID=@invoice AND q.DocumentType=@sheet AND ISNULL(q.Del,0)=0 ORDER BY q.IDNumber", "@qaid", plan.Qaid, "@invoice", plan.Invoice, "@sheet", plan.Sheet)
    End Function

    Private Shared Sub ValidateManufacturingJournalPlan(con As SqlConnection, tx As SqlTransaction, plan As VelratoInventoryValuationJournalChange, rows As List(Of DataRow), costs As VelratoManufacturingBatchCostResult, preview As VelratoInventoryValuationPreview, frozen As FrozenHistory, ledgerRows As DataTable)
        Try
            Dim head = Query(con, tx, "SELECT f.*,n.QaidDon,s.StopFatoraQaid FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType LEFT JOIN dbo.TblQaidNo n ON n.QaidID=f.QaidID WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet", "@invoice", plan.Invoice, "@sheet", plan.Sheet).Rows(0)
            ' The sheet posts no journal for this invoice, so the plan gets an empty leg table and
            ' nothing else is checked.
            If N(head, "StopFatoraQaid") = 1D Then plan.Legs = New DataTable() : Exit Sub
            If plan.Qaid <= 0L Then Throw New InvalidOperationException("قيد التصنيع اللاحق مفقود لمذكرة " & SheetDisplayName(con, tx, plan.Sheet, plan.Invoice) & ".")
            ' A locked journal is allowed only when LockedOnlyFrozen accepts the frozen history;
            ' the plan is then recorded in LockedJournalPlans.
            If N(head, "QaidDon") <> 0D AndAlso Not LockedOnlyFrozen(frozen, ledgerRows, rows) Then Throw New InvalidOperationException("قيد التصنيع اللاحق مقفل في فترة مغلقة لمذكرة " & SheetDisplayName(con, tx, plan.Sheet, plan.Invoice) & ".")
            If N(head, "QaidDon") <> 0D Then plan.LockedQaidDon = Convert.ToInt32(N(head, "QaidDon")) : preview.LockedJournalPlans.Add(plan)
            ' Stock rows are the raw-material rows, meaning every row not flagged IsEntajRow=1.
            Dim legs = ReadJournalLegs(con, tx, plan), legCosts = Query(con, tx, "SELECT * FROM dbo.TblInvoiceJournalCostLeg WHERE QaidID=@qaid AND FatoraID=@invoice AND DocumentType=@sheet", "@qaid", plan.Qaid, "@invoice", plan.Invoice, "@sheet", plan.Sheet), batch = SilaManufacturingBatchService.Load(con, tx, plan.Invoice, plan.Sheet, True), stockRows = rows.Where(Function(r) L(r, "IsEntajRow") <> 1L).ToList()
            Dim stockTotal As Decimal = stockRows.Sum(Function(r) ExactCostTotal(r))
            Dim outputExpense As Decimal = batch.Outputs.Sum(Function(o) o.ExpenseAllocated)
            ' No recorded leg metadata: legs are identified by matching amounts, which is only
            ' unambiguous for one output with no allocated expense.
            If legCosts.Rows.Count = 0 Then
                If batch.Outputs.Count <> 1 OrElse outputExpense <> 0D Then Throw New InvalidOperationException("قيد تصنيع قديم بلا هويات أطراف موثقة؛ راجع القيد قبل إعادة تكلفته.")
                Dim output = batch.Outputs(0)
                Dim outTree = StoreTree(con, tx, output.StoreID)
                ' The output leg is the debit on the output store's account equal to the rounded
                ' total raw cost; exactly one must match.
                Dim out = legs.Rows.Cast(Of DataRow)().Where(Function(r) L(r, "TreeID") = outTree AndAlso N(r, "ma") = Money(stockTotal)).ToList()
                If out.Count <> 1 Then Throw New InvalidOperationException("طرف الناتج القديم غير محدد دون غموض.")
                out(0)("CostRole") = 4 : out(0)("CostOutputLineID") = output.OutputLineID
                For Each g In stockRows.GroupBy(Function(r) L(r, "StoreID"))
                    Dim qty = g.Sum(Function(r) ExactCostTotal(r))
                    Dim tree = StoreTree(con, tx, g.Key)
                    ' One credit leg per raw store, matched on the store's account and that
                    ' store's rounded cost total.
                    Dim stock = legs.Rows.Cast(Of DataRow)().Where(Function(r) L(r, "TreeID") = tree AndAlso N(r, "da") = Money(qty)).ToList()
                    If stock.Count <> 1 Then Throw New InvalidOperationException("طرف مخزن الخام القديم غير محدد دون غموض.")
                    stock(0)("CostRole") = 5 : stock(0)("CostStoreID") = g.Key
                Next
            Else
                ' Each journal line must have exactly one metadata row keyed by its IDNumber, or
                ' the journal is treated as mismatched.
                For Each row In legs.Rows.Cast(Of DataRow)()
                    Dim legInfo = legCosts.Select("JournalLineID=" & L(row, "IDNumber").ToString(System.Globalization.CultureInfo.InvariantCulture))
                    If legInfo.Length <> 1 Then Throw New InvalidOperationException("سطور قيد التصنيع لا تطابق هويات أطرافه.")
                    row("CostRole") = legInfo(0)("Role") : row("CostStoreID") = legInfo(0)("StoreID") : row("CostOutputLineID") = legInfo(0)("OutputLineID") : row("CostSourceKind") = legInfo(0)("SourceKind") : row("CostSourceLineID") = legInfo(0)("SourceLineID")
                Next
            End If
            ' Only output (role 4) and raw-stock (role 5) legs are repriced here; expense roles
            ' are handled below and other roles are skipped.
            For Each row In legs.Rows.Cast(Of DataRow)()
                Dim role = L(row, "CostRole"), inventory As Decimal, st As Decimal
                If role = 4L Then
                    Dim output = batch.Outputs.Single(Function(o) L(row, "CostOutputLineID") = o.OutputLineID), oldStatic = costs.Outputs.Single(Function(o) o.OutputLineID = output.OutputLineID)
                    ' The expected current amount for an output leg is its inventory cost minus
                    ' allocated expense, while its new amount is the MaterialCost from costs.
                    inventory = output.InventoryCostTotal - output.ExpenseAllocated : st = oldStatic.MaterialCost
                    If L(row, "TreeID") <> StoreTree(con, tx, output.StoreID) OrElse L(row, "TreeCostID") <> output.CostCenterID Then Throw New InvalidOperationException("حساب أو مركز طرف الناتج تغير في القيد.")
                ElseIf role = 5L Then
                    Dim store = L(row, "CostStoreID")
                    inventory = stockRows.Where(Function(r) L(r, "StoreID") = store).Sum(Function(r) ExactCostTotal(r))
                    st = costs.Contributions.Where(Function(p) p.StoreID = store AndAlso p.OutputLineID = 0L AndAlso p.RoleMask = 2).Sum(Function(p) p.ActualCost)
                    ' For legacy batches or relative-value allocation, the new store amount is the
                    ' legacy preview totals plus the store's non-Entaj rows of TreeType 4.
                    If batch.IsLegacy OrElse batch.UseRelativeValueAllocation Then st = preview.Values.Values.Where(Function(v) v.IsStockEntajLegacy AndAlso v.StoreID = store).Sum(Function(v) v.Total) + stockRows.Where(Function(r) L(r, "StoreID") = store AndAlso L(r, "IsEntajRow") = 0L AndAlso L(r, "TreeType") = 4L).Sum(Function(r) ExactCostTotal(r))
                    If L(row, "TreeID") <> StoreTree(con, tx, store) Then Throw New InvalidOperationException("حساب مخزن الخام تغير في القيد.")
                Else
                    Continue For
                End If
                ' The leg must still carry exactly the saved amount on its own side (debit for
                ' outputs, credit for stores) and zero on the other side; any difference means it
                ' was edited.
                If N(row, If(role = 4L, "ma", "da")) <> Money(inventory) OrElse N(row, If(role = 4L, "da", "ma")) <> 0D Then Throw New InvalidOperationException("طرف تصنيع قديم معدل يدويًا أو غير مطابق لتكلفته.")
                plan.Amounts(L(row, "IDNumber")) = Money(st)
            Next
            ' Both expense lists are built with the same currency, one from the saved batch
            ' outputs and one from costs.Outputs, so equal keys line up.
            Dim currID = Convert.ToInt64(N(Query(con, tx, "SELECT TOP(1) CurrID FROM dbo.TblProgSetting").Rows(0), "CurrID")), outputExpenses = VelratoInvoiceExpenseService.BuildSavedManufacturingExpenseJournal(con, tx, plan.Invoice, plan.Sheet, batch.Outputs, currID), invoiceExpenses = VelratoInvoiceExpenseService.BuildSavedManufacturingExpenseJournal(con, tx, plan.Invoice, plan.Sheet, costs.Outputs, currID)
            ' Role 7 marks an expense leg whose currency amount is on the credit side; role 6 uses
            ' the debit side.
            For Each row In legs.Rows.Cast(Of DataRow)().Where(Function(r) L(r, "CostRole") = 6L OrElse L(r, "CostRole") = 7L)
                Dim savedPrimary = outputExpenses.Where(Function(e) ExpenseKey(e) = ExpenseKey(row)).ToList(), savedSecondary = invoiceExpenses.Where(Function(e) ExpenseKey(e) = ExpenseKey(row)).ToList()
                ' The saved expense row must reproduce the leg exactly: account, center, both
                ' amounts, currency and rate.
                If savedPrimary.Count <> 1 OrElse savedPrimary(0).TreeID <> L(row, "TreeID") OrElse savedPrimary(0).CenterID <> L(row, "TreeCostID") OrElse savedPrimary(0).Debit <> N(row, "ma") OrElse savedPrimary(0).Credit <> N(row, "da") OrElse savedPrimary(0).CurrencyID <> L(row, "CurrID") OrElse savedPrimary(0).ExchangeRate <> N(row, "CurrSarf") Then Throw New InvalidOperationException("طرف المصروف المحفوظ غير مطابق لمصدره.")
                Dim currCredit = L(row, "CostRole") = 7L
                Dim oldCurr = If(Not currCredit, Money(savedPrimary(0).Debit / savedPrimary(0).ExchangeRate), If(savedPrimary(0).CurrencyCredit, Money(savedPrimary(0).Credit / savedPrimary(0).ExchangeRate)))
                If N(row, If(currCredit, "Currda", "Currma")) <> oldCurr OrElse N(row, If(currCredit, "Currma", "Currda")) <> 0D Then Throw New InvalidOperationException("قيمة عملة طرف المصروف المحفوظ لا تطابق مصدره.")
                ' With no counterpart in the new list the leg is set to zero rather than removed.
                plan.Amounts(L(row, "IDNumber")) = If(savedSecondary.Count = 0, 0D, savedSecondary(0).Debit + savedSecondary(0).Credit)
                plan.CurrencyAmounts(L(row, "IDNumber")) = If(savedSecondary.Count = 0, 0D, If(Not currCredit, Money(savedSecondary(0).Debit / savedSecondary(0).ExchangeRate), If(savedSecondary(0).CurrencyCredit, Money(savedSecondary(0).Credit / savedSecondary(0).ExchangeRate))))
                ' Removing matched rows stops one expense row from matching two legs.
                outputExpenses.Remove(savedPrimary(0)) : If savedSecondary.Count = 1 Then invoiceExpenses.Remove(savedSecondary(0))
            Next
            ' A leftover saved expense means a journal leg is missing for it.
            If outputExpenses.Count <> 0 Then Throw New InvalidOperationException("ربط أطراف المصاريف الصناعية القديمة غير مكتمل.")
            ' Unmatched new expense rows are kept as rows to add; Legs is assigned only once every
            ' check has passed.
            plan.NewExpenseRows = invoiceExpenses : plan.Legs = legs
        Catch ex As Exception
            ' The exception is swallowed so the preview collects every blocked journal instead of
            ' stopping at the first.
            AddCalculationBlocker(preview, "تعذر تجديد قيد التصنيع " & plan.Sheet.ToString() & "-" & plan.Invoice.ToString() & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds role:output line:source kind:source line; the DataRow overload uses the same format
    ''' so saved rows and journal legs compare as strings.
    ''' </summary>
    Private Shared Function ExpenseKey(row As SilaManufacturingExpenseJournalRow) As String
        Return row.Role.ToString() & ":" & row.OutputLineID.ToString() & ":" & row.SourceKind & ":" & row.SourceLineID.ToString()
    End Function

    Private Shared Function ExpenseKey(row As DataRow) As String
        Return L(row, "CostRole").ToString() & ":" & L(row, "CostOutputLineID").ToString() & ":" & Convert.ToString(row("CostSourceKind")) & ":" & L(row, "CostSourceLineID").ToString()
    End Function

    Private Shared Function StoreTree(con As SqlConnection, tx As SqlTransaction, store As Long) As Long
        Dim t = Query(con, tx, "SELECT StoreTreeID FROM dbo.TblStore WHERE StoreID=@store", "@store", store)
        ' Fails when the store is missing or has no positive cost account, so callers never
        ' compare against a zero account.
        If t.Rows.Count <> 1 OrElse L(t.Rows(0), "StoreTreeID") <= 0L Then Throw New InvalidOperationException("مخزن بلا حساب تكلفة صالح.")
        Return L(t.Rows(0), "StoreTreeID")
    End Function
End Class
