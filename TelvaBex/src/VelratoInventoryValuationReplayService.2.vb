' Rebuilds material invoice totals after a cost replay and decides, for each invoice, how its
' existing journal entry must change to carry a new inventory cost. RevalueMaterialNet turns raw
' material lines into gross, discount and net totals in both currencies, stores them on the
' preview, and spreads the foreign net over the lines by value. ValidateJournalPlan reads the
' invoice's journal legs and tags one cost leg (role 2) and its stock legs (role 3), either from
' persisted roles or by inference from account trees. It then fills plan.Amounts with new per-leg
' values, or records the document as blocked, locked, kept as-is or settled. All queries run on
' the caller's connection and transaction, and documents kept as-is are remembered per transaction
' so later plans in that transaction skip synthesizing a cost pair for them.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaInventoryValuationReplayService

    ''' <summary>
    ''' Returns, per item number, the share of the foreign net material value allocated by value,
    ''' and records the document's six header totals in result.MaterialHeaders.
    ''' </summary>
    Private Shared Function RevalueMaterialNet(ByVal rawRows As List(Of DataRow), ByVal output As DataRow, ByVal grossCosts As Dictionary(Of Long, Decimal), ByVal currencyTotals As Dictionary(Of Long, Decimal), ByVal result As VelratoInventoryValuationPreview) As Dictionary(Of Long, Decimal)
        ' The header rate must be positive because every foreign total below is the local total
        ' multiplied by it.
        Dim sarf As Decimal = N(output, "HeaderRate")
        If sarf <= 0D Then Throw New InvalidOperationException("صرف مذكرة التصنيع غير صحيح.")
        Dim allocationRows As New DataTable()
        For Each column As String In {"IDNumber", "Kmia", "ItemType", "AllocationWeight", "AllocationBaseCost", "AllocationBaseTotal"}
            allocationRows.Columns.Add(column, GetType(Decimal))
        Next
        For Each row As DataRow In rawRows
            Dim itemNumber As Long = L(row, "IDNumber")
            Dim kmia As Decimal = N(row, "KmiaPay")
            Dim rate As Decimal = N(row, "CurrSarf")
            If kmia <= 0D OrElse rate <= 0D Then Throw New InvalidOperationException("كمية أو صرف خامات التصنيع غير صحيح.")
            ' Totals already in currencyTotals win over the row's Sum, and for a repeated item
            ' number only the first row seeds it.
            If Not currencyTotals.ContainsKey(itemNumber) Then currencyTotals(itemNumber) = N(row, "Sum")
            ' The allocation weight is the item's currency total times its line rate, so lines are
            ' weighted by local value rather than quantity.
            allocationRows.Rows.Add(itemNumber, kmia, 0D, currencyTotals(itemNumber) * rate, 0D, 0D)
        Next
        ' Each raw row adds its own product, so an item listed twice contributes twice to the
        ' gross.
        Dim grossTotal As Decimal = Money(rawRows.Sum(Function(r) currencyTotals(L(r, "IDNumber")) * N(r, "CurrSarf")))
        Dim currencyDiscount As Decimal = N(output, "HeaderCurrencyDiscount")
        ' A trailing percent sign is stripped, so "5%" and "5" are read the same way.
        Dim percentText As String = Convert.ToString(output("HeaderDiscountPercent"), Globalization.CultureInfo.InvariantCulture).Replace("%", "").Trim()
        Dim percent As Decimal
        ' Invariant culture is tried first, then the current culture. Blank text leaves percent at
        ' zero, so the header's currency discount is kept.
        If percentText <> "" AndAlso Not Decimal.TryParse(percentText, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, percent) AndAlso Not Decimal.TryParse(percentText, Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, percent) Then Throw New InvalidOperationException("نسبة خصم الخامات غير صحيحة.")
        ' A non-zero percent replaces the header discount. For example, a gross of 1000 at 5 gives
        ' a discount of 50 and a net of 950.
        If percent <> 0D Then currencyDiscount = Money(grossTotal * percent / 100D)
        Dim netMaterial As Decimal = Money(grossTotal - currencyDiscount)
        Dim grossForeign As Decimal = Money(grossTotal * sarf)
        Dim netForeign As Decimal = Money(netMaterial * sarf)
        ' This runs after the arithmetic, so it catches both a negative header discount and a
        ' percent above 100.
        If currencyDiscount < 0D OrElse netMaterial < 0D Then Throw New InvalidOperationException("خصم الخامات يتجاوز قيمتها بعد إعادة التكلفة.")
        ' Order: gross, gross foreign, discount, foreign discount, net, net foreign. With sarf 2
        ' and the example above: 1000, 2000, 50, 100, 950, 1900.
        result.MaterialHeaders(DocumentKey(output)) = {grossTotal, grossForeign, currencyDiscount, grossForeign - netForeign, netMaterial, netForeign}
        Return VelratoInvoiceExpenseService.PreviewAllocation(allocationRows, netForeign, SilaInvoiceExpenseAllocationMode.ByValue, True).Rows.Cast(Of DataRow)().ToDictionary(Function(r) L(r, "IDNumber"), Function(r) N(r, "ExpenseAllocated3"))
    End Function

    ''' <summary>
    ''' Treats inventory as perpetual when the setting column is absent, when no group-0 settings
    ''' row exists, or when the first such row by IDNumber has mode 1. Any other mode returns False.
    ''' </summary>
    Private Shared Function PerpetualInventoryWithin(ByVal con As SqlConnection, ByVal tx As SqlTransaction) As Boolean
        If COLUMN_MISSING(con, tx, "TblProgSetting", "TreeJardType") Then Return True
        Dim setting As DataTable = Query(con, tx, "SELECT TOP(1) ISNULL(TreeJardType,0) AS Mode FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
        Return setting.Rows.Count = 0 OrElse Convert.ToDecimal(setting.Rows(0)("Mode"), Globalization.CultureInfo.InvariantCulture) = 1D
    End Function

    ''' <summary>
    ''' COL_LENGTH returns NULL when either the dbo table or the column is absent, so this is also
    ''' True for a missing table. It runs inside the caller's transaction.
    ''' </summary>
    Private Shared Function COLUMN_MISSING(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal table As String, ByVal column As String) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN COL_LENGTH(@t,@c) IS NULL THEN 1 ELSE 0 END", con, tx)
            cmd.Parameters.Add("@t", SqlDbType.NVarChar, 256).Value = "dbo." & table
            cmd.Parameters.Add("@c", SqlDbType.NVarChar, 128).Value = column
            Return Convert.ToInt32(cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    ''' <summary>
    ''' Exits with exactly one outcome for the plan: a blocker, empty legs, kept as-is, a
    ''' synthesized cost pair, or per-leg amounts in plan.Amounts.
    ''' </summary>
    Private Shared Sub ValidateJournalPlan(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal plan As VelratoInventoryValuationJournalChange, ByVal preview As VelratoInventoryValuationPreview, ByVal frozen As FrozenHistory, ByVal rows As DataTable, ByVal docRows As List(Of DataRow))
        ' Exactly one header row is expected for the invoice and sheet pair. The LEFT JOIN keeps
        ' an invoice whose journal number row is absent, in which case QaidDon is read from a
        ' null.
        Dim entry As DataTable = Query(con, tx, "SELECT f.*,n.QaidDon,s.StopFatoraQaid,s.StopFatoraCostSale,s.TreeID_CostSale FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType LEFT JOIN dbo.TblQaidNo n ON n.QaidID=f.QaidID WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet", "@invoice", plan.Invoice, "@sheet", plan.Sheet)
        If entry.Rows.Count <> 1 Then
            preview.Blockers.Add("القيد مفقود للفاتورة " & SheetDisplayName(con, tx, plan.Sheet, plan.Invoice))
        Else
            ' A locked journal is only allowed when LockedOnlyFrozen accepts it. The plan is then
            ' listed as locked and still goes through the leg checks below.
            If L(entry.Rows(0), "QaidDon") <> 0 Then
                If LockedOnlyFrozen(frozen, rows, docRows) Then
                    plan.LockedQaidDon = CInt(L(entry.Rows(0), "QaidDon"))
                    preview.LockedJournalPlans.Add(plan)
                Else
                    preview.Blockers.Add("القيد مقفل للفاتورة " & SheetDisplayName(con, tx, plan.Sheet, plan.Invoice))
                    Return
                End If
            End If
            ' Sheets that stop invoice journals or cost-of-sale postings, and plans without a
            ' journal, get empty legs, so no leg amounts are changed.
            If L(entry.Rows(0), "StopFatoraQaid") = 1 OrElse L(entry.Rows(0), "StopFatoraCostSale") = 1 Then
                plan.Legs = New DataTable()
            ElseIf plan.Qaid <= 0 Then
                plan.Legs = New DataTable()
            Else
                Dim legs As DataTable = ReadJournalLegs(con, tx, plan)
                ' docKey has the form "sheet:invoice", for example "12:345". It is shared with
                ' KeptEarlierInTransaction and the preview's document lists.
                Dim docKey As String = plan.Sheet.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & plan.Invoice.ToString(Globalization.CultureInfo.InvariantCulture)
                ' Form type 1 carries cost on ma and stock on da. Every other form type is
                ' mirrored.
                Dim costField As String = If(plan.FormType = 1, "ma", "da")
                Dim otherCostField As String = If(plan.FormType = 1, "da", "ma")
                Dim hasPersistedRoles As Boolean = False
                ' Persisted roles apply only to legs with exactly one matching JournalLineID. A
                ' single match anywhere skips inference for the whole entry.
                If Exists(con, tx, "TblInvoiceJournalCostLeg") Then
                    Dim persistedRoles As DataTable = Query(con, tx, "SELECT * FROM dbo.TblInvoiceJournalCostLeg WHERE QaidID=@qaid AND FatoraID=@invoice AND DocumentType=@sheet", "@qaid", plan.Qaid, "@invoice", plan.Invoice, "@sheet", plan.Sheet)
                    For Each row As DataRow In legs.Rows
                        Dim matches As DataRow() = persistedRoles.Select("JournalLineID=" & L(row, "IDNumber").ToString(Globalization.CultureInfo.InvariantCulture))
                        If matches.Length = 1 Then
                            row("CostRole") = matches(0)("Role")
                            row("CostStoreID") = matches(0)("StoreID")
                            hasPersistedRoles = True
                        End If
                    Next
                End If
                If Not hasPersistedRoles Then
                    Dim costTree As Long = L(entry.Rows(0), "TreeID_CostSale")
                    ' When the sheet names no cost tree, the first TblTreeStatic row supplies it,
                    ' provided that table and column exist.
                    If costTree <= 0 AndAlso Exists(con, tx, "TblTreeStatic") AndAlso Not COLUMN_MISSING(con, tx, "TblTreeStatic", "TreeID_CostSale") Then
                        Dim staticRow As DataTable = Query(con, tx, "SELECT TOP(1) ISNULL(TreeID_CostSale,0) AS TreeID_CostSale FROM dbo.TblTreeStatic")
                        If staticRow.Rows.Count = 1 Then costTree = L(staticRow.Rows(0), "TreeID_CostSale")
                    End If
                    Dim costByTree As List(Of DataRow) = legs.Rows.Cast(Of DataRow)().Where(Function(r) N(r, costField) <> 0D AndAlso L(r, "TreeID") = costTree).ToList()
                    Dim storeTrees As New HashSet(Of Long)(Query(con, tx, "SELECT DISTINCT StoreTreeID FROM dbo.TblStore").Rows.Cast(Of DataRow)().Select(Function(r) L(r, "StoreTreeID")))
                    Dim stockByTree As List(Of DataRow) = legs.Rows.Cast(Of DataRow)().Where(Function(r) N(r, otherCostField) <> 0D AndAlso storeTrees.Contains(L(r, "TreeID"))).ToList()
                    ' An entry with no non-zero amount on either side in periodic mode has nothing
                    ' to revalue.
                    If costByTree.Count = 0 AndAlso stockByTree.Count = 0 AndAlso Not legs.Rows.Cast(Of DataRow)().Any(Function(r) N(r, costField) <> 0D OrElse N(r, otherCostField) <> 0D) AndAlso Not PerpetualInventoryWithin(con, tx) Then
                        plan.Legs = New DataTable()
                        Return
                    End If
                    ' Inference by cost tree is accepted only when there is one cost leg and the
                    ' store-tree stock legs sum exactly to the plan's old cost. Otherwise the
                    ' cost-center tree is tried, with non-store legs counted as stock.
                    If plan.OldCost <= 0D OrElse costByTree.Count <> 1 OrElse Money(stockByTree.Sum(Function(r) N(r, otherCostField))) <> plan.OldCost Then
                        Dim costFromTreeCost As Long = If(entry.Columns.Contains("TreeCostID"), L(entry.Rows(0), "TreeCostID"), 0L)
                        Dim isStoreLeg = Function(r As DataRow) storeTrees.Contains(L(r, "TreeID"))
                        costByTree = legs.Rows.Cast(Of DataRow)().Where(Function(r) N(r, costField) <> 0D AndAlso L(r, "TreeID") = costFromTreeCost).ToList()
                        stockByTree = legs.Rows.Cast(Of DataRow)().Where(Function(r) N(r, otherCostField) <> 0D AndAlso L(r, "TreeID") <> costFromTreeCost AndAlso Not isStoreLeg(r)).ToList()
                        If costByTree.Count <> 1 OrElse Not stockByTree.Any() OrElse Money(stockByTree.Sum(Function(r) N(r, otherCostField))) <> Money(N(costByTree(0), costField)) Then
                            ' "Mixed" means the entry has legs but none posts to the configured
                            ' cost tree.
                            Dim hasMixedStockLines As Boolean = legs.Rows.Count > 0 AndAlso costTree > 0 AndAlso Not legs.Rows.Cast(Of DataRow)().Any(Function(r) L(r, "TreeID") = costTree)
                            If hasMixedStockLines AndAlso SheetWritesNoCostLegs(con, tx, plan.Sheet) Then
                                plan.Legs = New DataTable()
                                Return
                            End If
                            Dim keptEarlier As HashSet(Of String) = KeptEarlierInTransaction(tx)
                            ' A cost pair is synthesized only for a zero old cost, and only once
                            ' per transaction. A document already kept earlier is kept again
                            ' instead.
                            If hasMixedStockLines AndAlso plan.OldCost = 0D AndAlso Not keptEarlier.Contains(docKey) AndAlso PlanMissingCostPair(con, tx, plan, entry.Rows(0), costTree, legs) Then
                                If plan.NewCostLegs.Count > 0 Then preview.SettledJournalDocuments.Add(docKey)
                                Return
                            End If
                            ' Recording the key before keeping makes later plans for the same
                            ' document in this transaction skip PlanMissingCostPair.
                            keptEarlier.Add(docKey)
                            KeepJournalAsIs(preview, plan, docKey)
                            Return
                        End If
                    End If
                    ' Inferred roles are written back into the leg rows so the role-based checks
                    ' below treat them like persisted ones.
                    costByTree(0)("CostRole") = 2
                    For Each stockLeg As DataRow In stockByTree
                        stockLeg("CostRole") = 3
                    Next
                End If
                Dim costRows As List(Of DataRow) = legs.Rows.Cast(Of DataRow)().Where(Function(r) L(r, "CostRole") >= 2).ToList()
                Dim costLegs As List(Of DataRow) = costRows.Where(Function(r) L(r, "CostRole") = 2).ToList()
                Dim stockLegs As List(Of DataRow) = costRows.Where(Function(r) L(r, "CostRole") = 3).ToList()
                ' The entry is kept as-is unless there is one cost leg, at least one stock leg,
                ' and each leg carries amounts only on its own side.
                If costLegs.Count <> 1 OrElse stockLegs.Count = 0 OrElse N(costLegs(0), otherCostField) <> 0D OrElse stockLegs.Any(Function(r) N(r, costField) <> 0D) Then
                    KeepJournalAsIs(preview, plan, docKey)
                Else
                    Dim oldCost As Decimal = N(costLegs(0), costField)
                    Dim stockCurrentCost As Decimal = stockLegs.Sum(Function(r) N(r, otherCostField))
                    Dim documentChanged As Boolean = oldCost <> plan.OldCost OrElse stockCurrentCost <> plan.OldCost
                    If documentChanged Then
                        ' Sub-cent differences are actual-cost remainder noise. A user's own setting or unit-cost
                        ' change is never sub-cent stock noise and should appear in the replay summary.
                        Dim maxRemainder As Decimal = 0.001D * Math.Max(1, docRows.Count)
                        If Math.Abs(oldCost - plan.OldCost) > maxRemainder OrElse Math.Abs(stockCurrentCost - plan.OldCost) > maxRemainder Then preview.SettledJournalDocuments.Add(docKey)
                    End If
                    ' The cost leg always takes the whole new cost. The stock legs below must
                    ' balance it.
                    plan.Amounts(L(costLegs(0), "IDNumber")) = plan.NewCost
                    Dim stockTotalExposed As Boolean = True
                    For Each stock As DataRow In stockLegs
                        Dim portion As Decimal
                        If stockLegs.Count = 1 Then
                            portion = plan.NewCost
                        ElseIf L(stock, "CostStoreID") > 0 AndAlso plan.StoreCosts.ContainsKey(L(stock, "CostStoreID")) Then
                            portion = plan.StoreCosts(L(stock, "CostStoreID"))
                        Else
                            Dim storesInTree As List(Of Long) = Query(con, tx, "SELECT StoreID FROM dbo.TblStore WHERE StoreTreeID=@tree", "@tree", L(stock, "TreeID")).Rows.Cast(Of DataRow)().Select(Function(r) L(r, "StoreID")).ToList()
                            portion = storesInTree.Where(Function(i) plan.StoreCosts.ContainsKey(i)).Sum(Function(i) plan.StoreCosts(i))
                            ' When the document itself is unchanged but the tree's visible
                            ' movement total differs from the leg's posted amount, the per-tree
                            ' portions cannot be trusted.
                            If Not documentChanged AndAlso Money(N(Query(con, tx, "SELECT ISNULL(SUM(COALESCE(h.InventoryCostTotal,h.ItemCost*h.Kmia)),0) AS Total FROM dbo.TblFatoraHaraka h JOIN dbo.TblStore s ON s.StoreID=h.StoreID WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND s.StoreTreeID=@tree AND ISNULL(h.HideRow,0)<>1", "@invoice", plan.Invoice, "@sheet", plan.Sheet, "@tree", L(stock, "TreeID")).Rows(0), "Total")) <> N(stock, otherCostField) Then
                                ' A removed store in a multi-store tree cannot be redistributed from the retained
                                ' stock legs but may still legitimately receive an external-expense credit on the
                                ' cost leg. Preserve parity instead of fabricating an unbalanced debit-only split.
                                stockTotalExposed = False
                            End If
                        End If
                        plan.Amounts(L(stock, "IDNumber")) = portion
                    Next
                    ' This compares the legs' current stock total with the new cost. On a
                    ' mismatch, or when portions are not exposed, DistributeStockLegs recomputes
                    ' the stock amounts and the document is reported as settled.
                    If Not stockTotalExposed OrElse stockLegs.Sum(Function(r) N(r, otherCostField)) <> plan.NewCost Then
                        DistributeStockLegs(plan, stockLegs, otherCostField)
                        preview.SettledJournalDocuments.Add(docKey)
                    End If
                    plan.Legs = legs
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Without a transaction a fresh set is returned, so nothing is remembered between calls. With
    ''' one, the same set comes back for every call on that transaction.
    ''' </summary>
    Private Shared Function KeptEarlierInTransaction(ByVal tx As SqlTransaction) As HashSet(Of String)
        If tx Is Nothing Then Return New HashSet(Of String)(StringComparer.Ordinal)
        Return KeptJournalsByTransaction.GetValue(tx, Function(key) New HashSet(Of String)(StringComparer.Ordinal))
    End Function

    ''' <summary>
    ''' Returns True only when the sheet row exists and its Fatora_Masrof flag is non-zero. It
    ''' returns False when the column is absent.
    ''' </summary>
    Private Shared Function SheetWritesNoCostLegs(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sheet As Long) As Boolean
        If COLUMN_MISSING(con, tx, "TblSheet", "Fatora_Masrof") Then Return False
        Dim settings As DataTable = Query(con, tx, "SELECT ISNULL(Fatora_Masrof,0) AS ExpenseInvoice FROM dbo.TblSheet WHERE SheetID=@sheet", "@sheet", sheet)
        Return settings.Rows.Count = 1 AndAlso L(settings.Rows(0), "ExpenseInvoice") <> 0
    End Function

    ''' <summary>
    ''' Returns True after replacing the plan's legs with a new cost/stock pair, or with empty legs
    ''' when every store cost is zero. On any False the plan is left untouched.
    ''' </summary>
    Private Shared Function PlanMissingCostPair(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal plan As VelratoInventoryValuationJournalChange, ByVal header As DataRow, ByVal costTree As Long, ByVal legs As DataTable) As Boolean
        Dim rate As Decimal = N(header, "CurrSarf")
        Dim currencyId As Long = L(header, "CurrID")
        If rate <= 0D OrElse currencyId <= 0 Then Return False
        Dim centerId As Long = If(header.Table.Columns.Contains("TreeCostID"), L(header, "TreeCostID"), 0L)
        Dim creditsStock As Boolean = plan.FormType = 1
        Dim newCostLegs As New List(Of VelratoInventoryValuationNewCostLeg)()
        Dim stockTotal As Decimal = 0D
        ' Stores are visited in ascending id order, so the new legs come out in a stable order. A
        ' negative store cost, or a store whose tree is absent, deleted or equal to the cost tree,
        ' aborts the pairing.
        For Each storeTotal As KeyValuePair(Of Long, Decimal) In plan.StoreCosts.OrderBy(Function(x) x.Key)
            If storeTotal.Value < 0D Then Return False
            If storeTotal.Value = 0D Then Continue For
            Dim storeTree As DataTable = Query(con, tx, "SELECT s.StoreTreeID FROM dbo.TblStore s JOIN dbo.TblTree t ON t.TreeID=s.StoreTreeID WHERE s.StoreID=@store AND ISNULL(t.Del,0)<>1", "@store", storeTotal.Key)
            If storeTree.Rows.Count <> 1 OrElse L(storeTree.Rows(0), "StoreTreeID") <= 0 OrElse L(storeTree.Rows(0), "StoreTreeID") = costTree Then Return False
            newCostLegs.Add(New VelratoInventoryValuationNewCostLeg With {.Role = 3, .TreeID = L(storeTree.Rows(0), "StoreTreeID"), .CenterID = centerId, .StoreID = storeTotal.Key, .CurrencyID = currencyId, .ExchangeRate = rate, .Debit = If(creditsStock, 0D, storeTotal.Value), .Credit = If(creditsStock, storeTotal.Value, 0D)})
            stockTotal += storeTotal.Value
        Next
        ' The store costs must add up exactly to the new cost. For example, stores 3:70 and 7:30
        ' fit a new cost of 100.
        If stockTotal <> plan.NewCost Then Return False
        If Query(con, tx, "SELECT TreeID FROM dbo.TblTree WHERE TreeID=@tree AND ISNULL(Del,0)<>1", "@tree", costTree).Rows.Count <> 1 Then Return False
        ' Existing leg amounts are cleared because the new legs replace them rather than adjusting
        ' them.
        plan.Amounts.Clear()
        If stockTotal > 0D Then
            ' The cost leg goes first and mirrors the stock total on the opposite side, which
            ' keeps the pair balanced. In the example it is 100 against 70 and 30.
            newCostLegs.Insert(0, New VelratoInventoryValuationNewCostLeg With {.Role = 2, .TreeID = costTree, .CenterID = centerId, .CurrencyID = currencyId, .ExchangeRate = rate, .Debit = If(creditsStock, stockTotal, 0D), .Credit = If(creditsStock, 0D, stockTotal)})
            plan.NewCostLegs = newCostLegs
            plan.Legs = legs
        Else
            ' With nothing to post, NewCostLegs is left as it was, so the caller marks the
            ' document settled only if legs were actually added.
            plan.Legs = New DataTable()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Clears amounts and legs so nothing is rewritten for this plan, and lists the document as
    ''' kept.
    ''' </summary>
    Private Shared Sub KeepJournalAsIs(ByVal preview As VelratoInventoryValuationPreview, ByVal plan As VelratoInventoryValuationJournalChange, ByVal docKey As String)
        plan.Amounts.Clear()
        plan.Legs = New DataTable()
        preview.KeptJournalDocuments.Add(docKey)
    End Sub

End Class
