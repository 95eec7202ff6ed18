' Maintains the raw-material movements, header totals and output costs of a manufacturing batch
' document inside the caller's SQL connection and transaction. A change to a raw line's quantity
' goes through AdjustJointRawPhysical, which either deletes the movement or passes it to
' WriteRawPhysical to recompute its quantity and cost columns. RefreshDraftCosts then totals the
' raw lines into the header and saves the output costs again once the allocation inputs are
' complete. ValidateContributionIdentity and UpdateContribution check and write the rows that
' assign raw quantities to outputs. PreviewJointCosts splits material and expense totals by
' quantity times estimated price, and JointEstimatedPrices gathers those prices.
Option Strict On

Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class SilaManufacturingBatchService

    Private Shared Sub AdjustJointRawPhysical(
        con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long,
        rawLine As Long, delta As Decimal)
        ' A zero delta returns before any read, so no concurrency check runs in that case.
        If delta = 0D Then Return
        Dim raw = Query(con, tx,
            "SELECT Kmia FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND IDNumber=@raw AND ISNULL(IsEntajRow,0)<>1",
            "@invoice", invoice, "@sheet", sheet, "@raw", rawLine)
        ' Exactly one non-output row must match; zero or several rows mean the movement changed
        ' since it was loaded, so a concurrency failure is raised.
        If raw.Rows.Count <> 1 Then _
            Throw New DBConcurrencyException("حركة الخام تغيرت أثناء تعديل قالب المنتج.")
        ' Base quantity that contribution rows already take from this raw line; zero when it has
        ' no contributions.
        Dim tracked = Convert.ToDecimal(Scalar(con, tx,
            "SELECT ISNULL(SUM(ActualBaseQuantity),0) FROM dbo.TblManufacturingBatchContribution WHERE FatoraID=@invoice AND DocumentType=@sheet AND RawLineID=@raw",
            "@invoice", invoice, "@sheet", sheet, "@raw", rawLine), CultureInfo.InvariantCulture)
        Dim quantity = Money(N(raw.Rows(0), "Kmia", 0D) + delta)
        ' The movement never drops below what contributions consume: Kmia 10 with delta -8 gives
        ' 2, which is raised to 5 when 5 is tracked.
        If quantity < tracked Then quantity = tracked
        ' After the clamp, this branch can only run when tracked is zero or less, so a line with
        ' positive contributions is rewritten rather than deleted.
        If quantity <= 0D Then
            GuardUntrackedMovement(con, tx, invoice, sheet, rawLine)
            Execute(con, tx,
                "DELETE dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND IDNumber=@raw AND ISNULL(IsEntajRow,0)<>1",
                "@invoice", invoice, "@sheet", sheet, "@raw", rawLine)
        Else
            WriteRawPhysical(con, tx, invoice, sheet, rawLine, quantity)
        End If
    End Sub
    ''' <summary>
    ''' Reads the full row again because the cost columns are derived from its unit factor, exchange
    ''' rate and full unit cost.
    ''' </summary>
    Private Shared Sub WriteRawPhysical(
        con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long,
        rawLine As Long, quantity As Decimal)
        Dim rows = Query(con, tx,
            "SELECT * FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet AND IDNumber=@raw AND ISNULL(IsEntajRow,0)<>1",
            "@invoice", invoice, "@sheet", sheet, "@raw", rawLine)
        If rows.Rows.Count <> 1 Then _
            Throw New DBConcurrencyException("حركة الخام تغيرت أثناء تعديل قالب المنتج.")
        Dim source = rows.Rows(0)
        ' The guard runs only when the quantity really changes; writing the same quantity back
        ' just refreshes the cost columns.
        If quantity <> N(source, "Kmia", 0D) Then
            GuardUntrackedMovement(con, tx, invoice, sheet, rawLine)
        End If
        Dim unitFactor = N(source, "UnitKmia", 0D), rate = N(source, "CurrSarf", 0D),
            fullCost = N(source, "CurrSar", 0D)
        ' unitFactor is a divisor and rate a multiplier below, so zero or negative values would
        ' produce meaningless costs.
        If unitFactor <= 0D OrElse rate <= 0D Then _
            Throw New InvalidOperationException("معامل وحدة أو صرف الخام غير صالح.")
        ' Example: CurrSar 12, unit factor 4 and quantity 8 base units give cost 2 × 12 = 24 in
        ' document currency; a rate of 2 gives costLe 48.
        Dim cost = Money(fullCost * quantity / unitFactor),
            costLe = Money(cost * rate)
        ' FatoraKmia is kept in units and Kmia in base units. The unit costs are local cost per
        ' base unit (48 / 8 = 6 above), and the quantity > 0 guards prevent division by zero.
        UpdateMovement(con, tx, invoice, sheet, rawLine,
            New Dictionary(Of String, Object) From {
                {"FatoraKmia", quantity / unitFactor},
                {"Kmia", quantity},
                {"KmiaPay", quantity},
                {"KmiaShra", 0D},
                {"Sum", cost},
                {"ItemCost", If(quantity > 0D, UnitCost(costLe / quantity), 0D)},
                {"CostBeforeExpenses", If(quantity > 0D, UnitCost(costLe / quantity), 0D)},
                {"InventoryCostTotal", costLe},
                {"ExpenseAllocated", 0D},
                {"MaxUnitKmia", Money(quantity / MaxFactor(
                    con, tx, Convert.ToInt64(N(source, "ItemID", 0D))))}
            }, False)
    End Sub
    Private Shared Sub RefreshDraftCosts(
        con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long,
        mode As SilaInvoiceExpenseAllocationMode)
        Dim document = Load(con, tx, invoice, sheet, True)
        Dim raw = ReadRaw(con, tx, invoice, sheet)
        Dim header = ReadHeader(con, tx, invoice, sheet, True, True)
        ' The raw total is the sum of each raw row's Sum column; the rate and the stored discount
        ' amount come from the header.
        Dim total = Money(raw.Rows.Cast(Of DataRow)().Sum(
            Function(row) N(row, "Sum", 0D))),
            rate = N(header, "CurrSarf", 0D),
            discount = N(header, "CurrFatoraAlkhasm", 0D)
        ' A percentage discount replaces the stored amount, for example 5% of a total of 200 gives
        ' 10.
        If document.DiscountPercent.HasValue Then _
            discount = Money(total * document.DiscountPercent.Value / 100D)
        If discount > total Then _
            Throw New InvalidOperationException("خصم الخامات يتجاوز إجماليها بعد التعديل.")
        ' The base discount is taken as base total minus base net, so the two stored base figures
        ' always differ by exactly that value. For example, total 200, discount 10 and rate 1.5
        ' give 300, 285 and 15.
        Execute(con, tx,
            "UPDATE dbo.TblFatora SET CurrFatoraTotal=@total,CurrFatoraAlsafy=@net,FatoraTotal=@base,FatoraAlsafy=@basenet,FatoraAlkhasm=@discount WHERE FatoraID=@invoice AND DocumentType=@sheet",
            "@total", total, "@net", total - discount,
            "@base", Money(total * rate), "@basenet", Money((total - discount) * rate),
            "@discount", Money(total * rate) - Money((total - discount) * rate),
            "@invoice", invoice, "@sheet", sheet)
        ' With no outputs, only the header totals are refreshed.
        If document.Outputs.Count = 0 Then Return
        ' Relative-value mode saves the allocation only when every price is present; otherwise it
        ' clears costs that an earlier allocation left on the outputs.
        If document.UseRelativeValueAllocation Then
            If JointPricesComplete(document.Outputs) Then
                Dim manufacturingExpense = VelratoInvoiceExpenseService _
                    .GetManufacturingExpenseTotals(con, tx, invoice, sheet,
                                                   document.WorkOrderLoading).Total
                SaveOutputs(con, tx, invoice, sheet, document.Outputs, manufacturingExpense,
                            mode, False, Nothing)
                Return
            End If
            Dim headerId = Convert.ToInt64(N(header, "CurrID", 0D))
            For Each output In document.Outputs
                ' Only outputs that still carry a cost are zeroed and persisted, so unchanged rows
                ' are not written.
                If output.InventoryCostTotal <> 0D OrElse output.SharedMaterialCost <> 0D _
                        OrElse output.DirectMaterialCost <> 0D OrElse output.ExpenseAllocated <> 0D Then
                    output.DirectMaterialCost = 0D
                    output.SharedMaterialCost = 0D
                    output.ExpenseAllocated = 0D
                    output.InventoryCostTotal = 0D
                    output.UnitCost = 0D
                    PersistOutput(con, tx, invoice, sheet, output, headerId, rate)
                End If
            Next
            Return
        End If
        ' In quantity mode, each raw line's Kmia must equal the sum of its contributions. On the
        ' first mismatch the method returns, leaving output costs as they were while the header
        ' keeps its new totals.
        For Each source In raw.Rows
            Dim rowSource = DirectCast(source, DataRow)
            If document.Contributions.Where(Function(part) part.RawLineID =
                    Convert.ToInt64(N(rowSource, "IDNumber", 0D))).Sum(
                        Function(part) part.ActualBaseQuantity) <> N(rowSource, "Kmia", 0D) Then Return
        Next
        Dim manufacturingExpenseTotal = VelratoInvoiceExpenseService _
            .GetManufacturingExpenseTotals(con, tx, invoice, sheet, document.WorkOrderLoading).Total
        SaveOutputs(con, tx, invoice, sheet, document.Outputs, manufacturingExpenseTotal,
                    mode, False, Nothing)
    End Sub
    Private Shared Sub ValidateContributionIdentity(
        outputs As List(Of SilaManufacturingBatchOutput), raw As DataTable,
        parts As List(Of VelratoManufacturingBatchContribution))
        Dim outputIds = New HashSet(Of Long)(outputs.Select(
            Function(output) output.OutputLineID))
        For Each part In parts
            If Not outputIds.Contains(part.OutputLineID) OrElse
                    part.ActualBaseQuantity < 0D OrElse part.ActualBaseQuantity <>
                    Money(part.ActualBaseQuantity) Then _
                Throw New InvalidOperationException("هوية أو كمية تخصيص المنتج غير صالحة.")
            ' The DataTable filter uses the raw line ID formatted in the invariant culture and
            ' must match exactly one movement.
            Dim source = raw.Select("IDNumber=" & part.RawLineID.ToString(
                CultureInfo.InvariantCulture))
            If source.Length <> 1 Then _
                Throw New InvalidOperationException("تخصيص خامة يشير إلى حركة غير موجودة.")
            ' Item, unit, unit factor, store and expiry must all match the movement. A missing
            ' UnitKmia counts as 1, and Nullable.Equals treats two null expiry dates as equal.
            If part.RawItemID <>
                    Convert.ToInt64(N(source(0), "ItemID", 0D)) OrElse
                    part.RawUnitID <> Convert.ToInt64(N(source(0), "UnitID", 0D)) OrElse
                    part.RawUnitFactor <> N(source(0), "UnitKmia", 1D) OrElse
                    part.RawStoreID <> Convert.ToInt64(N(source(0), "StoreID", 0D)) OrElse
                    Not Nullable.Equals(part.SlahiaDate, D(source(0), "SlahiaDate")) Then _
                Throw New InvalidOperationException(
                    "مخزن أو وحدة أو صلاحية تخصيص الخام لا تطابق حركته.")
        Next
    End Sub
    Private Shared Sub UpdateContribution(
        con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long,
        part As VelratoManufacturingBatchContribution)
        ' setters collects "[column]=@pN" fragments, and args alternates each parameter name with
        ' its value in the pairs Execute receives.
        Dim setters As New List(Of String), args As New List(Of Object)
        For Each pair In ContributionValues(part)
            Dim parameter = "@p" & setters.Count.ToString(CultureInfo.InvariantCulture)
            setters.Add("[" & pair.Key & "]=" & parameter)
            args.Add(parameter)
            args.Add(pair.Value)
        Next
        args.AddRange(New Object() {"@id", part.ContributionID, "@invoice", invoice,
                                    "@sheet", sheet})
        ' The document IDs are part of the WHERE clause, so a contribution from another document
        ' updates nothing. The THROW then aborts the statement with error 51071 unless exactly one
        ' row changed.
        Execute(con, tx,
            "UPDATE dbo.TblManufacturingBatchContribution SET " & String.Join(",", setters) &
            " WHERE ContributionID=@id AND FatoraID=@invoice AND DocumentType=@sheet; " &
            "IF @@ROWCOUNT<>1 THROW 51071,N'تغير تخصيص الخام أثناء الحفظ.',1;",
            args.ToArray())
    End Sub

    Public Shared Function PreviewJointCosts(
        outputs As IEnumerable(Of SilaManufacturingBatchOutput),
        estimatedUnitPrices As IDictionary(Of Long, Decimal),
        materialTotal As Decimal, expenseTotal As Decimal) _
        As VelratoManufacturingBatchCostResult
        If outputs Is Nothing OrElse estimatedUnitPrices Is Nothing Then _
            Throw New ArgumentNullException("بيانات توزيع تكلفة التصنيع")
        If materialTotal < 0D OrElse expenseTotal < 0D OrElse
                materialTotal <> Money(materialTotal) OrElse expenseTotal <> Money(expenseTotal) Then _
            Throw New InvalidOperationException("أدخل تكلفة خامات ومصاريف صحيحة وغير سالبة.")
        ' Costs are assigned to the items returned by Copy, not to the caller's entries; Nothing
        ' entries stay Nothing so the next check rejects them.
        Dim output = outputs.Select(Function(item) If(item Is Nothing, Nothing, item.Copy())).ToList()
        ' There must be at least one output, and every output ID must be positive and unique.
        If output.Count = 0 OrElse output.Any(
                Function(item) item Is Nothing OrElse item.OutputLineID <= 0L) OrElse
                output.Select(Function(item) item.OutputLineID).Distinct().Count() <>
                output.Count Then _
            Throw New InvalidOperationException("أضف منتجات صحيحة قبل توزيع التكلفة.")
        Dim quantityShares As New List(Of Decimal)()
        For Each item In output
            ValidateOutputNumbers(item)
            Dim estimatedUnitPrice As Decimal
            If Not estimatedUnitPrices.TryGetValue(item.OutputLineID, estimatedUnitPrice) _
                    OrElse estimatedUnitPrice < 0D Then _
                Throw New InvalidOperationException(
                    "أدخل السعر التقديري لكل منتج لتوزيع تكلفة المذكرة.")
            Try
                ' Each share is quantity × estimated price; a Decimal overflow is reported as an
                ' input error rather than a crash.
                quantityShares.Add(item.Quantity * estimatedUnitPrice)
            Catch overflow As OverflowException
                Throw New InvalidOperationException(
                    "قيمة أحد المنتجات كبيرة جدًا؛ راجع الكمية والسعر التقديري.", overflow)
            End Try
        Next
        Try
            ' Summing the shares can also overflow, and a zero sum would make every share
            ' undefined, so both cases are rejected here.
            If quantityShares.Sum() <= 0D Then _
                Throw New InvalidOperationException(
                    "أدخل سعرًا تقديريًا أكبر من صفر لمنتج واحد على الأقل.")
        Catch overflow As OverflowException
            Throw New InvalidOperationException(
                "إجمالي القيم التقديرية كبير جدًا؛ راجع الكميات والأسعار.", overflow)
        End Try
        ' Materials and expenses are split with the same shares, with the line IDs passed
        ' alongside.
        Dim lines = output.Select(Function(item) item.OutputLineID).ToList(),
            materials = Allocate(quantityShares, materialTotal, lines),
            expenses = Allocate(quantityShares, expenseTotal, lines),
            result = New VelratoManufacturingBatchCostResult With {
                .Outputs = output, .MaterialTotal = materialTotal,
                .ExpenseTotal = expenseTotal}
        ' Direct material is always zero here because the whole material total is treated as
        ' shared. Unit cost divides the total by BaseQuantity.
        For i = 0 To output.Count - 1
            output(i).DirectMaterialCost = 0D
            output(i).SharedMaterialCost = materials(i)
            output(i).ExpenseAllocated = expenses(i)
            output(i).InventoryCostTotal = materials(i) + expenses(i)
            output(i).UnitCost = UnitCost(output(i).InventoryCostTotal / output(i).BaseQuantity)
            ' Example: shares 300 and 100 give overhead percentages 75 and 25.
            output(i).OverheadPercent = UnitCost(
                quantityShares(i) / quantityShares.Sum() * 100D)
            output(i).ManualOverheadAmount = Nothing
        Next
        ' The per-output totals must add up to result.Total, or the whole preview fails.
        If result.Outputs.Sum(Function(item) item.InventoryCostTotal) <> result.Total Then _
            Throw New InvalidOperationException("تعذر مطابقة تكلفة المنتجات؛ لم تُحفظ أي تعديلات.")
        Return result
    End Function

    ''' <summary>
    ''' Every output must use relative-value allocation with a price set, and duplicate output IDs
    ''' are rejected so the dictionary keys match the outputs one-to-one.
    ''' </summary>
    Private Shared Function JointEstimatedPrices(
        outputs As IEnumerable(Of SilaManufacturingBatchOutput)) As Dictionary(Of Long, Decimal)
        Dim result As New Dictionary(Of Long, Decimal)()
        For Each output In outputs
            If Not output.UseRelativeValueAllocation OrElse
                    Not output.EstimatedUnitPrice.HasValue Then _
                Throw New InvalidOperationException(
                    "أدخل السعر التقديري لكل منتج لتوزيع تكلفة المذكرة.")
            If result.ContainsKey(output.OutputLineID) Then _
                Throw New InvalidOperationException("هوية المنتج مكررة في المذكرة.")
            result.Add(output.OutputLineID, output.EstimatedUnitPrice.Value)
        Next
        Return result
    End Function
End Class
