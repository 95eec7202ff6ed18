' Helpers for an inventory valuation replay preview. They decide which stored documents must stay
' untouched: posted to a journal, closed period, before the year start, before a later stock
' count, or not editable. They record every difference between stored and recalculated values into
' the preview's allocation, journal and item-cost tables, and they add blockers that mark the
' calculation incomplete. ReadFrozenHistory builds the FrozenHistory that DocumentFrozen and
' LockedOnlyFrozen read, and that also caches permission checks. InitializeImpactTables must run
' before any Remember method, because those methods add rows by column position.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaInventoryValuationReplayService

    ''' <summary>
    ''' A blocker always clears EffectiveCalculationComplete, so one bad rate or amount anywhere
    ''' makes the whole preview incomplete.
    ''' </summary>
    Private Shared Sub AddCalculationBlocker(preview As VelratoInventoryValuationPreview, message As String)
        preview.EffectiveCalculationComplete = False
        preview.Blockers.Add(message)
    End Sub

    ''' <summary>
    ''' Callers capture completeBefore and issuesBefore before a step. A generic ambiguous-binding
    ''' issue is added only if that step turned a complete preview incomplete and added no review
    ''' issue of its own, so each such loss of completeness leaves at least one review reason.
    ''' </summary>
    Private Shared Sub EscalateToReview(preview As VelratoInventoryValuationPreview, completeBefore As Boolean, issuesBefore As Integer)
        If completeBefore AndAlso Not preview.EffectiveCalculationComplete AndAlso preview.ReviewIssues.Count = issuesBefore Then
            preview.ReviewIssues.Add(New SilaManufacturingReviewIssue With {
                .Reason = SilaManufacturingReviewReason.AmbiguousCostJournalBinding})
        End If
    End Sub

    Private Shared Function ReadFrozenHistory(con As SqlConnection, tx As SqlTransaction, rows As DataTable) As FrozenHistory
        Dim result As New FrozenHistory
        If Exists(con, tx, "TblFinancialStatementPeriod") Then
            ' HOLDLOCK keeps the read range locked until the transaction ends, so the closing date
            ' cannot change while the replay runs. The latest completed, undeleted period end
            ' becomes the cut-off, and documents on or before that date count as frozen.
            Dim close = Query(con, tx, "SELECT MAX(ToDate) AS ClosedThrough FROM dbo.TblFinancialStatementPeriod WITH(HOLDLOCK) WHERE Del=0 AND TarheelCompleted=1")
            If close.Rows.Count = 1 AndAlso Not close.Rows(0).IsNull("ClosedThrough") Then result.ClosedThrough = CDate(close.Rows(0)("ClosedThrough")).Date
        End If
        If Exists(con, tx, "TblProgSetting") Then
            ' If several setting rows exist, the latest YearStartDate wins.
            For Each settingRow As DataRow In Query(con, tx, "SELECT YearStartDate FROM dbo.TblProgSetting WITH(HOLDLOCK)").Rows
                If Not settingRow.IsNull("YearStartDate") AndAlso CDate(settingRow("YearStartDate")).Date > result.YearStart Then result.YearStart = CDate(settingRow("YearStartDate")).Date
            Next
        End If
        ' FormType 7 and 24 rows are treated as count anchors. Because later rows overwrite
        ' earlier ones, LastCount ends up holding the row index of the last anchor per item. For
        ' example, anchors for item 5 at indexes 3 and 9 leave LastCount(5) = 9.
        For i = 0 To rows.Rows.Count - 1
            Dim row = rows.Rows(i)
            If L(row, "FormType") = 7 OrElse L(row, "FormType") = 24 Then result.LastCount(L(row, "ItemID")) = i
        Next
        Return result
    End Function

    ''' <summary>
    ''' A document is frozen as soon as any one of its rows meets any freeze rule. The rules are a
    ''' nonzero QaidDon, being listed in AcceptedValueOnly, a date on or before ClosedThrough or
    ''' before YearStart, sitting before the item's last count anchor, or lacking edit permission.
    ''' </summary>
    Private Shared Function DocumentFrozen(frozen As FrozenHistory, rows As DataTable, docRows As List(Of DataRow)) As Boolean
        For Each row In docRows
            If L(row, "QaidDon") <> 0 OrElse frozen.AcceptedValueOnly.Contains(L(row, "IDNumber")) Then Return True
            Dim documentDate = CDate(row("DocumentDate")).Date
            If documentDate <= frozen.ClosedThrough OrElse documentDate < frozen.YearStart Then Return True
            Dim limit As Integer
            ' The comparison is strict, so the anchor row itself is not frozen. Rows at indexes 0
            ' to 8 are frozen when LastCount is 9. IndexOf requires the row to belong to the same
            ' rows table that built LastCount.
            If frozen.LastCount.TryGetValue(L(row, "ItemID"), limit) AndAlso rows.Rows.IndexOf(row) < limit Then Return True
            Dim formType = L(row, "FormType")
            Dim allowed As Boolean
            ' Permission results are cached per form type in the shared FrozenHistory, so each
            ' form type is evaluated once per replay.
            If Not frozen.Editable.TryGetValue(formType, allowed) Then
                allowed = SilaPermissionEvaluator.CanExecuteDocument(formType, "Edit", True)
                frozen.Editable(formType) = allowed
            End If
            If Not allowed Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Every row's IDNumber is added to the immutable set. EffectiveDate, when a context is given,
    ''' is pushed forward to the latest document date. For example, if it is 1 March and the rows
    ''' are dated 28 February and 5 March, it becomes 5 March.
    ''' </summary>
    Private Shared Sub MarkImmutable(preview As VelratoInventoryValuationPreview, effective As EffectiveReplayContext, docRows As List(Of DataRow))
        For Each row In docRows
            preview.ImmutableValueIds.Add(L(row, "IDNumber"))
            Dim documentDate = CDate(row("DocumentDate")).Date
            If effective IsNot Nothing AndAlso documentDate > effective.EffectiveDate Then effective.EffectiveDate = documentDate
        Next
    End Sub

    ''' <summary>
    ''' This is the inverse pattern of DocumentFrozen. It returns True only when every row has a
    ''' nonzero QaidDon and no other freeze rule applies, so the only thing holding the document is
    ''' its journal link. An empty list returns False, not True.
    ''' </summary>
    Private Shared Function LockedOnlyFrozen(frozen As FrozenHistory, rows As DataTable, docRows As List(Of DataRow)) As Boolean
        If docRows.Count = 0 Then Return False
        For Each row In docRows
            If L(row, "QaidDon") = 0 OrElse frozen.AcceptedValueOnly.Contains(L(row, "IDNumber")) Then Return False
            Dim documentDate = CDate(row("DocumentDate")).Date
            If documentDate <= frozen.ClosedThrough OrElse documentDate < frozen.YearStart Then Return False
            Dim limit As Integer
            If frozen.LastCount.TryGetValue(L(row, "ItemID"), limit) AndAlso rows.Rows.IndexOf(row) < limit Then Return False
            Dim formType = L(row, "FormType")
            Dim allowed As Boolean
            If Not frozen.Editable.TryGetValue(formType, allowed) Then
                allowed = SilaPermissionEvaluator.CanExecuteDocument(formType, "Edit", True)
                frozen.Editable(formType) = allowed
            End If
            If Not allowed Then Return False
        Next
        Return True
    End Function

    Private Shared Function SheetDisplayName(con As SqlConnection, tx As SqlTransaction,
                                             sheet As Long, invoice As Long) As String
        Dim sheetName = Query(con, tx, "SELECT TOP(1) SheetName FROM dbo.TblSheet WHERE SheetID=@sheet", "@sheet", sheet).Rows
        Dim name = If(sheetName.Count = 1, Convert.ToString(sheetName(0)("SheetName"), CultureInfo.InvariantCulture).Trim(), "")
        ' If the sheet has no row or only a blank name, the label falls back to the sheet number
        ' and the document number instead of the name.
        If name = "" Then Return "دفتر رقم " & sheet.ToString(CultureInfo.InvariantCulture) & " مستند " & invoice.ToString(CultureInfo.InvariantCulture)
        Return "دفتر " & name & " رقم " & invoice.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The column order here is a contract. RememberAllocationChange and RememberJournalChanges add
    ''' rows positionally, so reordering or inserting a column shifts every value into the wrong
    ''' column. The allocation table's DocumentType column receives the sheet argument.
    ''' </summary>
    Private Shared Sub InitializeImpactTables(preview As VelratoInventoryValuationPreview)
        For Each name In {"MovementID", "SourceFatoraID", "SourceDocumentType", "ItemID", "StoreID"}
            preview.EffectiveChanges.Columns.Add(name, GetType(Long))
        Next
        preview.EffectiveChanges.Columns.Add("SlahiaDate", GetType(Date))
        preview.EffectiveChanges.Columns.Add("EventKind", GetType(Integer))
        For Each name In {"DesiredQuantity", "DesiredValue", "AcceptedQuantity", "AcceptedValue", "PendingQuantity", "PendingValue"}
            preview.EffectiveChanges.Columns.Add(name, GetType(Decimal))
        Next
        preview.EffectiveChanges.Columns.Add("NominalDate", GetType(Date))
        preview.EffectiveChanges.Columns.Add("EffectiveDate", GetType(Date))
        preview.EffectiveChanges.Columns.Add("CountAnchor", GetType(String))

        For Each name In {"DocumentType", "FatoraID", "MovementID", "OutputLineID", "ContributionID", "ItemID"}
            preview.AllocationChanges.Columns.Add(name, GetType(Long))
        Next
        preview.AllocationChanges.Columns.Add("Component", GetType(String))
        preview.AllocationChanges.Columns.Add("OldAmount", GetType(Decimal))
        preview.AllocationChanges.Columns.Add("NewAmount", GetType(Decimal))

        For Each name In {"QaidID", "DocumentType", "FatoraID", "JournalLineID", "TreeID", "TreeCostID", "CurrID"}
            preview.JournalChanges.Columns.Add(name, GetType(Long))
        Next
        preview.JournalChanges.Columns.Add("ExchangeRate", GetType(Decimal))
        preview.JournalChanges.Columns.Add("ChangeKind", GetType(String))
        For Each name In {"OldDebit", "NewDebit", "OldCredit", "NewCredit",
                          "OldCurrencyDebit", "NewCurrencyDebit", "OldCurrencyCredit", "NewCurrencyCredit"}
            preview.JournalChanges.Columns.Add(name, GetType(Decimal))
        Next
    End Sub

    Private Shared Sub RememberAllocationChange(preview As VelratoInventoryValuationPreview,
                                                sheet As Long, invoice As Long, movement As Long,
                                                output As Long, contribution As Long, item As Long,
                                                component As String, oldAmount As Decimal, newAmount As Decimal)
        ' Unchanged amounts are skipped, so the table lists only real differences.
        If oldAmount = newAmount Then Return
        preview.AllocationChanges.Rows.Add(sheet, invoice, movement, output, contribution, item, component, oldAmount, newAmount)
    End Sub

    Private Shared Sub RememberManufacturingAllocationChanges(preview As VelratoInventoryValuationPreview,
                                                              document As VelratoManufacturingBatchDocument,
                                                              calculated As VelratoManufacturingBatchCostResult,
                                                              rows As List(Of DataRow))
        ' Single throws if an output line has no matching stored row or more than one, and
        ' likewise for document outputs.
        For Each output In calculated.Outputs
            Dim row = rows.Single(Function(current) L(current, "IDNumber") = output.OutputLineID)
            Dim line = document.Outputs.Single(Function(current) current.OutputLineID = output.OutputLineID)
            ' Unit cost before expenses is material cost over base quantity. For example, 500 over
            ' 20 gives 25, which goes to UnitCost.
            RememberAllocationChange(preview, document.DocumentType, document.FatoraID, output.OutputLineID,
                                     output.OutputLineID, 0, output.ItemID, "تكلفة الوحدة قبل المصاريف",
                                     N(row, "CostBeforeExpenses"), UnitCost(output.MaterialCost / output.BaseQuantity))
            RememberAllocationChange(preview, document.DocumentType, document.FatoraID, output.OutputLineID,
                                     output.OutputLineID, 0, output.ItemID, "المصاريف المحملة على الناتج",
                                     N(row, "ExpenseAllocated"), output.ExpenseAllocated)
            ' Without a RowVersion on the document line, the direct and shared material
            ' comparisons are skipped. Shared material is compared only for outputs using
            ' relative-value allocation.
            If line.RowVersion IsNot Nothing Then
                RememberAllocationChange(preview, document.DocumentType, document.FatoraID, output.OutputLineID,
                                         output.OutputLineID, 0, output.ItemID, "تكلفة المواد المباشرة للناتج",
                                         line.DirectMaterialCost, output.DirectMaterialCost)
                If output.UseRelativeValueAllocation Then
                    RememberAllocationChange(preview, document.DocumentType, document.FatoraID, output.OutputLineID,
                                             output.OutputLineID, 0, output.ItemID, "تكلفة المواد المشتركة للناتج",
                                             line.SharedMaterialCost, output.SharedMaterialCost)
                End If
            End If
            Dim fatoraInvoiceRate = N(row, "CurrSarf")
            Dim fatoraSheetRate = N(row, "UnitKmia")
            ' A non-positive CurrSarf cannot be divided by, so the three currency comparisons for
            ' this output are replaced by a blocker. The cost and expense comparisons above are
            ' still recorded.
            If fatoraInvoiceRate <= 0D Then
                AddCalculationBlocker(preview, "صرف ناتج التصنيع غير صحيح عند الحركة " &
                                      output.OutputLineID.ToString())
            Else
                ' The invoice-currency price converts through UnitKmia and then CurrSarf. For
                ' example, unit cost 10, UnitKmia 2 and CurrSarf 4 give an invoice price of 5 and
                ' a base price of 20.
                RememberAllocationChange(preview, document.DocumentType, document.FatoraID, output.OutputLineID,
                                         output.OutputLineID, 0, output.ItemID, "سعر الناتج بعملة الفاتورة",
                                         N(row, "CurrSar"), UnitCost(output.UnitCost * fatoraSheetRate / fatoraInvoiceRate))
                RememberAllocationChange(preview, document.DocumentType, document.FatoraID, output.OutputLineID,
                                         output.OutputLineID, 0, output.ItemID, "سعر الناتج بالعملة الأساسية",
                                         N(row, "Sar"), UnitCost(output.UnitCost * fatoraSheetRate))
                RememberAllocationChange(preview, document.DocumentType, document.FatoraID, output.OutputLineID,
                                         output.OutputLineID, 0, output.ItemID, "قيمة الناتج بعملة الفاتورة",
                                         N(row, "Sum"), Money(output.InventoryCostTotal / fatoraInvoiceRate))
            End If
        Next
        ' Only contributions with a positive ID are compared. A raw line with no matching document
        ' contribution is skipped silently, and a duplicate RawLineID makes SingleOrDefault throw.
        For Each contribution In calculated.Contributions.Where(Function(c) c.ContributionID > 0)
            Dim line = document.Contributions.SingleOrDefault(Function(current) current.RawLineID = contribution.RawLineID)
            If line IsNot Nothing Then
                RememberAllocationChange(preview, document.DocumentType, document.FatoraID,
                                         contribution.RawLineID, contribution.OutputLineID,
                                         contribution.ContributionID, contribution.RawItemID,
                                         "تكلفة مساهمة الخام", line.ActualCost, contribution.ActualCost)
            End If
        Next
        ' The first row supplies the header values, so rows must not be empty. MaterialHeaders
        ' must already hold a six-value entry under this document's key, ordered like headerNames.
        Dim metadataRow = rows(0)
        Dim headerBase = preview.MaterialHeaders(DocumentKey(metadataRow))
        Dim headerNames = {"HeaderCurrencyGross", "HeaderBaseGross", "HeaderCurrencyDiscount",
                           "HeaderBaseDiscount", "HeaderCurrencyNet", "HeaderBaseNet"}
        Dim headerLabels = {"إجمالي المواد بعملة الفاتورة", "إجمالي المواد بالعملة الأساسية",
                            "خصم المواد بعملة الفاتورة", "خصم المواد بالعملة الأساسية",
                            "صافي المواد بعملة الفاتورة", "صافي المواد بالعملة الأساسية"}
        For i = 0 To headerNames.Length - 1
            RememberAllocationChange(preview, document.DocumentType, document.FatoraID, 0, 0, 0, 0,
                                     headerLabels(i), N(metadataRow, headerNames(i)), headerBase(i))
        Next
    End Sub

    ''' <summary>
    ''' Each journal plan yields three kinds of rows. Existing legs whose amounts moved become
    ''' modifications, and new expense rows and new cost legs become additions.
    ''' </summary>
    Private Shared Sub RememberJournalChanges(preview As VelratoInventoryValuationPreview)
        For Each plan In preview.Journals
            If plan.Legs Is Nothing OrElse plan.Legs.Rows.Count = 0 Then Continue For
            For Each leg As DataRow In plan.Legs.Rows
                Dim id = L(leg, "IDNumber")
                ' Legs without a planned amount are left out of the comparison entirely.
                If Not plan.Amounts.ContainsKey(id) Then Continue For
                Dim newAmount = plan.Amounts(id)
                Dim side = JournalAmountSide(plan, leg)
                Dim fatoraInvoiceRate = N(leg, "CurrSarf")
                ' This check runs before JournalCurrencyAmount, so that function's exception on a
                ' non-positive rate is never reached from here. The bad leg becomes a blocker
                ' instead.
                If fatoraInvoiceRate <= 0D Then
                    AddCalculationBlocker(preview, "صرف طرف تكلفة القيد غير صحيح: " &
                                          plan.Qaid.ToString() & "/" & id.ToString())
                    Continue For
                End If
                Dim newCurrency = JournalCurrencyAmount(plan, leg, side, newAmount)
                ' Each leg lands on exactly one side. The other side's new base and currency
                ' amounts are zero, so moving a leg's side shows up as a change on both columns.
                Dim newDebit = If(side = "ma", newAmount, 0D)
                Dim newCredit = If(side = "da", newAmount, 0D)
                Dim newCurrencyDebit = If(side = "ma", newCurrency, 0D)
                Dim newCurrencyCredit = If(side = "da", newCurrency, 0D)
                If newDebit <> N(leg, "ma") OrElse newCredit <> N(leg, "da") OrElse
                        newCurrencyDebit <> N(leg, "Currma") OrElse newCurrencyCredit <> N(leg, "Currda") Then
                    preview.JournalChanges.Rows.Add(plan.Qaid, plan.Sheet, plan.Invoice, id, L(leg, "TreeID"), L(leg, "TreeCostID"), L(leg, "CurrID"), fatoraInvoiceRate, "تعديل",
                                                    N(leg, "ma"), newDebit, N(leg, "da"), newCredit,
                                                    N(leg, "Currma"), newCurrencyDebit, N(leg, "Currda"), newCurrencyCredit)
                End If
            Next
            For Each expense In plan.NewExpenseRows
                If expense.ExchangeRate <= 0D Then
                    AddCalculationBlocker(preview, "صرف طرف مصروف التصنيع غير صحيح: " & plan.Qaid.ToString())
                    Continue For
                End If
                ' Expense amounts are in base currency, and the currency values come from dividing
                ' by the rate. An explicit CurrencyCredit takes the place of the computed credit.
                Dim newDebit = Money(expense.Debit / expense.ExchangeRate)
                Dim newCredit = If(expense.CurrencyCredit, Money(expense.Credit / expense.ExchangeRate))
                ' A row whose base and currency amounts are all zero is not listed.
                If expense.Debit <> 0D OrElse expense.Credit <> 0D OrElse newDebit <> 0D OrElse newCredit <> 0D Then
                    preview.JournalChanges.Rows.Add(plan.Qaid, plan.Sheet, plan.Invoice, 0L,
                                                    expense.TreeID, expense.CenterID, expense.CurrencyID,
                                                    expense.ExchangeRate, "إضافة",
                                                    0D, expense.Debit, 0D, expense.Credit, 0D, newDebit, 0D, newCredit)
                End If
            Next
            ' New cost legs are always listed, with currency values computed by division. Nothing
            ' here checks their ExchangeRate.
            For Each leg In plan.NewCostLegs
                preview.JournalChanges.Rows.Add(plan.Qaid, plan.Sheet, plan.Invoice, 0L,
                                                leg.TreeID, leg.CenterID, leg.CurrencyID,
                                                leg.ExchangeRate, "إضافة", 0D, leg.Debit, 0D, leg.Credit,
                                                0D, Money(leg.Debit / leg.ExchangeRate),
                                                0D, Money(leg.Credit / leg.ExchangeRate))
            Next
        Next
    End Sub

    Private Shared Function JournalAmountSide(plan As VelratoInventoryValuationJournalChange,
                                              leg As DataRow) As String
        Dim role = L(leg, "CostRole")
        ' FormType 14 uses roles 4 and 6 as debit and all other roles as credit. For other forms,
        ' role 2 is debit only on FormType 1. For example, FormType 1 with role 2 gives "ma",
        ' while FormType 5 with role 2 gives "da".
        If plan.FormType = 14 Then Return If(role = 4 OrElse role = 6, "ma", "da")
        Dim debitSide = If(plan.FormType = 1, "ma", "da")
        Dim creditSide = If(plan.FormType = 1, "da", "ma")
        Return If(role = 2, debitSide, creditSide)
    End Function

    'Exact journal currency must follow leg exchange rate unless it was separately calibrated.
    Private Shared Function JournalCurrencyAmount(plan As VelratoInventoryValuationJournalChange,
                                                  leg As DataRow, side As String, amount As Decimal) As Decimal
        ' When the base amount equals the stored value on the chosen side, the stored currency
        ' amount is kept unchanged. Otherwise it is recomputed from the rate; for example, 300 at
        ' rate 3.75 gives 80.
        Dim sourceRate = N(leg, "CurrSarf")
        If sourceRate <= 0D Then Throw New InvalidOperationException("صرف طرف تكلفة القيد غير صحيح.")
        If Not plan.CurrencyAmounts.ContainsKey(L(leg, "IDNumber")) Then
            Return If(amount = N(leg, side), N(leg, "Curr" & side), Money(amount / sourceRate))
        End If
        Return plan.CurrencyAmounts(L(leg, "IDNumber"))
    End Function

    Private Shared Sub ValidateConsumedSources(con As SqlConnection, tx As SqlTransaction, preview As VelratoInventoryValuationPreview)
        ' If the consumption table is absent, nothing is checked.
        If Exists(con, tx, "TblFatoraCostSource") Then
            For Each plan In preview.Journals
                If plan.Legs Is Nothing Then Continue For
                For Each source In plan.Amounts
                    ' Only legs with a nonzero stored debit are checked. Single throws if a
                    ' planned amount's ID has no leg in the plan.
                    If N(plan.Legs.Rows.Cast(Of DataRow)().Single(Function(row) L(row, "IDNumber") = source.Key), "ma") = 0D Then
                        Continue For
                    End If
                    ' Consumption is summed from undeleted, non-waiting documents, excluding
                    ' SourceKind 'L', for this leg and journal. If that total exceeds the new leg
                    ' amount, a blocker is added. For example, 120 already used against a new
                    ' amount of 100 blocks.
                    Dim used = N(Query(con, tx, "SELECT ISNULL(SUM(c.BaseAmount),0) AS Used FROM dbo.TblFatoraCostSource c JOIN dbo.TblFatora f ON f.FatoraID=c.FatoraID AND f.DocumentType=c.DocumentType WHERE c.Del=0 AND f.Del=0 AND f.DocumentWait=0 AND c.SourceKind<>'L' AND c.SourceLineID=@line AND c.SourceQaidID=@qaid", "@line", source.Key, "@qaid", plan.Qaid).Rows(0), "Used")
                    If used > source.Value Then AddCalculationBlocker(preview, "تكلفة طرف مستخدم كمصدر مصروف تصبح أقل من المبلغ المستهلك: قيد " & plan.Qaid.ToString() & "/" & source.Key.ToString())
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' The "sheet:fatora" format must match the keys used to fill MaterialHeaders.
    ''' </summary>
    Private Shared Function DocumentKey(row As DataRow) As String
        Return L(row, "SheetID").ToString(CultureInfo.InvariantCulture) & ":" & L(row, "FatoraID").ToString(CultureInfo.InvariantCulture)
    End Function

    Private Shared Sub RememberChange(
        result As VelratoInventoryValuationPreview,
        row As DataRow,
        cost As Decimal,
        total As Decimal,
        Optional gross As Decimal? = Nothing,
        Optional currencyTotal As Decimal? = Nothing)
        ' A change is recorded if cost or total differs. The currency total is compared only when
        ' it is supplied.
        If cost <> N(row, "ItemCost") OrElse total <> ExactCostTotal(row) OrElse
           (currencyTotal.HasValue AndAlso currencyTotal.Value <> N(row, "Sum")) Then
            Dim id = L(row, "IDNumber")
            Dim change As New VelratoInventoryValuationChange With {
                .Row = row, .Cost = cost, .Total = total,
                .OldCost = N(row, "ItemCost"), .OldTotal = ExactCostTotal(row),
                .GrossCost = gross, .CurrencyTotal = currencyTotal}
            ' Values keeps only the latest change per IDNumber, but Changes gains a row on every
            ' call that records, so repeated calls for one row add repeated entries.
            result.Values(id) = change
            result.Changes.Rows.Add(id, L(row, "SheetID"), L(row, "FatoraID"), L(row, "ItemID"),
                                    change.OldCost, cost, change.OldTotal, total)
            ' A supplied currency total is also listed in the allocation table, with the movement
            ' set to the row's IDNumber and no output or contribution.
            If currencyTotal.HasValue Then
                RememberAllocationChange(result, L(row, "SheetID"), L(row, "FatoraID"), id, 0, 0, L(row, "ItemID"),
                                         "قيمة الخام بعملة الفاتورة", N(row, "Sum"), currencyTotal.Value)
            End If
        End If
    End Sub

End Class
