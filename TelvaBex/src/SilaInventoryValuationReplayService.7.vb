' Checks saved inventory count lines against a valuation replay and plans correction movements for
' counts whose saved result was zero. AssertSavedCountCoverage loads count lines with their memo,
' invoice and sheet data and filters them to the affected items. It then calls
' PlanZeroMovementCounts and records issues for eligible lines it could neither plan nor show to
' be unaffected. Planning inserts rows into context.Rows, appends to the shared change list, and
' fills CountQuantities, CountAnchors and ZeroCounts under one key per line.
' AppendZeroCountChanges reads those entries later, once ReplayValues holds an amount for each
' key.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaInventoryValuationReplayService

    ''' <summary>
    ''' Adds an issue and a review issue for each eligible count line that may be moved by the
    ''' replayed changes but has no replayed movement or planned correction. Lines that
    ''' PlanZeroMovementCounts has already planned are exempt.
    ''' </summary>
    Private Shared Sub AssertSavedCountCoverage(con As SqlConnection, tx As SqlTransaction,
                                                context As EffectiveReplayContext,
                                                changes As List(Of EffectiveQuantityChange),
                                                affected As HashSet(Of Long))
        ' Without both memo tables there are no saved counts to check.
        If Not Exists(con, tx, "TblItemJardMemo") OrElse Not Exists(con, tx, "TblItemJardMemoLine") Then Return
        ' The approval column is selected only when it exists, so PlanZeroMovementCounts checks
        ' for the __CountApproval column before reading it.
        Dim approvalColumn = If(Convert.ToInt32(Query(con, tx, "SELECT COUNT(*) FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItemJardMemo') AND name=N'ApprovalDate'").Rows(0)(0), CultureInfo.InvariantCulture) = 1, "m.ApprovalDate AS __CountApproval,", "")
        ' HOLDLOCK keeps the read ranges locked until the transaction ends. The invoice join is
        ' LEFT, so memos without an invoice stay; their f columns are null, and N reads null as 0.
        Dim savedDt = Query(con, tx, "SELECT j.*,m.FatoraID AS __CountInvoice," & approvalColumn & "m.SheetID AS __CountSheet,m.SessionStatus AS __CountStatus,m.Del AS __CountDeleted,f.DocumentDate AS __CountDocumentDate,f.DocumentWait AS __CountWait,f.Del AS __CountDocumentDeleted,s.DocumentType AS __CountFormType FROM dbo.TblItemJardMemoLine j WITH(HOLDLOCK) JOIN dbo.TblItemJardMemo m WITH(HOLDLOCK) ON m.JardSessionID=j.SessionID LEFT JOIN dbo.TblFatora f WITH(HOLDLOCK) ON f.FatoraID=m.FatoraID AND f.DocumentType=m.SheetID JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=m.SheetID")
        If savedDt.Rows.Count = 0 Then Return
        ' Checks that the columns the eligibility test needs are present. Because L returns 0 for
        ' a missing column, tests such as Del = 0 would otherwise pass silently.
        RequireCountBindingColumns(savedDt, "ItemID", "Del", "JardDone")
        ' A line is eligible when its item is affected and the memo and document are not deleted.
        ' The form type must be 2 and the sheet must equal it, the session status must be 0,
        ' JardDone must be set and the line itself must not be deleted.
        Dim eligible As Func(Of DataRow, Boolean) =
            Function(row) affected.Contains(L(row, "ItemID")) AndAlso L(row, "__CountDeleted") = 0 AndAlso
                L(row, "__CountDocumentDeleted") = 0 AndAlso L(row, "__CountFormType") = 2 AndAlso
                L(row, "__CountSheet") = L(row, "__CountFormType") AndAlso L(row, "__CountStatus") = 0 AndAlso
                L(row, "JardDone") <> 0 AndAlso L(row, "Del") = 0
        ' Returns before the stricter column checks when nothing is eligible.
        If Not savedDt.Rows.Cast(Of DataRow)().Any(eligible) Then Return
        RequireCountBindingColumns(savedDt, "JardSessionLineID", "StoreID", "SlahiaDate")
        ' Collects the count lines that already have an accepted EventKind 2 row with no source
        ' movement, meaning they were replayed as zero-movement counts.
        Dim replayedZeroLines = New HashSet(Of Long)(
            context.AcceptedRows.Rows.Cast(Of DataRow)() _
                .Where(Function(link) L(link, "EventKind") = 2 AndAlso L(link, "SourceMovementID") = 0D AndAlso L(link, "SourceJardSessionLineID") > 0) _
                .Select(Function(link) L(link, "SourceJardSessionLineID")))
        ' Must run before the loop, so that lines it plans are skipped there and not reported.
        Dim zeroRowsPlanned = PlanZeroMovementCounts(con, tx, context, changes, savedDt, eligible, replayedZeroLines)
        For Each row As DataRow In savedDt.Rows
            If Not eligible(row) OrElse zeroRowsPlanned.Contains(L(row, "JardSessionLineID")) Then Continue For
            ' Only lines with a missing or non-positive store, a prior zero replay, or a change in
            ' the same stock scope are examined. All other lines are left alone.
            If Not (row.IsNull("StoreID") OrElse L(row, "StoreID") <= 0 OrElse
                    replayedZeroLines.Contains(L(row, "JardSessionLineID")) OrElse
                    changes.Any(Function(change) SameReplayStockScope(row, change.Row))) Then Continue For
            Dim lineID = L(row, "JardSessionLineID")
            ' Skips the line when an accepted EventKind 1 link from it points at a NewLinkID that
            ' has no matching IDNumber among the original rows.
            If context.AcceptedRows.Rows.Cast(Of DataRow)().Any(Function(link) L(link, "EventKind") = 1 AndAlso L(link, "SourceJardSessionLineID") = lineID AndAlso
                                                                Not context.OriginalRows.Rows.Cast(Of DataRow)().Any(Function(old) L(old, "IDNumber") = L(link, "NewLinkID"))) Then Continue For
            RequireCountBindingColumns(savedDt, "CalcVersion", "CountDate", "CountTime",
                                       "CountMovementID", "CountRevision", "PhysicalKmia", "BookKmia", "UnitKmia")
            Dim reason As String = Nothing
            ' An incomplete saved witness is reported without being evaluated any further.
            If lineID <= 0 OrElse row.IsNull("StoreID") OrElse L(row, "StoreID") <= 0 OrElse
               L(row, "CalcVersion") <> 3 OrElse L(row, "CountRevision") <= 0 OrElse
               New String() {"CountDate", "CountTime", "CountMovementID", "PhysicalKmia",
                             "BookKmia", "UnitKmia"}.Any(Function(name) row.IsNull(name)) Then
                reason = "هوية أو شاهد العد المحفوظ غير مكتمل."
            Else
                Dim countDate = CDate(row("CountDate")).Date, movementID = L(row, "CountMovementID")
                Dim countTime = CType(row("CountTime"), TimeSpan)
                ' The count time must fall within one day. When the count is tied to an invoice,
                ' the document date must exist and must not be earlier than the count date. The
                ' movement ID must not be negative and the unit must be positive.
                If countTime < TimeSpan.Zero OrElse countTime >= TimeSpan.FromDays(1) OrElse
                   (L(row, "__CountInvoice") <> 0 AndAlso (row.IsNull("__CountDocumentDate") OrElse countDate > CDate(row("__CountDocumentDate")).Date)) OrElse
                   movementID < 0 OrElse N(row, "UnitKmia") <= 0 Then
                    reason = "ترتيب أو وحدة العد المحفوظ غير صالح."
                ElseIf changes.Where(Function(change) SameReplayStockScope(row, change.Row) AndAlso change.IsEffectiveOn(countDate, movementID)).Sum(Function(change) change.Difference) = 0D AndAlso
                       Not replayedZeroLines.Contains(lineID) Then
                    Continue For
                Else
                    reason = "العد المحفوظ المتأثر بلا حركة أصلية تثبت حسابات تصحيحه؛ يلزم إثبات تاريخي للمراجعة."
                End If
            End If
            ' Each problem line produces both a text issue and a structured review issue, tied to
            ' no movement (MovementID 0).
            context.Issues.Add("جلسة جرد/سطر " & lineID.ToString(CultureInfo.InvariantCulture) & ": " & reason)
            context.ReviewIssues.Add(New SilaManufacturingReviewIssue() With {
                .Reason = SilaManufacturingReviewReason.MissingHistoricalCountBinding,
                .MovementID = 0, .ItemID = L(row, "ItemID"), .JardSessionLineID = lineID})
        Next
    End Sub

    ''' <summary>
    ''' Builds correction rows for eligible, invoice-free counts whose saved calculation gave a zero
    ''' base difference, and returns the set of line IDs it planned.
    ''' </summary>
    Private Shared Function PlanZeroMovementCounts(con As SqlConnection, tx As SqlTransaction,
                                                   context As EffectiveReplayContext,
                                                   changes As List(Of EffectiveQuantityChange),
                                                   saved As DataTable,
                                                   eligible As Func(Of DataRow, Boolean),
                                                   acceptedZeroLines As HashSet(Of Long)) As HashSet(Of Long)
        Dim planned = New HashSet(Of Long)
        ' With auto-correct off and no prior zero replays, nothing is planned.
        If Not context.AutoCorrect AndAlso acceptedZeroLines.Count = 0 Then Return planned
        Dim rows = New List(Of DataRow)
        For Each row As DataRow In saved.Rows
            If eligible(row) Then
                ' Only counts with a non-null invoice of 0, meaning counts not bound to any
                ' invoice, can be planned.
                If Not row.IsNull("__CountInvoice") AndAlso L(row, "__CountInvoice") = 0 Then
                    If Not row.IsNull("CountDate") AndAlso Not row.IsNull("CountMovementID") Then rows.Add(row)
                End If
            End If
        Next
        ' Counts are processed in date, movement and line order. Each planned correction is
        ' appended to changes, so later counts in the same scope include the earlier corrections
        ' in their dayDifference.
        Dim orderedRows = rows.OrderBy(Function(anchor) CDate(anchor("CountDate")).Date) _
            .ThenBy(Function(anchor) L(anchor, "CountMovementID")) _
            .ThenBy(Function(anchor) L(anchor, "JardSessionLineID")).ToList
        For Each row In orderedRows
            Dim lineID = L(row, "JardSessionLineID")
            ' Lines that are malformed are skipped and fall back to the coverage checks in
            ' AssertSavedCountCoverage. So are lines that neither have a prior zero replay nor
            ' have some change effective at their position.
            If lineID <= 0 OrElse row.IsNull("StoreID") OrElse L(row, "StoreID") <= 0 OrElse
               L(row, "CalcVersion") <> 3 OrElse L(row, "CountRevision") <= 0 OrElse
               row.IsNull("CountTime") OrElse row.IsNull("PhysicalKmia") OrElse
               row.IsNull("BookKmia") OrElse row.IsNull("UnitKmia") OrElse N(row, "UnitKmia") <= 0 OrElse
               Not (acceptedZeroLines.Contains(lineID) OrElse changes.Any(Function(change) change.IsEffectiveOn(CDate(row("CountDate")).Date, L(row, "CountMovementID")))) Then
                Continue For
            End If
            Dim countDate = CDate(row("CountDate")).Date,
                countTime = CType(row("CountTime"), TimeSpan),
                countMovementID = L(row, "CountMovementID")
            If countTime < TimeSpan.Zero OrElse countTime >= TimeSpan.FromDays(1) OrElse countMovementID < 0 Then Continue For
            ' Net quantity change in this stock scope effective up to the count's date and
            ' movement.
            Dim dayDifference = changes.Where(Function(change) SameReplayStockScope(row, change.Row) AndAlso change.IsEffectiveOn(countDate, countMovementID)).Sum(Function(change) change.Difference)
            If dayDifference = 0D AndAlso Not acceptedZeroLines.Contains(lineID) Then Continue For
            Dim binding As DataTable
            Try
                ' A binding read that fails with this exception leaves the line unplanned, so the
                ' caller may then report it.
                binding = ReadZeroCountBindingWithin(con, tx, lineID)
            Catch ex As VelratoCountJournalBindingException
                Continue For
            End Try
            Dim bookKmia = N(row, "BookKmia"), physicalKmia = N(row, "PhysicalKmia")
            Dim unitKmia = N(row, "UnitKmia"), itemCost = N(row, "ItemCost")
            ' Only counts whose saved result was a zero difference are replayed here.
            If VelratoInventoryCountCalculator.Calculate(bookKmia, physicalKmia, unitKmia, itemCost).DifferenceBaseQuantity <> 0D Then Continue For
            ' Recomputes the count with the book quantity shifted by dayDifference and records the
            ' negated difference as the correction.
            Dim replayDifference = -VelratoInventoryCountCalculator.Calculate(bookKmia + dayDifference, physicalKmia, unitKmia, itemCost).DifferenceBaseQuantity
            Dim key = -lineID, correction = context.Rows.NewRow()
            ' Append the historical count correction in its saved stock scope.
            SetIfPresent(correction, "IDNumber", key)
            SetIfPresent(correction, "FatoraID", 0L)
            SetIfPresent(correction, "HeaderInvoice", 0L)
            SetIfPresent(correction, "HeaderDocumentWait", 0L)
            SetIfPresent(correction, "DocumentType", L(row, "__CountSheet"))
            SetIfPresent(correction, "SheetID", L(row, "__CountSheet"))
            SetIfPresent(correction, "FormType", 24L)
            SetIfPresent(correction, "ItemID", L(row, "ItemID")) : SetIfPresent(correction, "StoreID", L(row, "StoreID"))
            SetIfPresent(correction, "SlahiaDate", row("SlahiaDate"))
            SetIfPresent(correction, "DocumentDate", countDate)
            ' The signed correction is split by direction. For example, -4 gives KmiaShra 0,
            ' KmiaPay 4 and Kmia 4, and +5 gives KmiaShra 5 and KmiaPay 0.
            SetIfPresent(correction, "KmiaShra", If(replayDifference > 0D, replayDifference, 0D))
            SetIfPresent(correction, "KmiaPay", If(replayDifference < 0D, -replayDifference, 0D))
            SetIfPresent(correction, "Kmia", Math.Abs(replayDifference))
            SetIfPresent(correction, "ItemCost", 0D)
            SetIfPresent(correction, "InventoryCostTotal", 0D)
            SetIfPresent(correction, "CurrSarf", 1D) : SetIfPresent(correction, "IsEntajRow", 0L)
            SetIfPresent(correction, "HideRow", 0L) : SetIfPresent(correction, "QaidDon", 0L) : SetIfPresent(correction, "ItemType", 0L)
            SetIfPresent(correction, "JardCalcVersion", 3L) : SetIfPresent(correction, "JardSourceLineID", lineID)
            SetIfPresent(correction, "__SilaEffective", False) : SetIfPresent(correction, "__SilaSourceOrderMovementID", countMovementID)
            ' Defaults to the front of the table when no earlier row for the item exists.
            Dim insertAt = 0
            ' Keep each item's running balance in movement-time order.
            For idx = 0 To context.Rows.Rows.Count - 1
                Dim current = context.Rows.Rows(idx)
                If L(current, "ItemID") <> L(row, "ItemID") Then Continue For
                Dim currentDate = CDate(current("DocumentDate")).Date
                ' insertAt ends one past the last row of the same item that is dated earlier, or
                ' dated the same day with a source order at or before the count movement. Rows of
                ' other items are ignored.
                If currentDate < countDate OrElse (currentDate = countDate AndAlso SourceEventOrder(current) <= countMovementID) Then insertAt = idx + 1
            Next
            context.Rows.Rows.InsertAt(correction, insertAt) : context.CountQuantities(key) = replayDifference
            context.CountAnchors(key) = "memo:" & lineID.ToString(CultureInfo.InvariantCulture) & ":" & L(row, "CountRevision").ToString(CultureInfo.InvariantCulture) & ":" & countDate.ToString("yyyyMMdd", CultureInfo.InvariantCulture) & ":" & countTime.Ticks.ToString(CultureInfo.InvariantCulture) & ":" & countMovementID.ToString(CultureInfo.InvariantCulture)
            changes.Add(New EffectiveQuantityChange With {.Row = correction, .Difference = replayDifference})
            context.ZeroCounts.Add(New ZeroCountPlan With {.Key = key, .LineID = lineID, .Sheet = L(row, "__CountSheet"), .ItemID = L(row, "ItemID"), .StoreID = L(row, "StoreID"), .SlahiaDate = row("SlahiaDate"), .CountDate = countDate, .Binding = binding})
            ' Falls back to the count date when the approval column is absent or null. The shared
            ' effective date only ever moves later.
            Dim approvalDate = If(row.Table.Columns.Contains("__CountApproval") AndAlso Not row.IsNull("__CountApproval"), CDate(row("__CountApproval")).Date, countDate)
            If approvalDate > context.EffectiveDate Then context.EffectiveDate = approvalDate
            planned.Add(lineID)
        Next
        Return planned
    End Function

    Private Shared Sub SetIfPresent(row As DataRow, name As String, value As Object)
        If row.Table.Columns.Contains(name) Then row(name) = value
    End Sub

    ''' <summary>
    ''' Writes one effective-change row per planned zero count. Replay amounts are signed by the
    ''' direction of the planned quantity and compared with any accepted replay of the same line.
    ''' </summary>
    Private Shared Sub AppendZeroCountChanges(con As SqlConnection,
                                              tx As SqlTransaction,
                                              invoice As Long,
                                              sheet As Long,
                                              context As EffectiveReplayContext,
                                              result As VelratoInventoryValuationPreview)
        If context.ZeroCounts.Count = 0 Then Return
        ' The currency of the target document header. It reads as 0 unless exactly one header row
        ' matches.
        Dim currencyBinding = Query(con, tx, "SELECT CurrID FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet",
                                    "@invoice", invoice, "@sheet", sheet)
        Dim expectedCurrency = If(currencyBinding.Rows.Count = 1, L(currencyBinding.Rows(0), "CurrID"), 0L)
        For Each plan In context.ZeroCounts
            Dim replayAmount As Decimal
            ' Every planned key must have a replay value by this point; a missing one aborts with
            ' an exception.
            If Not context.ReplayValues.TryGetValue(plan.Key, replayAmount) Then Throw New InvalidOperationException("لم تكتمل قيمة إحدى حركات خطة التصحيح؛ بقيت المسودة محفوظة.")
            Dim abstractDifference = context.CountQuantities(plan.Key)
            ' The replay amount takes the sign of the planned quantity. For example, a quantity of
            ' -4 with an amount of 12 gives -12.
            Dim replayDifference = If(abstractDifference > 0D, replayAmount,
                                      If(abstractDifference < 0D, -replayAmount, 0D))

            Dim acceptedKmia As Decimal = 0D, acceptedValue As Decimal = 0D
            ' Sums the earlier accepted zero-count replay of this line as a net quantity (KmiaShra
            ' minus KmiaPay) and a signed value.
            For Each originalRow As DataRow In context.AcceptedRows.Rows
                If L(originalRow, "EventKind") = 2 AndAlso L(originalRow, "SourceMovementID") = 0 AndAlso
                   L(originalRow, "SourceJardSessionLineID") = plan.LineID Then
                    acceptedKmia += N(originalRow, "KmiaShra") - N(originalRow, "KmiaPay")
                    acceptedValue += N(originalRow, "SignedValue")
                End If
            Next
            ' Worked example: planned 5 minus accepted 3 gives a generated difference of 2. A
            ' value difference is derived the same way.
            Dim generatedDifference = abstractDifference - acceptedKmia
            Dim valueDifference = replayDifference - acceptedValue
            ' Values are positional and must follow the column order of EffectiveChanges; 2 is the
            ' event kind.
            result.EffectiveChanges.Rows.Add(plan.Key, 0L, plan.Sheet, plan.ItemID,
                                             plan.StoreID, plan.SlahiaDate, 2,
                                             abstractDifference, replayDifference,
                                             acceptedKmia, acceptedValue,
                                             generatedDifference, valueDifference,
                                             plan.CountDate, context.EffectiveDate,
                                             context.CountAnchors(plan.Key))
            ' A journal binding is only needed when the value actually changes.
            If valueDifference <> 0D Then
                ' Compares the header currency with the currency in the first row of the binding
                ' read during planning. A missing header currency or a mismatch blocks the change
                ' instead of merging it.
                If expectedCurrency <= 0 OrElse L(plan.Binding.Rows(0), "CurrID") <> expectedCurrency Then
                    result.ReviewIssues.Add(New SilaManufacturingReviewIssue() With {
                        .Reason = SilaManufacturingReviewReason.MissingHistoricalCountBinding,
                        .MovementID = 0, .ItemID = plan.ItemID, .JardSessionLineID = plan.LineID})
                    result.Blockers.Add("عملة العد المحفوظ تخالف عملة مذكرة التصنيع؛ يلزم إثبات تاريخي للمراجعة.")
                Else
                    result.EffectiveJournalBindings.Merge(plan.Binding, False, MissingSchemaAction.Add)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Two rows share a stock scope when item, store and SlahiaDate all match. Two null dates
    ''' match, while a null date never matches a set one.
    ''' </summary>
    Private Shared Function SameReplayStockScope(left As DataRow, right As DataRow) As Boolean
        If L(left, "ItemID") <> L(right, "ItemID") OrElse L(left, "StoreID") <> L(right, "StoreID") Then Return False
        ' A missing SlahiaDate column throws instead of being treated as a match.
        If Not left.Table.Columns.Contains("SlahiaDate") OrElse Not right.Table.Columns.Contains("SlahiaDate") Then
            Throw New InvalidOperationException("نطاق صلاحية الصنف غير محفوظ.")
        End If
        If left.IsNull("SlahiaDate") OrElse right.IsNull("SlahiaDate") Then Return left.IsNull("SlahiaDate") AndAlso right.IsNull("SlahiaDate")
        Return CDate(left("SlahiaDate")) = CDate(right("SlahiaDate"))
    End Function

    ''' <summary>
    ''' Gives the amount the sign of the row's direction: incoming (KmiaShra) is positive and
    ''' outgoing (KmiaPay) is negative. A row with neither gives 0.
    ''' </summary>
    Private Shared Function SignedReplayValue(row As DataRow, amount As Decimal) As Decimal
        If N(row, "KmiaShra") > 0D Then Return amount
        If N(row, "KmiaPay") > 0D Then Return -amount
        Return 0D
    End Function

    ''' <summary>
    ''' Prefers the stored total. Otherwise it rounds cost times quantity, so 1.2345 × 3 = 3.7035
    ''' becomes 3.704.
    ''' </summary>
    Private Shared Function ExactCostTotal(row As DataRow) As Decimal
        If row.Table.Columns.Contains("InventoryCostTotal") AndAlso Not row.IsNull("InventoryCostTotal") Then
            Return N(row, "InventoryCostTotal")
        End If
        Return Money(N(row, "ItemCost") * N(row, "Kmia"))
    End Function

    ''' <summary>
    ''' Validates a saved cost before returning it. A stored total must be a non-negative Decimal.
    ''' Without one, ItemCost must be a non-negative Decimal and Kmia a positive Decimal.
    ''' </summary>
    Friend Shared Function ReadSavedMovementCostForReport(row As DataRow) As Decimal
        If row Is Nothing Then Throw New ArgumentNullException(NameOf(row))
        If row.Table.Columns.Contains("InventoryCostTotal") AndAlso
           Not row.IsNull("InventoryCostTotal") Then
            If row.Table.Columns("InventoryCostTotal").DataType IsNot GetType(Decimal) OrElse
               CType(row("InventoryCostTotal"), Decimal) < 0D Then
                Throw New InvalidOperationException("تكلفة الحركة المحفوظة غير صالحة.")
            End If
        Else
            For Each columnName In {"ItemCost", "Kmia"}
                If Not row.Table.Columns.Contains(columnName) OrElse
                   row.IsNull(columnName) OrElse
                   row.Table.Columns(columnName).DataType IsNot GetType(Decimal) Then
                    Throw New InvalidOperationException("تكلفة الحركة المحفوظة غير مكتملة.")
                End If
            Next
            If CType(row("ItemCost"), Decimal) < 0D OrElse
               CType(row("Kmia"), Decimal) <= 0D Then
                Throw New InvalidOperationException("تكلفة أو كمية الحركة المحفوظة غير صالحة.")
            End If
        End If
        Return ExactCostTotal(row)
    End Function

    ''' <summary>
    ''' Reads the item card cost. A missing item or null cost gives 0, and a negative cost is raised
    ''' to 0.
    ''' </summary>
    Private Shared Function CardCost(con As SqlConnection, tx As SqlTransaction, item As Long) As Decimal
        Dim dt = Query(con, tx, "SELECT CONVERT(decimal(28,6),ISNULL(ItemCost,0)) AS C FROM dbo.TblItem WHERE ItemID=@item", "@item", item)
        If dt.Rows.Count = 0 Then
            Return 0D
        End If

        Return Math.Max(0D, N(dt.Rows(0), "C"))
    End Function

    ''' <summary>
    ''' A missing column and a null value both read as 0, so callers cannot tell them apart from a
    ''' stored zero.
    ''' </summary>
    Private Shared Function N(row As DataRow, name As String) As Decimal
        If row.Table.Columns.Contains(name) AndAlso Not row.IsNull(name) Then
            Return Convert.ToDecimal(row(name), CultureInfo.InvariantCulture)
        End If

        Return 0D
    End Function

    ''' <summary>
    ''' Convert.ToInt64 rounds a Decimal to the nearest integer with ties to even, so 2.5 gives 2
    ''' and 3.5 gives 4. Values outside the Int64 range throw OverflowException.
    ''' </summary>
    Private Shared Function L(row As DataRow, name As String) As Long
        Return Convert.ToInt64(N(row, name))
    End Function

    ''' <summary>
    ''' Money amounts use three decimals with halves rounded away from zero, so 2.0005 becomes
    ''' 2.001.
    ''' </summary>
    Private Shared Function Money(value As Decimal) As Decimal
        Return Math.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Unit costs keep six decimals with the same rounding rule.
    ''' </summary>
    Private Shared Function UnitCost(value As Decimal) As Decimal
        Return Math.Round(value, 6, MidpointRounding.AwayFromZero)
    End Function

    Private Shared Function Exists(con As SqlConnection, tx As SqlTransaction, table As String) As Boolean
        ' OBJECT_ID with type N'U' matches only user tables in the dbo schema.
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(@name,N'U') IS NULL THEN 0 ELSE 1 END", con, tx)

            cmd.Parameters.AddWithValue("@name", "dbo." & table)
            Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
        End Using

    End Function

End Class
