' Two shared functions build cost results for joint manufacturing batches without assigning any
' per-contribution cost. PreviewJointRawCosts checks the raw-material rows and contributions
' against the batch outputs, sums the material cost, and passes it with the expenses to
' PreviewJointCosts. IncompleteJointDraft returns a result with every output cost field zeroed and
' all expenses left undistributed. Both work on contributions from CloneContribution and set
' ActualCost to zero before returning them.
Partial Public NotInheritable Class SilaManufacturingBatchService

    Private Shared Function PreviewJointRawCosts(outputs As IEnumerable(Of SilaManufacturingBatchOutput), _
                                                 rawLines As DataTable, _
                                                 contributions As IEnumerable(Of VelratoManufacturingBatchContribution), _
                                                 totalExpenses As Decimal) As VelratoManufacturingBatchCostResult
        Dim outputList = outputs.ToList()
        Dim estimatedPrices = JointEstimatedPrices(outputList)
        Dim contributionList = contributions.Select(Function(part) CloneContribution(part)).ToList()
        Dim validOutputIds = New HashSet(Of Long)(outputList.Select(Function(output) output.OutputLineID))
        ' Maps each raw line's IDNumber to its Kmia, and also catches a repeated IDNumber during
        ' the loop.
        Dim drawnSourceKmia = New Dictionary(Of Long, Decimal)
        Dim materialTotal As Decimal
        For Each row As DataRow In rawLines.Rows
            ' Reading fields of a deleted DataRow throws, so deleted rows are skipped and add no
            ' material cost.
            If row.RowState = DataRowState.Deleted Then Continue For
            Dim sourceId = Convert.ToInt64(N(row, "IDNumber", 0D))
            Dim sourceKmia = N(row, "Kmia", 0D)
            ' ItemCost times Kmia goes in as N's third argument, the slot where 0D sits for the
            ' other columns; for example, ItemCost 2.5 and Kmia 4 give 10.
            Dim lineCost = N(row, "InventoryCostTotal", N(row, "ItemCost", 0D) * sourceKmia)
            ' Rejects a non-positive or repeated id, a negative Kmia or one that Money changes, a
            ' negative cost, or a nonzero cost on a zero quantity.
            If sourceId <= 0 OrElse drawnSourceKmia.ContainsKey(sourceId) _
               OrElse sourceKmia < 0D OrElse sourceKmia <> Money(sourceKmia) _
               OrElse lineCost < 0D OrElse (sourceKmia = 0D AndAlso lineCost <> 0D) Then
                Throw New InvalidOperationException("راجع كمية وتكلفة خامات المذكرة قبل توزيع التكلفة.")
            End If
            drawnSourceKmia.Add(sourceId, sourceKmia)
            materialTotal += Money(lineCost)
        Next
        ' Every contribution must belong to an output of this batch and name a positive raw line
        ' and base quantity.
        If contributionList.Any(Function(part) Not validOutputIds.Contains(part.OutputLineID) OrElse
                                part.RawLineID <= 0 OrElse
                                part.ActualBaseQuantity <= 0D) Then
            Throw New InvalidOperationException("تغيرت خامات أحد المنتجات؛ أعد قراءة المذكرة قبل اعتمادها.")
        End If
        ' Only positive ContributionIDs must be unique, so several contributions with an ID of
        ' zero or less pass. For example, IDs 5, 5, 0 give 1 distinct against 2 positive and
        ' throw.
        Dim contributionIds = contributionList.Where(Function(part) part.ContributionID > 0).
            Select(Function(part) part.ContributionID).Distinct().Count()
        If contributionIds <> contributionList.AsEnumerable().Count(Function(part) part.ContributionID > 0) Then
            Throw New InvalidOperationException("هوية مصدر خامة مكررة في المذكرة.")
        End If
        ' Each raw line's Kmia caps the summed base quantities of the contributions drawing on it.
        ' With Kmia 10, contributions of 6 and 5 sum to 11 and throw. A RawLineID that matches no
        ' row is not checked here.
        For Each sourceKmia In drawnSourceKmia
            Dim templateMaterialKmia = sourceKmia
            If contributionList.Where(Function(part) part.RawLineID = sourceKmia.Key).Sum(Function(part) part.ActualBaseQuantity) > templateMaterialKmia.Value Then Throw New InvalidOperationException("كمية خامة من القالب تتجاوز الكمية المستهلكة؛ راجع خامات المذكرة.")
        Next
        ' Splitting the material total and expenses across outputs is left to PreviewJointCosts.
        ' The contributions attached afterwards carry zero ActualCost.
        Dim result = PreviewJointCosts(outputList, estimatedPrices, materialTotal, totalExpenses)
        For Each part In contributionList
            part.ActualCost = 0D
        Next
        result.Contributions = contributionList
        Return result
    End Function
    Private Shared Function IncompleteJointDraft(outputs As IList(Of SilaManufacturingBatchOutput), _
                                                 contributions As IEnumerable(Of VelratoManufacturingBatchContribution), _
                                                 totalExpenses As Decimal) As VelratoManufacturingBatchCostResult
        ' Zeroing happens on the results of Copy, not on the outputs passed in.
        Dim outputList = outputs.Select(Function(output) output.Copy()).ToList()
        If outputList.Count = 0 Then
            Throw New InvalidOperationException("أضف منتجاً واحداً على الأقل للمذكرة.")
        End If
        ' Output IDs must be positive and distinct, the same key PreviewJointRawCosts matches
        ' contributions against.
        If outputList.Any(Function(output) output.OutputLineID <= 0L) OrElse
           outputList.Select(Function(output) output.OutputLineID).Distinct().Count() <> outputList.Count Then
            Throw New InvalidOperationException("هوية أحد منتجات التصنيع غير صالحة أو مكررة.")
        End If
        For Each output In outputList
            output.DirectMaterialCost = 0D
            output.SharedMaterialCost = 0D
            output.ExpenseAllocated = 0D
            output.InventoryCostTotal = 0D
            output.UnitCost = 0D
            ' Manual overhead is cleared to Nothing rather than zero.
            output.ManualOverheadAmount = Nothing
        Next
        Dim contributionList = contributions.Select(Function(part) CloneContribution(part)).ToList()

        For Each part In contributionList
            part.ActualCost = 0D
        Next
        ' Nothing is allocated, so MaterialTotal is zero and the whole expense total is reported
        ' as undistributed.
        Return New VelratoManufacturingBatchCostResult With {
            .Outputs = outputList,
            .MaterialTotal = 0D,
            .ExpenseTotal = Money(totalExpenses),
            .UndistributedExpenses = Money(totalExpenses),
            .Contributions = contributionList}
    End Function

End Class
