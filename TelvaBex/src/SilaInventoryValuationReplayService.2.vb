' Builds a valuation preview by replaying an ordered stock ledger and recomputing each movement's
' unit cost and cost total from a running per-item balance and average cost (weighted, or the last
' receipt when lastPurchase is set). The ledger is read from the database, or taken from an
' EffectiveReplayContext, which also turns on auto-correct mode. Build walks the rows in ledger
' order and writes changed movements, negative balances, recosted manufacturing batches and
' sales-return costs into the result. It then turns those changes into per-document journal plans,
' validates them, and adds blockers and warnings. Row order is essential: the state used at each
' row comes only from the rows before it.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaInventoryValuationReplayService
    ''' <summary>
    ''' Returns a preview for one invoice/sheet document. When approved is False, that document's
    ''' own rows are skipped, so the replay shows the ledger without them. Passing effective
    ''' supplies the ledger rows and switches on the auto-correct paths further down.
    ''' </summary>
    Private Shared Function Build(con As SqlConnection,
                                  tx As SqlTransaction,
                                  invoice As Long,
                                  sheet As Long,
                                  approved As Boolean,
                                  lastPurchase As Boolean,
                                  Optional effective As EffectiveReplayContext = Nothing) As VelratoInventoryValuationPreview

        Dim result As New VelratoInventoryValuationPreview With {.FatoraID = invoice, .DocumentType = sheet, .ProposedApproved = approved}
        Dim autoCorrect As Boolean = (effective IsNot Nothing AndAlso effective.AutoCorrect)
        result.AutoCorrect = autoCorrect

        ' Columns whose names start with Old or New become Decimal and the rest become Long; for
        ' example, OldUnitCost is Decimal and ItemID is Long.
        For Each name In {"MovementID", "DocumentType", "FatoraID", "ItemID", "OldUnitCost", "NewUnitCost", "OldCostTotal", "NewCostTotal"}
            result.Changes.Columns.Add(name, If(name.StartsWith("Old", StringComparison.Ordinal) OrElse name.StartsWith("New", StringComparison.Ordinal), GetType(Decimal), GetType(Long)))
        Next

        InitializeImpactTables(result)
        result.NegativeBalances.Columns.Add("MovementID", GetType(Long))
        result.NegativeBalances.Columns.Add("ItemID", GetType(Long))
        result.NegativeBalances.Columns.Add("Balance", GetType(Decimal))

        ' The snapshot is taken before any recalculation, so it reflects the stored source
        ' document.
        result.Snapshot = CaptureSourceSnapshot(con, tx, invoice, sheet)

        ' Rows from an effective context must carry the __SilaEffective column, because the loop
        ' reads it from every row.
        Dim ledger = If(effective Is Nothing, ReadLedger(con, tx, invoice, sheet), effective.Rows)
        Dim affected = ledger.Rows _
                             .Cast(Of DataRow)() _
                             .Where(Function(row) L(row, "FatoraID") = invoice AndAlso L(row, "SheetID") = sheet AndAlso
                                                  MovementCardImpacted(row)) _
                             .ToList()

        ' With no impacted row, the preview keeps its table columns but has no changes, journals
        ' or blockers.
        If affected.Count = 0 Then Return result

        ' The first impacted row sets the boundary date and index passed to
        ' ValidateValuationBoundaries. Rows before affectedIndex are never counted as changed,
        ' even for affected items.
        Dim affectedDate = CDate(affected(0)("DocumentDate")).Date
        Dim affectedIndex = ledger.Rows.IndexOf(affected(0))
        ' Starts at -1 because it is incremented first thing in each iteration. The first row is
        ' then 0, which matches the zero-based IndexOf. Rows that are skipped with Continue For
        ' still advance it.
        Dim affectedPosition = -1
        ' This set also grows during the loop when a manufactured output is recosted, so later
        ' movements of the produced item are counted too.
        Dim affectedItems As New HashSet(Of Long)(affected.Select(Function(row) L(row, "ItemID")))
        ' balances and avgUnitCosts are keyed by item ID. unitCosts and avgCostTotals are keyed by
        ' movement IDNumber and hold each movement's replayed values.
        Dim balances As New Dictionary(Of Long, Decimal)
        Dim avgUnitCosts As New Dictionary(Of Long, Decimal)
        Dim avgCountedItems As New HashSet(Of Long)
        Dim avgCostTotals As New Dictionary(Of Long, Decimal)
        Dim unitCosts As New Dictionary(Of Long, Decimal)
        Dim returnMap As DataTable
        ' When the return map table does not exist, an empty table is used. Sales returns then
        ' fall back to matching through entajSoldFallbackKeys.
        If Exists(con, tx, "TblManufacturingDemandReturnMap") Then
            returnMap = Query(con, tx, "SELECT * FROM dbo.TblManufacturingDemandReturnMap WHERE Del=0")
        Else
            returnMap = New DataTable()
        End If
        Dim avgMaterialIssueUnitCosts As New Dictionary(Of Long, Decimal)
        Dim avgMaterialIssueCost As New Dictionary(Of Long, Decimal)

        ' Groups every ledger row by DocumentKey. The lookup therefore holds a key for every row,
        ' and it serves both manufacturing batches and the journal building further down.
        Dim manufacturingGroups = ledger.Rows.Cast(Of DataRow)().GroupBy(Function(row) DocumentKey(row)).ToDictionary(Function(group) group.Key, Function(group) group.ToList(), StringComparer.Ordinal)
        ' Indexes FormType 1 rows that have no WasteOfIDNumber by "SheetID:FatoraID:ItemID".
        ' Returns look rows up with "FatoraDocumentType:FatoraPayShraID:ItemID", so both keys must
        ' keep the same order.
        Dim entajSoldFallbackKeys As New Dictionary(Of String, List(Of DataRow))(StringComparer.Ordinal)
        For Each row As DataRow In ledger.Rows
            If L(row, "FormType") = 1 AndAlso L(row, "WasteOfIDNumber") = 0 Then
                Dim key = $"{L(row, "SheetID")}:{L(row, "FatoraID")}:{L(row, "ItemID")}"
                If Not entajSoldFallbackKeys.ContainsKey(key) Then entajSoldFallbackKeys(key) = New List(Of DataRow)()
                entajSoldFallbackKeys(key).Add(row)
            End If
        Next
        Dim frozenHistory = ReadFrozenHistory(con, tx, ledger)

        ' In auto-correct mode, the context's accepted value-only IDs replace those read with the
        ' frozen history.
        If autoCorrect Then frozenHistory.AcceptedValueOnly = effective.AcceptedValueOnlyIds

        For Each row As DataRow In ledger.Rows
            affectedPosition = affectedPosition + 1
            Dim itemId = L(row, "ItemID")
            Dim oldIdNumber = L(row, "IDNumber")
            Dim formType = L(row, "FormType")
            Dim isAffectedInvoice = L(row, "FatoraID") = invoice AndAlso L(row, "SheetID") = sheet
            ' Rows of an unapproved target document are left out entirely, so they do not move the
            ' balance or the average.
            If isAffectedInvoice AndAlso Not approved Then Continue For

            ' A new item starts with zero balance and zero average but is not added to
            ' avgCountedItems. That set marks items whose average has really been established.
            If Not balances.ContainsKey(itemId) Then
                balances(itemId) = 0D
                avgUnitCosts(itemId) = 0D
            End If
            ' Effective rows are applied through SilaItemCostService with copies of the running
            ' state, and the copies are then written back. Their stored ItemCost and
            ' InventoryCostTotal are kept, and the row is never recorded as a change.
            If Convert.ToBoolean(row("__SilaEffective")) Then
                Dim effectiveBalance = balances(itemId)
                Dim effectiveUnitCost = avgUnitCosts(itemId)
                Dim effectiveCounted = avgCountedItems.Contains(itemId)
                SilaItemCostService.ApplyEffectiveMovement(row, lastPurchase, effectiveBalance, effectiveUnitCost, effectiveCounted)
                balances(itemId) = effectiveBalance
                avgUnitCosts(itemId) = effectiveUnitCost
                If effectiveCounted Then avgCountedItems.Add(itemId)
                unitCosts(oldIdNumber) = N(row, "ItemCost")
                avgCostTotals(oldIdNumber) = N(row, "InventoryCostTotal")
                Continue For
            End If
            Dim quantity = N(row, "KmiaShra")
            Dim issued = N(row, "KmiaPay")
            Dim rowUnitCost = N(row, "ItemCost")
            Dim costTotal = ExactCostTotal(row)
            ' A movement is counted as changed only if its item is affected, it lies at or after
            ' the first impacted row, and it is not a waste row.
            Dim movementCostCounted = affectedItems.Contains(itemId) AndAlso _
                affectedPosition >= affectedIndex AndAlso L(row, "WasteOfIDNumber") = 0
            ' Only pure receipts (quantity above zero, nothing issued) of form types 2, 3, 6 and
            ' 14 move the average. Form type 16 also qualifies, provided it is item type 3, has a
            ' positive cost or is an order-linked receipt, and is not awaiting pricing.
            Dim movementUpdatesItemCost = (formType = 2 OrElse formType = 3 OrElse formType = 6 OrElse formType = 14 OrElse
                (formType = 16 AndAlso (L(row, "ItemType") = 3 OrElse rowUnitCost > 0D OrElse L(row, "OrderLinkedReceipt") = 1) AndAlso
                 L(row, "AwaitingPricing") <> 1)) AndAlso quantity > 0D AndAlso
                issued = 0D

            ' A manufacturing output row takes its cost from the batch calculation rather than
            ' from the average.
            If formType = 14 AndAlso L(row, "IsEntajRow") = 1 Then
                ' Entaj materials are the cost base of the manufactured rows.
                Dim manufacturingKey = DocumentKey(row)
                ' Material rows are the non-output rows of the same manufacturing document.
                Dim materialRows = manufacturingGroups(manufacturingKey) _
                    .Where(Function(candidate) L(candidate, "IsEntajRow") <> 1).ToList()
                ' The batch is recosted when any material row is impacted or the output itself is
                ' counted. Marking the output item as affected makes its later sales and issues
                ' follow the new cost.
                If materialRows.Any(Function(candidate) MovementCardImpacted(candidate)) OrElse movementCostCounted Then
                    affectedItems.Add(itemId)
                    movementCostCounted = True
                    ' The batch is calculated once per document key, and later output rows of the
                    ' same batch reuse the stored result.
                    If Not result.Manufacturing.ContainsKey(manufacturingKey) Then
                        Try
                            Dim batch = SilaManufacturingBatchService.Load(
                                con, tx, L(row, "FatoraID"), L(row, "SheetID"), True)
                            ' Material nets are revalued from the issue costs collected in
                            ' avgMaterialIssueUnitCosts and avgMaterialIssueCost by the material
                            ' rows already replayed.
                            Dim revaluedMaterialNet = RevalueMaterialNet(
                                materialRows, row, avgMaterialIssueUnitCosts,
                                avgMaterialIssueCost, result)
                            ' The expense is the sum of ExpenseAllocated over the output rows
                            ' only.
                            Dim expense = manufacturingGroups(manufacturingKey) _
                                .Where(Function(candidate) L(candidate, "IsEntajRow") = 1) _
                                .Sum(Function(candidate) N(candidate, "ExpenseAllocated"))
                            Dim manufacturingCosts = SilaManufacturingBatchService.CalculateCosts(
                                batch.Outputs, batch.Contributions, revaluedMaterialNet,
                                expense, batch.AllocationMode, True)
                            result.Manufacturing(manufacturingKey) = manufacturingCosts
                            RememberManufacturingAllocationChanges(result, batch, manufacturingCosts, manufacturingGroups(manufacturingKey))
                            For Each materialRow In materialRows
                                Dim materialId = L(materialRow, "IDNumber")
                                ' Material unit cost is the revalued net divided by the issued
                                ' quantity. For example, a net of 150 over KmiaPay 3 gives 50
                                ' before UnitCost is applied.
                                Dim materialNet = revaluedMaterialNet(materialId)
                                Dim materialUnitCost = UnitCost(materialNet / N(materialRow, "KmiaPay"))
                                avgCostTotals(materialId) = materialNet
                                unitCosts(materialId) = materialUnitCost
                                RememberChange(result, materialRow, materialUnitCost, materialNet, If(avgMaterialIssueUnitCosts.ContainsKey(materialId), CType(avgMaterialIssueUnitCosts(materialId), Decimal?), Nothing), If(avgMaterialIssueCost.ContainsKey(materialId), CType(avgMaterialIssueCost(materialId), Decimal?), Nothing))
                            Next
                        Catch ex As Exception
                            ' Any failure here becomes a calculation blocker. Result.Manufacturing
                            ' then lacks the key, and the output keeps its stored cost.
                            AddCalculationBlocker(result, "تعذر إعادة تكلفة التصنيع " & manufacturingKey & ": " & ex.Message)
                        End Try
                    End If
                    If result.Manufacturing.ContainsKey(manufacturingKey) Then
                        ' Exactly one calculated output must carry this row's IDNumber. Otherwise
                        ' Single throws, and because this line is outside the Try, the exception
                        ' leaves Build.
                        Dim output = result.Manufacturing(manufacturingKey).Outputs.Single(Function(item) item.OutputLineID = L(row, "IDNumber"))
                        costTotal = output.InventoryCostTotal
                        rowUnitCost = output.UnitCost
                    End If
                End If
            ElseIf effective IsNot Nothing AndAlso effective.CountQuantities.ContainsKey(oldIdNumber) Then
                If Not avgCountedItems.Contains(itemId) AndAlso quantity + issued > 0D Then
                    AddCalculationBlocker(result, "الجرد يحتاج مصدر تكلفة محفوظًا قبل تخطيط أثره: " & oldIdNumber.ToString())
                End If
                rowUnitCost = UnitCost(avgUnitCosts(itemId))
                costTotal = Money(avgUnitCosts(itemId) * (quantity + issued))

            ElseIf issued > 0D AndAlso movementCostCounted Then
                ' Item type 1 materials in a manufacturing issue keep their stored cost, and a
                ' warning is added.
                If formType = 14 AndAlso L(row, "ItemType") = 1 Then
                    result.Warnings.Add("حركة تصنيع رقم " & oldIdNumber.ToString(Globalization.CultureInfo.InvariantCulture) & " تحتوي خامًا خدميًا؛ بقيت تكلفتها المحفوظة كما هي.")
                    rowUnitCost = N(row, "ItemCost")
                    costTotal = ExactCostTotal(row)
                ElseIf Not avgCountedItems.Contains(itemId) AndAlso formType = 14 Then
                    Dim materialAverageUnitCost = N(row, "ItemCost")
                    If materialAverageUnitCost <= 0D Then
                        materialAverageUnitCost = CardCost(con, tx, itemId)
                    End If
                    avgUnitCosts(itemId) = materialAverageUnitCost
                    avgCountedItems.Add(itemId)
                    rowUnitCost = UnitCost(materialAverageUnitCost)
                    costTotal = Money(materialAverageUnitCost * issued)
                    avgMaterialIssueUnitCosts(oldIdNumber) = rowUnitCost
                    ' The issue cost is also kept divided by CurrSarf. For example, 10 × 3 / 1.5 =
                    ' 20. A rate of zero or less raises a blocker instead, which avoids dividing
                    ' by zero.
                    Dim materialIssueCurrencyRate = N(row, "CurrSarf")
                    If materialIssueCurrencyRate <= 0D Then
                        AddCalculationBlocker(result, "صرف خامات التصنيع غير صحيح عند الحركة " & oldIdNumber.ToString())
                    Else
                        avgMaterialIssueCost(oldIdNumber) = Money((materialAverageUnitCost * issued) / materialIssueCurrencyRate)
                    End If
                Else
                    ' Other counted issues are valued at the running average times the issued
                    ' quantity.
                    rowUnitCost = UnitCost(avgUnitCosts(itemId))
                    costTotal = Money(avgUnitCosts(itemId) * issued)
                    If formType = 14 Then
                        avgMaterialIssueUnitCosts(oldIdNumber) = rowUnitCost
                        Dim materialIssueCurrencyRate = N(row, "CurrSarf")
                        If materialIssueCurrencyRate <= 0D Then
                            AddCalculationBlocker(result, "صرف خامات التصنيع غير صحيح عند الحركة " & oldIdNumber.ToString())
                        Else
                            avgMaterialIssueCost(oldIdNumber) = Money((avgUnitCosts(itemId) * issued) / materialIssueCurrencyRate)
                        End If
                    ElseIf formType <> 1 AndAlso formType <> 3 AndAlso formType <> 4 AndAlso
                        formType <> 5 AndAlso formType <> 13 AndAlso formType <> 17 AndAlso
                        formType <> 18 AndAlso
                        (rowUnitCost <> N(row, "ItemCost") OrElse
                         costTotal <> ExactCostTotal(row)) Then
                        rowUnitCost = N(row, "ItemCost")
                        costTotal = ExactCostTotal(row)
                    End If
                End If
            ElseIf formType = 3 AndAlso quantity > 0D Then
                ' A counted sales return is costed from the sale it reverses. Mapped demand rows
                ' are preferred, then a single matching sale, and otherwise the stored cost is
                ' kept with a warning.
                If movementCostCounted Then
                    Dim returnKey = $"{L(row, "FatoraDocumentType")}:{L(row, "FatoraPayShraID")}:{itemId}"
                    Dim mappedRows As List(Of DataRow) = If(entajSoldFallbackKeys.ContainsKey(returnKey),
                        entajSoldFallbackKeys(returnKey).Where(Function(candidate) candidate IsNot row AndAlso MovementCardImpacted(candidate)).ToList(),
                        New List(Of DataRow)())
                    ' Takes return-map entries whose source is this movement, excluding an entry
                    ' that points back at this same row.
                    Dim demandRows = returnMap.Rows.Cast(Of DataRow)().Where(Function(candidate) L(candidate, "SourceMovementID") = oldIdNumber AndAlso
                        (L(candidate, "DemandFatoraID") <> L(row, "FatoraID") OrElse L(candidate, "DemandSheetID") <> L(row, "SheetID") OrElse
                         L(candidate, "DemandMovementID") <> L(row, "IDNumber"))).ToList()
                    If demandRows.Count > 0 Then
                        Dim returnCostNet = 0D
                        Dim allocatedQuantity = 0D
                        Dim hasBrokenReference = False
                        For Each mapRow In demandRows
                            ' SingleOrDefault returns Nothing when no ledger row matches. An entry
                            ' whose parent is missing, not yet replayed, or has a quantity of zero
                            ' or less keeps the stored cost.
                            Dim parentAddition = ledger.Rows.Cast(Of DataRow)().SingleOrDefault(Function(candidate) L(candidate, "FatoraID") = L(mapRow, "DemandFatoraID") AndAlso L(candidate, "SheetID") = L(mapRow, "DemandSheetID") AndAlso L(candidate, "IDNumber") = L(mapRow, "DemandMovementID"))
                            If parentAddition Is Nothing OrElse Not unitCosts.ContainsKey(L(parentAddition, "IDNumber")) OrElse N(mapRow, "Quantity") <= 0D Then
                                result.Warnings.Add("مرجع مردود تغير أو يسبق البيع الأصلي في الحركة " & oldIdNumber.ToString(Globalization.CultureInfo.InvariantCulture) & "؛ بقيت تكلفتها المحفوظة كما هي.")
                                hasBrokenReference = True
                            Else
                                Dim addedItemId = L(parentAddition, "IDNumber")
                                ' Each mapped share takes the parent's replayed total in
                                ' proportion to quantity. For example, a parent total of 200 for
                                ' KmiaPay 10 with 4 mapped gives 80.
                                returnCostNet += (avgCostTotals(addedItemId) * N(mapRow, "Quantity")) / N(parentAddition, "KmiaPay")
                                allocatedQuantity += N(mapRow, "Quantity")
                            End If
                        Next
                        ' The mapped quantities must add up exactly to the return quantity.
                        ' Otherwise the stored cost is kept.
                        If allocatedQuantity <> quantity Then
                            result.Warnings.Add("تخصيص مردود البيع لا يطابق كمية الحركة " & oldIdNumber.ToString(Globalization.CultureInfo.InvariantCulture) & "؛ بقيت تكلفتها المحفوظة كما هي.")
                            hasBrokenReference = True
                        End If
                        If Not hasBrokenReference Then
                            costTotal = Money(returnCostNet)
                            rowUnitCost = UnitCost(costTotal / quantity)
                        End If
                    ElseIf mappedRows.Count = 1 AndAlso unitCosts.ContainsKey(L(mappedRows(0), "IDNumber")) Then
                        Dim mappedItemId = L(mappedRows(0), "IDNumber")
                        costTotal = Money((avgCostTotals(mappedItemId) * quantity) / N(mappedRows(0), "KmiaPay"))
                        rowUnitCost = UnitCost(costTotal / quantity)
                    Else
                        result.Warnings.Add("مردود الحركة " & oldIdNumber.ToString(Globalization.CultureInfo.InvariantCulture) & " في " & SheetDisplayName(con, tx, L(row, "SheetID"), L(row, "FatoraID")) & " يحتاج تحديد سطر البيع الأصلي؛ بقيت تكلفتها المحفوظة كما هي.")
                    End If
                End If
            End If

            ' Every row processed here stores its final unit cost and total, including rows left
            ' at their stored values. Later returns and journals read these entries.
            unitCosts(oldIdNumber) = rowUnitCost
            avgCostTotals(oldIdNumber) = costTotal

            ' For example, a balance of 10 at 5 plus a receipt of 10 costing 70 gives (50 + 70) /
            ' 20 = 6. In last-purchase mode, or when the balance is zero or less, the average
            ' becomes 70 / 10 = 7.
            If movementUpdatesItemCost AndAlso quantity > 0D Then
                Dim averageUnitCost = costTotal / quantity
                If lastPurchase OrElse balances(itemId) <= 0D Then
                    avgUnitCosts(itemId) = averageUnitCost
                Else
                    avgUnitCosts(itemId) = ((balances(itemId) * avgUnitCosts(itemId)) + costTotal) / (balances(itemId) + quantity)
                End If
                avgCountedItems.Add(itemId)
            End If

            ' The balance is updated after the average, so the receipt's own quantity is not in
            ' the balance used above.
            balances(itemId) += quantity - issued
            If movementCostCounted AndAlso balances(itemId) < 0D Then result.NegativeBalances.Rows.Add(oldIdNumber, itemId, balances(itemId))
            ' Manufacturing material rows were recorded with their issue costs during batch
            ' recosting. For form 14, only the output rows are recorded here.
            If movementCostCounted AndAlso formType <> 14 Then RememberChange(result, row, rowUnitCost, costTotal, Nothing, Nothing)
            If movementCostCounted AndAlso formType = 14 AndAlso L(row, "IsEntajRow") = 1 Then RememberChange(result, row, rowUnitCost, costTotal, Nothing, Nothing)
        Next

        ' Builds one journal per sales or return document (FormType 1 or 3) that has a change,
        ' grouped by "SheetID:FatoraID".
        For Each change In result.Values.Values _
            .Where(Function(value) L(value.Row, "FormType") = 1 OrElse L(value.Row, "FormType") = 3) _
            .GroupBy(Function(value) L(value.Row, "SheetID").ToString() & ":" & L(value.Row, "FatoraID").ToString())
            Dim first = change.First().Row
            ' In auto-correct mode, a frozen document is marked immutable, and no journal is
            ' planned for it.
            If autoCorrect AndAlso DocumentFrozen(frozenHistory, ledger, change.Select(Function(value) value.Row).ToList()) Then
                MarkImmutable(result, effective, change.Select(Function(value) value.Row).ToList())
                Continue For
            End If
            ' Hidden rows are excluded. OldCost sums the stored totals, while NewCost and the
            ' store costs use replayed totals where they exist and stored totals otherwise.
            Dim movementRows = manufacturingGroups(DocumentKey(first)).Where(Function(row) L(row, "HideRow") <> 1).ToList()
            Dim journal As New VelratoInventoryValuationJournalChange With {.Invoice = L(first, "FatoraID"), .Sheet = L(first, "SheetID"), .Qaid = L(first, "QaidID"), .FormType = CInt(L(first, "FormType"))}
            journal.OldCost = Money(movementRows.Sum(Function(row) ExactCostTotal(row)))
            journal.NewCost = Money(movementRows.Sum(Function(row) If(avgCostTotals.ContainsKey(L(row, "IDNumber")), avgCostTotals(L(row, "IDNumber")), ExactCostTotal(row))))
            For Each storeGroup In movementRows.GroupBy(Function(row) L(row, "StoreID"))
                journal.StoreCosts(storeGroup.Key) = Money(storeGroup.Sum(Function(row) If(avgCostTotals.ContainsKey(L(row, "IDNumber")), avgCostTotals(L(row, "IDNumber")), ExactCostTotal(row))))
            Next
            ' The counts taken before validation let EscalateToReview judge only what this
            ' journal's validation added.
            Dim issuesBeforeReview = result.ReviewIssues.Count
            Dim calculationCompleteBeforeReview = result.EffectiveCalculationComplete
            ValidateJournalPlan(con, tx, journal, result, frozenHistory, ledger, manufacturingGroups(DocumentKey(first)))
            If autoCorrect Then EscalateToReview(result, calculationCompleteBeforeReview, issuesBeforeReview)
            result.Journals.Add(journal)
        Next

        For Each manufacturingResult In result.Manufacturing
            Dim first = manufacturingGroups(manufacturingResult.Key)(0)
            ' A manufacturing journal is planned for any other document. For the target document,
            ' it is planned only when the document is approved and its Qaid record exists with
            ' DocumentWait=0.
            If L(first, "FatoraID") <> invoice OrElse L(first, "SheetID") <> sheet OrElse
               (approved AndAlso L(first, "QaidID") > 0 AndAlso
                Query(con, tx, "SELECT TOP(1) IDNumber FROM dbo.TblQaid WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet AND DocumentWait=0 AND Del=0",
                      "@qaid", L(first, "QaidID"), "@invoice", invoice, "@sheet", sheet).Rows.Count <> 0) Then
                Dim manufacturingKey = manufacturingResult.Key
                If autoCorrect AndAlso DocumentFrozen(frozenHistory, ledger, result.Values.Values.Where(Function(value) DocumentKey(value.Row) = manufacturingKey).Select(Function(value) value.Row).ToList()) Then
                    MarkImmutable(result, effective, result.Values.Values.Where(Function(value) DocumentKey(value.Row) = manufacturingKey).Select(Function(value) value.Row).ToList())
                    Continue For
                End If
                Dim manufacturingJournal As New VelratoInventoryValuationJournalChange With {.Invoice = L(first, "FatoraID"), .Sheet = L(first, "SheetID"), .Qaid = L(first, "QaidID"), .FormType = 14}
                Dim issuesBeforeReview = result.ReviewIssues.Count
                Dim calculationCompleteBeforeReview = result.EffectiveCalculationComplete
                ValidateManufacturingJournalPlan(con, tx, manufacturingJournal, manufacturingGroups(manufacturingResult.Key), manufacturingResult.Value, result, frozenHistory, ledger)
                If autoCorrect Then EscalateToReview(result, calculationCompleteBeforeReview, issuesBeforeReview)
                result.Journals.Add(manufacturingJournal)
                ' Auto-corrected manufacturing batches are listed for in-place updating.
                If autoCorrect Then result.InPlaceMemoKeys.Add(manufacturingResult.Key)
            End If
        Next
        ValidateValuationBoundaries(con, tx, affectedDate, affectedIndex, affectedItems, ledger, result)
        For Each changeItem In result.Values.Values
            ' Outside auto-correct mode, a change on another document is blocked when its journal
            ' is locked (unless only frozen) or when edit permission is missing.
            If L(changeItem.Row, "FatoraID") <> invoice OrElse L(changeItem.Row, "SheetID") <> sheet Then
                If autoCorrect Then Continue For
                If L(changeItem.Row, "QaidDon") <> 0 AndAlso
                   Not LockedOnlyFrozen(frozenHistory, ledger, manufacturingGroups(DocumentKey(changeItem.Row))) Then
                    result.Blockers.Add("قيد حركة متأثرة مقفل: " & SheetDisplayName(con, tx, L(changeItem.Row, "SheetID"), L(changeItem.Row, "FatoraID")))
                End If
                If Not SilaPermissionEvaluator.CanExecuteDocument(L(changeItem.Row, "FormType"), "Edit", True) Then
                    result.Blockers.Add("صلاحية تعديل المستند المتأثر غير متاحة: " & DocumentKey(changeItem.Row))
                End If
            End If
        Next
        ValidateConsumedSources(con, tx, result)
        RememberJournalChanges(result)
        ' In auto-correct mode, changes on other documents are applied in place, except count rows
        ' and values already marked immutable.
        If autoCorrect Then
            For Each changeItem In result.Values.Values
                Dim idNumber = L(changeItem.Row, "IDNumber")
                If L(changeItem.Row, "FatoraID") <> invoice OrElse L(changeItem.Row, "SheetID") <> sheet Then
                    If Not effective.CountQuantities.ContainsKey(idNumber) AndAlso Not result.ImmutableValueIds.Contains(idNumber) Then
                        result.InPlaceValueIds.Add(idNumber)
                    End If
                End If
            Next
        End If
        If result.SettledJournalDocuments.Count > 0 Then
            result.Warnings.Add("عدد المستندات اللاحقة التي لا يطابق قيد تكلفتها تكلفة أصنافها وسيُسوّى قيدها آليًا: " &
                result.SettledJournalDocuments.Count.ToString(Globalization.CultureInfo.InvariantCulture))
        End If
        If result.KeptJournalDocuments.Count > 0 Then
            result.Warnings.Add("عدد المستندات اللاحقة التي لا يظهر في قيدها طرفا تكلفة واضحان " &
                "(تُحدَّث تكلفة أصنافها ويبقى قيدها كما هو): " &
                result.KeptJournalDocuments.Count.ToString(Globalization.CultureInfo.InvariantCulture))
        End If
        ' Removes the duplicate blockers that repeated validations can add.
        result.Blockers = result.Blockers.Distinct().ToList()
        ' A copy of the replayed totals is handed back through the context, so later edits to the
        ' context do not affect these values.
        If effective IsNot Nothing Then effective.ReplayValues = New Dictionary(Of Long, Decimal)(avgCostTotals)
        Return result
    End Function

End Class
