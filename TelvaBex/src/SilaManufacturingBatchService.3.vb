' Works out the material and expense cost of each product in a manufacturing batch. PreviewCosts
' copies the products, checks the raw-material rows and the contributions that split each raw line
' across products, and divides each raw line's cost among its contributions with Allocate. A
' dictionary keyed by output ID adds each share to that product's direct material cost. It then
' turns the products into an expense table, lets VelratoInvoiceExpenseService.PreviewAllocation
' spread the expenses, and derives inventory total, unit cost and overhead percent. CalculateCosts
' builds a raw-line table from a cost dictionary and feeds it to PreviewCosts, unless a product
' uses relative-value allocation, in which case both methods take the joint-cost path.
Partial Public NotInheritable Class SilaManufacturingBatchService

    Public Shared Function PreviewCosts(outputs As IEnumerable(Of SilaManufacturingBatchOutput),
                                        rawLines As DataTable,
                                        contributions As IEnumerable(Of VelratoManufacturingBatchContribution),
                                        totalExpenses As Decimal,
                                        mode As SilaInvoiceExpenseAllocationMode,
                                        requireComplete As Boolean) As VelratoManufacturingBatchCostResult
        If outputs Is Nothing OrElse rawLines Is Nothing OrElse contributions Is Nothing Then
            Throw New ArgumentNullException("بيانات التصنيع")
        End If
        ' Zero expenses are allowed. The enum check is needed because an integer cast to the enum
        ' type is not rejected by the compiler.
        If totalExpenses < 0D Then Throw New ArgumentOutOfRangeException(NameOf(totalExpenses))
        If Not [Enum].IsDefined(GetType(SilaInvoiceExpenseAllocationMode), mode) Then Throw New ArgumentOutOfRangeException(NameOf(mode))
        Dim outputList = outputs.ToList()
        If outputList.Any(Function(output) output IsNot Nothing AndAlso output.UseRelativeValueAllocation) Then
            ' Without requireComplete and with incomplete joint prices, a draft is returned
            ' instead of failing in the joint calculation.
            If Not requireComplete AndAlso Not JointPricesComplete(outputList) Then
                Return IncompleteJointDraft(outputList, contributions, totalExpenses)
            End If
            Return PreviewJointRawCosts(outputList, rawLines, contributions, totalExpenses)
        End If
        Dim result As New VelratoManufacturingBatchCostResult With {
            .Outputs = outputList.Select(Function(output) output.Copy()).ToList(),
            .ExpenseTotal = Money(totalExpenses)
        }
        If result.Outputs.Count = 0 Then
            Throw New InvalidOperationException("أضف منتجاً واحداً على الأقل للمذكرة.")
        End If
        ' IDs must be positive and unique because outputMap below is keyed by them and every later
        ' lookup goes through that map.
        If result.Outputs.Any(Function(output) output.OutputLineID <= 0) OrElse
                result.Outputs.Select(Function(output) output.OutputLineID).Distinct().Count() <> result.Outputs.Count Then
            Throw New InvalidOperationException("هوية أحد منتجات التصنيع غير صالحة أو مكررة.")
        End If
        Dim outputMap = result.Outputs.ToDictionary(Function(output) output.OutputLineID)
        ' Costs are zeroed because material shares are added with += further down. Any value
        ' carried on the copied product would otherwise be counted twice.
        For Each output In result.Outputs
            ValidateOutputNumbers(output)
            output.DirectMaterialCost = 0D
            output.SharedMaterialCost = 0D
            output.ExpenseAllocated = 0D
        Next
        result.Contributions = contributions.Select(Function(source) CloneContribution(source)).ToList()
        If result.Contributions.Any(Function(part) Not outputMap.ContainsKey(part.OutputLineID)) Then
            Throw New InvalidOperationException("تخصيص خامة يشير إلى منتج غير موجود في المذكرة.")
        End If
        ' A ContributionID of zero is accepted and may repeat. Only positive IDs must be unique,
        ' which the next check enforces.
        If result.Contributions.Any(Function(part) part.ContributionID < 0 OrElse part.RawLineID <= 0 OrElse part.ActualBaseQuantity < 0D OrElse
                                        part.ActualBaseQuantity <> Money(part.ActualBaseQuantity) OrElse part.PlannedBaseQuantity < 0D) Then
            Throw New InvalidOperationException("هوية أو كمية تخصيص الخام غير صالحة.")
        End If
        If result.Contributions.Where(Function(part) part.ContributionID > 0).Select(Function(part) part.ContributionID).Distinct().Count() <>
                result.Contributions.Where(Function(part) part.ContributionID > 0).Count() Then
            Throw New InvalidOperationException("هوية تخصيص الخام مكررة.")
        End If
        ' Collects each raw line ID once. A repeated ID fails Add and is rejected, and the set is
        ' reused after the loop to find contributions whose raw line is absent.
        Dim usedRows As New HashSet(Of Long)()
        For Each rawRow As DataRow In rawLines.Rows
            ' Deleted rows are skipped because reading their current field values throws.
            If rawRow.RowState = DataRowState.Deleted Then Continue For
            Dim rawLineID = Convert.ToInt64(N(rawRow, "IDNumber", 0D))
            Dim baseQuantity = N(rawRow, "Kmia", 0D)
            Dim rawTotal = N(rawRow, "InventoryCostTotal", N(rawRow, "ItemCost", 0D) * baseQuantity)
            Dim roundedRawTotal = Money(rawTotal)
            If rawLineID <= 0 OrElse Not usedRows.Add(rawLineID) OrElse
                    baseQuantity < 0D OrElse baseQuantity <> Money(baseQuantity) OrElse rawTotal < 0D Then
                Throw New InvalidOperationException("هوية أو كمية أو تكلفة حركة الخام غير صالحة.")
            End If
            ' Ordering by ContributionID and then OutputLineID keeps the share order fixed from
            ' call to call. Contribution quantities must add up exactly to the row quantity: for
            ' Kmia 10, parts 4 and 6 pass, while 4 and 5 are rejected.
            Dim rows = result.Contributions.Where(Function(part) part.RawLineID = rawLineID).OrderBy(Function(part) part.ContributionID).ThenBy(Function(part) part.OutputLineID).ToList()
            If rows.Count = 0 OrElse rows.Any(Function(part) part.ActualBaseQuantity < 0D) OrElse rows.Sum(Function(part) part.ActualBaseQuantity) <> baseQuantity Then
                Throw New InvalidOperationException("يجب تخصيص كمية كل خامة بالكامل للمنتجات قبل احتساب تكلفة التصنيع.")
            End If
            ' A row with zero quantity may only carry zero cost. It then passes with all of its
            ' contributions at zero.
            If baseQuantity = 0D AndAlso roundedRawTotal <> 0D Then
                Throw New InvalidOperationException("حركة خامة بلا كمية لا يمكن أن تحمل تكلفة.")
            End If
            ' Each share's key is the ContributionID when positive, otherwise the OutputLineID.
            ' The shares are applied by index, so they line up with rows in the same order.
            Dim shares = Allocate(rows.Select(Function(part) part.ActualBaseQuantity).ToList(),
                                  roundedRawTotal,
                                  rows.Select(Function(part) If(part.ContributionID > 0, part.ContributionID, part.OutputLineID)).ToList())
            For i = 0 To rows.Count - 1
                rows(i).ActualCost = shares(i)
                With outputMap(rows(i).OutputLineID)
                    .DirectMaterialCost += shares(i)
                End With
            Next
            ' MaterialTotal adds the same Money value that was handed to Allocate, not the
            ' unrounded row total.
            result.MaterialTotal += roundedRawTotal
        Next
        ' Any saved contribution (positive ID) whose raw line was not among the live rows points
        ' at a deleted or missing movement.
        If result.Contributions.Any(Function(part) part.ContributionID > 0 AndAlso Not usedRows.Contains(part.RawLineID)) Then
            Throw New InvalidOperationException("تخصيص خامة يشير إلى حركة محذوفة؛ أعد مطابقة الخامات.")
        End If
        ' Each product becomes one expense row with unit factors of 1 and its direct material cost
        ' as both base total and weight. Value-based modes therefore weigh products by material
        ' cost, while percent and manual amounts pass through unchanged.
        Dim expenseView = CreateAllocationTable()
        For Each output In result.Outputs
            Dim expenseRow = expenseView.NewRow()
            expenseRow("IDNumber") = output.OutputLineID
            expenseRow("Kmia") = output.BaseQuantity
            expenseRow("UnitKmia") = 1D
            expenseRow("CurrSarf") = 1D
            expenseRow("ItemType") = 0
            expenseRow("AllocationBaseCost") = 0D
            expenseRow("AllocationBaseTotal") = output.DirectMaterialCost
            expenseRow("AllocationWeight") = output.DirectMaterialCost
            expenseRow("CostAllocationPercent") = output.OverheadPercent
            ' A missing manual amount is stored as DBNull so the expense service sees an empty
            ' cell rather than zero.
            expenseRow("ManualExpenseAllocation") = If(output.ManualOverheadAmount.HasValue, CType(output.ManualOverheadAmount.Value, Object), DBNull.Value)
            expenseView.Rows.Add(expenseRow)
        Next
        Dim expensePreview = VelratoInvoiceExpenseService.PreviewAllocation(expenseView, result.ExpenseTotal, mode, requireComplete)
        For Each row As DataRow In expensePreview.Rows
            Dim output = outputMap(Convert.ToInt64(N(row, "IDNumber", 0D)))
            output.ExpenseAllocated = N(row, "ExpenseAllocated", 0D)
            ' Example: direct material 80 plus expense 20 gives an inventory total of 100. Over a
            ' base quantity of 4, that total is passed to UnitCost as 25.
            output.InventoryCostTotal = output.DirectMaterialCost + output.ExpenseAllocated
            output.UnitCost = UnitCost(output.InventoryCostTotal / output.BaseQuantity)
            ' In percentage mode the service's percent is kept. Otherwise the percent is
            ' recomputed from the share, so expense 20 of a total of 50 gives 40, and zero total
            ' expense gives 0.
            If mode = SilaInvoiceExpenseAllocationMode.ByPercentage Then
                output.OverheadPercent = N(row, "CostAllocationPercent", 0D)
            Else
                output.OverheadPercent = If(result.ExpenseTotal > 0D, UnitCost(output.ExpenseAllocated / result.ExpenseTotal * 100D), 0D)
            End If
        Next
        ' With requireComplete, any expense left undistributed, or product totals that differ from
        ' result.Total, stops the result from being returned.
        result.UndistributedExpenses = result.ExpenseTotal - result.Outputs.Sum(Function(output) output.ExpenseAllocated)
        If requireComplete AndAlso (result.UndistributedExpenses <> 0D OrElse result.Outputs.Sum(Function(output) output.InventoryCostTotal) <> result.Total) Then
            Throw New InvalidOperationException("تكلفة المنتجات لا تطابق الخامات ومصاريف المذكرة.")
        End If
        Return result
    End Function
    ''' <summary>
    ''' Takes raw costs as a dictionary of raw line ID to cost, with no quantities. Those are
    ''' rebuilt from the contributions before handing over to PreviewCosts.
    ''' </summary>
    Public Shared Function CalculateCosts(outputs As IEnumerable(Of SilaManufacturingBatchOutput),
                                          contributions As IEnumerable(Of VelratoManufacturingBatchContribution),
                                          rawCostDictionary As IDictionary(Of Long, Decimal),
                                          totalExpense As Decimal,
                                          mode As SilaInvoiceExpenseAllocationMode,
                                          requireComplete As Boolean) As VelratoManufacturingBatchCostResult
        If outputs Is Nothing OrElse contributions Is Nothing OrElse rawCostDictionary Is Nothing Then
            Throw New ArgumentNullException("بيانات حساب تكلفة التصنيع")
        End If
        Dim outputList = outputs.ToList()
        ' Contributions are cloned so the ActualCost reset in the joint path and the additions in
        ' the single-product case touch only these clones.
        Dim contributionList = contributions.Select(Function(part) CloneContribution(part)).ToList()
        If outputList.Any(Function(output) output IsNot Nothing AndAlso output.UseRelativeValueAllocation) Then
            ' Raw line keys must be positive, and costs must be non-negative and equal to their
            ' Money value. Every contribution with a positive RawLineID must also have a cost
            ' entry.
            If rawCostDictionary.Any(Function(pair) pair.Key <= 0 OrElse pair.Value < 0D OrElse pair.Value <> Money(pair.Value)) Then
                Throw New InvalidOperationException("تعذر التحقق من تكلفة خامات المذكرة؛ أعد القراءة قبل الاعتماد.")
            End If
            If contributionList.Any(Function(part) part.RawLineID > 0 AndAlso Not rawCostDictionary.ContainsKey(part.RawLineID)) Then
                Throw New InvalidOperationException("تغيرت مصادر تكلفة التصنيع؛ أعد قراءة المذكرة.")
            End If
            ' The joint preview receives only the sum of all raw costs, so per-contribution
            ' ActualCost is set to zero rather than split by raw line.
            Dim jointPreview = PreviewJointCosts(outputList,
                                                 JointEstimatedPrices(outputList),
                                                 rawCostDictionary.Values.Sum(),
                                                 totalExpense)
            For Each contribution In contributionList
                contribution.ActualCost = 0D
            Next
            jointPreview.Contributions = contributionList
            Return jointPreview
        End If
        ' Only the three columns PreviewCosts reads here are created, and InventoryCostTotal is
        ' always filled.
        Dim contributionSource = New DataTable()
        contributionSource.Columns.Add("IDNumber", GetType(Long))
        contributionSource.Columns.Add("Kmia", GetType(Decimal))
        contributionSource.Columns.Add("InventoryCostTotal", GetType(Decimal))
        ' With one product and no contributions, each raw line gets a synthetic contribution of
        ' quantity 1 whose ContributionID is the raw line key. For costs {5: 30, 9: 12}, the
        ' single product's direct material cost becomes 42.
        Dim useSingleOutputFallback = outputList.Count = 1 AndAlso contributionList.Count = 0
        ' Rows are added in key order so the built table and any synthetic contributions come out
        ' in a fixed order.
        For Each rawCost In rawCostDictionary.OrderBy(Function(value) value.Key)
            If useSingleOutputFallback Then
                contributionList.Add(New VelratoManufacturingBatchContribution With {
                    .RawLineID = rawCost.Key,
                    .OutputLineID = outputList(0).OutputLineID,
                    .ContributionID = rawCost.Key,
                    .ActualBaseQuantity = 1D,
                    .PlannedBaseQuantity = 1D,
                    .IsManual = True
                })
            End If
            ' The row quantity is the sum of the contributions themselves, so the exact-sum check
            ' in PreviewCosts holds by construction. An unused raw line gets quantity 0 and is
            ' rejected there for having no contribution.
            Dim rowQuantity = contributionList.Where(Function(part) part.RawLineID = rawCost.Key).Sum(Function(part) part.ActualBaseQuantity)
            contributionSource.Rows.Add(rawCost.Key, rowQuantity, rawCost.Value)
        Next
        Return PreviewCosts(outputList,
                            contributionSource,
                            contributionList,
                            totalExpense,
                            mode,
                            requireComplete)
    End Function

End Class
